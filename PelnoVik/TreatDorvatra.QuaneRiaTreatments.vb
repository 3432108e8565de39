' Holds three treatments that rework a BabelFiles collection in place, walking files, batches,
' payments and invoices with loop variables that are not declared in the functions, so they are
' shared by this module. Treat_QuaneRiaAggregateCamt053 collapses each file of the Camt053 import
' format to one batch, one payment and one invoice that carry the file totals. Along the way it
' checks that the batch sums, the payment sums and the file totals agree. TreatQuaneRiaTemp writes
' a text listing of payments whose PayType is "I". Treat_QuaneRiaPrepareKID reshapes the Unique_Id
' of invoices on OCR payments by prefix and length rules, appends a check digit and appends each
' change to a log file.
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles
Imports System.Xml.Serialization
Imports System.IO
Imports Scripting
Imports valdeNia


Partial Module TreatDorvatra

#Region "Declaring special - objects"


#End Region


    ''' <summary>
    ''' Returns True only when every file is processed. Any failure, including a failed sum check,
    ''' is rethrown as a PaymentException instead of returning False.
    ''' </summary>
    Public Function Treat_QuaneRiaAggregateCamt053(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        'This function will treat Sg Finans Camt053 files into one batch, and one payment.
        'Keep only the first batch and the first payment, and add up the amounts of the removed ones.
        'Must adjust the amount on batch/file/payment and need to correct date and name
        Dim lBatchCounter As Integer
        Dim lPaymentCounter As Integer
        Dim lInvoiceCounter As Integer
        Dim iImportFormat As Integer
        ' These four totals are reset for each matching file. The batch totals add batch-level
        ' amounts, and the payment totals add payment amounts across all batches, so the two
        ' levels can be compared afterwards.
        Dim dInvoiceAmountOnBatch As Double
        Dim dInvoiceAmountOnPayment As Double
        Dim dTransferredAmountOnBatch As Double
        Dim dTransferredAmountOnPayment As Double

        Try

            For Each oBabelFile In oBabelFiles
                If oBabelFile.ImportFormat = BabelFiles.FileType.SG_Finans_Camt053 Then
                    'Lets start with last batch, and do not treat if only one batch
                    'Remove all batches except first
                    dInvoiceAmountOnBatch = 0
                    dInvoiceAmountOnPayment = 0
                    dTransferredAmountOnBatch = 0
                    dTransferredAmountOnPayment = 0
                    ' Removal runs from the last index down to 2 so that Remove never shifts a
                    ' batch that is still to be visited. With one or zero batches the body never
                    ' runs. A removed batch's amounts, and those of its payments, are added before
                    ' it goes, so the totals still cover the whole file.
                    For lBatchCounter = oBabelFile.Batches.Count To 2 Step -1
                        oBatch = oBabelFile.Batches.Item(lBatchCounter)
                        dInvoiceAmountOnBatch = dInvoiceAmountOnBatch + oBatch.MON_InvoiceAmount
                        dTransferredAmountOnBatch = dTransferredAmountOnBatch + oBatch.MON_TransferredAmount
                        For Each oPayment In oBatch.Payments
                            dInvoiceAmountOnPayment = dInvoiceAmountOnPayment + oPayment.MON_InvoiceAmount
                            dTransferredAmountOnPayment = dTransferredAmountOnPayment + oPayment.MON_TransferredAmount
                        Next
                        oBabelFile.Batches.Remove(lBatchCounter)
                    Next lBatchCounter
                    'Removing all batches, except the first
                    If oBabelFile.Batches.Count = 1 Then
                        ' Only the kept first batch reaches this loop, and its own amounts join
                        ' the totals gathered from the removed batches.
                        For Each oBatch In oBabelFile.Batches
                            dInvoiceAmountOnBatch = dInvoiceAmountOnBatch + oBatch.MON_InvoiceAmount
                            dTransferredAmountOnBatch = dTransferredAmountOnBatch + oBatch.MON_TransferredAmount
                            'First remove all but the first payment

                            ' XNET 01.10.2010
                            For lPaymentCounter = oBatch.Payments.Count To 2 Step -1
                                oPayment = oBatch.Payments.Item(lPaymentCounter)
                                ' add up amounts
                                dInvoiceAmountOnPayment = dInvoiceAmountOnPayment + oPayment.MON_InvoiceAmount
                                dTransferredAmountOnPayment = dTransferredAmountOnPayment + oPayment.MON_TransferredAmount
                                ' remove payment
                                oBatch.Payments.Remove(lPaymentCounter)
                            Next lPaymentCounter
                            ' A batch that started with no payments still has a count of 0 here
                            ' and throws. Otherwise the single kept payment adds its amounts.
                            If oBatch.Payments.Count = 1 Then
                                For Each oPayment In oBatch.Payments
                                    dInvoiceAmountOnPayment = dInvoiceAmountOnPayment + oPayment.MON_InvoiceAmount
                                    dTransferredAmountOnPayment = dTransferredAmountOnPayment + oPayment.MON_TransferredAmount
                                Next
                            Else
                                Throw New System.Exception("PelnoVik was not able to remove all payments from the Camt.053-file." & vbCrLf & "Filename: " & oBabelFile.FilenameIn)
                            End If
                        Next
                    ElseIf oBabelFile.Batches.Count = 0 Then
                        ' All okay, pass on
                        ' no further treatment
                    Else
                        ' Must raise an error
                        Throw New System.Exception("PelnoVik was not able to remove all batches from the Camt.053-file." & vbCrLf & "Filename: " & oBabelFile.FilenameIn)
                    End If

                    'Check sums;
                    If Not IsEqualAmount(dInvoiceAmountOnBatch, dInvoiceAmountOnPayment) Then
                        ' Example: batches with invoice amounts 100, 50 and 30 give
                        ' dInvoiceAmountOnBatch 180 (30 and 50 while removing, then 100 from the
                        ' kept batch). All their payments must also add to 180, and the file's
                        ' MON_InvoiceAmount must be 180 as well, or a check below throws.
                        Throw New System.Exception("The invoiceamount on batch is not equal to the total amount of the payments." & vbCrLf & "Amount on batch: " & ConvertFromAmountToString(dInvoiceAmountOnBatch, " ", ",") & vbCrLf & "Amount on payment: " & ConvertFromAmountToString(dInvoiceAmountOnPayment, " ", ","))
                    End If
                    ' The transferred amounts are checked the same way as the invoice amounts,
                    ' with the comparison left to IsEqualAmount.
                    If Not IsEqualAmount(dTransferredAmountOnBatch, dTransferredAmountOnPayment) Then
                        Throw New System.Exception("The transferamount on batch is not equal to the total amount of the payments." & vbCrLf & "Amount on batch: " & ConvertFromAmountToString(dTransferredAmountOnBatch, " ", ",") & vbCrLf & "Amount on payment: " & ConvertFromAmountToString(dTransferredAmountOnPayment, " ", ","))
                    End If
                    If Not IsEqualAmount(dInvoiceAmountOnBatch, oBabelFile.MON_InvoiceAmount) Then
                        Throw New System.Exception("The invoiceamount on the file is not equal to the total amount of the batches." & vbCrLf & "Amount on file: " & ConvertFromAmountToString(oBabelFile.MON_InvoiceAmount, " ", ",") & vbCrLf & "Amount on batch: " & ConvertFromAmountToString(dInvoiceAmountOnBatch, " ", ","))
                    End If
                    If Not IsEqualAmount(dTransferredAmountOnBatch, oBabelFile.MON_TransferredAmount) Then
                        Throw New System.Exception("The transferamount on the file is not equal to the total amount of the batches." & vbCrLf & "Amount on file: " & ConvertFromAmountToString(oBabelFile.MON_TransferredAmount, " ", ",") & vbCrLf & "Amount on batch: " & ConvertFromAmountToString(dTransferredAmountOnBatch, " ", ","))
                    End If
                    'Ready with batches; alter remaining payments
                    For Each oBatch In oBabelFile.Batches
                        'refunding existing totalamount
                        oBatch.MON_InvoiceAmount = oBabelFile.MON_InvoiceAmount
                        ' The kept batch takes the file totals, which the checks above have tied
                        ' to the summed amounts of everything removed.
                        oBatch.MON_TransferredAmount = oBabelFile.MON_TransferredAmount
                        For Each oPayment In oBatch.Payments
                            ' The payment copies the batch totals, and MON_OriginallyPaidAmount
                            ' follows the invoice amount, so all amount fields on the single
                            ' payment match the file.
                            oPayment.MON_InvoiceAmount = oBatch.MON_InvoiceAmount
                            oPayment.MON_TransferredAmount = oBatch.MON_TransferredAmount
                            ' Alle beløp i payment skal være hele batchens beløp, ellers blir total feil
                            oPayment.MON_OriginallyPaidAmount = oPayment.MON_InvoiceAmount

                            ' XNET 23.09.2010
                            ' trenger navn og land
                            oPayment.E_Name = "Saldoendring"
                            ' These fixed name, country, PayType and PayCode values replace
                            ' whatever the kept payment carried.
                            oPayment.E_CountryCode = "NO"
                            oPayment.PayType = "D"
                            oPayment.PayCode = "601"
                            ' remove all but first invoice
                            For lInvoiceCounter = oPayment.Invoices.Count To 2 Step -1
                                oPayment.Invoices.Remove(lInvoiceCounter)
                            Next lInvoiceCounter
                            ' Removed invoices are not added up. The one kept invoice is given the
                            ' file totals directly, and a payment that had no invoices throws.
                            If oPayment.Invoices.Count = 1 Then
                                For Each oInvoice In oPayment.Invoices
                                    oInvoice.MON_InvoiceAmount = oBabelFile.MON_InvoiceAmount
                                    oInvoice.MON_TransferredAmount = oBabelFile.MON_TransferredAmount
                                Next
                            Else
                                Throw New System.Exception("PelnoVik was not able to remove all invoices from the Camt.053-file." & vbCrLf & "Filename: " & oBabelFile.FilenameIn)
                            End If
                        Next oPayment
                    Next oBatch
                End If
                ' This renumbering runs for every file, not only Camt053 ones, so that indexes are
                ' contiguous again after the removals.
                oBabelFile.ReIndexBatches()
                For Each oBatch In oBabelFile.Batches
                    oBatch.ReIndexPayments()
                    For Each oPayment In oBatch.Payments
                        oPayment.ReIndexInvoices()
                    Next
                Next
            Next

            ' This is reached only after all files have been processed without an exception.
            Treat_QuaneRiaAggregateCamt053 = True

        Catch ex As Exception

            ' oBabelFile and oPayment still hold the last values the loops assigned, so the
            ' exception names the file, and possibly the payment, being handled when the error
            ' arose.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    ''' <summary>
    ''' bReturnValue is never set to False, so the result is True once the listing has been written.
    ''' </summary>
    Public Function TreatQuaneRiaTemp(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim ofs As FileSystemObject
        Dim oTStream As TextStream
        Dim sLine As String
        Dim bReturnValue As Boolean = True

        ofs = New Scripting.FileSystemObject
        ' ForWriting with create set to True replaces any earlier listing on each run.
        ' TristateFalse opens the file as ASCII.
        oTStream = ofs.OpenTextFile("C:\Slett\SG Finans Fact\Cut off CRE vs CAM\Sammenligning\Markerte poster.txt", Scripting.IOMode.ForWriting, True, Scripting.Tristate.TristateFalse)

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.PayType = "I" Then
                        sLine = ""
                        ' Each line holds E_Name padded to 40 characters, then the invoice amount
                        ' converted with "." and "," and padded to 20, then the payment date and
                        ' the value date. Every part is followed by " - ", so each line ends with
                        ' that separator.
                        sLine = PadLeft(oPayment.E_Name, 40, " ")
                        sLine = sLine & " - "
                        sLine = sLine & PadLeft(ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ","), 20, " ")
                        sLine = sLine & " - "
                        sLine = sLine & oPayment.DATE_Payment.ToString
                        sLine = sLine & " - "
                        sLine = sLine & oPayment.DATE_Value.ToString
                        sLine = sLine & " - "

                        oTStream.WriteLine((sLine))
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile
        ' The stream is closed only after all files, so one listing covers the matching payments
        ' of every file.
        oTStream.Close()
        oTStream = Nothing
        ofs = Nothing
        TreatQuaneRiaTemp = bReturnValue

    End Function
    ''' <summary>
    ''' Returns True in every case, and changes Unique_Id on the invoices in place.
    ''' </summary>
    Public Function Treat_QuaneRiaPrepareKID(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        ' juster lengde på KID ved ulike varianter i meldingene
        Dim bSplitted As Boolean
        Dim bSplitOK As Boolean
        Dim sTmp As String
        ' bCreateLogFile starts True and is not changed, so the log is opened and written on every
        ' run.
        Dim bCreateLogFile As Boolean = True
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sErrorString As String
        Dim bWriteToLog As Boolean

        If bCreateLogFile Then
            oFs = New Scripting.FileSystemObject
            ' ForAppending with create set to True keeps the entries from earlier runs and creates
            ' the file if it is absent.
            oFile = oFs.OpenTextFile("C:\PelnoVikPro\Innbetaling\Konvertert KID.txt", Scripting.IOMode.ForAppending, True)
        End If

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' Only payments whose PayCode passes IsOCR are touched; the invoices of all
                    ' other payments are left as they are.
                    If IsOCR((oPayment.PayCode)) Then
                        For Each oInvoice In oPayment.Invoices
                            ' The trimmed value is later compared with the untrimmed Unique_Id, so
                            ' a change that only trims is logged too.
                            sTmp = Trim(oInvoice.Unique_Id)
                            If Left(sTmp, 5) = "91004" Or Left(sTmp, 5) = "94017" Then
                                If Len(sTmp) = 16 Then
                                    ' O.K.
                                Else
                                    ' For these two prefixes, a value that is not 16 long keeps
                                    ' characters 1-5 and 15-24 and then gets a check digit. A
                                    ' 25-character input gives 5+10+1 = 16, which then meets the
                                    ' length-16 rules below.
                                    sTmp = Left(sTmp, 5) & Mid(sTmp, 15, 10)
                                    sTmp = sTmp & AddCDV10digit(sTmp)
                                End If
                            End If
                            Select Case Len(sTmp)
                                Case 15
                                    ' For 15 characters, this keeps 1-5, drops 6, keeps 7-14,
                                    ' drops 15 and appends "00", giving 15 characters. The check
                                    ' digit makes 16.
                                    sTmp = Left(sTmp, 5) & Mid(sTmp, 7, 8) & "00"
                                    sTmp = sTmp & AddCDV10digit(sTmp)

                                Case 16
                                    If Left(sTmp, 7) = "0139166" Then
                                        ' Characters 10-15 are padded with leading zeros to 8
                                        ' behind a new five-character prefix. Adding "00" and the
                                        ' check digit gives 16.
                                        sTmp = "99166" & PadLeft(Mid(sTmp, 10, 6), 8, "0") & "00"
                                        sTmp = sTmp & AddCDV10digit(sTmp)

                                    ElseIf Left(sTmp, 7) = "9129099" Then
                                        ' The first 13 characters are kept and the last three are
                                        ' replaced by "00" plus the check digit.
                                        sTmp = Left(sTmp, 13) & "00"
                                        sTmp = sTmp & AddCDV10digit(sTmp)

                                    ElseIf Left(sTmp, 7) = "0109327" Then
                                        ' This builds 8 fixed characters, then characters 8-12,
                                        ' then "00", then the check digit: 8+5+2+1 = 16.
                                        sTmp = "91327000" & Mid(sTmp, 8, 5) & "00"
                                        sTmp = sTmp & AddCDV10digit(sTmp)

                                    ElseIf Left(sTmp, 1) = "0" Or Left(sTmp, 1) = "1" Then
                                        ' Only when characters 6-9 match is the value rebuilt;
                                        ' other 16-character values starting with 0 or 1 stay
                                        ' unchanged.
                                        If Mid(sTmp, 6, 4) = "4779" Then
                                            sTmp = "94779" & PadLeft(Mid(sTmp, 10, 6), 8, "0") & "00"
                                            sTmp = sTmp & AddCDV10digit(sTmp)
                                        End If

                                    ElseIf Left(sTmp, 6) = "940170" Or Left(sTmp, 5) = "91004" Then
                                        ' OK

                                        oInvoice.Unique_Id = sTmp
                                        ' Unique_Id is assigned before this call because the split
                                        ' receives it together with the payment.
                                        bSplitOK = SplitKIDperInvoiceForNorreRix(oInvoice.Unique_Id, oPayment)
                                        If bSplitOK Then
                                        Else
                                        End If

                                        ' Exit For leaves the invoice loop. For this invoice the
                                        ' logging and the final assignment are skipped, and any
                                        ' later invoices of the same payment are not processed.
                                        Exit For  ' Leave the loop; we have adjusted the invoice and the KID      (sTmp)
                                    End If

                                Case 25
                                    ' For 25 characters, this keeps 1-5 and 15-24 and adds the
                                    ' check digit, giving 16. Values with the two special prefixes
                                    ' were already shortened above and do not reach this case.
                                    sTmp = Left(sTmp, 5) & Mid(sTmp, 15, 10)
                                    sTmp = sTmp & AddCDV10digit(sTmp)
                                Case Else
                                    'Do nothing - outside filter
                            End Select

                            If bCreateLogFile Then
                                ' Only changed values are logged, each with the old and new KID,
                                ' the payee name and the payment amount.
                                If oInvoice.Unique_Id <> sTmp Then
                                    sErrorString = "KOnvertert KID - Gammel KID:" & oInvoice.Unique_Id & " Ny KID:" & sTmp & " " & oPayment.E_Name & " " & oPayment.MON_InvoiceAmount.ToString
                                    oFile.WriteLine(sErrorString)
                                End If
                            End If
                            ' This is assigned even when the value is unchanged, so the stored
                            ' Unique_Id is at least trimmed.
                            oInvoice.Unique_Id = sTmp

                        Next
                    End If

                Next oPayment
            Next oBatch
        Next oBabelFile

        If bCreateLogFile Then
            ' The stream is closed and released only if it was opened.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End If

        Treat_QuaneRiaPrepareKID = True

    End Function
End Module
