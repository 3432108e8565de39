' Imports several bank and corporate file formats into this BabelFile's Batches collection. Each
' reader puts the first record into the shared sImportLineBuffer, then adds a Batch, gives it the
' shared file, profile, import format and status code, and lets Batch.Import consume lines. Import
' returns the next line it did not use, and that line becomes the next pass's input. Depending on
' the format, a loop ends at end of stream, when Import returns an empty line, or at a file
' trailer. Most readers then total the batch amounts on the file. Option Compare Text makes string
' tests such as record tags case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class BabelFile

#Region "Import from file"
    ''' <summary>
    ''' Reads batches until the stream is exhausted, after dropping an optional leading "HEA" header
    ''' line. Errors are re-raised with this function named as their source.
    ''' </summary>
    Private Function ReadPelvenor_Scotland() As Boolean


        On Error GoTo errReadPelvenor_Scotland

        Dim oBatch As Batch
        Dim bNewBatch As Boolean
        Dim bPelvenor_Scotland As Boolean

        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile, False))

        ' Hent "HEA" headerrecord
        If Left$(sImportLineBuffer, 5) = """HEA""" Then

            ' The quotes are part of the compared text, so only a header written as a quoted field
            ' is skipped. The line after it becomes the first input for Batch.Import.
            sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile, False))

        End If


        ' Each pass creates exactly one batch. The exit test looks only at the stream, not at the
        ' buffer Import handed back.
        Do While True

            bNewBatch = False
            bFileFromBank = False
            sStatusCode = "00"

            oBatch = oBatches.Add("")
            oBatch.objFile = oFile

            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            ' Import reads on from the same oFile and returns the first line it did not consume.
            ' Storing it back carries that line into the next batch.
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bNewBatch = False

            If oFile.AtEndOfStream = True Then
                Exit Do
            End If

        Loop

        ' Sums the invoice amounts of all imported batches onto the file once every batch exists.
        bPelvenor_Scotland = AddInvoiceAmountOnBabelFile()

        Exit Function

errReadPelvenor_Scotland:
        Err.Raise(Err.Number, "ReadPelvenor_Scotland - BabelFile", Err.Description)

    End Function
    ''' <summary>
    ''' Creates at most one batch, and only when the stream is not already at its end. The first
    ''' line is passed untrimmed, and no file totals are computed afterwards.
    ''' </summary>
    Private Function ReadValrobex_Kontovask() As Boolean

        On Error GoTo errReadValrobex_Kontovask

        Dim oBatch As Batch
        Dim bNewBatch As Boolean

        If oFile.AtEndOfStream = False Then

            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

            bNewBatch = False
            bFileFromBank = False
            sStatusCode = "00"

            oBatch = oBatches.Add("")
            oBatch.objFile = oFile

            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bNewBatch = False

        End If


        Exit Function

errReadValrobex_Kontovask:
        Err.Raise(Err.Number, "ReadValrobex_Kontovask - BabelFile", Err.Description)

    End Function
    ''' <summary>
    ''' Replaces oBatches with a new, empty collection, so any batches added earlier are no longer
    ''' reachable through it.
    ''' </summary>
    Public Sub CreateBatches()

        oBatches = New Batches

    End Sub

    ''' <summary>
    ''' Like the other generic readers, but it stops when Import returns an empty line rather than
    ''' at end of stream.
    ''' </summary>
    Private Function ReadObvoNex_Evriren() As Boolean

        On Error GoTo errReadObvoNex_Evriren

        Dim oBatch As Batch
        Dim bNewBatch As Boolean
        Dim bObvoNex_Evriren As Boolean

        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile, False))

        Do While True
            bNewBatch = False
            bFileFromBank = False
            sStatusCode = "00"

            oBatch = oBatches.Add("")
            oBatch.objFile = oFile

            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bNewBatch = False

            ' An empty line returned by Import is the only exit from this loop.
            If Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If

        Loop

        bObvoNex_Evriren = AddInvoiceAmountOnBabelFile()

        Exit Function

errReadObvoNex_Evriren:
        Err.Raise(Err.Number, "ReadObvoNex_Evriren - BabelFile", Err.Description)

    End Function

    ''' <summary>
    ''' Reads a tagged fixed-width file by dispatching on the first four characters of each record.
    ''' Header records (MH00, MH01, MH10) set file and oCargo fields and then open a new batch,
    ''' which imports starting from the header line itself. Trailer records (MT00, MT01) add counts
    ''' and amounts to the file totals and fetch the next line. Any other tag is reported through
    ''' BabelImportError.
    ''' </summary>
    Private Function ReadCorporateFilePayments() As Boolean


        On Error GoTo errReadCorporateFilePayments

        ' New 17.02.2016
        ' This file type has a header/trailer
        ' Example of file:
        '       MH0099999999971 190000020123456789000000925017911209NOK000000                                 <CR><LF>
        '       MH101920000002DEBADV00000000997016030201234567891234567890ABCDEABCDEABCDEABCDEABCDEABCDEABCDEAB<CR><LF>
        '       MT00000899975163832003920701163832003920721000000040NOK0000000008243130920100002108372264
        '       MT00                                                                                         <CR><LF>
        '       MH0199999999971 19000002012345678900                                                         <CR><LF>
        ' Where rows with MT00 are of the type MH10 above
        '       rows with MH00 indicates start for file
        Dim oBatch As Batch
        Dim bNewBatch As Boolean
        Dim bGetNewBatch As Boolean
        Dim bBatchAdded As Boolean
        Dim sTmp As String
        ' Uses the reader specific to this format, not the generic record reader.
        sImportLineBuffer = ReadRecords.ReadCorporateFilePayments_Record(oFile)

        Do While True
            bGetNewBatch = False
            bNewBatch = False
            ' Mid$ is 1-based, so this takes the record tag from columns 1 to 4.
            sTmp = Mid$(sImportLineBuffer, 1, 4)
            If sTmp = "MH00" Then
                ' Start of file
                sStatusCode = "00"
                ' MH00 layout: receiver id in columns 13–22, account in 35–44 (trimmed), currency
                ' in 45–47.
                sIDENT_Receiver = Mid$(sImportLineBuffer, 13, 10)
                oCargo.I_Account = Trim$(Mid$(sImportLineBuffer, 35, 10))
                oCargo.MONCurrency = Mid$(sImportLineBuffer, 45, 3)
                bGetNewBatch = False
                bNewBatch = True

            ElseIf sTmp = "MH01" Then
                ' Start of batch (Debet)
                ' - There are no invoice amounts for Debet adviceses
                '   Only payamounts for each paymentinvoice
                If Mid$(sImportLineBuffer, 5, 6) = "DEBADV" Then
                    ' Typecode 02 - Debet Advice
                    sStatusCode = "02" ' Debet advice
                    ' For a DEBADV header, columns 11–12 hold the direction. "IN" marks incoming
                    ' payments, and any other value, including blanks, is treated as outgoing.
                    If Mid$(sImportLineBuffer, 11, 2) = "IN" Then
                        oCargo.PayType = "I" ' Incoming payments
                    Else
                        oCargo.PayType = "D" ' Outgoing payments
                    End If
                    sIDENT_Receiver = Mid$(sImportLineBuffer, 13, 10)
                    oCargo.I_Account = Trim$(Mid$(sImportLineBuffer, 27, 10))
                    ' Year, month and day are read from columns 37–40, 41–42 and 43–44 and joined
                    ' as yyyyMMdd. The same string is also stored as the payment date on oCargo.
                    dDATE_Production = vb_Utils.StringToDate(Mid$(sImportLineBuffer, 37, 4) & Mid$(sImportLineBuffer, 41, 2) & Mid$(sImportLineBuffer, 43, 2))
                    oCargo.DATE_Payment = Mid$(sImportLineBuffer, 37, 4) & Mid$(sImportLineBuffer, 41, 2) & Mid$(sImportLineBuffer, 43, 2)
                    oCargo.MONCurrency = Mid$(sImportLineBuffer, 48, 3)
                End If
                ' An MH01 record without DEBADV in columns 5–10 still opens a batch. In that case
                ' the status code and the oCargo fields keep their previous values.
                bGetNewBatch = False
                bNewBatch = True

            ElseIf sTmp = "MH10" Then
                ' New 18.09.2018
                ' Similar to Cheque clearing-files (Q, not H):
                ' Original: Batch header
                If Mid$(sImportLineBuffer, 11, 2) = "IN" Then
                    oCargo.PayType = "I" ' Incoming payments
                Else
                    oCargo.PayType = "D" ' Outgoing payments
                End If
                sIDENT_Receiver = Mid$(sImportLineBuffer, 13, 10)
                oCargo.MONCurrency = Mid$(sImportLineBuffer, 26, 3)
                ' Unlike MH00 and MH01, the MH10 account spans 35 characters from column 35, and
                ' the currency sits in columns 26–28.
                oCargo.I_Account = Trim$(Mid$(sImportLineBuffer, 35, 35))
                If Mid$(sImportLineBuffer, 5, 6) = "DEBADV" Then
                    ' Typecode 02 - Debet Advice
                    sStatusCode = "02" ' Debet advice
                    ' Only a DEBADV batch header sets status 02 and the dates, which come from
                    ' columns 73–80. Other MH10 headers reset the status to 00 and leave the
                    ' earlier dates in place.
                    dDATE_Production = vb_Utils.StringToDate(Mid$(sImportLineBuffer, 73, 4) & Mid$(sImportLineBuffer, 77, 2) & Mid$(sImportLineBuffer, 79, 2))
                    oCargo.DATE_Payment = Mid$(sImportLineBuffer, 73, 4) & Mid$(sImportLineBuffer, 77, 2) & Mid$(sImportLineBuffer, 79, 2)
                Else
                    ' Typecode 00 - ? ( Not confirmed by ZenmeTro)
                    sStatusCode = "00"
                End If
                bGetNewBatch = False
                bNewBatch = True
            ElseIf sTmp = "MT00" Then
                ' End of batch, batch-trailer, if exists
                nNo_Of_Records = nNo_Of_Records + Val(Mid$(sImportLineBuffer, 30, 7))
                nMON_InvoiceAmount = nMON_InvoiceAmount + TranslateSignedAmount(Mid$(sImportLineBuffer, 37, 15), BabelFiles.Bank.No_Bank_Specified, BabelFiles.FileType.Unknown)
                bAmountSetInvoice = True
                nMON_TransferredAmount = nMON_TransferredAmount + TranslateSignedAmount(Mid$(sImportLineBuffer, 37, 15), BabelFiles.Bank.No_Bank_Specified, BabelFiles.FileType.Unknown)
                bAmountSetTransferred = True

                ' The end-of-stream test comes before the read. A returned line shorter than five
                ' characters also ends the import, so trailing short or blank lines stop the loop.
                If oFile.AtEndOfStream = True Then
                    Exit Do
                End If

                sImportLineBuffer = ReadRecords.ReadCorporateFilePayments_Record(oFile)

                If Len(sImportLineBuffer) < 5 Then
                    Exit Do
                End If
                bGetNewBatch = False

            ElseIf sTmp = "MT01" Then
                ' End of batch, batch-trailer, if exists
                nNo_Of_Records = nNo_Of_Records + Val(Mid$(sImportLineBuffer, 5, 7))
                bAmountSetInvoice = True
                bAmountSetTransferred = True


                If oFile.AtEndOfStream = True Then
                    Exit Do
                End If

                sImportLineBuffer = ReadRecords.ReadCorporateFilePayments_Record(oFile)

                If Len(sImportLineBuffer) < 5 Then
                    Exit Do
                End If
                bGetNewBatch = False

            Else
                ' Rewritten 01.10.2018, must use errormessages from tabel
                BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-005", "", "", "", 0)
            End If

            ' The current status is copied onto oCargo after every record, so the batch created
            ' just below sees it.
            oCargo.StatusCode = sStatusCode
            If bGetNewBatch Then
                sImportLineBuffer = ReadRecords.ReadCorporateFilePayments_Record(oFile)
            End If
            ' Only header records reach this branch. The new batch imports from the header line
            ' and returns the next unread line, typically a trailer or the next header.
            If bNewBatch Then
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bBatchAdded = True
            End If

        Loop

        ' The invoice and transferred totals are both built after all batches and trailers have
        ' been processed.
        AddInvoiceAmountOnBabelFile()
        AddTransferredAmountOnBabelFile()

        Exit Function

errReadCorporateFilePayments:

        Err.Raise(Err.Number, "ReadCorporateFilePayments - BabelFile", Err.Description)

    End Function
    ''' <summary>
    ''' Same batch loop as the other generic readers, with a trimmed first line and an exit at end
    ''' of stream.
    ''' </summary>
    Private Function ReadZennolor_Oil() As Boolean

        On Error GoTo errReadZennolor_Oil

        Dim oBatch As Batch
        Dim bNewBatch As Boolean
        Dim bZennolor_Oil As Boolean

        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile, False))


        Do While True
            bNewBatch = False
            bFileFromBank = False
            sStatusCode = "00"

            oBatch = oBatches.Add("")
            oBatch.objFile = oFile

            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bNewBatch = False

            If oFile.AtEndOfStream = True Then
                Exit Do
            End If

        Loop

        bZennolor_Oil = AddInvoiceAmountOnBabelFile()

        Exit Function

errReadZennolor_Oil:
        Err.Raise(Err.Number, "ReadZennolor_Oil - BabelFile", Err.Description)

    End Function

    ''' <summary>
    ''' Same batch loop, but the first line is passed to Import untrimmed.
    ''' </summary>
    Private Function ReadVelreraBACS() As Boolean

        On Error GoTo errReadVelreraBACS

        Dim oBatch As Batch
        Dim bNewBatch As Boolean
        Dim bVelreraBACS As Boolean

        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        Do While True
            bNewBatch = False
            bFileFromBank = False
            sStatusCode = "00"

            oBatch = oBatches.Add("")
            oBatch.objFile = oFile

            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bNewBatch = False

            If oFile.AtEndOfStream = True Then
                Exit Do
            End If

        Loop

        bVelreraBACS = AddInvoiceAmountOnBabelFile()

        Exit Function

errReadVelreraBACS:
        Err.Raise(Err.Number, "ReadVelreraBACS - BabelFile", Err.Description)

    End Function
    ''' <summary>
    ''' Reads a card-reconciliation file by record tag. In this method bNewBatch means "read the
    ''' next line" and bGetNewBatch means "create a batch". Header records are skipped, each FH4
    ''' transaction record opens a batch that imports from that line, and each FT4 trailer is
    ''' checked against the most recent batch.
    ''' </summary>
    Private Function ReadSwedbank_CardReconciliation() As Boolean


        Dim sTmp As String
        Dim oBatch As Batch, nNoOfPayments As Double, nTotalAmount As Double
        Dim nBatchTotalAmount As Double, nNoOfPaymentsInFile As Double
        Dim oPayment As Payment
        Dim bNewBatch As Boolean
        Dim bGetNewBatch As Boolean
        Dim bBatchAdded As Boolean
        Dim j As Integer

        sImportLineBuffer = ReadRecords.ReadSwedbank_CardReconciliationRecord(oFile, "")

        Do While True

            bNewBatch = False
            ' Tags are trimmed, so three-character tags such as "FH1" match even when column 4 is
            ' a space.
            sTmp = Left$(sImportLineBuffer, 4).Trim

            If sTmp = "F000" Then
                ' FileHeader
                dDATE_Production = DateSerial(CInt("20" & Mid$(sImportLineBuffer, 113, 2)), CInt(Mid$(sImportLineBuffer, 116, 2)), CInt(Mid$(sImportLineBuffer, 119, 2)))
                bNewBatch = True
                bGetNewBatch = False

            ElseIf sTmp = "FH1" Then
                ' BatchHeader
                bNewBatch = True
                bGetNewBatch = False

            ElseIf sTmp = "FH2" Then
                ' MerchantNameBatchHeader
                bNewBatch = True
                bGetNewBatch = False

            ElseIf sTmp = "FH3" Then
                ' SellerNameBatchHeader
                bNewBatch = True
                bGetNewBatch = False

            ElseIf sTmp = "FH4" Then
                ' TransactionRecord
                bNewBatch = False
                bGetNewBatch = True

            ElseIf sTmp = "FT4" Then
                ' BatchTrailer
                bNewBatch = True
                bGetNewBatch = False

                ' CDbl parses using the current culture. Multiplying by 100 moves the stated total
                ' to minor units, so "1234.50" becomes 123450.
                nNoOfPaymentsInFile = CDbl(Mid$(sImportLineBuffer, 140, 11))
                nBatchTotalAmount = CDbl(Mid$(sImportLineBuffer, 152, 15)) * 100

                ' The comparison uses oBatch, the batch created from the latest FH4 record. A
                ' trailer appearing before any FH4 therefore has no batch to check against.
                nTotalAmount = oBatch.MON_InvoiceAmount
                nNoOfPayments = oBatch.Payments.Count

                ' A count mismatch throws, which ends the whole import.
                If nNoOfPaymentsInFile <> nNoOfPayments Then
                    Throw New System.Exception("ReadSwedbank_CardReconciliation" & vbCrLf & "10999: The total number of payments stated on the batch differs from the number of payments imported." & vbCrLf & "The number of payments stated:     " & nNoOfPayments.ToString & vbCrLf & "The number of payments imported: " & nNoOfPaymentsInFile.ToString & vbCrLf & "Filename:   " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates")
                End If
                ' An amount mismatch also throws, with both amounts formatted using "." and "," as
                ' separators.
                If Not IsEqualAmount(nTotalAmount, nBatchTotalAmount) Then
                    Throw New System.Exception("ReadSwedbank_CardReconciliation" & vbCrLf & "10999: The total amount of payments stated on the batch differs from the total amount of payments imported." & vbCrLf & "The total amount stated:     " & ConvertFromAmountToString(nTotalAmount, ".", ",") & vbCrLf & "The total amount imported: " & ConvertFromAmountToString(nBatchTotalAmount, ".", ",") & vbCrLf & "Filename:   " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates")
                End If
            ElseIf sTmp = "F999" Then
                ' FileTrailer
                If oFile.AtEndOfStream Then
                    Exit Do
                End If
                bNewBatch = True

            Else
                ' Not an F-record, check the file manually
                BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-009", "", "", "", 0)
                ' Unknown records are reported, and the loop stops only if the stream has ended.
                If oFile.AtEndOfStream Then
                    Exit Do
                End If

            End If

            ' Advances past the record that was just handled. This runs for the F000, FH1–FH3, FT4
            ' and F999 tags.
            If bNewBatch Then
                sImportLineBuffer = ReadRecords.ReadSwedbank_CardReconciliationRecord(oFile, "")
            End If

            ' The batch starts its import on the FH4 line still in the buffer. The line it
            ' returns, usually a trailer or the next FH4, is examined on the next pass.
            If bGetNewBatch Then
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile

                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                bBatchAdded = True
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            End If
        Loop

        'ALWAYS add invoice amount (invoices and payments)
        AddInvoiceAmountOnBabelFile()

    End Function
    ''' <summary>
    ''' Reads a CSV file into batches that all get status 02 and today's date as their production
    ''' date. A file that is empty, or whose first line is empty, produces no batches and no totals.
    ''' </summary>
    Private Function ReadCommerzbank_CSV_Incoming() As Boolean


        Dim oBatch As Batch
        Dim bNewBatch As Boolean
        Dim bGetNewBatch As Boolean
        Dim bBatchAdded As Boolean


        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        If oFile.AtEndOfStream AndAlso sImportLineBuffer = "" Then
            ' csv-file does not contain any data
        ElseIf sImportLineBuffer = "" Then
            ' Exit sub, no OCR-lines
        Else
            Do While True
                bNewBatch = False
                bGetNewBatch = True

                ' Builds today's date from its year, month and day parts, leaving the time of day
                ' out.
                dDATE_Production = DateSerial(CInt(Format(Now, "yyyy")), CInt(Format(Now, "MM")), CInt(Format(Now, "dd")))
                If bGetNewBatch Then
                    oBatch = oBatches.Add("")
                    oBatch.objFile = oFile

                    oBatch.VB_Profile = oProfile
                    oBatch.ImportFormat = iImportFormat
                    ' Typecode 02 - Debet Advice
                    oBatch.StatusCode = "02"
                    bBatchAdded = True
                    sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                End If

                ' End of stream is checked after Import, so a batch is always created for the
                ' first non-empty line.
                If oFile.AtEndOfStream Then
                    Exit Do
                ElseIf sImportLineBuffer = "" Then
                    Exit Do
                End If
            Loop

            AddInvoiceAmountOnBabelFile()

        End If

    End Function
    ''' <summary>
    ''' Same flow as the Commerzbank reader, with two differences. It stops whenever the stream has
    ''' ended after the first read, even if that line holds data. It also skips one column-header
    ''' line.
    ''' </summary>
    Private Function ReadSG_CSV_Incoming() As Boolean

        Dim oBatch As Batch
        Dim bNewBatch As Boolean
        Dim bGetNewBatch As Boolean
        Dim bBatchAdded As Boolean

        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        If oFile.AtEndOfStream Then
            ' csv-file does not contain any data
            ' 22.12.2017 Does SG have such files ?
        ElseIf sImportLineBuffer = "" Then
            ' Exit sub, no OCR-lines
            ' 22.12.2017 Does SG have such files ?
        Else
            If sImportLineBuffer.Length > 10 Then
                ' Under Option Compare Text this match ignores case. The length test ensures the
                ' 8-character Substring cannot run past the end of the line.
                If sImportLineBuffer.Substring(0, 8) = "BIC CODE" Then
                    ' Read one "line extra, Header";
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                End If
            End If
            Do While True
                bNewBatch = False
                bGetNewBatch = True

                dDATE_Production = DateSerial(CInt(Format(Now, "yyyy")), CInt(Format(Now, "MM")), CInt(Format(Now, "dd")))
                If bGetNewBatch Then
                    oBatch = oBatches.Add("")
                    oBatch.objFile = oFile

                    oBatch.VB_Profile = oProfile
                    oBatch.ImportFormat = iImportFormat
                    ' Typecode 02 - Debet Advice
                    oBatch.StatusCode = "02"
                    bBatchAdded = True
                    sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                End If

                ' The loop ends when the stream is exhausted or when Import hands back an empty
                ' line.
                If oFile.AtEndOfStream Then
                    Exit Do
                ElseIf sImportLineBuffer = "" Then
                    Exit Do
                End If
            Loop

            ' Totals the invoice amounts of every batch created by this reader.
            AddInvoiceAmountOnBabelFile()

        End If

    End Function
#End Region

End Class
