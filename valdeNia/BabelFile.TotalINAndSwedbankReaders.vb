Option Compare Text
Option Strict Off
Option Explicit On

Imports vb = Microsoft.VisualBasic
Imports valdeNia.DATA
Imports valdeNia.BabelFiles

Partial Public Class BabelFile

    ''' <summary>
    ''' Reads two-character record types: 00 is the file start, 10 a batch start, 90 a batch end and
    ''' 99 the file end. Every pass marks the file as coming from the bank with status 02.
    ''' </summary>
    Private Function ReadTotal_IN() As Boolean
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim bNewBatch As Boolean
        Dim bNewPayment As Boolean
        Dim bFirstOfNewFile As Boolean
        Dim bAtLeastOnePaymentImported As Boolean
        Dim nSumOfAmounts As Double
        Dim lFileCounter As Double

        lFileCounter = 0
        bFirstOfNewFile = False
        bNewPayment = False
        bNewBatch = False


        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile)

        Do While True
            bFileFromBank = True
            sStatusCode = "02"
            Select Case Left$(sImportLineBuffer, 2)

                'Statements from the bank
                Case "00" ' Start of record
                    ' The header line is consumed here. The next line is read below, before any
                    ' batch starts.
                    bFirstOfNewFile = True
                    bNewPayment = False
                    sIDENT_Receiver = Mid$(sImportLineBuffer, 3, 12)
                    dDATE_Production = vb_Utils.StringToDate(Mid$(sImportLineBuffer, 15, 8))
                    ' The file ID covers positions 15 to 36, so it includes the eight-character
                    ' production date read just above.
                    sFile_ID = Mid$(sImportLineBuffer, 15, 22)
                Case "10" ' Start of batch
                    bFirstOfNewFile = False
                    ' The batch start line is not consumed here. It is handed to Batch.Import as
                    ' the batch's first line.
                    bNewPayment = True
                Case "90" ' End of batch
                    bFirstOfNewFile = True
                    bNewPayment = False
                Case "99" ' End of record
                    Exit Do
                Case Else
                    BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-029", "", "", "", 0)
            End Select

            ' Only header and batch end lines are skipped by reading ahead. A 10 record leaves the
            ' buffer for the batch.
            If bFirstOfNewFile Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile)
            End If

            ' New payment on IN from bank:
            If bNewPayment Then
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                nSumOfAmounts = nSumOfAmounts + oBatch.MON_InvoiceAmount
                bAtLeastOnePaymentImported = True
            End If

            ' Stops at end of stream, on an empty line, or when the buffer holds the text ERROR.
            If oFile.AtEndOfStream = True Or Len(sImportLineBuffer) = 0 Or sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
        Loop

        AddInvoiceAmountOnBabelFile()

    End Function

    ''' <summary>
    ''' Every pass adds one batch and lets it read as many lines as it needs. The batch is added
    ''' before end of stream is tested.
    ''' </summary>
    Private Function ReadPelvenor_UK() As Boolean
        ' New 03.01.06
        Dim oBatch As Batch
        Dim bNewBatch As Boolean
        Dim bNewPayment As Boolean
        Dim bFirstOfNewFile As Boolean
        Dim bAtLeastOnePaymentImported As Boolean
        Dim nSumOfAmounts As Double
        Dim lFileCounter As Double

        On Error GoTo ERR_READMT940

        ' Read first row, go on from second row;

        ' First of all, two lines for header 

        ' Get rid of lines at top which contains no useful information
        ' One blank line at top
        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile))
        ' Description at second line
        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile))

        ' The buffer entering the loop is the second line of the file, trimmed, and it becomes the
        ' first batch's starting line.
        Do
            'Statements from the bank
            bNewPayment = False
            ' Files in this format are treated as customer files, with status 00.
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bNewPayment = False
            'Is this a new Payment object ?

            If oFile.AtEndOfStream = True Then
                'End Of File
                Exit Do
            End If
        Loop

        AddInvoiceAmountOnBabelFile()

        Exit Function

' The error is raised again with this function named as source, keeping the original number and
' text.
ERR_READMT940:

        ' Set code in errorhandler;
        Err.Raise(Err.Number, "ReadPelvenor_UK - BabelFile", Err.Description)

    End Function
    ''' <summary>
    ''' Same pattern as ReadPelvenor_UK, but the first line goes to the first batch. The loop ends
    ''' only when Batch.Import returns an empty line, and end of stream is not tested.
    ''' </summary>
    Private Function ReadBeldevel_UK() As Boolean
        ' New 26.10.06
        Dim oBatch As Batch
        Dim bNewBatch As Boolean
        Dim bNewPayment As Boolean
        Dim bFirstOfNewFile As Boolean
        Dim bAtLeastOnePaymentImported As Boolean
        Dim nSumOfAmounts As Double
        Dim lFileCounter As Double

        On Error GoTo ERR_READMT940

        ' Read first row, go on from first row;

        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile))

        Do
            'Statements from the bank
            bNewPayment = False
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bNewPayment = False
            'Is this a new Payment object ?

            If Len(sImportLineBuffer) = 0 Then
                'End Of File
                Exit Do
            End If
        Loop

        AddInvoiceAmountOnBabelFile()

        Exit Function

ERR_READMT940:

        ' Set code in errorhandler;
        Err.Raise(Err.Number, "ReadBeldevel_UK - BabelFile", Err.Description)

    End Function
    ''' <summary>
    ''' Same as ReadBeldevel_UK. The first line goes to the first batch, and the loop ends when
    ''' Batch.Import returns an empty line.
    ''' </summary>
    Private Function ReadObvoNex_UK() As Boolean
        ' New 06.07.06
        Dim oBatch As Batch
        Dim bNewBatch As Boolean
        Dim bNewPayment As Boolean
        Dim bFirstOfNewFile As Boolean
        Dim bAtLeastOnePaymentImported As Boolean
        Dim nSumOfAmounts As Double
        Dim lFileCounter As Double

        On Error GoTo ERR_READMT940

        ' Read first row, go on from first row;

        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile))

        Do
            'Statements from the bank
            bNewPayment = False
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bNewPayment = False
            'Is this a new Payment object ?

            If Len(sImportLineBuffer) = 0 Then
                'End Of File
                Exit Do
            End If
        Loop

        AddInvoiceAmountOnBabelFile()

        Exit Function

ERR_READMT940:

        ' Set code in errorhandler;
        Err.Raise(Err.Number, "ReadObvoNex_UK - BabelFile", Err.Description)

    End Function
    Private Function ReadSageReport() As Boolean
        ' New 03.01.08, reads reports from Sage
        Dim oBatch As Batch
        Dim bNewBatch As Boolean
        Dim bNewPayment As Boolean
        Dim bFirstOfNewFile As Boolean
        Dim bAtLeastOnePaymentImported As Boolean
        Dim nSumOfAmounts As Double
        Dim lFileCounter As Double
        Dim lCounter As Long

        On Error GoTo ERR_READSAGEREPORT

        ' Find the Account number, on line 4
        lCounter = 0
        ' Scans at most 100 lines for the label. If it is never found, I_Account keeps the value
        ' it held before.
        Do Until lCounter > 99
            lCounter = lCounter + 1
            sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile))

            If Left$(sImportLineBuffer, 15) = "Account Number:" Then
                ' The label is 15 characters and position 16 separates it from the value, so the
                ' account is the eight characters from position 17. For example, "Account Number:
                ' 12345678" gives "12345678".
                oCargo.I_Account = Mid$(sImportLineBuffer, 17, 8)
                Exit Do
            End If
        Loop

        ' Get rid of lines at top which contains no useful information
        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile))
        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile))
        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile))
        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile))
        ' This is the fifth line read after the label line, and it is passed to the first batch.
        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile))

        ' An empty account stops the import with a message. The buffer is cleared and no batch is
        ' added.
        If Len(oCargo.I_Account) = 0 Then
            MsgBox("Something wrong with the importfile, can't find the debitaccount", MsgBoxStyle.Critical, "PelnoVik")
            sImportLineBuffer = ""
        Else

            Do
                'Statements from the bank
                bNewPayment = False
                bFileFromBank = False
                sStatusCode = "00"
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)

                bNewPayment = False
                'Is this a new Payment object ?

                If Len(sImportLineBuffer) = 0 Then
                    'End Of File
                    Exit Do
                End If
            Loop

            AddInvoiceAmountOnBabelFile()

        End If
        Exit Function

ERR_READSAGEREPORT:

        ' Set code in errorhandler;
        Err.Raise(Err.Number, "ReadSageReport - BabelFile", Err.Description)

    End Function
    ''' <summary>
    ''' Same pattern as ReadBeldevel_UK, starting from the first line.
    ''' </summary>
    Private Function ReadDaldeTra_UK() As Boolean
        ' New 06.10.08
        Dim oBatch As Batch
        Dim bNewBatch As Boolean
        Dim bNewPayment As Boolean
        Dim bFirstOfNewFile As Boolean
        Dim bAtLeastOnePaymentImported As Boolean
        Dim nSumOfAmounts As Double
        Dim lFileCounter As Double
        Dim lCounter As Long

        On Error GoTo ERR_READDRIVR

        ' Read first row, go on from second row;

        ' Get rid of lines at top which contains no useful information
        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile))

        Do
            'Statements from the bank
            bNewPayment = False
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bNewPayment = False
            'Is this a new Payment object ?

            If Len(sImportLineBuffer) = 0 Then
                'End Of File
                Exit Do
            End If
        Loop

        AddInvoiceAmountOnBabelFile()

        Exit Function

ERR_READDRIVR:

        ' Set code in errorhandler;
        Err.Raise(Err.Number, "ReadDaldeTra_UK - BabelFile", Err.Description)

    End Function

    ''' <summary>
    ''' The record type is the first character: 0 is a bank file header, D a customer file header, 1
    ''' a payment opening and 6 the totals. Status 02 marks a bank file and 00 a customer file.
    ''' </summary>
    Private Function ReadSEB_Sisu() As Boolean


        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim bNewBatch As Boolean
        Dim bNewPayment As Boolean
        Dim sTxt As String
        Dim bFirstOfNewFile As Boolean
        Dim bAtLeastOnePaymentImported As Boolean
        Dim nSumOfAmounts As Double
        Dim bFileStart As Boolean
        Dim lFileCounter As Double

        lFileCounter = 0
        bFirstOfNewFile = False
        bNewPayment = False
        bNewBatch = False


        sImportLineBuffer = ReadRecords.ReadSEBSisuRecord(Me.oFile)

        Do While True
            Select Case Left$(sImportLineBuffer, 1)
                'Statements from the bank
                Case "0" ' Start of record
                    If Mid$(sImportLineBuffer, 25, 6) = "SESISU" Then
                        bFileFromBank = True
                        sStatusCode = "02"
                    Else
                        bFileFromBank = False
                        sStatusCode = "00"
                        ' Any 0 header without SESISU at positions 25 to 30 stops the import with
                        ' error 92345.
                        Err.Raise(92345, "ReadSEB_Sisu", "Import does not support this file. " & vbCrLf & sImportLineBuffer)
                    End If
                    oCargo.StatusCode = sStatusCode
                    oCargo.I_Account = Mid$(sImportLineBuffer, 2, 11)
                    ' Leading zeros are stripped from the account, so "00012345678" becomes
                    ' "12345678". An all-zero field ends as an empty string. The D header keeps
                    ' its zeros.
                    Do
                        If Left$(oCargo.I_Account, 1) = "0" Then
                            oCargo.I_Account = Mid$(oCargo.I_Account, 2)
                        Else
                            Exit Do
                        End If
                    Loop
                    bFirstOfNewFile = True
                    bNewPayment = False
                Case "D" ' Innledning (start of record)
                    If (Mid$(sImportLineBuffer, 19, 14)) = "SESISUVERSION2" Then
                        bFileFromBank = False
                        sStatusCode = "00"
                    Else
                        Err.Raise(92345, "ReadSEB_Sisu", "Import does not support this file. " & vbCrLf & sImportLineBuffer)
                    End If
                    oCargo.StatusCode = sStatusCode
                    oCargo.I_Account = Mid$(sImportLineBuffer, 2, 11)
                    bFirstOfNewFile = True
                    bNewPayment = False
                Case "1" ' Innbetalingslinje (filestart)
                    ' Which date position is used depends on the status left by the last header
                    ' read.
                    If sStatusCode = "00" Then
                        ' Customer to bank
                        oCargo.I_Name = Trim$(Mid$(sImportLineBuffer, 13, 25))
                        sTxt = Mid$(sImportLineBuffer, 73, 6)
                        ' The field holds six digits as year, month, day. Prefixing 20 gives eight
                        ' digits, so 230115 becomes 20230115.
                        oCargo.DATE_Payment = "20" & sTxt
                    Else
                        sTxt = Mid$(sImportLineBuffer, 13, 6)
                        oCargo.DATE_Payment = "20" & sTxt
                    End If
                    ' Both flags are set, and the next line is read first. The batch therefore
                    ' starts with the line after the 1 record, not the 1 record itself.
                    bFirstOfNewFile = True
                    bNewPayment = True
                Case "6" ' Transaction record
                    bFirstOfNewFile = False
                    If sStatusCode = "02" Then
                        ' Val returns 0 for text that is not a number, so a blank field adds
                        ' nothing. Bank and customer files hold the amount and count at different
                        ' positions.
                        nMON_InvoiceAmount = nMON_InvoiceAmount + Val(Mid$(sImportLineBuffer, 26, 15))
                        bAmountSetInvoice = True
                        nNo_Of_Transactions = nNo_Of_Transactions + Val(Mid$(sImportLineBuffer, 65, 12))
                        ' Only bank files copy the invoice total into the transferred amount.
                        nMON_TransferredAmount = nMON_InvoiceAmount
                        bAmountSetTransferred = True
                    Else
                        nMON_InvoiceAmount = nMON_InvoiceAmount + Val(Mid$(sImportLineBuffer, 64, 15))
                        bAmountSetInvoice = True
                        nNo_Of_Transactions = nNo_Of_Transactions + Val(Mid$(sImportLineBuffer, 33, 12))
                    End If
                    bFirstOfNewFile = True
                    bNewPayment = False
                Case Else
                    If Not bFirstOfNewFile And Not bNewPayment Then
                        Err.Raise(92345, "ReadSEB_Sisu", "Import does not support this file. " & vbCrLf & sImportLineBuffer)
                    End If
            End Select

            ' This test runs before the read-ahead and before any batch import for this pass.
            If oFile.AtEndOfStream = True Or EmptyString(sImportLineBuffer) Then
                Exit Do
            End If

            If bFirstOfNewFile = True Then
                ' the first part of this file is read, now fetch starting line for payment;
                ' Changed 25.05.05
                sImportLineBuffer = ReadRecords.ReadSEBSisuRecord(Me.oFile)
            End If

            ' New payment on IN from bank:
            If bNewPayment = True Then
                ' Add a new payment
                oBatch = oBatches.Add("")
                ' Changed 18.05.2017
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            End If

        Loop

        AddInvoiceAmountOnBabelFile()

    End Function

    ''' <summary>
    ''' Two-character record types. Start records 01, 02 and 03 mark bank files with status 02. A 05
    ''' record marks a customer file of incoming payments with status 00. Record 80 holds the total
    ''' and ends reading.
    ''' </summary>
    Private Function ReadSwedbank_SUS() As Boolean

        Dim oBabel As BabelFile
        Dim obatch As Batch
        Dim bNewBatch As Boolean
        Dim bNewPayment As Boolean
        Dim sTxtA, sTxtB As String
        Dim bFirstOfNewFile As Boolean
        Dim bAtLeastOnePaymentImported As Boolean
        Dim nSumOfAmounts As Double
        Dim nTotalAmount As Double = 0.0
        Dim bGetNewRecord As Boolean

        sImportLineBuffer = ReadRecords.ReadSwedbankSUSRecord(Me.oFile)

        If Not EmptyString(sImportLineBuffer) Then

            ' Check the start - "05" denoteds incoming paymenst
            If sImportLineBuffer.Length < 3 Then
                ' Lines shorter than three characters are rejected before the Substring calls
                ' below, which would throw on them.
                Throw New Exception("Swedbank SUS: Illegal format, first line is too short.")
            End If
            ' Any first record other than 05 gives status 02. Only 05 gives status 00.
            If sImportLineBuffer.Substring(0, 2) <> "05" Then
                If sImportLineBuffer.Substring(0, 2) = "01" Then
                    sStatusCode = "02"
                ElseIf sImportLineBuffer.Substring(0, 2) <> "05" Then
                    sStatusCode = "02"
                ElseIf sImportLineBuffer.Substring(0, 2) <> "05" Then
                    sStatusCode = "02"
                Else
                    Throw New Exception("Swedbank SUS: Illegal format, first line does not start with 05.")
                End If
            Else
                sStatusCode = "00"
            End If

            Do While True
                ' a new record starts here
                bGetNewRecord = False
                Select Case Left$(sImportLineBuffer, 2)
                    'Statements from the bank
                    Case "01" ' Start of record Outpayments
                        sFile_ID = sImportLineBuffer.Substring(2, 6)
                        ' Substring(214, 5) needs a line of at least 219 characters, or it throws.
                        sIDENT_Receiver = sImportLineBuffer.Substring(214, 5)
                        bFileFromBank = True
                        sStatusCode = "02"
                        oCargo.StatusCode = sStatusCode
                        bGetNewRecord = False
                        bNewPayment = True
                    Case "02" ' Startrecord Voucherpayments
                        sFile_ID = sImportLineBuffer.Substring(2, 6)
                        sIDENT_Receiver = sImportLineBuffer.Substring(214, 5)
                        bFileFromBank = True
                        sStatusCode = "02"
                        oCargo.StatusCode = sStatusCode
                        bGetNewRecord = False
                        bNewPayment = True
                    Case "03" ' Startrecord Pensionpayments
                        sFile_ID = sImportLineBuffer.Substring(2, 6)
                        sIDENT_Receiver = sImportLineBuffer.Substring(214, 5)
                        bFileFromBank = True
                        sStatusCode = "02"
                        oCargo.StatusCode = sStatusCode
                        bGetNewRecord = False
                        bNewPayment = True
                    Case "05" ' Start of record Inpayments (swedish autogiro)
                        ' Different versions may have the name and the Inpayments date at different place in the string!
                        ' However, sFile_ID, ID of Swedbank and ID of the Customer will per definition be in the same place
                        ' in the string.
                        sFile_ID = sImportLineBuffer.Substring(2, 6)
                        ' These positions are zero-based. The payment date is characters 59 to 66,
                        ' and the line needs at least 81 characters for the sender ID.
                        sTxtA = sImportLineBuffer.Substring(58, 8)
                        oCargo.DATE_Payment = sTxtA
                        sIDENT_Receiver = sImportLineBuffer.Substring(66, 5)
                        sIDENT_Sender = sImportLineBuffer.Substring(71, 10)
                        bFileFromBank = False
                        sStatusCode = "00"
                        oCargo.StatusCode = sStatusCode
                        ' The 05 record is consumed, and the record after it is read before
                        ' anything else.
                        bGetNewRecord = True
                        bNewPayment = False
                    Case "10" ' Start of BatchOutpayments
                        ' Batch and period headers are skipped by reading the next line.
                        bGetNewRecord = True
                        bNewPayment = False
                    Case "15" ' Start of BatchInpayments
                        bGetNewRecord = True
                        bNewPayment = False
                    Case "20" ' Start of PeriodInpayments
                        bGetNewRecord = True
                        bNewPayment = False
                    Case "21" ' Start of Period OutpaymentsType1
                        bGetNewRecord = True
                        bNewPayment = False
                    Case "22" ' Start of Period OutpaymentsType2
                        bGetNewRecord = True
                        bNewPayment = False
                    Case "25" ' Start of Option to the payment
                        bGetNewRecord = True
                        bNewPayment = False
                    Case "30" ' Ending of the Vouchers
                        ' The 30 record is not consumed here. It goes to the new batch as its
                        ' first line.
                        bGetNewRecord = False
                        bNewPayment = True
                    Case "80" ' Totalsum
                        ' Changed 22.06.2017 - Added some checks on sTxtA
                        sTxtA = sImportLineBuffer.Substring(58, 15)
                        If vb_Utils.vbIsNumeric(sTxtA, "") Then
                            ' The field is checked before the implicit conversion to Double, so a
                            ' non-numeric total throws and shows the text.
                            nTotalAmount = sTxtA
                        Else
                            Throw New Exception("The stated sum 'Total paid' contains non-numeric values: " & sTxtA)
                        End If
                        bGetNewRecord = False
                        bNewPayment = False
                        ' Leaves the loop at once, so nothing after record 80 is read.
                        Exit Do
                    Case Else
                        ' An unknown record type is reported and also ends reading.
                        BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-006", "", "", "", 0)
                        Exit Do
                End Select

                If oFile.AtEndOfStream = True Or EmptyString(sImportLineBuffer) Then
                    Exit Do
                End If

                ' For start records 01 to 03 the buffer is not advanced, so the batch receives the
                ' start record itself.
                If bGetNewRecord Then
                    ' One "package" is read, fetch new record
                    sImportLineBuffer = ReadRecords.ReadSwedbankSUSRecord(Me.oFile)
                End If

                ' New payment
                If bNewPayment = True Then
                    ' Add a new payment
                    obatch = oBatches.Add("")
                    ' Changed 18.05.2017
                    obatch.objFile = oFile
                    obatch.VB_Profile = oProfile
                    obatch.ImportFormat = iImportFormat
                    obatch.StatusCode = sStatusCode
                    sImportLineBuffer = obatch.Import(sImportLineBuffer)
                End If

            Loop

            AddInvoiceAmountOnBabelFile()

            ' 28.08.2017 Check amounts
            ' Add a check against totalamount as stated. Do only check for incoming payments, here
            If sStatusCode = "00" Then
                ' A incoming file
                If nMON_InvoiceAmount <> nTotalAmount Then
                    ' Only incoming files with status 00 are checked, after
                    ' AddInvoiceAmountOnBabelFile has run. Any difference from the record 80 total
                    ' throws.
                    Throw New Exception("Total imported amount, " & vb_Utils.ConvertFromAmountToString(nMON_InvoiceAmount, " ", ",") & " differs from" & vbCrLf & "the total amount stated, " & vb_Utils.ConvertFromAmountToString(nTotalAmount, " ", ",") & ".")
                End If
            End If

        End If

    End Function


End Class
