Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.IO
Imports System.Xml

Partial Public Class BabelFile
    ' Private part of class:
    ' ======================

    Private Function ReadElavonFile() As String

        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim bFileEnd As Boolean
        Dim bReturnValue As Boolean
        Dim nFileTotalAmount As Double
        Dim nFilePaymentCount As Double
        Dim nBatchTotalAmount As Double
        Dim nBatchPaymentCount As Double
        Dim nImportedAmount As Double
        Dim sTotalAmount As String
        Dim bLastBatchAdded As Boolean = False
        sTotalAmount = ""

        oCargo.Special = UCase(sSpecial)
        oCargo.MONCurrency = "NOK"

        nFilePaymentCount = 0

        Do While True
            'First readrecord (starting with OH)
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

            ' Option Compare Text makes these prefix tests ignore case, so "oh;" also matches.
            If Left(sImportLineBuffer, 3) = "OH;" Then
                oCargo.I_Account = xDelim(sImportLineBuffer, ";", 9, """", "", "")
                oCargo.I_Name = xDelim(sImportLineBuffer, ";", 3, """", "", "")

            ElseIf Left(sImportLineBuffer, 3) = "SD;" Then
                ' Do while more info can be read for a batch
            ElseIf Left(sImportLineBuffer, 3) = "BD;" Then
                ' This format uses comma as decimal separator, while the 2017 format uses a point.
                nFileTotalAmount = ConvertToAmount(xDelim(sImportLineBuffer, ";", 7, """", "", ""), "", ",", True, False)
                nBatchPaymentCount = Val(xDelim(sImportLineBuffer, ";", 10, """", "", ""))
                nBatchTotalAmount = ConvertToAmount(xDelim(sImportLineBuffer, ";", 8, """", "", ""), "", ",", True, False)

                ' The average amount per payment, rounded to whole units. Example: 1000 over 4
                ' payments gives 250. It is used only to correct negative payments in the total
                ' check below.
                oCargo.MON_InvoiceAmount = System.Math.Round(nBatchTotalAmount / nBatchPaymentCount, 0)
            ElseIf Left(sImportLineBuffer, 3) = "TD;" Then
                ' A TD line with fields 5 and 9 empty makes the next line be read. If that line is
                ' also TD, the batch loop must still run even though the stream may already be at
                ' its end.
                If xDelim(sImportLineBuffer, ";", 5, """", "", "") = "" And xDelim(sImportLineBuffer, ";", 9, """", "", "") = "" Then
                    'Find the last overview-line - probably an error by the bank
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                    If Left(sImportLineBuffer, 3) = "TD;" Then bLastBatchAdded = True
                End If
                Exit Do
            End If

            If oFile.AtEndOfStream = True Then
                Exit Do 'While True
            End If
        Loop 'Loop While True

        ' Batches are read only when lines remain after the header, or when the extra TD line was
        ' found above. Otherwise the file gets no batches and the checks run on the header totals
        ' alone.
        If Not oFile.AtEndOfStream Or bLastBatchAdded Then
            'The batchloop
            Do While True

                bFileEnd = False
                bFileFromBank = True
                sStatusCode = "02"
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                ' Import returns the first line it did not consume, and the next batch starts from
                ' that line, so no line is read twice or skipped.
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bFileEnd = False

                'Don't need to set filehandling-options on the batch
                'that is done in the payments-import
                If oFile.AtEndOfStream = True Then
                    Exit Do 'While True
                End If
            Loop 'Loop While True
        End If

        bReturnValue = AddInvoiceAmountOnBabelFile()
        ' The transferred amount is set equal to the summed invoice amount.
        nMON_TransferredAmount = nMON_InvoiceAmount

        ' The imported total starts from the BD batch total and then adds every payment amount, so
        ' the file total in field 7 is expected to equal batch total plus payments. Example: batch
        ' total 1000 and payments 300 and 700 give 2000.
        ' Payment.ReadElavonFile takes each payment's share of the batch total off, so it comes back here.
        nImportedAmount = nBatchTotalAmount

        nFilePaymentCount = 0
        For Each oBatch In Me.Batches
            For Each oPayment In oBatch.Payments
                nImportedAmount = nImportedAmount + oPayment.MON_InvoiceAmount
                If oPayment.MON_InvoiceAmount < 0 Then
                    'The overview-payments should be deleted as they have negative amounts
                    'but are added to the file-total amount
                    nImportedAmount = nImportedAmount - oCargo.MON_InvoiceAmount
                End If
                ' Every payment is counted, negative ones included, so the BD count must include
                ' them too.
                nFilePaymentCount = nFilePaymentCount + 1
            Next 'oPayment
        Next 'oBatch

        'Check the amounts with the total from the band
        If System.Math.Abs(nFileTotalAmount - nImportedAmount) > 10 Then
            Err.Raise(10999, "ReadElavonFile", "The total amount stated differs from the total amount of payments imported." & vbCrLf & "The total amount stated:     " & ConvertFromAmountToString(nFileTotalAmount, ".", ",") & vbCrLf & "The total amount imported: " & ConvertFromAmountToString(nImportedAmount, ".", ",") & vbCrLf & "Filename:   " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates")
        End If

        'Check the amounts with the total from the band
        If Not IsEqualAmount(nBatchPaymentCount, nFilePaymentCount) Then
            Err.Raise(10998, "ReadElavonFile", "The total number of payments stated differs from the total number of payments imported." & vbCrLf & "The total amount stated:     " & ConvertFromAmountToString(nBatchPaymentCount, ".", ",") & vbCrLf & "The total amount imported: " & ConvertFromAmountToString(nFilePaymentCount, ".", ",") & vbCrLf & "Filename:   " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates")
        End If

        ReadElavonFile = sImportLineBuffer

    End Function
    Private Function ReadElavon_2017() As String
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim bFileEnd As Boolean
        Dim bReturnValue As Boolean
        Dim nFileTotalAmount As Double
        Dim nFilePaymentCount As Double
        Dim nBatchTotalAmount As Double
        Dim nBatchPaymentCount As Double
        Dim nPaymentAmount As Double
        Dim bLastBatchAdded As Boolean = False

        oCargo.Special = UCase(sSpecial)
        oCargo.MONCurrency = "NOK"

        nFilePaymentCount = 0

        Do While True
            'First readrecord (starting with OH)
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

            If Left(sImportLineBuffer, 3) = "OH;" Then
                oCargo.I_Account = xDelim(sImportLineBuffer, ";", 9, """", "", "")
                oCargo.I_Name = xDelim(sImportLineBuffer, ";", 3, """", "", "")

            ElseIf Left(sImportLineBuffer, 3) = "SD;" Then
                ' Do while more info can be read for a batch
            ElseIf Left(sImportLineBuffer, 3) = "BD;" Then
                nFileTotalAmount = ConvertToAmount(xDelim(sImportLineBuffer, ";", 7, """", "", ""), "", ".", True, False)
                ' In this format the payment count is in field 8, not field 10, and there is no
                ' batch total.
                nBatchPaymentCount = Val(xDelim(sImportLineBuffer, ";", 8, """", "", ""))

            ElseIf Left(sImportLineBuffer, 3) = "TD;" Then
                Exit Do
            End If

            If oFile.AtEndOfStream = True Then
                Exit Do 'While True
            End If
        Loop 'Loop While True

        ' The flag is never set in this function, so batches are read only when lines remain after
        ' the header.
        If Not oFile.AtEndOfStream Or bLastBatchAdded Then
            'The batchloop
            Do While True

                bFileEnd = False
                bFileFromBank = True
                sStatusCode = "02"
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bFileEnd = False

                'Don't need to set filehandling-options on the batch
                'that is done in the payments-import
                If oFile.AtEndOfStream = True Then
                    Exit Do 'While True
                End If
                ' When a batch stops on an SD line, that line is skipped so the next batch starts
                ' on the line after it.
                If Left(sImportLineBuffer, 3) = "SD;" Then
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

                    ' Do while more info can be read for a batch
                End If
            Loop 'Loop While True
        End If

        bReturnValue = AddInvoiceAmountOnBabelFile()
        bReturnValue = AddTransferredAmountOnBabelFile()
        nFilePaymentCount = 0
        For Each oBatch In Me.Batches
            For Each oPayment In oBatch.Payments
                nFilePaymentCount = nFilePaymentCount + 1
            Next 'oPayment
        Next 'oBatch

        'Check the amounts with the total from the band
        If System.Math.Abs(nFileTotalAmount - nMON_TransferredAmount) > 10 Then
            Err.Raise(10999, "ReadElavon_2017", LRS(10048, ConvertFromAmountToString(nFileTotalAmount, ".", ","), ConvertFromAmountToString(nMON_TransferredAmount, ".", ","), Nothing) & vbCrLf & LRS(15030, oCargo.FilenameIn, Nothing, Nothing) & vbCrLf & vbCrLf & LRS(10015, Nothing, Nothing, Nothing))
        End If

        'Check the amounts with the total from the band
        If Not IsEqualAmount(nBatchPaymentCount, nFilePaymentCount) Then
            Err.Raise(10998, "ReadElavon_2017", LRS(11016, ConvertFromAmountToString(nBatchPaymentCount, ".", ","), ConvertFromAmountToString(nFilePaymentCount, ".", ","), Nothing) & vbCrLf & LRS(15030, oCargo.FilenameIn, Nothing, Nothing) & vbCrLf & vbCrLf & LRS(10015, Nothing, Nothing, Nothing))
        End If

        ReadElavon_2017 = sImportLineBuffer

    End Function

    Private Function ReadGenericXML() As Boolean
        Dim sLine As String = ""
        Dim oXMLfile As XmlDocument
        Dim oBatch As Batch
        Dim oPayment As Payment

        ReadGenericXML = True

        Try
            'We need to set the Bank as the ABBYY method to read generic 
            '  XML payments is used by several banks
            oCargo.Bank = eBank

            oXMLfile = New XmlDocument
            ' With no resolver, DTD and external entity references in the file are not fetched
            ' while loading.
            oXMLfile.XmlResolver = Nothing
            oXMLfile.Load(sFilenameIn)
            ' The parsed document is kept on the file object. The single payment below carries no
            ' data from it.
            oGenericXML = oXMLfile

            sStatusCode = "01" ' Means no check of OCR
            ' Going through a yyyymmdd string and DateSerial leaves today's date with no time
            ' part.
            sLine = VB6.Format(Date.Today, "YYYYMMDD")
            dDATE_Production = DateSerial(Left(sLine, 4), Mid(sLine, 5, 2), Right(sLine, 2))

            ' Generic files always give exactly one batch holding one payment, marked as exported.
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat

            oPayment = oBatch.Payments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            oPayment.Exported = True
            oPayment.VB_FilenameOut_ID = CheckAccountNo("1234567890", "-", oProfile, False)

            Return True

        Catch ex As Exception
            ' Messages starting with "BBBBB" already hold a resource text. The marker is cut off
            ' and the rest is passed on without the function name.
            If Left(ex.Message, 5) = "BBBBB" Then
                'A string resource was sent as a message
                Throw New Exception(Mid(ex.Message, 6))
            Else
                Throw New Exception("Function: ReadGenericXML_BabelFile" & vbCrLf & ex.Message)
            End If
        Finally
            If Not oXMLfile Is Nothing Then
                oXMLfile = Nothing
            End If
        End Try

    End Function
    Private Function ReadGenericText() As Boolean
        Dim sLine As String = ""
        Dim oTextfile As System.IO.StreamReader
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim sFiletext As String

        ReadGenericText = True

        Try
            'We need to set the Bank as the ABBYY method to read generic 
            '  XML payments is used by several banks
            oCargo.Bank = eBank

            ' The whole file is read into memory as ISO-8859-1, so bytes above 127 map one-to-one
            ' to characters.
            oTextfile = New StreamReader(sFilenameIn, System.Text.Encoding.GetEncoding("ISO-8859-1"))
            sFiletext = oTextfile.ReadToEnd
            oTextfile.Close()
            oTextfile = Nothing
            oGenericText = sFiletext

            sStatusCode = "01" ' Means no check of OCR
            sLine = VB6.Format(Date.Today, "YYYYMMDD")
            dDATE_Production = DateSerial(Left(sLine, 4), Mid(sLine, 5, 2), Right(sLine, 2))

            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat

            oPayment = oBatch.Payments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            oPayment.Exported = True
            oPayment.VB_FilenameOut_ID = CheckAccountNo("1234567890", "-", oProfile, False)

            ' With Option Compare Text this test ignores case.
            If sSpecial = "GALRIVEL_KTL_RENAME" Then
                oPayment.I_Account = "112233445566"
            End If

            Return True

        Catch ex As Exception
            If Left(ex.Message, 5) = "BBBBB" Then
                'A string resource was sent as a message
                Throw New Exception(Mid(ex.Message, 6))
            Else
                Throw New Exception("Function: ReadGenericText_BabelFile" & vbCrLf & ex.Message)
            End If
        Finally
            sLine = ""
        End Try

    End Function
    Private Function ReadWelrorixBil() As Boolean
        Dim oBatch As Batch
        Dim bFileEnd As Boolean
        Dim bx As Boolean
        On Error GoTo ERR_ReadWelrorixBil

        ' The debit account comes from the setup for this file setup ID, not from the file.
        oCargo.I_Account = FindDebitAccountInSetup(oProfile, iFileSetup_ID, "ReadWelrorixBil", True)

        'First reading the one-line constant record to check that the import-file is of correct format
        sImportLineBuffer = Trim(ReadRecords.ReadGenericRecord(oFile, False))

        'Do while more info to read
        'The batchloop

        Do While True

            bFileEnd = False
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bFileEnd = False

            'Don't need to set filehandling-options on the batch
            'that is done in the payments-import

            If Len(sImportLineBuffer) = 0 Then
                Exit Do 'Loop While True
            End If

        Loop 'Loop While True

        bx = AddInvoiceAmountOnBabelFile()

        Exit Function

' The error is raised again with the same number and text, only with this function as source.
ERR_ReadWelrorixBil:
        'Add errortext from the addin
        Err.Raise(Err.Number, "ReadWelrorixBil - BabelFile", Err.Description)

    End Function
    Private Function ReadValrobexJDE_P2000() As String

        Dim oBatch As Batch
        Dim bFileEnd As Boolean
        Dim bReturnValue As Boolean

        Try
            'First reading the one-line constant record to check that the import-file is of correct format
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

            sIDENT_Sender = "P2000"
            oCargo.Special = "P2000"

            sStatusCode = "00"

            'Do while more info to read
            'The batchloop?
            bFileEnd = True
            ' bFileEnd is always True, so the loop ends only at the end of the stream.
            Do While bFileEnd
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                ' The format is chosen again for every batch from characters 3 to 6 of the line
                ' that starts it, so one file can mix HB01 and FileNet batches.
                If Mid(sImportLineBuffer, 3, 4) = "HB01" Then ' HB = paymentinfo from HUGIN
                    iImportFormat = valdeNia.BabelFiles.FileType.ValrobexJDE_HB01
                Else
                    iImportFormat = valdeNia.BabelFiles.FileType.ValrobexJDE_FileNet
                End If
                oBatch.ImportFormat = iImportFormat
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)

                bFileEnd = True

                If oFile.AtEndOfStream = True Then
                    Exit Do 'Loop While oFile.AtEndOfStream = True
                End If
            Loop 'Loop While True

            bReturnValue = AddInvoiceAmountOnBabelFile()
            bReturnValue = AddTransferredAmountOnBabelFile()

        Catch ex As Exception
            'Write errortext from the addin
            Throw New Exception("Function: ReadValrobexJDE_F2100_SE_DK_BabelFile" & vbCrLf & ex.Message & vbCrLf & vbCrLf & "Filnavn: " & vbCrLf & sFilenameIn)

        End Try

    End Function
    Private Function ReadValrobexJDE_P2000_NY() As String
        Dim oBatch As Batch
        Dim bFileEnd As Boolean
        Dim bReturnValue As Boolean

        Try
            'First reading the one-line constant record to check that the import-file is of correct format
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

            sIDENT_Sender = "P2000"
            ' Same reading as the P2000 function. Only the Special value differs, so later steps
            ' can tell the two apart.
            oCargo.Special = "P2000_NY"

            sStatusCode = "00"

            'Do while more info to read
            'The batchloop?
            bFileEnd = True
            Do While bFileEnd
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                If Mid(sImportLineBuffer, 3, 4) = "HB01" Then ' HB = paymentinfo from HUGIN
                    iImportFormat = valdeNia.BabelFiles.FileType.ValrobexJDE_HB01
                Else
                    iImportFormat = valdeNia.BabelFiles.FileType.ValrobexJDE_FileNet
                End If
                oBatch.ImportFormat = iImportFormat
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)

                bFileEnd = True

                If oFile.AtEndOfStream = True Then
                    Exit Do 'Loop While oFile.AtEndOfStream = True
                End If
            Loop 'Loop While True

            bReturnValue = AddInvoiceAmountOnBabelFile()
            bReturnValue = AddTransferredAmountOnBabelFile()

        Catch ex As Exception
            'Write errortext from the addin
            Throw New Exception("Function: ReadValrobexJDE_F2100_SE_DK_BabelFile" & vbCrLf & ex.Message & vbCrLf & vbCrLf & "Filnavn: " & vbCrLf & sFilenameIn)

        End Try

    End Function
End Class
