Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Public Class BabelFile

#Region "Private (local) variables to store BabelFile Property values in"
    '    -----------------------------------------------------------
    '    Local variable(s) to hold property value(s)
    '    -----------------------------------------------------------
    '09.11.2021 - Inserted next Var

#End Region

    Private Function ReadBACSforLANDANIX() As Boolean
        Dim bTheEnd As Boolean
        Dim bAccumulateThisBatch As Boolean

        'XNET - 29.10.2013 - New Code
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        'XNET - 29.10.2013 - End New Code

        Do
            'XNET - 14.12.2010 - Moved next 2 lines inside Do loop
            Dim oBatch As Batch

            bAccumulateThisBatch = False
            bFileFromBank = False
            sStatusCode = "00"
            ' Each pass adds a new batch and feeds it the line left over from the previous Import.
            ' The loop stops at end of stream, on an empty buffer, or on "ERROR".
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            'Added 21.03.2020 - New version using BB - statuscode
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bAccumulateThisBatch = False
        Loop While Not oFile.AtEndOfStream And Len(sImportLineBuffer) > 0 And Not sImportLineBuffer = "ERROR"

        ' Totals are added once, after all batches are read.
        bTheEnd = AddInvoiceAmountOnBabelFile()
    End Function
    Private Function ReadFirst_Union_ACH() As Boolean
        ' Picks up data from first line, and assume that all lines 1-file
        ' will have same information
        Dim oBatch As Batch
        Dim nHash As Double
        Dim nNo_Of_Records As Integer
        Dim bTheEnd As Boolean
        Dim bAccumulateThisBatch As Boolean
        Dim nTempValue1 As Double
        Dim nTempValue2 As Double
        Dim bReturn As Boolean

        bTheEnd = False
        ' Read first line, but do not add to array
        sImportLineBuffer = ReadRecords.ReadFirst_Union_ACHRecord(oFile)

        Do While True
            bAccumulateThisBatch = False ' True if payment, (index - is not accumulated

            Select Case Trim$(Mid$(sImportLineBuffer, 1, 1))
                Case "1" 'Start record
                    sIDENT_Receiver = RTrim(Mid$(sImportLineBuffer, 4, 10))
                    ' RTrim keeps any leading space, and the receiver field must begin with a
                    ' space or an error is reported.
                    If Left$(sIDENT_Receiver, 1) <> " " Then
                        BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10025-040", RTrim(Mid$(sImportLineBuffer, 4, 10)))
                    End If

                    sIDENT_Sender = Trim$(Mid$(sImportLineBuffer, 14, 10))
                    ' The origin field must begin with 1, 3 or 9.
                    If Left$(sIDENT_Sender, 1) <> "1" Then
                        If Left$(sIDENT_Sender, 1) <> "3" Then
                            If Left$(sIDENT_Sender, 1) <> "9" Then 'CODE added 12.11.2009
                                BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10025-041", Mid$(sImportLineBuffer, 14, 10), "Immediate Origin")
                            End If
                        End If
                    End If

                    ' The date is YYMMDD in positions 24-29. The year gets a "20" prefix, so only
                    ' years 2000-2099 can be produced.
                    dDATE_Production = DateSerial("20" & Mid$(sImportLineBuffer, 24, 2), Mid$(sImportLineBuffer, 26, 2), Mid$(sImportLineBuffer, 28, 2))
                    sStatusCode = "00"
                    bAccumulateThisBatch = True
                Case "5" 'Batch
                    oBatch = oBatches.Add("")
                    oBatch.objFile = oFile
                    oBatch.VB_Profile = oProfile
                    oBatch.ImportFormat = iImportFormat
                    ' Import consumes the batch's lines and returns the first line it did not use.
                    ' bAccumulateThisBatch stays False, so that line is not overwritten by another
                    ' read.
                    sImportLineBuffer = oBatch.Import(sImportLineBuffer)

                    bAccumulateThisBatch = False
                Case "9" 'End - NO filter on company
                    ' A line made only of 9s is padding at the end of the file, so no totals or
                    ' checks are run on it.
                    If Len(Replace(sImportLineBuffer, "9", "")) = 0 Then
                        'Do nothing - An erroneously blank line at end of file
                    Else
                        ' Add to total and linebuffer will contain 9-record
                        If (sStatusCode = "00" And Not bFileFromBank) Or StatusCode = "01" Then
                            ' no transactions imported
                            bReturn = AddInvoiceAmountOnBabelFile()
                        Else
                            bReturn = AddInvoiceAmountOnBabelFile()
                            bReturn = AddTransferredAmountOnBabelFile()
                        End If

                        ' Hash total no matching with all groups in file
                        nNo_Of_Records = 0
                        nHash = 0
                        For Each oBatch In Me.Batches
                            nNo_Of_Records = nNo_Of_Records + oBatch.No_Of_Records
                            nHash = nHash + Val(oBatch.Version)
                            ' Version is read for the hash before it is cleared here, so keep this
                            ' order. Once cleared, it no longer shows in printed output.
                            oBatch.Version = "" '15.10.2019 - Only used for Hashtotal, not tobe printed
                        Next oBatch

                        ' Positions 14-21 of the trailer must equal the sum of No_Of_Records over
                        ' every batch in the file, not just the last one.
                        If CDbl(Val(Mid$(sImportLineBuffer, 14, 8))) <> nNo_Of_Records Then 'No_Of_Records = NoOfTransactions
                            BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "11006-025", Trim$(Str(nNo_Of_Records)), Mid$(sImportLineBuffer, 14, 8))
                        End If

                        ' The hash is the sum of Val(Version) over all batches, left-padded with
                        ' zeros and cut to its rightmost 10 digits. For example, a sum of
                        ' 123456789012 is compared as "3456789012" against positions 22-31.
                        If Mid$(sImportLineBuffer, 22, 10) <> Right$(vb_Utils.PadLeft(Trim$(Str(nHash)), 10, "0"), 10) Then
                            BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "11007-025", Right$(vb_Utils.PadLeft(Trim$(Str(nHash)), 10, "0"), 10), Mid$(sImportLineBuffer, 22, 10))
                        End If

                        ' The trailer holds one amount in positions 32-43 and another in 44-55,
                        ' and the second minus the first must equal nMON_InvoiceAmount. For
                        ' example, 1000 and 1500 give 500.
                        nTempValue1 = Val(Mid$(sImportLineBuffer, 32, 12))
                        nTempValue2 = Val(Mid$(sImportLineBuffer, 44, 12))
                        ' 23.01.2008 Changed sign
                        If nTempValue2 - nTempValue1 <> nMON_InvoiceAmount Then
                            'XNET - 02.07.2013 - Set Filenamein, was optional in most BabelError.BabelImportError calls.
                            BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10048-025", Trim$(Str(nTempValue1)), Trim$(Str(nTempValue2 - nTempValue1)))
                        End If

                        'XNET - 14.12.2010 - Changed next IF
                        'had Me.Cargo.Count
                        If CDbl(Val(Mid$(sImportLineBuffer, 2, 6))) <> Me.Batches.Count Then
                            'XNET - 02.07.2013 - Set Filenamein, was optional in most BabelError.BabelImportError calls.
                            BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10044-025", Trim$(Str(Me.Batches.Count)), Mid$(sImportLineBuffer, 2, 6))
                        End If
                    End If
                    bAccumulateThisBatch = True

                ' An empty buffer means a blank line or end of data. Reading stops without a
                ' trailer check.
                Case ""
                    ' blank line, stop reading
                    Exit Do
                Case Else
                    ' An unknown record type reports an error and stops reading, so no later lines
                    ' are imported.
                    BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10025-001")
                    Exit Do
            End Select
            If bTheEnd Then
                Exit Do
            End If
            If bAccumulateThisBatch Then
                ' Read a new line only when the current record was fully handled here. After a
                ' batch, the buffer already holds the next record.
                sImportLineBuffer = ReadRecords.ReadFirst_Union_ACHRecord(oFile)
            End If

            ' stop after the last line in the file
            If oFile.AtEndOfStream Then
                ' The flag is tested only at the top of the next pass, so the line just read is
                ' still processed once before the loop exits.
                bTheEnd = True
            End If
        Loop
    End Function
    Private Function ReadCaltetia() As Boolean

        ' Picks up data from first line, and assume that all lines 1-file
        ' will have same information
        Dim oBatch As Batch
        Dim bTheEnd As Boolean
        Dim bAccumulateThisBatch As Boolean

        sImportLineBuffer = ReadRecords.ReadCaltetiaRecord(oFile)

        Do
            'XNET - 14.12.2010 - Moved next line to top of Do loop
            bAccumulateThisBatch = False
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            'Added 08.01.2020 - New version using BB - statuscode
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bAccumulateThisBatch = False
        Loop While Not oFile.AtEndOfStream And Len(sImportLineBuffer) > 0 And Not sImportLineBuffer = "ERROR"

        bTheEnd = AddInvoiceAmountOnBabelFile()
    End Function
    Private Function ReadMELREMEX_Paleggstrekk() As String

        ' Picks up data from first line, and assume that all lines 1-file
        ' will have same information
        Dim oBatch As Batch
        Dim bTheEnd As Boolean
        Dim bAccumulateThisBatch As Boolean

        sImportLineBuffer = ReadRecords.ReadExcelRecord(oFile)
        ' Option Compare Text makes this match case-insensitive. Only one heading line is skipped.
        If Left$(sImportLineBuffer, 6) = "Organi" Then
            'Skip the heading line, 6 first letters
            sImportLineBuffer = ReadRecords.ReadExcelRecord(oFile)
        End If

        Do
            'XNET - 14.12.2010 - Moved next lines to top of Do loop 
            bAccumulateThisBatch = False
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            'Added 21.04.2020 - New version using BB - statuscode
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bAccumulateThisBatch = False

            ' "ERROR" from Import stops the loop and is passed back to the caller. Any other
            ' result returns "".
            If sImportLineBuffer = "ERROR" Then
                ReadMELREMEX_Paleggstrekk = "ERROR"
                Exit Do
            Else
                ReadMELREMEX_Paleggstrekk = ""
            End If
        Loop While Not oFile.AtEndOfStream And Len(sImportLineBuffer) > 0

        bTheEnd = AddInvoiceAmountOnBabelFile()

    End Function
    Private Function Read3M_Reiseregning() As String
        Dim oBatch As Batch
        Dim bTheEnd As Boolean
        Dim bAccumulateThisBatch As Boolean

        'XNET - 29.10.2013 - New Code
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        'XNET - 29.10.2013 - End New Code

        Do
            'XNET - 14.12.2010 - Moved next 2 lines inside Do loop
            bAccumulateThisBatch = False
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            'New
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bAccumulateThisBatch = False

            ' "ERROR" from Import stops the loop and is passed back to the caller. Any other
            ' result returns "".
            If sImportLineBuffer = "ERROR" Then
                Read3M_Reiseregning = "ERROR"
                Exit Do
            Else
                Read3M_Reiseregning = ""
            End If
        Loop While Not oFile.AtEndOfStream And Len(sImportLineBuffer) > 0

        bTheEnd = AddInvoiceAmountOnBabelFile()
    End Function
    Private Function ReadWelteRix() As Boolean

        ' Picks up data from first line, and assume that all lines 1-file
        ' will have same information
        Dim oBatch As Batch
        Dim bTheEnd As Boolean
        Dim bAccumulateThisBatch As Boolean

        ' Must differ between files
        sImportLineBuffer = ReadRecords.ReadWelteRixRecord(oFile)

        Do While True
            'XNET - 14.12.2010 - Moved next 5 lines inside Do loop
            bAccumulateThisBatch = False
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            'New
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bAccumulateThisBatch = False

            ' Both end of stream and an empty buffer end the loop. An "ERROR" result also ends it.
            If oFile.AtEndOfStream Or Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
        Loop

        bTheEnd = AddInvoiceAmountOnBabelFile()
    End Function
End Class
