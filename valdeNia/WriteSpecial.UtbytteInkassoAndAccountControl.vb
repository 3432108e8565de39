' Exports payments from the loaded BabelFiles to text files opened for appending, in three
' layouts: a semicolon-separated return line with a U or F status flag, a fixed-width "RD"
' collection record for each qualifying invoice, and a fixed-width "P" account control record that
' carries collected free text. Each writer walks BabelFile, Batch and Payment in three passes. It
' first checks whether the BabelFile holds any payment for iFormat_ID (and, when bMultiFiles is
' set, for sI_Account and sOwnRef), then checks each Batch the same way, and only then writes the
' qualifying payments of that batch. Written payments are flagged Exported = True, and that flag
' is the state the payment objects carry out of these writers. Option Compare Text makes every
' string comparison here ignore case, including the account, reference and status code tests.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Module WriteSpecial
    ''' <summary>
    ''' Writes one semicolon-separated line for each qualifying payment not yet exported: three
    ''' reference parts, the amount, E_Account, a U or F flag, the status text and a date. It
    ''' returns True only when the Try block completes, because any error is rethrown as a
    ''' PaymentException rather than returned as False.
    ''' </summary>
    Public Function WriteValrobexUtbytteReturn(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String) As Boolean

        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String

        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oFreetext As Freetext
        Dim sTmp As String
        Dim sDate As String
        Dim sDate10 As String
        Dim oInvoice As Invoice
        Dim bExportoBabel As Boolean
        Dim bBatchOK As Boolean
        Dim bMatchedInvoice As Boolean

        Try

            'Den nye filen som skal produseres

            oFs = New Scripting.FileSystemObject
            ' Because the file is appended to, calls for different accounts or references with the
            ' same sFilenameOut add their lines to one file.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse) 'ForAppending, True because we will create it if it does not exist, ASCII)

            For Each oBabelFile In oBabelFiles

                ' bBatchOK is reset for each BabelFile. It becomes True at the first payment with
                ' this format ID that also matches I_Account and REF_Own in multi-file mode, and
                ' both loops stop at that point.
                bBatchOK = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If bMultiFiles Then
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bBatchOK = True
                                    End If
                                End If
                            Else
                                bBatchOK = True
                            End If
                        End If
                        If bBatchOK = True Then Exit For
                    Next oPayment
                    If bBatchOK = True Then
                        Exit For
                    End If
                Next oBatch
                ' A BabelFile with no such payment is skipped entirely, and none of its payments
                ' is touched.
                If bBatchOK = True Then

                    For Each oBatch In oBabelFile.Batches
                        ' The same test is repeated for each batch, so a batch with no qualifying
                        ' payment writes nothing even when another batch in the file does.
                        bExportoBabel = False

                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If bMultiFiles Then
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bExportoBabel = True
                                        End If
                                    End If
                                Else
                                    bExportoBabel = True
                                End If
                            End If
                            If bExportoBabel = True Then Exit For
                        Next oPayment
                        If bExportoBabel = True Then

                            For Each oPayment In oBatch.Payments

                                bMatchedInvoice = False
                                ' Unlike the two scans above, this test also requires Exported =
                                ' False, so a payment written by an earlier call is not written
                                ' again.
                                If oPayment.VB_FilenameOut_ID = iFormat_ID And oPayment.Exported = False Then
                                    If bMultiFiles Then
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bMatchedInvoice = True
                                            End If
                                        End If
                                    Else
                                        bMatchedInvoice = True
                                    End If
                                End If

                                If bMatchedInvoice = True Then

                                    sLine = vbNullString

                                    '--------------------------------starter linje 1
                                    If oPayment.ImportFormat = BabelFiles.FileType.Telepay2 Then

                                        ' For Telepay2 input the reference comes from the batch's
                                        ' REF_Own, not the payment's. xDelim is called on it with
                                        ' "-" and positions 1, 2 and 3. The first two results are
                                        ' padded to 10 with "0" and the third is padded to width 1
                                        ' with "1".
                                        sLine = sLine & PadLeft(xDelim(oBatch.REF_Own, "-", 1, "", "", ""), 10, "0") & ";"
                                        sLine = sLine & PadLeft(xDelim(oBatch.REF_Own, "-", 2, "", "", ""), 10, "0") & ";"
                                        sLine = sLine & PadLeft(xDelim(oBatch.REF_Own, "-", 3, "", "", ""), 1, "1") & ";"

                                    ElseIf oPayment.ImportFormat = BabelFiles.FileType.OCR_Telepay2 Or oPayment.ImportFormat = BabelFiles.FileType.OCR_Telepay Then

                                        ' OCR Telepay input uses the payment's own REF_Own. Its
                                        ' second position is read again further down as the date.
                                        sLine = sLine & PadLeft(xDelim(oPayment.REF_Own, "-", 1, "", "", ""), 10, "0") & ";"
                                        sLine = sLine & PadLeft(xDelim(oPayment.REF_Own, "-", 2, "", "", ""), 10, "0") & ";"
                                        sLine = sLine & PadLeft(xDelim(oPayment.REF_Own, "-", 3, "", "", ""), 1, "1") & ";"

                                    ElseIf oPayment.ImportFormat = BabelFiles.FileType.Pgs Then

                                        sLine = sLine & PadLeft(xDelim(oPayment.REF_Own, "-", 1, "", "", ""), 10, "0") & ";"
                                        sLine = sLine & PadLeft(xDelim(oPayment.REF_Own, "-", 2, "", "", ""), 10, "0") & ";"
                                        sLine = sLine & PadLeft(xDelim(oPayment.REF_Own, "-", 3, "", "", ""), 1, "1") & ";"
                                    Else
                                        ' Other formats take the reference from the first invoice,
                                        ' since Invoices is indexed from 1. They fall back to the
                                        ' payment's REF_Own when the payment has no invoices.
                                        If oPayment.Invoices.Count > 0 Then
                                            sLine = sLine & PadLeft(xDelim(oPayment.Invoices(1).REF_Own, "-", 1, "", "", ""), 10, "0") & ";"
                                            sLine = sLine & PadLeft(xDelim(oPayment.Invoices(1).REF_Own, "-", 2, "", "", ""), 10, "0") & ";"
                                            sLine = sLine & PadLeft(xDelim(oPayment.Invoices(1).REF_Own, "-", 3, "", "", ""), 1, "1") & ";"

                                        Else
                                            sLine = sLine & PadLeft(xDelim(oPayment.REF_Own, "-", 1, "", "", ""), 10, "0") & ";"
                                            sLine = sLine & PadLeft(xDelim(oPayment.REF_Own, "-", 2, "", "", ""), 10, "0") & ";"
                                            sLine = sLine & PadLeft(xDelim(oPayment.REF_Own, "-", 3, "", "", ""), 1, "1") & ";"

                                        End If
                                    End If

                                    ' The amount is stored in hundredths. For example, 12345 / 100
                                    ' gives 123.45, Str renders it with a period and a leading
                                    ' blank for a positive number, Trim removes the blank, and the
                                    ' result is padded to 9 with "0".
                                    sLine = sLine & PadLeft(Trim(Str(oPayment.MON_InvoiceAmount / 100)), 9, "0") & ";"

                                    sLine = sLine & oPayment.E_Account & ";"

                                    ' An empty status or the code "02" yields flag U with an empty
                                    ' status field. Any other code yields F followed by status
                                    ' text.
                                    If EmptyString(oPayment.StatusCode) Or oPayment.StatusCode = "02" Then
                                        sLine = sLine & "U;"
                                        sLine = sLine & ";"
                                    Else
                                        ' For OCR Telepay input the status text is built from
                                        ' every invoice's Freetexts instead of StatusCode. The
                                        ' pieces are joined untrimmed and with no separator.
                                        If oPayment.ImportFormat = BabelFiles.FileType.OCR_Telepay2 Or oPayment.ImportFormat = BabelFiles.FileType.OCR_Telepay Then
                                            sTmp = ""
                                            'Collect Statuscoded from ocr-lines
                                            For Each oInvoice In oPayment.Invoices
                                                For Each oFreetext In oInvoice.Freetexts
                                                    sTmp = sTmp & oFreetext.Text
                                                Next
                                            Next
                                            sLine = sLine & "F;"
                                            ' The status text collected from the OCR lines above
                                            ' is written for the whole payment.
                                            sLine = sLine & sTmp & ";"
                                        Else
                                            sLine = sLine & "F;"
                                            sLine = sLine & oPayment.StatusCode & ";"
                                        End If
                                    End If

                                    If oPayment.ImportFormat = BabelFiles.FileType.OCR_Telepay2 Or oPayment.ImportFormat = BabelFiles.FileType.OCR_Telepay Then
                                        ' The date is the last field and has no trailing ";". A
                                        ' 10-character second part is reordered from its first
                                        ' two, middle two and last four characters: "AB.CD.EFGH"
                                        ' becomes "EFGHCDAB". Any other length falls back to
                                        ' DATE_Payment.
                                        sDate10 = xDelim(oPayment.REF_Own, "-", 2, "", "", "")
                                        If Len(sDate10) = 10 Then
                                            sDate = Right(sDate10, 4)
                                            sDate = sDate & Mid(sDate10, 4, 2)
                                            sDate = sDate & Left(sDate10, 2)
                                            sLine = sLine & sDate
                                        Else
                                            sLine = sLine & oPayment.DATE_Payment
                                        End If
                                    Else
                                        sLine = sLine & oPayment.DATE_Payment
                                    End If

                                    If Len(sLine) > 0 Then oFile.WriteLine(sLine)  'Write line

                                    ' This is set after the line is written, so a repeat call with
                                    ' the same arguments skips the payment through the Exported
                                    ' test above.
                                    oPayment.Exported = True

                                End If   'If bMatchedInvoice Then

                            Next ' payment



                        End If '       If bExportoBabel = True Then
                    Next ' batch


                End If


            Next ' BabelFile

        Catch ex As Exception

            ' oPayment holds whichever payment the loops reached last, which may come from a scan
            ' pass rather than from the line being written.
            Throw New Payment.PaymentException("Function: WriteValrobexUtbytteReturn" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' The Finally block runs on both success and failure, so lines written before an error
            ' are closed into the file.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If

            'UPGRADE_NOTE: Object oFs may not be destroyed until it is garbage collected.
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try
        ' This line is reached only when the Try block completes, because the Catch always throws.
        WriteValrobexUtbytteReturn = True

    End Function
    ''' <summary>
    ''' Writes one fixed-width "RD" record per invoice for payments of this format whose PayCode is
    ''' OCR by IsOCR or that are MATCH_Matched. All parameters are ByRef, but none is assigned here.
    ''' MON_InvoiceCurrency may be filled in on the payment as a side effect.
    ''' </summary>
    Public Function WriteEvdarelInkasso_TNT(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean

        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String

        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim bExportoBabel As Boolean
        Dim bBatchOK As Boolean
        Dim bMatchedInvoice As Boolean

        Try

            'Den nye filen som skal produseres

            oFs = New Scripting.FileSystemObject
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse) 'ForAppending, True because we will create it if it does not exist, ASCII)

            For Each oBabelFile In oBabelFiles

                ' The same two-stage scan as in WriteValrobexUtbytteReturn decides which
                ' BabelFiles and batches are processed at all.
                bBatchOK = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If bMultiFiles Then
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bBatchOK = True
                                    End If
                                End If
                            Else
                                bBatchOK = True
                            End If
                        End If
                        If bBatchOK = True Then Exit For
                    Next oPayment
                    If bBatchOK = True Then
                        Exit For
                    End If
                Next oBatch
                If bBatchOK = True Then

                    For Each oBatch In oBabelFile.Batches
                        bExportoBabel = False

                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If bMultiFiles Then
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bExportoBabel = True
                                        End If
                                    End If
                                Else
                                    bExportoBabel = True
                                End If
                            End If
                            If bExportoBabel = True Then Exit For
                        Next oPayment
                        If bExportoBabel = True Then

                            For Each oPayment In oBatch.Payments

                                bMatchedInvoice = False
                                ' There is no Exported test here, so a second call with the same
                                ' arguments writes the same records again. A payment that is
                                ' neither OCR nor MATCH_Matched never qualifies.
                                If oPayment.VB_FilenameOut_ID = iFormat_ID And (IsOCR((oPayment.PayCode)) Or oPayment.MATCH_Matched) Then
                                    If bMultiFiles Then
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bMatchedInvoice = True
                                            End If
                                        End If
                                    Else
                                        bMatchedInvoice = True
                                    End If
                                End If

                                If bMatchedInvoice = True Then

                                    For Each oInvoice In oPayment.Invoices

                                        ' For an OCR payment every invoice is written. For any
                                        ' other payment only invoices with MATCH_Matched are
                                        ' written.
                                        If oInvoice.MATCH_Matched Or IsOCR((oPayment.PayCode)) Then
                                            sLine = ""
                                            ' Record layout: "RD", Unique_Id in 25 columns or
                                            ' blanks, "TNT" plus 9 blanks, DATE_Payment, the
                                            ' amount right-aligned in 10 as CStr renders it, two
                                            ' 10-column reference fields, the currency code, and
                                            ' E_Account in 11.
                                            sLine = sLine & "RD"
                                            If Not EmptyString((oInvoice.Unique_Id)) Then
                                                sLine = sLine & PadRight(oInvoice.Unique_Id, 25, " ")
                                            Else
                                                sLine = sLine & Space(25)
                                            End If
                                            sLine = sLine & "TNT" & Space(9)
                                            sLine = sLine & oPayment.DATE_Payment
                                            ' The stored amount is written as is, not divided by
                                            ' 100 as in WriteValrobexUtbytteReturn.
                                            sLine = sLine & PadLeft(CStr(oInvoice.MON_InvoiceAmount), 10, " ") 'Totalbeløp
                                            If Not EmptyString((oInvoice.Unique_Id)) Then 'FakturaNr / KID
                                                ' With a Unique_Id the two reference fields hold
                                                ' characters 8 to 14 and then 1 to 7:
                                                ' "ABCDEFGHIJKLMN" gives "HIJKLMN" and then
                                                ' "ABCDEFG", each padded to 10. Without a Unique_Id
                                                ' the first field is blank and the second holds the
                                                ' first 7 characters of InvoiceNo.
                                                sLine = sLine & PadRight(Mid(oInvoice.Unique_Id, 8, 7), 10, " ")
                                                sLine = sLine & PadRight(Mid(oInvoice.Unique_Id, 1, 7), 10, " ")
                                            Else
                                                sLine = sLine & Space(10)
                                                sLine = sLine & PadRight(Mid(oInvoice.InvoiceNo, 1, 7), 10, " ")
                                            End If
                                            If EmptyString((oPayment.MON_InvoiceCurrency)) Then
                                                ' The default is written back into the payment, so
                                                ' any later code reading this payment also sees
                                                ' "NOK".
                                                oPayment.MON_InvoiceCurrency = "NOK"
                                            End If
                                            sLine = sLine & oPayment.MON_InvoiceCurrency 'ValutaKode
                                            sLine = sLine & PadRight(oPayment.E_Account, 11, " ")

                                            If Len(sLine) > 0 Then oFile.WriteLine(sLine)  'Write line
                                        End If

                                    Next

                                    ' The payment is marked only after all its invoices are
                                    ' handled, even when none of them produced a line.
                                    oPayment.Exported = True
                                Else
                                    ' A payment of this format that did not qualify and is not OCR
                                    ' is also marked Exported, with no line written. This test
                                    ' ignores I_Account and REF_Own.
                                    If oPayment.VB_FilenameOut_ID = iFormat_ID And (Not IsOCR((oPayment.PayCode))) Then
                                        oPayment.Exported = True
                                    End If

                                End If   'If bMatchedInvoice Then

                            Next ' payment

                        End If '       If bExportoBabel = True Then
                    Next ' batch


                End If


            Next ' BabelFile

        Catch ex As Exception

            ' As in the other writers, oPayment names whichever payment the loops last reached.
            Throw New Payment.PaymentException("Function: WriteEvdarelInkasso_TNT" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If

            'UPGRADE_NOTE: Object oFs may not be destroyed until it is garbage collected.
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try
        ' Reached only when the Try block completes, because the Catch always rethrows.
        WriteEvdarelInkasso_TNT = True

    End Function 'WriteEvdarelInkasso_TNT'
    ''' <summary>
    ''' Writes one fixed-width "P" record for each payment of this format, also matching account and
    ''' reference in multi-file mode. Matching state and Exported are not checked.
    ''' </summary>
    Public Function WriteAccountControl(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String) As Boolean

        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String

        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bExportoBabel As Boolean
        Dim bBatchOK As Boolean
        Dim bMatchedInvoice As Boolean
        Dim sMemo As String

        Try

            'Den nye filen som skal produseres

            oFs = New Scripting.FileSystemObject
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse) 'ForAppending, True because we will create it if it does not exist, ASCII)

            For Each oBabelFile In oBabelFiles

                ' The same two-stage scan selects the BabelFiles and batches to process.
                bBatchOK = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If bMultiFiles Then
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bBatchOK = True
                                    End If
                                End If
                            Else
                                bBatchOK = True
                            End If
                        End If
                        If bBatchOK = True Then Exit For
                    Next oPayment
                    If bBatchOK = True Then
                        Exit For
                    End If
                Next oBatch
                If bBatchOK = True Then

                    For Each oBatch In oBabelFile.Batches
                        bExportoBabel = False

                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If bMultiFiles Then
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bExportoBabel = True
                                        End If
                                    End If
                                Else
                                    bExportoBabel = True
                                End If
                            End If
                            If bExportoBabel = True Then Exit For
                        Next oPayment
                        If bExportoBabel = True Then

                            For Each oPayment In oBatch.Payments

                                bMatchedInvoice = False
                                ' Only the format and multi-file filters apply here, so repeat
                                ' calls write the same payments again.
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If bMultiFiles Then
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bMatchedInvoice = True
                                            End If
                                        End If
                                    Else
                                        bMatchedInvoice = True
                                    End If
                                End If

                                If bMatchedInvoice = True Then

                                    'Collect memo from invoices
                                    sMemo = ""
                                    ' Free text from all invoices is trimmed piece by piece and
                                    ' joined with no separator, so words split across freetext
                                    ' lines run together.
                                    For Each oInvoice In oPayment.Invoices
                                        For Each oFreetext In oInvoice.Freetexts
                                            sMemo = sMemo & Trim(oFreetext.Text)
                                        Next oFreetext
                                    Next oInvoice

                                    'Build line
                                    sLine = ""
                                    ' Record layout: "P", I_Account in 20, DATE_Payment, the
                                    ' amount right-aligned in 12 as CStr gives it with no division
                                    ' by 100, MATCH_InvoiceNumber and MATCH_MyField cut by Mid to
                                    ' 10 each, E_Name cut to 30, and the memo padded to 100.
                                    sLine = sLine & "P"
                                    sLine = sLine & PadRight(oPayment.I_Account, 20, " ")
                                    sLine = sLine & oPayment.DATE_Payment
                                    sLine = sLine & PadLeft(CStr(oPayment.MON_InvoiceAmount), 12, " ") 'Totalbeløp
                                    sLine = sLine & PadRight(Mid(oPayment.MATCH_InvoiceNumber, 1, 10), 10, " ") 'FakturaNr / KID
                                    sLine = sLine & PadRight(Mid(oPayment.MATCH_MyField, 1, 10), 10, " ") 'My_Field
                                    sLine = sLine & PadRight(Mid(oPayment.E_Name, 1, 30), 30, " ")
                                    ' The memo goes to PadRight uncut, unlike the Mid-limited
                                    ' fields before it.
                                    sLine = sLine & PadRight(sMemo, 100, " ")

                                    If Len(sLine) > 0 Then oFile.WriteLine(sLine)  'Write line

                                    ' Exported is set for every written payment, but this writer
                                    ' never reads the flag itself.
                                    oPayment.Exported = True

                                End If   'If bMatchedInvoice Then

                            Next ' payment

                        End If '       If bExportoBabel = True Then
                    Next ' batch


                End If


            Next ' BabelFile

        Catch ex As Exception

            ' The exception carries the function name, the message of the caught error and the
            ' output file name.
            Throw New Payment.PaymentException("Function: WriteAccountControl" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' The stream is closed whether the loops finish or throw.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If

            'UPGRADE_NOTE: Object oFs may not be destroyed until it is garbage collected.
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try
        ' The function returns True only after a complete run, because failures arrive as
        ' exceptions.
        WriteAccountControl = True

    End Function
End Module
