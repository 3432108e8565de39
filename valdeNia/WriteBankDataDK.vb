' Writes selected payments to a quoted, comma-separated bank file. The output is one header
' record, then one or more records per exported payment, then a trailer record. WriteBankdata_DK
' walks every BabelFile, Batch and Payment to choose what to export, and passes each chosen
' payment to a writer picked by its type. Each record writer adds to two module-level totals that
' WriteBankdata_Start resets and WriteBankdata_Slut prints. The header must therefore be built
' before any payment record, and the trailer after the last one.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Module WriteBankDataDK

    ''' <summary>
    ''' Running sum of the amounts written since the last header. It is reset by WriteBankdata_Start
    ''' and printed in the trailer by WriteBankdata_Slut.
    ''' </summary>
    Private nFileSumAmount As Double
    ''' <summary>
    ''' Count of counted records since the last header. As a Short it overflows, and raises an
    ''' error, past 32767 records.
    ''' </summary>
    Private nFileNoRecords As Short

    ''' <summary>
    ''' Returns True only when no exception occurred, because any failure is rethrown from the Catch
    ''' block. A payment qualifies when VB_FilenameOut_ID equals iFormat_ID. When bMultiFiles is
    ''' set, its I_Account and REF_Own must also match sI_Account and sOwnRef.
    ''' </summary>
    Public Function WriteBankdata_DK(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean

        Dim oFs As Scripting.FileSystemObject = Nothing
        Dim oFile As Scripting.TextStream = Nothing
        Dim sLine As String
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment = Nothing
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bExportoBabel As Boolean, bExportBatch As Boolean, bExportPayment As Boolean
        Dim bFileStartWritten As Boolean
        Dim sTmp As String
        Dim iPos As Short
        Dim sFreetext As String

        Try

            bExportPayment = False

            oFs = New Scripting.FileSystemObject
            ' Opens the file for appending and creates it if it is absent, so records are added
            ' after any existing content. If no payment qualifies, nothing is written at all.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            bFileStartWritten = False
            For Each oBabelFile In oBabelFiles
                bExportoBabel = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments

                        ' Under Option Compare Text these string comparisons ignore case. The
                        ' first scan only decides whether this BabelFile holds any qualifying
                        ' payment.
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not bMultiFiles Then
                                bExportoBabel = True
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bExportoBabel = True
                                    End If
                                End If
                            End If
                        End If

                        If bExportoBabel = True Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportoBabel Then
                        Exit For
                    End If
                Next oBatch
                If bExportoBabel = True Then
                    ' The header is written once for the whole output, before the first BabelFile
                    ' that has a qualifying payment.
                    If bFileStartWritten = False Then
                        sLine = WriteBankdata_Start()
                        oFile.WriteLine(sLine)
                        bFileStartWritten = True
                    End If

                    For Each oBatch In oBabelFile.Batches
                        bExportBatch = False
                        ' A second scan, this time per batch, skips batches with no qualifying
                        ' payment before the third, per-payment pass.
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bExportBatch = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bExportBatch = True
                                        End If
                                    End If
                                End If
                            End If

                            If bExportBatch Then
                                Exit For
                            End If
                        Next oPayment
                        If bExportBatch = False Then
                            bExportBatch = False
                        Else
                            For Each oPayment In oBatch.Payments
                                bExportPayment = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bExportPayment = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bExportPayment = True
                                            End If
                                        End If
                                    End If
                                End If
                                If bExportPayment = True Then
                                    ' Joins the freetext of all invoices with single spaces; Trim
                                    ' removes the leading space that the first join adds.
                                    sFreetext = ""
                                    For Each oInvoice In oPayment.Invoices
                                        For Each oFreetext In oInvoice.Freetexts
                                            sFreetext = sFreetext & " " & oFreetext.Text
                                        Next oFreetext
                                    Next oInvoice
                                    sFreetext = Trim(sFreetext)

                                    ' The branch order matters. ToOwnAccount is tested first, then
                                    ' PayCode "301", then any PayType other than "I". A payment
                                    ' matching none of these is written nowhere and is not marked
                                    ' Exported.
                                    If oPayment.ToOwnAccount Then
                                        sLine = WriteBankdata_OwnAccount(oPayment)
                                        oFile.WriteLine(sLine)
                                        oPayment.Exported = True
                                    ElseIf oPayment.PayCode = "301" Then
                                        ' One record is written per invoice. sFreetext is passed
                                        ' ByRef, so the padding applied inside
                                        ' WriteBankdata_Indbetalingskort is kept in this variable
                                        ' for the next invoice.
                                        For Each oInvoice In oPayment.Invoices
                                            sLine = WriteBankdata_Indbetalingskort(oPayment, oInvoice, sFreetext)
                                            oFile.WriteLine(sLine)
                                        Next oInvoice
                                        oPayment.Exported = True
                                    ElseIf oPayment.PayType <> "I" Then
                                        sLine = WriteBankdata_Indland(oPayment, sFreetext)

                                        oFile.WriteLine(sLine)
                                        oPayment.Exported = True


                                        ' WriteBankdata_Indland holds only the first 350
                                        ' characters. The next 770 go to an "0003" line and the
                                        ' 770 after that to an "0004" line, so text beyond
                                        ' character 1890 is not written. For example, 1000
                                        ' characters give the main record plus an "0003" line
                                        ' holding characters 351 to 1000, and no "0004" line.
                                        If Len(Trim(sFreetext)) > 350 Then
                                            sLine = WriteBankdata_Adviseringslinier(Mid(sFreetext, 351, 770), "0003")
                                            oFile.WriteLine(sLine)
                                            If Len(sFreetext) > 350 + 770 Then
                                                sLine = WriteBankdata_Adviseringslinier(Mid(sFreetext, 351 + 770, 770), "0004")
                                                oFile.WriteLine(sLine)
                                            End If
                                        End If

                                    Else
                                    End If

                                End If
                            Next oPayment
                        End If
                    Next oBatch

                End If
            Next oBabelFile
            ' The trailer is written only when a header was, so the file always has both or
            ' neither from this call.
            If bFileStartWritten Then
                sLine = WriteBankdata_Slut()
                oFile.WriteLine(sLine)
            End If

        Catch ex As Exception

            ' Wraps the error together with the payment being processed at the time, which may be
            ' Nothing if the failure came before the loops.
            Throw New Payment.PaymentException("Function: WriteBankdata_DK" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' Runs on success and on failure alike, so the text stream is closed even when the
            ' exception is rethrown.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        WriteBankdata_DK = True

    End Function

    ''' <summary>
    ''' Resets both totals, so a new header starts a fresh count and sum for the trailer. The date
    ''' field is today's date, not a payment date.
    ''' </summary>
    Private Function WriteBankdata_Start() As String
        Dim sLine As String

        nFileSumAmount = 0
        nFileNoRecords = 0

        sLine = """IB000000000000"","
        sLine = sLine & """" & VB6.Format(Date.Today, "YYYYMMDD") & ""","
        sLine = sLine & """" & Space(90) & ""","
        sLine = sLine & """" & Space(255) & ""","
        sLine = sLine & """" & Space(255) & ""","
        sLine = sLine & """" & Space(255) & """"
        WriteBankdata_Start = sLine

    End Function
    ''' <summary>
    ''' Adds the payment amount and one record to the file totals. E_Account is split into its first
    ''' 4 characters and characters 5 to 14.
    ''' </summary>
    Private Function WriteBankdata_OwnAccount(ByRef oPayment As Payment) As String

        Dim sLine As String

        nFileSumAmount = nFileSumAmount + oPayment.MON_InvoiceAmount
        nFileNoRecords = nFileNoRecords + 1

        sLine = """IB030201000001"","
        sLine = sLine & """" & "0001" & ""","  'Sekvensnummer

        sLine = sLine & """" & oPayment.DATE_Payment & ""","

        ' Str gives a leading space for non-negative numbers, and that space is part of the text
        ' padded to 13 characters before the "+" sign.
        sLine = sLine & """" & PadLeft(Str(oPayment.MON_InvoiceAmount), 13, "0") & "+"","
        ' An empty currency is set to "DKK" on the payment object itself, not only in the output
        ' line.
        If Len(oPayment.MON_InvoiceCurrency) = 0 Then oPayment.MON_InvoiceCurrency = "DKK"
        sLine = sLine & """" & PadLeft(oPayment.MON_InvoiceCurrency, 3, " ") & ""","

        sLine = sLine & """" & "2" & ""","
        ' The own account takes 15 characters: a "0" followed by I_Account padded to 14.
        sLine = sLine & """" & "0" & PadRight(oPayment.I_Account, 14, " ") & ""","
        sLine = sLine & """" & Left(oPayment.E_Account, 4) & ""","
        sLine = sLine & """" & Mid(oPayment.E_Account, 5, 10) & ""","
        sLine = sLine & """" & Space(215) & ""","
        sLine = sLine & """" & Space(58) & ""","
        sLine = sLine & """" & Space(255) & ""","
        sLine = sLine & """" & Space(255) & """"

        WriteBankdata_OwnAccount = sLine

    End Function
    ''' <summary>
    ''' sFreetext is ByVal, so padding it here does not change the caller's copy used for the advice
    ''' lines.
    ''' </summary>
    Private Function WriteBankdata_Indland(ByRef oPayment As Payment, ByVal sFreetext As String) As String

        Dim sLine As String
        Dim i As Short

        nFileSumAmount = nFileSumAmount + oPayment.MON_InvoiceAmount
        nFileNoRecords = nFileNoRecords + 1

        sLine = """IB030202000004"","
        sLine = sLine & """" & "0001" & ""","  'Sekvensnummer

        sLine = sLine & """" & oPayment.DATE_Payment & ""","

        sLine = sLine & """" & PadLeft(Str(oPayment.MON_InvoiceAmount), 13, "0") & "+"","
        If Len(oPayment.MON_InvoiceCurrency) = 0 Then oPayment.MON_InvoiceCurrency = "DKK"
        sLine = sLine & """" & PadLeft(oPayment.MON_InvoiceCurrency, 3, " ") & ""","

        sLine = sLine & """" & "2" & ""","
        sLine = sLine & """" & "0" & PadRight(oPayment.I_Account, 14, " ") & ""","
        If Len(Trim(oPayment.E_Account)) = 0 Then
            sLine = sLine & """" & "1" & ""","   'Til kreditors filialbank
        Else
            sLine = sLine & """" & "2" & ""","   'Til kreditors egen konto
        End If
        sLine = sLine & """" & PadRight(Left(oPayment.E_Account, 4), 4, " ") & ""","
        sLine = sLine & """" & PadRight(Mid(oPayment.E_Account, 5, 10), 10, " ") & ""","

        ' Cheque is tested before PayCode, so a payment with Cheque above 2 gets "2" even when
        ' PayCode is "404".
        If oPayment.Cheque > 2 Then
            sLine = sLine & """" & "2" & ""","
        ElseIf oPayment.PayCode = "404" Then
            sLine = sLine & """" & "1" & ""","
        Else
            sLine = sLine & """" & "0" & ""","
        End If

        sLine = sLine & """" & PadRight(oPayment.Text_E_Statement, 35, " ") & ""","

        sLine = sLine & """" & PadRight(oPayment.E_Name, 32, " ") & ""","
        sLine = sLine & """" & PadRight(oPayment.E_Adr1, 32, " ") & ""","
        sLine = sLine & """" & PadRight(oPayment.E_Adr2, 32, " ") & ""","
        sLine = sLine & """" & PadRight(oPayment.E_Zip, 4, " ") & ""","
        sLine = sLine & """" & PadRight(oPayment.E_City, 32, " ") & ""","

        ' After padding to 350 characters, the text is cut into ten 35-character fields.
        ' Characters 1 to 35 go to the first field, 36 to 70 to the second, and so on.
        sFreetext = PadRight(sFreetext, 350, " ")
        For i = 1 To 10
            sLine = sLine & """" & Mid(sFreetext, (i - 1) * 35 + 1, 35) & ""","
        Next i

        sLine = sLine & """" & Space(1) & ""","
        sLine = sLine & """" & Space(215) & """"


        ' The "0002" record is added only when a bank reference or the own statement text is
        ' non-blank. It is joined with vbCrLf into the same returned string, so one WriteLine
        ' writes both lines, yet only one record is counted.
        If Len(Trim(oPayment.REF_Bank1)) > 0 Or Len(Trim(oPayment.REF_Bank2)) > 0 Or Len(Trim(oPayment.Text_I_Statement)) > 0 Then
            sLine = sLine & vbCrLf

            sLine = sLine & """" & "IB030202000004" & ""","
            sLine = sLine & """" & "0002" & ""","
            sLine = sLine & """" & PadRight(oPayment.I_Name, 35, " ") & ""","
            sLine = sLine & """" & PadRight(oPayment.I_Adr1, 35, " ") & ""","
            sLine = sLine & """" & PadRight(oPayment.I_Adr2, 35, " ") & ""","
            sLine = sLine & """" & PadRight(oPayment.I_Adr3, 35, " ") & ""","
            sLine = sLine & """" & Space(35) & ""","
            sLine = sLine & """" & PadRight(oPayment.REF_Bank1, 35, " ") & ""","
            sLine = sLine & """" & PadRight(oPayment.REF_Bank2, 35, " ") & ""","
            sLine = sLine & """" & PadRight(oPayment.Text_I_Statement, 35, " ") & ""","

            sLine = sLine & """" & Space(48) & ""","
            sLine = sLine & """" & Space(255) & ""","
            sLine = sLine & """" & Space(255) & """"

        End If
        WriteBankdata_Indland = sLine

    End Function

    ''' <summary>
    ''' Counts and sums the invoice amount rather than the payment amount, because the caller writes
    ''' one of these records per invoice.
    ''' </summary>
    Private Function WriteBankdata_Indbetalingskort(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef sFreetext As String) As String

        ' Åpner for multiinvoices pr payment

        Dim sLine As String
        Dim i As Short

        nFileSumAmount = nFileSumAmount + oInvoice.MON_InvoiceAmount
        nFileNoRecords = nFileNoRecords + 1

        sLine = """IB030207000001"","
        sLine = sLine & """" & "0001" & ""","  'Sekvensnummer

        sLine = sLine & """" & oPayment.DATE_Payment & ""","

        sLine = sLine & """" & PadLeft(Str(oInvoice.MON_InvoiceAmount), 13, "0") & "+"","
        If Len(oPayment.MON_InvoiceCurrency) = 0 Then oPayment.MON_InvoiceCurrency = "DKK"
        sLine = sLine & """" & PadLeft(oPayment.MON_InvoiceCurrency, 3, " ") & ""","

        sLine = sLine & """" & "2" & ""","
        sLine = sLine & """" & "0" & PadRight(oPayment.I_Account, 14, " ") & ""","
        ' Unique_Id is split into its first 2 characters and the remainder, which is padded to 19.
        sLine = sLine & """" & Left(oInvoice.Unique_Id, 2) & ""","
        sLine = sLine & """" & PadRight(Mid(oInvoice.Unique_Id, 3), 19, " ") & ""","
        sLine = sLine & """" & Space(4) & ""","
        sLine = sLine & """" & Space(10) & ""","

        ' E_Account is left-padded with zeros to 8 characters.
        sLine = sLine & """" & PadLeft(oPayment.E_Account, 8, "0") & ""","
        sLine = sLine & """" & PadRight(oPayment.E_Name, 32, " ") & ""","
        sLine = sLine & """" & Space(32) & ""","
        sLine = sLine & """" & Space(35) & ""","
        sLine = sLine & """" & Space(35) & ""","
        sLine = sLine & """" & Space(35) & ""","
        sLine = sLine & """" & Space(35) & ""","
        sLine = sLine & """" & Space(35) & ""","
        ' 350 - 105 = 245 characters, which is exactly seven 35-character fields.
        sFreetext = PadRight(sFreetext, 350 - 105, " ")
        For i = 1 To 7
            sLine = sLine & """" & Mid(sFreetext, (i - 1) * 35 + 1, 35) & ""","
        Next i

        sLine = sLine & """" & Space(10) & ""","
        sLine = sLine & """" & Space(215) & """"

        WriteBankdata_Indbetalingskort = sLine

    End Function
    ''' <summary>
    ''' Advice lines carry the index given by the caller ("0003" or "0004"). They do not change
    ''' nFileNoRecords or nFileSumAmount, so they are not reflected in the trailer.
    ''' </summary>
    Private Function WriteBankdata_Adviseringslinier(ByVal sFreetext As String, ByRef sIndex As String) As String

        Dim sLine As String
        Dim i As Short

        ' Padding to 770 characters fills exactly 22 fields of 35 characters.
        sFreetext = PadRight(sFreetext, 770, " ")

        ' Line for advising
        sLine = """IB030202000004" & ""","
        sLine = sLine & """" & sIndex & ""","
        For i = 1 To 22
            sLine = sLine & """" & Mid(sFreetext, (i - 1) * 35 + 1, 35) & ""","
        Next i
        sLine = sLine & """" & Space(32) & """"
        WriteBankdata_Adviseringslinier = sLine

    End Function
    ''' <summary>
    ''' Reports the totals collected since the last WriteBankdata_Start, so it must be called after
    ''' every record writer has run.
    ''' </summary>
    Private Function WriteBankdata_Slut() As String
        Dim sLine As String

        sLine = """IB999999999999" & ""","
        sLine = sLine & """" & VB6.Format(Date.Today, "YYYYMMDD") & ""","
        ' The record count and the amount sum both keep the leading space that Str produces for
        ' non-negative values inside the padded field.
        sLine = sLine & """" & PadLeft(Str(nFileNoRecords), 6, "0") & ""","
        sLine = sLine & """" & PadLeft(Str(nFileSumAmount), 13, "0") & "+"","
        sLine = sLine & """" & Space(64) & ""","
        sLine = sLine & """" & Space(255) & ""","
        sLine = sLine & """" & Space(255) & ""","
        sLine = sLine & """" & Space(255) & """"

        WriteBankdata_Slut = sLine

    End Function
End Module
