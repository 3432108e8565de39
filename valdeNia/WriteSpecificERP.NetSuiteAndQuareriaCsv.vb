' Writes unexported payments from a set of BabelFiles into two CSV layouts. One is comma-separated
' with a row per final, non-GL invoice; the other is semicolon-separated with quoted text fields
' and a row per invoice. Both functions walk files, batches and payments in three passes that
' repeat one selection test, so files and batches with no eligible payment are skipped whole. A
' payment is eligible when it is not yet exported, its VB_FilenameOut_ID equals iFormat_ID and,
' when bMultiFiles is set, it also matches the caller's filter values. Each written payment is
' flagged Exported, so a later call skips it, and any error is rethrown as a PaymentException
' naming the payment reached.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Module WriteSpecificERP
    ''' <summary>
    ''' Returns True once every eligible payment is written, otherwise throws. With bMultiFiles set,
    ''' a payment must match both sI_Account and sOwnRef. sSpecial is not read.
    ''' </summary>
    Function Write_NetSuite_csv(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String, ByVal sSpecial As String) As Boolean

        Dim oFs As New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        ' Numeric part of the Unique Key column. It is seeded once, then advanced by one for each
        ' exported payment, so all rows of one payment share a key.
        Dim lUniqueID As Integer
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bExportoBabel As Boolean
        Dim bExportoBatch As Boolean
        Dim bExport As Boolean
        Dim sLine As String
        Dim sTmp As String
        Dim sDate As String
        Dim nFreeText As String = ""
        ' Counts exported payments. It is only incremented and is never written out.
        Dim dControlAmount As Double
        Dim dAmount As Double

        Try

            ' The key sequence starts at the Unique_PaymentID of the first payment in the first
            ' batch of the first file, whether or not that payment is exported. With no batches or
            ' payments it stays 0.
            If oBabelFiles.Item(1).Batches.Count > 0 Then
                If oBabelFiles.Item(1).Batches.Item(1).Payments.Count > 0 Then
                    lUniqueID = oBabelFiles.Item(1).Batches.Item(1).Payments.Item(1).Unique_PaymentID
                End If
            End If

            ' Append mode with create set keeps any existing content and creates the file when it
            ' is absent.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            dControlAmount = 0

            'Write to the file, header
            sTmp = "Unique Key,Customer Name,CustomerID,Total Payment Amt,Invoice Number,Invoice Number Internal Id,Invoice Payment Amt,Discount Taken,Date,Memo"
            ' The header is written on every call, even when appending to a file that already has
            ' rows and even when no payment qualifies.
            oFile.WriteLine(sTmp)

            ' First pass: enter a file only if at least one of its payments passes the same test
            ' used per payment below.
            For Each oBabel In oBabelFiles
                bExportoBabel = False
                For Each oBatch In oBabel.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.Exported = False Then
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If bMultiFiles = False Then
                                    bExportoBabel = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bExportoBabel = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If bExportoBabel = True Then Exit For
                    Next oPayment
                    If bExportoBabel = True Then Exit For
                Next oBatch
                If bExportoBabel Then

                    ' Second pass: the same test decides, per batch, whether its payments are
                    ' examined at all.
                    For Each oBatch In oBabel.Batches
                        bExportoBatch = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.Exported = False Then
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If bMultiFiles = False Then
                                        bExportoBatch = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bExportoBatch = True
                                            End If
                                        End If
                                    End If
                                End If
                                If bExportoBatch = True Then Exit For
                            End If
                        Next oPayment
                        If bExportoBatch = True Then

                            ' Third pass: each payment is tested again, because a qualifying batch
                            ' can still hold exported or non-matching payments.
                            For Each oPayment In oBatch.Payments
                                bExport = False
                                If oPayment.Exported = False Then
                                    If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                        If bMultiFiles = False Then
                                            bExport = True
                                        Else
                                            If oPayment.I_Account = sI_Account Then
                                                If oPayment.REF_Own = sOwnRef Then
                                                    bExport = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                If bExport Then

                                    ' sLine holds the field separator, not a line. Text values
                                    ' have it removed or replaced so that fields stay aligned.
                                    sLine = ","
                                    sTmp = Nothing

                                    ' Sums the final GL-matched invoice amounts of this payment,
                                    ' in minor units. The absolute value is later reported as the
                                    ' discount.
                                    dAmount = 0
                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_Final Then
                                            If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                                ' Sum up GL-amount, if negative  - add to xx on
                                                dAmount = dAmount + oInvoice.MON_InvoiceAmount
                                            End If
                                        End If
                                    Next oInvoice

                                    dControlAmount = dControlAmount + 1
                                    sTmp = ""
                                    For Each oInvoice In oPayment.Invoices
                                        ' Writes one row per final invoice that is not GL-matched;
                                        ' GL lines only feed the discount. A payment with no such
                                        ' invoice writes nothing, yet is still flagged and still
                                        ' consumes a key.
                                        If oInvoice.MATCH_Final And Not oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                            nFreeText = ""
                                            sDate = ""
                                            ' Free texts with a qualifier above 2 are collected
                                            ' apart and placed in front of the rest. Commas are
                                            ' then stripped only from the remaining part; the memo
                                            ' step later turns any comma left into a space.
                                            For Each oFreetext In oInvoice.Freetexts
                                                '1 = Message received in $61             390  = Customers reference of the item for the customer
                                                '2 = Message received in Structured $ 62 OK 396 = The items invoice reference number
                                                '3 = Message received in Free text 86    OK 386 = The invoice reference number
                                                If oFreetext.Qualifier > 2 Then
                                                    sDate = sDate & Trim$(oFreetext.Text)
                                                Else
                                                    nFreeText = nFreeText & Trim$(oFreetext.Text)
                                                End If
                                            Next
                                            nFreeText = sDate & Replace(nFreeText, sLine, "", 1, -1, CompareMethod.Text)
                                            ' sDate is reused here for the key prefix: today's
                                            ' date string from DateToString minus its first two
                                            ' characters. Str puts a leading space before positive
                                            ' numbers, which Trim removes.
                                            sDate = vb_Utils.DateToString(Date.Today)
                                            sDate = Mid(sDate, 3)
                                            sTmp = sDate & Trim$(Str(lUniqueID)) & sLine
                                            ' Commas are removed from the name so it stays a
                                            ' single CSV field.
                                            sTmp = sTmp & Replace(oPayment.E_Name, sLine, "", 1, -1, CompareMethod.Text) & sLine

                                            ' CustomerID is MATCH_ID for an unmatched invoice and
                                            ' CustomerNo for a matched one.
                                            If oInvoice.MATCH_Matched = False Then
                                                sTmp = sTmp & oInvoice.MATCH_ID & sLine
                                            Else
                                                sTmp = sTmp & oInvoice.CustomerNo & sLine

                                            End If
                                            ' The payment total is stored in minor units, divided
                                            ' by 100 and formatted without a thousands separator.
                                            ' Any comma is therefore the culture's decimal mark
                                            ' and becomes a dot: 123456 gives "1234.56". The same
                                            ' total is repeated on every row of the payment.
                                            sTmp = sTmp & Replace(Format(oPayment.MON_InvoiceAmount / 100, "###0.00"), ",", ".", 1, -1, CompareMethod.Text) & sLine
                                            sTmp = sTmp & oInvoice.InvoiceNo & sLine
                                            ' Invoice Number Internal Id is filled with MATCH_ID
                                            ' only for invoices matched on invoice; it is empty
                                            ' otherwise.
                                            If oInvoice.MATCH_Matched = False Then
                                                sTmp = sTmp & sLine
                                            Else
                                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                                    sTmp = sTmp & oInvoice.MATCH_ID & sLine
                                                Else
                                                    sTmp = sTmp & sLine
                                                End If
                                            End If

                                            ' Example with an invoice of 10000 and a GL total of
                                            ' -500: the row gets 100.00 - 5.00 = "95.00" and a
                                            ' discount of "5.00". Abs discards the sign of the GL
                                            ' total. Resetting dAmount means only the first
                                            ' invoice-matched row takes the discount, and later
                                            ' rows show 0.00. Other match types leave both columns
                                            ' empty.
                                            If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                                sTmp = sTmp & Replace(Format((oInvoice.MON_InvoiceAmount / 100) - Math.Abs((dAmount / 100)), "###0.00"), ",", ".", 1, -1, CompareMethod.Text) & sLine
                                                sTmp = sTmp & Replace(Format(Math.Abs(dAmount) / 100, "###0.00"), ",", ".", 1, -1, CompareMethod.Text) & sLine
                                                dAmount = 0
                                            Else
                                                sTmp = sTmp & sLine
                                                sTmp = sTmp & sLine
                                            End If
                                            ' DATE_Payment is read as yyyyMMdd text and rearranged
                                            ' to MM/dd/yy using characters 5-6, the last two, then
                                            ' 3-4.
                                            sDate = oPayment.DATE_Payment
                                            sTmp = sTmp & Mid$(sDate, 5, 2) & "/" & Right$(sDate, 2) & "/" & Mid$(sDate, 3, 2) & sLine
                                            ' Memo holds the trimmed invoice number, a space, the
                                            ' trimmed name, then at most 50 characters of
                                            ' collected free text, with no separator between name
                                            ' and text. It is the last field, so no separator
                                            ' follows it.
                                            sTmp = sTmp & Replace(Trim$(oInvoice.InvoiceNo) & " " & Trim$(oPayment.E_Name) & Left$(nFreeText, 50), sLine, " ", 1, -1, CompareMethod.Text)

                                            oFile.WriteLine(sTmp)

                                        End If
                                    Next oInvoice

                                    ' The flag is set after the payment's rows are written. The
                                    ' key advances per payment, not per row.
                                    oPayment.Exported = True
                                    lUniqueID = lUniqueID + 1

                                End If
                            Next oPayment

                        End If
                    Next oBatch

                End If
            Next oBabel

            ' oFile is set to Nothing after closing, so the Finally block closes it only when an
            ' exception cut the normal path short.
            oFile.Close()
            oFile = Nothing
            oFs = Nothing

            Return True

        Catch ex As Exception

            ' oPayment is whatever payment the loops last reached, or Nothing if the failure came
            ' before the loops.
            Throw New Payment.PaymentException("Function: Write_NetSuite_csv" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            If oFile IsNot Nothing Then oFile.Close()
        End Try

    End Function
    ''' <summary>
    ''' Returns True once every eligible payment is written, otherwise throws. With bMultiFiles set,
    ''' the filter is VB_ClientNo against sClientNo; sOwnRef and sSpecial are not read.
    ''' </summary>
    Public Function Write_Quareria_csv(oBabelFiles As BabelFiles, bMultiFiles As Boolean, sFilenameOut As String, iFormat_ID As Integer, sClientNo As String, sOwnRef As String, sSpecial As String) As Boolean
        Dim oFs As New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim bExportoBabel As Boolean
        Dim bExportoBatch As Boolean
        Dim bExport As Boolean
        Dim sLine As String
        ' Makes sure the header is written once per call, just before the first data line. If no
        ' invoice is written, no header appears.
        Dim bFirstInvoice As Boolean = True

        Dim sInvoiceNorVal As String = ""
        ' Reused to hold first the formatted date and then the formatted amount of each line.
        Dim sInvoiceNorAmount As String ' Format "###0,00"

        '== Felter
        '== Konto
        '== Dato
        '== Beløp
        '== Navn

        '== Adresse1 
        '== Adresse2 
        '== Adresse3 
        '== Postnr.
        '== Poststed

        Try
            ' sSeparator is not declared in this function, so assigning ";" changes a value held
            ' outside it that other code can also see.
            sSeparator = ";"
            ' A double quote wraps each text field. The date and amount fields are left unquoted.
            sInvoiceNorVal = Chr(34)

            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            ' Same three-pass selection as the NetSuite writer, but keyed on VB_ClientNo.
            For Each oBabel In oBabelFiles
                bExportoBabel = False
                For Each oBatch In oBabel.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.Exported = False Then
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If bMultiFiles = False Then
                                    bExportoBabel = True
                                Else
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bExportoBabel = True
                                    End If
                                End If
                            End If
                        End If
                        If bExportoBabel = True Then Exit For
                    Next oPayment
                    If bExportoBabel = True Then Exit For
                Next oBatch
                If bExportoBabel Then

                    For Each oBatch In oBabel.Batches
                        bExportoBatch = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.Exported = False Then
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If bMultiFiles = False Then
                                        bExportoBatch = True
                                    Else
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportoBatch = True
                                        End If
                                    End If
                                End If
                            End If
                            If bExportoBatch = True Then Exit For
                        Next oPayment
                        If bExportoBatch Then

                            For Each oPayment In oBatch.Payments
                                bExport = False
                                If oPayment.Exported = False Then
                                    If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                        If bMultiFiles = False Then
                                            bExport = True
                                        Else
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExport = True
                                            End If
                                        End If
                                    End If
                                End If

                                If bExport Then
                                    ' Called before the address fields are read. Its Boolean
                                    ' result does not change the flow, as the branch is empty.
                                    If bb_utils.RetrieveZipAndCityFromTheAddress(oPayment, False) Then

                                    End If

                                    ' Writes one line per invoice with no MATCH_Final or
                                    ' match-type filter. The payment's own fields are repeated on
                                    ' each line.
                                    For Each oInvoice In oPayment.Invoices

                                        If bFirstInvoice Then
                                            'Renger utdiverse kolonner.
                                            sLine = "Kontonr." & sSeparator & "Dato" & sSeparator & "Beløp" & sSeparator & "Betaler" & sSeparator & "Adresse 1" & sSeparator & "Adresse 2" & sSeparator & "Adresse 3" & sSeparator & "Postnr." & sSeparator & "Poststed"
                                            oFile.WriteLine(sLine)
                                            bFirstInvoice = False
                                        End If

                                        sLine = Nothing

                                        ' The account is trimmed and quoted. An empty value still
                                        ' yields an empty quoted field, so the column count stays
                                        ' fixed.
                                        If Not vb_Utils.EmptyString(oPayment.E_Account) Then
                                            sLine = sInvoiceNorVal & oPayment.E_Account.Trim & sInvoiceNorVal & sSeparator
                                        Else
                                            sLine = sInvoiceNorVal & sInvoiceNorVal & sSeparator
                                        End If
                                        sInvoiceNorAmount = ""
                                        ' DATE_Payment as yyyyMMdd text becomes dd.MM.yyyy: the
                                        ' last two characters, then characters 5-6, then the first
                                        ' four.
                                        sInvoiceNorAmount = oPayment.DATE_Payment
                                        sInvoiceNorAmount = Right$(sInvoiceNorAmount, 2) & "." & Mid$(sInvoiceNorAmount, 5, 2) & "." & Left$(sInvoiceNorAmount, 4)
                                        sLine = sLine & sInvoiceNorAmount & sSeparator
                                        sInvoiceNorAmount = ""
                                        ' Uses the invoice's own amount, not the payment total,
                                        ' converted with a comma as the decimal mark.
                                        sInvoiceNorAmount = vb_Utils.ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ",")
                                        sLine = sLine & sInvoiceNorAmount & sSeparator
                                        ' Name, three address lines, postcode and city follow the
                                        ' same pattern: trimmed and quoted when present, empty
                                        ' quotes otherwise. Every field, the last included, is
                                        ' followed by the separator.
                                        If Not vb_Utils.EmptyString(oPayment.E_Name) Then
                                            sLine = sLine & sInvoiceNorVal & oPayment.E_Name.Trim & sInvoiceNorVal & sSeparator
                                        Else
                                            sLine = sLine & sInvoiceNorVal & sInvoiceNorVal & sSeparator
                                        End If

                                        If Not vb_Utils.EmptyString(oPayment.E_Adr1) Then
                                            sLine = sLine & sInvoiceNorVal & oPayment.E_Adr1.Trim & sInvoiceNorVal & sSeparator
                                        Else
                                            sLine = sLine & sInvoiceNorVal & sInvoiceNorVal & sSeparator
                                        End If

                                        If Not vb_Utils.EmptyString(oPayment.E_Adr2) Then
                                            sLine = sLine & sInvoiceNorVal & oPayment.E_Adr2.Trim & sInvoiceNorVal & sSeparator
                                        Else
                                            sLine = sLine & sInvoiceNorVal & sInvoiceNorVal & sSeparator
                                        End If

                                        If Not vb_Utils.EmptyString(oPayment.E_Adr3) Then
                                            sLine = sLine & sInvoiceNorVal & oPayment.E_Adr3.Trim & sInvoiceNorVal & sSeparator
                                        Else
                                            sLine = sLine & sInvoiceNorVal & sInvoiceNorVal & sSeparator
                                        End If

                                        If Not vb_Utils.EmptyString(oPayment.E_Zip) Then
                                            sLine = sLine & sInvoiceNorVal & oPayment.E_Zip.Trim & sInvoiceNorVal & sSeparator
                                        Else
                                            sLine = sLine & sInvoiceNorVal & sInvoiceNorVal & sSeparator
                                        End If

                                        If Not vb_Utils.EmptyString(oPayment.E_City) Then
                                            sLine = sLine & sInvoiceNorVal & oPayment.E_City.Trim & sInvoiceNorVal & sSeparator
                                        Else
                                            sLine = sLine & sInvoiceNorVal & sInvoiceNorVal & sSeparator
                                        End If

                                        ' The invoice is flagged before its line is written. The
                                        ' payment is flagged only after all of its invoices are
                                        ' done.
                                        oInvoice.Exported = True
                                        oFile.WriteLine(sLine)
                                    Next oInvoice

                                    oPayment.Exported = True
                                End If
                            Next oPayment

                        End If
                    Next oBatch

                End If
            Next oBabel

            ' Closing and clearing oFile here leaves the Finally block to close it only on the
            ' exception path.
            oFile.Close()
            oFile = Nothing
            oFs = Nothing

            Return True

        Catch ex As Exception

            ' Wraps any failure with the function name, the current payment and the output file
            ' name, keeping the original exception as the inner one.
            Throw New Payment.PaymentException("Function: Write_Quareria_csv" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            If oFile IsNot Nothing Then oFile.Close()
        End Try

    End Function

End Module
