' Appends comma-separated payment lines to an output text file for the OCR payments in a set of
' BabelFiles that carry the given format ID, and marks each visited payment as exported or not.
' Three nested passes narrow the work: a per-file scan checks whether the file has any payment to
' write, a per-batch scan does the same for each batch, and only then are that batch's payments
' written. When bMultiFiles is True, a payment must also match the given own account and own
' reference. The line counter is shared by every file and batch in one call. Option Compare Text
' makes all the string equality tests here case-insensitive.
Option Compare Text

Imports Microsoft.VisualBasic.Compatibility

Module WriteDanskeBankTeleService

    ''' <summary>
    ''' Each written payment becomes one line that ends after field 8 or field 13 or later,
    ''' depending on its reference. Any failure is rethrown as a PaymentException, so the function
    ''' either returns True or throws.
    ''' </summary>
    Function WriteDanskeBankFI(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean

        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream

        Dim sLine As String
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim bExportoBabel As Boolean
        Dim bExportOnefile As Boolean
        Dim bPaymentExported As Boolean
        Dim iFreetextNo As Integer
        Dim iLineNumber As Integer

        Try

            ' Numbering restarts at zero on each call, even though lines are appended to whatever
            ' the file already holds.
            iLineNumber = 0
            oFs = New Scripting.FileSystemObject
            ' Mode 8 opens the file for appending, and True creates it if it does not exist.
            oFile = oFs.OpenTextFile(sFilenameOut, 8, True)

            'Find out if any payments to be exported in file
            For Each oBabelFile In oBabelFiles
                ' Reset for each BabelFile so that a match in an earlier file does not let a later
                ' file through.
                bExportOnefile = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If IsOCR(oPayment.PayCode) Then
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If bMultiFiles = False Then
                                    bExportOnefile = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bExportOnefile = True
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' In this first scan, every non-OCR payment that is visited gets its
                            ' Exported flag from the PayCode "180" rule, whatever its format ID.
                            If oPayment.PayCode = "180" Then
                                oPayment.Exported = True
                            Else
                                oPayment.Exported = False
                            End If
                        End If
                        ' The scan stops at the first match, so payments after it are only
                        ' classified in the later passes.
                        If bExportOnefile Then Exit For
                    Next
                    If bExportOnefile Then Exit For
                Next
                If bExportOnefile Then
                    For Each oBatch In oBabelFile.Batches
                        ' A batch is written only if it holds at least one payment that passes the
                        ' same tests as in the file scan.
                        bExportoBabel = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If IsOCR(oPayment.PayCode) Then
                                    If bMultiFiles = False Then
                                        bExportoBabel = True
                                    Else
                                        'OK
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bExportoBabel = True
                                            End If
                                        End If
                                    End If
                                Else
                                    ' Unlike the file scan, this pass reclassifies a non-OCR
                                    ' payment only when its format ID matches.
                                    If oPayment.PayCode = "180" Then
                                        oPayment.Exported = True
                                    Else
                                        oPayment.Exported = False
                                    End If
                                End If
                            End If
                            If bExportoBabel Then Exit For
                        Next

                        If bExportoBabel Then
                            For Each oPayment In oBatch.Payments
                                ' This third pass applies the tests once more, payment by payment,
                                ' to decide which lines to write.
                                bPaymentExported = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If IsOCR(oPayment.PayCode) Then
                                        If bMultiFiles = False Then
                                            bPaymentExported = True
                                        Else
                                            'OK
                                            If oPayment.I_Account = sI_Account Then
                                                If oPayment.REF_Own = sOwnRef Then
                                                    bPaymentExported = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                If bPaymentExported Then
                                    ' The counter is increased before the line is built, so the
                                    ' first line of a call is numbered 1.
                                    iLineNumber = iLineNumber + 1

                                    'Write payment line - different length depending on existence of invoice, or not.
                                    'NB! Two different kinds of invoice number: StructuredreferenceNO or Invoice.Unique_Id
                                    sLine = """CMM"","
                                    sLine = sLine & VB6.Format(Now, "YYMMDDhhmm") & ","
                                    ' This field is the current date followed by the counter,
                                    ' padded to four digits with "0"; for example, counter 7 gives
                                    ' "0007".
                                    sLine = sLine & VB6.Format(Now, "YYMMDD") & PadLeft(LTrim(Str(iLineNumber)), 4, "0") & ","  '2
                                    sLine = sLine & PadLeft(oPayment.I_Name, 8, "0") & "," '3, Will be supplemented by Name
                                    ' Only the last 10 characters of the own account are kept,
                                    ' which drops any leading text before the number.
                                    sLine = sLine & Right(oPayment.I_Account, 10) & "," '4
                                    'Get my own account, substring
                                    'can be longer than 10, as it can include name of account. We read only the nr.

                                    If oPayment.Invoices.Count > 0 Then
                                        'Same fixedRef on all Invoices, doesn't matter which one we choose
                                        sLine = sLine & PadLeft(Mid(oPayment.Invoices.Item(1).Unique_Id, 3), 19, "0") & "," '5
                                        ' The amount is divided by 100, and Replace turns a locale
                                        ' decimal comma into a dot; for example, 123456 becomes
                                        ' "1234.56".
                                        sLine = sLine & Replace(VB6.Format(oPayment.MON_InvoiceAmount / 100, "####0.00"), ",", ".") & "," '6
                                    Else
                                        ' ikke kredittnota
                                        sLine = sLine & PadLeft(Mid(oPayment.REF_Own, 3), 19, "0") & "," '5
                                        sLine = sLine & Replace(VB6.Format(oPayment.MON_InvoiceAmount / 100, "####0.00"), ",", ".") & "," '6
                                    End If

                                    ' The value date and the payment date are written exactly as
                                    ' they are stored, with no reformatting.
                                    sLine = sLine & oPayment.DATE_Value & "," '7
                                    sLine = sLine & oPayment.DATE_Payment '8
                                    'New 29.11.2007 - No Datamax
                                    If oPayment.Invoices.Count > 0 Then
                                        ' If the reference starts with "71", the line stops after
                                        ' field 8; otherwise the full reference, the receiver's
                                        ' name, three address lines and the freetexts are added.
                                        If Left(oPayment.Invoices.Item(1).Unique_Id, 2) <> "71" Then
                                            sLine = sLine & "," & oPayment.Invoices.Item(1).Unique_Id & "," '9
                                            sLine = sLine & oPayment.E_Name & "," ' 10
                                            sLine = sLine & oPayment.E_Adr1 & "," ' 11
                                            sLine = sLine & oPayment.E_Adr2 & "," ' 12
                                            sLine = sLine & oPayment.E_Adr3 '13
                                            ' The check comes after the append, so up to 57
                                            ' freetexts are written, each cut to 35 characters.
                                            For iFreetextNo = 1 To oPayment.Invoices.Item(1).Freetexts.Count
                                                sLine = sLine & "," & Left(oPayment.Invoices.Item(1).Freetexts.Item(iFreetextNo).Text, 35)
                                                If iFreetextNo > 56 Then
                                                    'Therory 56 freetext (rader 57 kolonner 1-35)
                                                    Exit For
                                                End If
                                            Next iFreetextNo
                                        End If
                                    Else
                                        If Left(oPayment.REF_Own, 2) <> "71" Then
                                            sLine = sLine & "," & oPayment.REF_Own & "," '9
                                            sLine = sLine & oPayment.E_Name & "," ' 10
                                            sLine = sLine & oPayment.E_Adr1 & "," ' 11
                                            sLine = sLine & oPayment.E_Adr2 & "," ' 12
                                            sLine = sLine & oPayment.E_Adr3 '13
                                        End If
                                    End If

                                    'Update the objects
                                    oFile.WriteLine(sLine)
                                    ' A payment is marked exported only after its line has been
                                    ' handed to WriteLine.
                                    oPayment.Exported = True
                                Else
                                    ' Payments that are not written, whether OCR or not, fall back
                                    ' to the PayCode "180" rule.
                                    If oPayment.PayCode = "180" Then
                                        oPayment.Exported = True
                                    Else
                                        oPayment.Exported = False
                                    End If
                                End If
                            Next oPayment
                        End If
                        'For Each oPayment
                    Next oBatch
                    'For Each oBatch
                End If
            Next oBabelFile
            'For Each oBabelfile

        Catch ex As System.Exception

            ' oPayment is the last payment visited, and it can be Nothing if the failure happens
            ' before any loop reaches a payment.
            Throw New Payment.PaymentException("Function: WriteDanskeBankFI" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' The file is closed whether or not an error occurred, so the lines already written
            ' are kept.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' This is the only normal exit, so callers cannot get False back.
        Return True

    End Function
End Module
