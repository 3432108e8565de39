' Builds fixed-width RalnoFen record lines and writes semicolon-separated export files from the
' payment model. Record types 2 (invoice reference, amount and customer reference) and 3 (free
' text) both begin with the shared prefix from WriteRalnoFenStartOfRecord, which receives the
' record type as a string. A helper swaps five single characters for Norwegian letters.
' WriteStandardSeparated walks BabelFiles, batches, payments and invoices, keeping only payments
' whose VB_FilenameOut_ID matches the format and, in multi-file mode, whose I_Account and REF_Own
' also match. Option Compare Text makes the string equality tests and the Select Case on sSpecial
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Security.Cryptography.X509Certificates
Imports valdeNia.BabelFiles

Partial Module WriteSpecial

    ''' <summary>
    ''' Returns a type 2 record, or an empty string when no invoice data was found, so an empty
    ''' result means no record. When bPossibleInvoice is set, only the possible invoice number is
    ''' written, with zero-filled fields, and it is returned without any further tests.
    ''' </summary>
    Private Function WriteRalnoFenRecordtype2(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef sAmountToUse As String, ByRef sDateTimeStamp As String, ByRef dInvoiceCounter As Double, ByRef bPossibleInvoice As Boolean, ByRef sPossibleInvoiceNumber As String) As String
        'New function for 6.4.5
        Dim sReturnString As String
        Dim oFreeText As Freetext
        Dim sTmp As String
        Dim sInvoiceNumber As String
        Dim bOK As Boolean
        Dim bInvoiceData As Boolean
        bInvoiceData = False

        sReturnString = ""
        bOK = False

        ' The common record prefix comes first, tagged with record type "2"; every field below is
        ' followed by one blank as separator.
        sReturnString = WriteRalnoFenStartOfRecord(oPayment, sDateTimeStamp, dInvoiceCounter, "2")
        bOK = True

        If bPossibleInvoice Then
            sReturnString = sReturnString & PadLeft(sPossibleInvoiceNumber, 20, "0") & " "
            sReturnString = sReturnString & "00000 "  'InvoiceName
            sReturnString = sReturnString & "0000000000000 "  'Amount
            sReturnString = sReturnString & "00000 "  'FreeText
            sReturnString = sReturnString & " "

            WriteRalnoFenRecordtype2 = sReturnString
        Else

            ' Swedish payments choose the reference from TypeOfStructuredInfo and Unique_Id. Other
            ' countries take the branch further down.
            If oPayment.I_CountryCode = "SE" Then
                ' New 21.02.2005 for betalingsservice
                If oInvoice.TypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeInvoice Or oInvoice.TypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeInvoiceRetrievedFromKID Then
                    sReturnString = sReturnString & PadLeft(oInvoice.InvoiceNo, 20, "0") & " "
                    bInvoiceData = True
                ElseIf EmptyString(oInvoice.Unique_Id) Then
                    sReturnString = sReturnString & PadLeft(oInvoice.InvoiceNo, 20, "0") & " "
                    If Not EmptyString(oInvoice.InvoiceNo) Then
                        bInvoiceData = True
                    End If
                Else
                    ' In this branch, when Unique_Id is longer than 20 characters, no reference
                    ' field is appended to the record. The trimmed Unique_Id is stored as a new
                    ' Freetexts entry on the invoice instead, and bInvoiceData stays False unless
                    ' the EVDAREL test below sets it.
                    If oInvoice.TypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeWrongKIDValidatedByPelnoVik Then
                        'First test - is not started yet
                        If Len(oInvoice.Unique_Id) > 20 Then
                            oFreeText = oInvoice.Freetexts.Add("")
                            oFreeText.Text = Trim$(oInvoice.Unique_Id)
                        Else
                            sReturnString = sReturnString & PadLeft(oInvoice.InvoiceNo, 20, "0") & " "
                        End If
                    ElseIf oInvoice.TypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeKID Then
                        'Jan2014 - added this if
                        sReturnString = sReturnString & PadLeft(oInvoice.InvoiceNo, 20, "0") & " "
                        bInvoiceData = True
                    Else
                        ' A zero-filled reference does not set bInvoiceData, so the record is
                        ' dropped unless the EVDAREL reference below sets it.
                        sReturnString = sReturnString & "00000000000000000000 " 'was New 13.04.2011
                    End If
                End If
            Else
                'Moved to treat seperately 01.11.2013
                If oInvoice.TypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeInvoice Then
                    ' 08.04.2019 - removed test that looked for CreditNote in RemittanceIdentifier
                    sTmp = oInvoice.InvoiceNo

                    ' The filtered invoice number is kept only if it still occurs inside the
                    ' original InvoiceNo. InStr returns a position above zero for a match
                    ' anywhere, not just at the start, and the comparison ignores case.
                    sInvoiceNumber = CheckForValidCharacters(sTmp, False, False, False, True, "", False, "", False)

                    If InStr(1, oInvoice.InvoiceNo, sInvoiceNumber, CompareMethod.Text) > 0 Then
                        ' OK, if it starts with the same characters then use it
                        'MEØST-1 vs ME55-1 => sInvoiceNumber would be ME
                        sInvoiceNumber = sInvoiceNumber
                    Else
                        ' TIP 8483 - 16.02.2017
                        If Right(oInvoice.InvoiceNo, 2) = VB6.Format(Now(), "YY") Then
                            ' Right(...,2) matched two characters, so the length is at least 2 and
                            ' Len - 2 cannot go negative.
                            sTmp = Left(oInvoice.InvoiceNo, Len(oInvoice.InvoiceNo) - 2)
                            sInvoiceNumber = CheckForValidCharacters(sTmp, False, False, False, True, "", False, "", False)
                            If InStr(1, oInvoice.InvoiceNo, sInvoiceNumber, CompareMethod.Text) > 0 Then
                                ' OK, if it starts with the same characters then use it
                                'MEØST-1 vs ME55-1 => sInvoiceNumber would be ME
                                sInvoiceNumber = sInvoiceNumber
                            Else
                                ' If the filtered text is still not found in the original, the raw
                                ' InvoiceNo is used unchanged.
                                sInvoiceNumber = oInvoice.InvoiceNo
                            End If
                        Else
                            sInvoiceNumber = oInvoice.InvoiceNo
                        End If
                    End If
                    sReturnString = sReturnString & PadLeft(sInvoiceNumber, 20, "0") & " "
                Else
                    sReturnString = sReturnString & PadLeft(oInvoice.InvoiceNo, 20, "0") & " "
                End If


                ' Outside Sweden, invoice data depends only on InvoiceNo being non-empty,
                ' whichever structured type was used.
                If Not EmptyString(oInvoice.InvoiceNo) Then
                    bInvoiceData = True
                End If

            End If

            ' This field is always written as five zeros.
            sReturnString = sReturnString & "00000 "  'InvoiceName
            ' The amount arrives as a string from the caller and goes into a 13-character
            ' zero-padded field.
            sReturnString = sReturnString & PadLeft(sAmountToUse, 13, "0") & " "  'AmountValue
            ' For customer EVDAREL, the third semicolon-separated part of Extra1 becomes
            ' CUST_INV_REF, padded on the right with blanks. When that part is present, it alone
            ' is enough for the record to be written.
            If oInvoice.CustomerNo = "EVDAREL" Then
                If Not EmptyString(xDelim(oInvoice.Extra1, ";", 3, "", "", "")) Then  'CUST_INV_REF
                    sReturnString = sReturnString & PadRight(xDelim(oInvoice.Extra1, ";", 3, "", "", ""), 5, " ") & " "  'CUST_INV_REF
                    bInvoiceData = True
                Else
                    sReturnString = sReturnString & "00000 "  'CUST_INV_REF
                End If
            Else
                ' For other customers, CustomerNo fills the 5-character field with zero padding
                ' and does not affect bInvoiceData.
                sReturnString = sReturnString & PadLeft(oInvoice.CustomerNo, 5, "0") & " "  'CUST_INV_REF
            End If

            sReturnString = sReturnString & " "  'Blank


            If bInvoiceData Then
                WriteRalnoFenRecordtype2 = sReturnString
            Else
                'Do not write this record
                WriteRalnoFenRecordtype2 = ""
            End If

        End If

    End Function

    ''' <summary>
    ''' Builds a type 3 record: the common prefix tagged "3", followed by the free text padded on
    ''' the right with blanks to 350 characters.
    ''' </summary>
    Private Function WriteRalnoFenRecordtype3(ByRef oPayment As Payment, ByRef sDateTimeStamp As String, ByRef dInvoiceCounter As Double, ByRef sFreetext As String) As String
        'New function for 6.4.5
        Dim sReturnString As String
        Dim bOK As Boolean
        sReturnString = ""
        bOK = False

        sReturnString = WriteRalnoFenStartOfRecord(oPayment, sDateTimeStamp, dInvoiceCounter, "3")
        sReturnString = sReturnString & PadRight(sFreetext, 350, " ")
        bOK = True

        WriteRalnoFenRecordtype3 = sReturnString

    End Function
    ''' <summary>
    ''' Replaces five specific characters, given literally or by Chr code, with æ, Ø, ø, Å and å.
    ''' Because sString is ByRef, the caller's variable is changed as well as returned.
    ''' </summary>
    Private Function ChangeCharactersRalnoFen(ByRef sString As String) As String
        sString = Replace(sString, "‘", "æ")
        sString = Replace(sString, Chr(157), "Ø")
        sString = Replace(sString, "›", "ø")
        sString = Replace(sString, Chr(143), "Å")
        sString = Replace(sString, "†", "å")
        ChangeCharactersRalnoFen = sString
    End Function
    ''' <summary>
    ''' Appends export lines to sFilenameOut and returns True on success. Any failure is rethrown as
    ''' a PaymentException, so the function never returns False. Values of sSpecial other than the
    ''' two handled cases write nothing but still run the selection loops.
    ''' </summary>
    Public Function WriteStandardSeparated(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String, ByVal sSpecial As String) As Boolean
        Dim oFs As Scripting.FileSystemObject = New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment, oInvoice As Invoice
        Dim bExportoBatch As Boolean, bExportoPayment As Boolean
        Dim sDelemiter As String, sLine As String
        Dim sInvoiceNo As String

        Try

            ' The file is opened for appending and created if missing, in ASCII mode
            ' (TristateFalse). Repeated calls therefore add to the same file.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

            ' The header and the delimiter are set here only for GARVOMEX_KOMMUNE. Since the file
            ' is appended, each call adds another header line. ELVONIA sets its delimiter per
            ' payment instead.
            Select Case sSpecial
                Case "GARVOMEX_KOMMUNE"
                    sDelemiter = ";"
                    oFile.WriteLine("DATO;BELOP;KID")

            End Select

            ' First pass: check whether this BabelFile holds at least one matching payment,
            ' stopping at the first match so files without matches are skipped entirely.
            For Each oBabel In oBabelFiles
                bExportoBatch = False
                For Each oBatch In oBabel.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not bMultiFiles Then
                                bExportoBatch = True
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bExportoBatch = True
                                    End If
                                End If
                            End If
                        End If
                        If bExportoBatch Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportoBatch Then
                        Exit For
                    End If
                Next oBatch

                If bExportoBatch Then
                    ' Second pass repeats the same test for each batch, so only batches holding a
                    ' match are walked payment by payment.
                    For Each oBatch In oBabel.Batches
                        bExportoBatch = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bExportoBatch = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bExportoBatch = True
                                        End If
                                    End If
                                End If
                            End If
                            If bExportoBatch Then
                                Exit For
                            End If
                        Next oPayment

                        If bExportoBatch Then

                            For Each oPayment In oBatch.Payments
                                'Reset bExportoPayment
                                bExportoPayment = False
                                ' The same rule decides each payment. The flag is reset per
                                ' payment so an earlier match does not carry over.
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bExportoPayment = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bExportoPayment = True
                                            End If
                                        End If
                                    End If
                                End If

                                If bExportoPayment Then
                                    Select Case sSpecial
                                        Case "GARVOMEX_KOMMUNE"
                                            sLine = vbNullString
                                            ' Take only ONE invoice
                                            If oPayment.Invoices.Count > 0 Then
                                                oInvoice = oPayment.Invoices.Item(1)
                                                ' The payment date string is converted with
                                                ' StringToDate and written as dd.MM.yyyy.
                                                sLine = Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & sDelemiter
                                                ' The amount is stored in hundredths. Int truncates
                                                ' toward negative infinity, so 12345 gives 123 and
                                                ' -12345 gives -124. Trim$ removes the leading space
                                                ' that Str adds to non-negative numbers.
                                                sLine = sLine & Trim$(Str(Int(oInvoice.MON_InvoiceAmount / 100))) & sDelemiter
                                                sLine = sLine & Trim$(oInvoice.Unique_Id)
                                                oFile.WriteLine(sLine)
                                                oPayment.Exported = True
                                            End If

                                        Case "ELVONIA"
                                            sDelemiter = ";"
                                            ' One line for each invoice

                                            sLine = vbNullString
                                            ' ELVONIA writes one line per invoice. The first
                                            ' semicolon part of REF_Own opens the line and the
                                            ' second part closes it.
                                            For Each oInvoice In oPayment.Invoices
                                                If Not EmptyString(oInvoice.REF_Own) Then
                                                    sInvoiceNo = Trim(oInvoice.REF_Own)
                                                    sLine = xDelim(sInvoiceNo, ";", 1, "", "", "") & sDelemiter
                                                Else
                                                    sLine = sDelemiter
                                                End If
                                                sLine = sLine & oPayment.E_Name & sDelemiter
                                                sLine = sLine & oPayment.DATE_Payment & sDelemiter
                                                ' The transferred amount in hundredths is shown with
                                                ' two decimals, e.g. 12345 gives 123.45, using the
                                                ' current culture's decimal separator.
                                                sLine = sLine & Format(oInvoice.MON_TransferredAmount / 100, "##0.00") & sDelemiter
                                                sLine = sLine & oPayment.MON_TransferCurrency & sDelemiter
                                                ' tull for BETFOR00
                                                If oPayment.PayType = "I" Then
                                                    ' For PayType "I", the account amount is split in
                                                    ' proportion to this invoice's share of the
                                                    ' payment's invoice total. For example, an account
                                                    ' amount of 10000 with an invoice of 3000 out of
                                                    ' 12000 gives 10000 × 0.25 / 100 = 25.00.
                                                    sLine = sLine & Format(oPayment.MON_AccountAmount * (oInvoice.MON_InvoiceAmount / oPayment.MON_InvoiceAmount) / 100, "##0.00") & sDelemiter
                                                Else
                                                    sLine = sLine & Format(oInvoice.MON_InvoiceAmount / 100, "##0.00") & sDelemiter
                                                End If
                                                If Not EmptyString(oInvoice.REF_Own) Then
                                                    sInvoiceNo = Trim(oInvoice.REF_Own)
                                                    sLine = sLine & xDelim(sInvoiceNo, ";", 2, "", "", "")
                                                Else
                                                    sLine = sLine
                                                End If
                                                oFile.WriteLine(sLine)
                                            Next oInvoice
                                            ' The payment is marked exported even when it has no
                                            ' invoices and so produced no lines.
                                            oPayment.Exported = True

                                    End Select
                                Else
                                    ' Non-matching payments inside a selected batch are marked not
                                    ' exported. Payments in batches that were never selected keep
                                    ' their flag.
                                    oPayment.Exported = False
                                End If
                            Next oPayment
                        End If
                    Next oBatch

                End If
            Next oBabel

        Catch exCaught As System.Exception

            ' The exception carries whichever payment was being processed when it failed, which is
            ' Nothing if the failure came before the loops.
            Throw New valdeNia.Payment.PaymentException("Function: WriteStandardSeparated" & vbCrLf & exCaught.Message, exCaught, oPayment, "", sFilenameOut)

        Finally
            ' Runs on both success and failure, so the file is always closed before returning or
            ' rethrowing.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Reached only when no exception was thrown.
        WriteStandardSeparated = True

    End Function

End Module
