' Each function reads one import format into this BabelFile. The pattern is the same throughout:
' fetch a first record with a ReadRecords reader, then repeatedly add a Batch to oBatches, give it
' the shared file, profile, import format and status code, and let Batch.Import consume records.
' Import returns the first line it did not use, and sImportLineBuffer carries that lookahead line
' into the next batch and finally back to the caller. Some readers first parse a header line into
' oCargo or class fields, and one checks trailer totals against what the batches imported. Option
' Compare Text makes the "=" comparisons below, such as the "ERROR" test, case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class BabelFile
    ''' <summary>
    ''' Unlike the other readers, this one reads a fresh record at the top of every pass, so the
    ''' line returned by Import is only kept if the loop then ends and the function returns it.
    ''' </summary>
    Private Function ReadQuatetro_Norge() As String
        Dim oBatch As valdeNia.Batch
        Dim bMORE As Boolean
        Dim bNewBatch As Boolean

        ' The condition is tested before the body, so a file already at its end creates no batch.
        Do While (Not oFile.AtEndOfStream)

            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

            bNewBatch = False
            ' bFileFromBank and sStatusCode are shared class fields, reset for every batch so each
            ' new batch starts with status "00".
            bFileFromBank = False
            sStatusCode = "00"
            ' The empty key adds the batch without a lookup key, so repeated adds do not collide.
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode

            ' Import reads on from the shared oFile and returns the next line that does not belong
            ' to this batch.
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bNewBatch = False
            If oFile.AtEndOfStream = True Then
                Exit Do
            End If
        Loop

        ' Called once, after all batches exist, so it works over the complete batch collection.
        bMORE = AddInvoiceAmountOnBabelFile()

        ReadQuatetro_Norge = sImportLineBuffer
    End Function
    ''' <summary>
    ''' The first line is read before the loop, and after that the line returned by Import feeds the
    ''' next batch. If the file has only one line, AtEndOfStream is already true and no batch is
    ''' built.
    ''' </summary>
    Private Function ReadIxvaLio() As String
        'We have to read the first line here and then read the rest in Scabatch
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        Dim oBatch As valdeNia.Batch
        Dim bNewBatch As Boolean
        Dim bMORE As Boolean

        Do While (Not oFile.AtEndOfStream)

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

        bMORE = AddInvoiceAmountOnBabelFile()

        ReadIxvaLio = sImportLineBuffer
    End Function
    ''' <summary>
    ''' This reader first searches for a report header, then builds batches. For the NCPHR114 report
    ''' it also counts payments and amounts so it can check them against the GRAND TOTALS line.
    ''' </summary>
    Private Function ReadNCLFile() As String
        Dim oBatch As valdeNia.Batch
        Dim bNewBatch As Boolean
        Dim bMORE As Boolean
        Dim nNumberOfPayments As Integer = 0
        Dim nTotalAmount As Double = 0
        Dim nTotals As Integer
        Dim nTotal As Double
        Dim sTotals As String

        ' Scans line by line until a "REPORT ID" line names one of the two known reports. If the
        ' file ends first, the second loop never runs and no batch is created.
        Do
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, True)
            If oFile.AtEndOfStream Then
                Exit Do
            End If
            ' InStr returns the match position or 0, and CBool turns any position above 0 into
            ' True.
            If CBool(InStr(1, sImportLineBuffer, "REPORT ID")) Then
                If CBool(InStr(1, sImportLineBuffer, "AP-PA026")) Then
                    ' New line on specific file 27.06.2011;
                    ' Format identified, move to "read main file"
                    Exit Do
                End If
                If CBool(InStr(1, sImportLineBuffer, "NCPHR114")) Then
                    ' New line on specific file 27.06.2011;
                    ' Format identified, move to "read main file"
                    Exit Do
                End If
            End If
        Loop

        'We have found and read line from this specific format

        Do While Not oFile.AtEndOfStream
            'Special for some fields in BabelFiles

            If CBool(InStr(1, sImportLineBuffer, "AP-PA026")) Then
                ' When the buffer still holds an AP-PA026 header, that line is skipped and the
                ' next one goes to the batch. oCargo.Special tells later code which report is
                ' being read.
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, True)
                oCargo.Special = "AP-PA026"
                ' New line on specific file 27.06.2011;
            ElseIf CBool(InStr(1, sImportLineBuffer, "NCPHR114")) Then
                ' For NCPHR114, the line after the header is either data for a batch or the start
                ' of the totals section.
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, True)

                ' If "Totaler", we assume end of record (empty line any day, but
                ' seems like a value totals is put there instead......
                If UCase(Left(LTrim(sImportLineBuffer), 6)) = "TOTALS" Then
                    ' Skips the subtotal lines until the GRAND TOTALS line. If the file ends
                    ' first, the buffer holds the last line read.
                    While Not (InStr(1, sImportLineBuffer, "GRAND TOTALS") > 0 Or oFile.AtEndOfStream)
                        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, True)
                    End While
                    ' Validation runs only on a non-empty line. Otherwise the code falls through
                    ' and builds a batch from that line.
                    If Not EmptyString(sImportLineBuffer) Then

                        ' Val reads the leading number from column 109 onward, for example "12   "
                        ' gives 12. Option Strict Off lets the Double go into the Integer.
                        nTotals = Val(Mid(sImportLineBuffer, 109))
                        ' nNumberOfPayments is only summed for NCPHR114 batches, so this count is
                        ' checked against those batches alone.
                        If nTotals <> nNumberOfPayments Then
                            ' Raising error 10999 aborts the whole import, and the message shows
                            ' both counts and the input filename.
                            Err.Raise(10999, "ReadNCLFile", "The total number of payments stated on the file differs from the number of payments imported." & vbCrLf & "The number of payments stated:     " & Str(nTotals) & vbCrLf & "The number of payments imported: " & Str(nNumberOfPayments) & vbCrLf & "Filename:   " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates")
                        End If
                        ' The stated grand total is taken from the 25 characters starting at
                        ' column 52, trimmed, and parsed with the separators given to
                        ' ConvertToAmount.
                        sTotals = Trim(Mid(sImportLineBuffer, 52, 25))
                        nTotal = ConvertToAmount(sTotals, ",", ".", True, False)

                        ' This is an exact comparison, so any difference between the stated total
                        ' and the summed batch amounts raises error 10999.
                        If nTotal <> nTotalAmount Then
                            Err.Raise(10999, "ReadNCLFile", "The grand total amount of payments stated differs from the total amount of payments imported." & vbCrLf & "The total amount stated:     " & ConvertFromAmountToString(nTotal, ".", ",") & vbCrLf & "The total amount imported: " & ConvertFromAmountToString(nTotalAmount, ".", ",") & vbCrLf & "Filename:   " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates")
                        End If
                        ' After a successful check the loop ends, so the GRAND TOTALS line is
                        ' never passed to a batch and becomes the returned buffer.
                        Exit Do
                    End If

                Else
                    ' A non-totals line marks the file as NCPHR114. That switches on the payment
                    ' and amount tally below, and this line is what Import receives.
                    oCargo.Special = "NCPHR114"
                End If
            End If

            ' Batch setup is the same as in the other readers: fresh status "00", then the shared
            ' file, profile and format are given to the new batch.
            bNewBatch = False
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode

            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            ' Special check 09.05.2019
            If oCargo.Special = "NCPHR114" Then
                ' Running totals for the GRAND TOTALS check. For example, batches with 3 and 5
                ' payments give 8, and that must equal the number read at column 109.
                nNumberOfPayments = nNumberOfPayments + oBatch.Payments.Count()
                nTotalAmount = nTotalAmount + oBatch.MON_InvoiceAmount
            End If


            bNewBatch = False
            ' If the file ends without a GRAND TOTALS line, no total check is ever made.
            If oFile.AtEndOfStream = True Then
                Exit Do
            End If
        Loop

        bMORE = AddInvoiceAmountOnBabelFile()

        ReadNCLFile = sImportLineBuffer
    End Function
    ''' <summary>
    ''' Uses the same read-first-then-loop pattern as ReadIxvaLio, with the line returned by Import
    ''' carried into the next batch.
    ''' </summary>
    Private Function ReadTormefenSingaporeSalary() As String
        'We have to read the first line here and then read the rest in Scabatch
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        Dim oBatch As valdeNia.Batch
        Dim bNewBatch As Boolean
        Dim bMORE As Boolean

        Do While (Not oFile.AtEndOfStream)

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

        bMORE = AddInvoiceAmountOnBabelFile()

        ReadTormefenSingaporeSalary = sImportLineBuffer
    End Function
    ''' <summary>
    ''' Same pattern as ReadTormefenSingaporeSalary, but it also stops when Import returns an empty
    ''' buffer.
    ''' </summary>
    Private Function ReadOPrivolorSingaporeSalary() As String
        'We have to read the first line here and then read the rest in Scabatch
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        Dim oBatch As valdeNia.Batch
        Dim bNewBatch As Boolean
        Dim bMORE As Boolean

        Do While (Not oFile.AtEndOfStream)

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
            ' An empty buffer ends the loop even if lines remain, so no batch is created from a
            ' blank line.
            If oFile.AtEndOfStream = True Or EmptyString(sImportLineBuffer) Then
                Exit Do
            End If
        Loop

        bMORE = AddInvoiceAmountOnBabelFile()

        ReadOPrivolorSingaporeSalary = sImportLineBuffer
    End Function
    ''' <summary>
    ''' The first record is a header whose fields are copied onto the shared oCargo before any batch
    ''' is created.
    ''' </summary>
    Private Function ReadCydazoSG_Salary() As String
        'We have to read the first line here and then read the rest in Scabatch
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        ' Fixed columns: account from 19 (8 characters), reference from 30 (12 characters),
        ' payment date from 58 (8 characters), stored as text.
        oCargo.I_Account = Mid(sImportLineBuffer, 19, 8)
        oCargo.REF = Mid(sImportLineBuffer, 30, 12)
        oCargo.DATE_Payment = Mid(sImportLineBuffer, 58, 8)

        'First read away lines not to be used
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        Dim oBatch As valdeNia.Batch
        Dim bNewBatch As Boolean
        Dim bMORE As Boolean
        Do While (Not oFile.AtEndOfStream)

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


        bMORE = AddInvoiceAmountOnBabelFile()

        ReadCydazoSG_Salary = sImportLineBuffer
    End Function
    ''' <summary>
    ''' The first record comes from ReadExcelRecord. Because this Do has no entry test, at least one
    ''' batch is created even if the file ends right after that read.
    ''' </summary>
    Private Function ReadPELVABEXFile() As String
        sImportLineBuffer = ReadRecords.ReadExcelRecord(oFile)

        Dim oBatch As valdeNia.Batch
        Dim bNewBatch As Boolean
        Dim bMORE As Boolean

        Do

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
            ' End of stream is the only exit, so an empty line from Import still starts another
            ' batch.
            If oFile.AtEndOfStream = True Then
                Exit Do
            End If
        Loop

        bMORE = AddInvoiceAmountOnBabelFile()

        ReadPELVABEXFile = sImportLineBuffer
    End Function
    ''' <summary>
    ''' Excel-based like ReadPELVABEXFile, but the loop also stops on an empty buffer or on the
    ''' "ERROR" marker from Import.
    ''' </summary>
    Private Function ReadeCommerce_Logistics() As String
        sImportLineBuffer = ReadRecords.ReadExcelRecord(oFile)

        Dim oBatch As valdeNia.Batch
        Dim bNewBatch As Boolean
        Dim bMORE As Boolean

        Do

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
            If oFile.AtEndOfStream = True Or Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
            ' Option Compare Text makes this match "error" in any case.
            If sImportLineBuffer = "ERROR" Then 'Raised in ScaBatch if the message read is an error message (EC-error)
                Exit Do
            End If

        Loop

        bMORE = AddInvoiceAmountOnBabelFile()

        ReadeCommerce_Logistics = sImportLineBuffer
    End Function
    ''' <summary>
    ''' Reads Danske Bank TeleService payments. Batches are built only when the first record is
    ''' non-empty and lacks the no-payments phrase, and a warning is shown whenever no batches were
    ''' read.
    ''' </summary>
    Private Function ReadDanskeBankTeleService() As String
        Dim oBatch As valdeNia.Batch
        Dim bNewBatch As Boolean
        Dim bMORE As Boolean
        Dim bFindCMM As Boolean
        Dim bQuotedCMM As Boolean
        Dim bReturnValue As Boolean = True

        sImportLineBuffer = ReadRecords.ReadDanskeBankTeleServiceRecord(oFile)

        ' If first record = "Ingen indbetalinger registreret"
        bFindCMM = True
        ' A non-empty first record without the phrase means real data, so bReturnValue is cleared.
        ' Both the phrase and an empty record turn off batch reading and leave the warning on.
        If Len(sImportLineBuffer) > 0 Then
            If InStr(1, sImportLineBuffer, "Ingen indbetalinger registreret", CompareMethod.Text) > 0 Then
                bFindCMM = False
            Else
                bReturnValue = False
            End If
        Else
            bFindCMM = False
        End If

        If bFindCMM Then
            Do
                ' Read the "Header - lines
                If Left(sImportLineBuffer, 5) = """CMM""" Then
                    ' quoted line with "CMM"
                    bQuotedCMM = True
                ElseIf Left(sImportLineBuffer, 3) = "CMM" Then
                    ' not quoted line with CMM
                    bQuotedCMM = False
                Else
                    bQuotedCMM = True
                End If

                If bQuotedCMM Then
                    ' For quoted lines the file id is the third comma-separated field. For
                    ' unquoted lines it is the 10 characters starting at column 19.
                    sFile_ID = xDelim(sImportLineBuffer, ",", 3, "", "", "")
                Else
                    sFile_ID = Mid(sImportLineBuffer, 19, 10)
                End If

                bNewBatch = False
                bFileFromBank = False
                ' These batches get status "02" instead of the "00" used by the other readers.
                sStatusCode = "02"   'We are only interested in Invalid Giro
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode

                sImportLineBuffer = oBatch.Import(sImportLineBuffer)

                bNewBatch = False
                If oFile.AtEndOfStream = True Or Len(sImportLineBuffer) = 0 Then
                    Exit Do
                End If
                If sImportLineBuffer = "ERROR" Then 'Raised in ScaBatch if the message read is an error message (EC-error)
                    Exit Do
                End If
            Loop
            ' Transferred amount is set from the invoice amount, which must happen after
            ' AddInvoiceAmountOnBabelFile has produced that sum. Both steps run only when batches
            ' were read.
            bMORE = AddInvoiceAmountOnBabelFile()
            ' 16.07.2019 - set nMON_TransferredAmount -> nMON_InvoiceAmount;
            nMON_TransferredAmount = nMON_InvoiceAmount
        End If


        ' bReturnValue is still True only when the first record was empty or held the no-payments
        ' phrase, so the warning appears exactly when nothing was read.
        If bReturnValue Then
            MsgBox("Ingen innbetalinger lest inn fra fil" & " - Sjekk format (DanskeBank Teleservice) !", vbExclamation)
        End If

        ReadDanskeBankTeleService = sImportLineBuffer
    End Function
    ''' <summary>
    ''' Standard batch loop using ReadDanskeBankLokaleDanskeRecord. It stops on end of stream, an
    ''' empty buffer or "ERROR".
    ''' </summary>
    Private Function ReadDanskeBankLokaleDanske() As String
        Dim oBatch As valdeNia.Batch
        Dim bNewBatch As Boolean
        Dim bMORE As Boolean

        sImportLineBuffer = ReadRecords.ReadDanskeBankLokaleDanskeRecord(oFile)

        Do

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
            If oFile.AtEndOfStream = True Or Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
            If sImportLineBuffer = "ERROR" Then 'Raised in ScaBatch if the message read is an error message (EC-error)
                Exit Do
            End If

        Loop

        bMORE = AddInvoiceAmountOnBabelFile()

        ReadDanskeBankLokaleDanske = sImportLineBuffer
    End Function
    ''' <summary>
    ''' Sydbank reader: an optional IB first record supplies the production date, then the usual
    ''' batch loop runs.
    ''' </summary>
    Private Function ReadSydbank() As String
        Dim oBatch As valdeNia.Batch
        Dim bNewBatch As Boolean
        Dim bMORE As Boolean
        Dim dtmp As String

        sImportLineBuffer = ReadRecords.ReadSydbankDanskeRecord(oFile)
        'First test if batch is IB
        If xDelim(sImportLineBuffer, ",", 1, """", "", "") = "IB000000000000" Then
            dtmp = xDelim(sImportLineBuffer, ",", 2, """", "", "")
            ' The second field is read as yyyymmdd: four digits for the year, then two each for
            ' month and day. A non-numeric part makes CInt throw.
            dDATE_Production = DateSerial(CInt(Left(dtmp, 4)), CInt(Mid(dtmp, 5, 2)), CInt(Right(dtmp, 2)))
        End If
        ' The second read happens whether or not the IB record was present, so the first record is
        ' never handed to a batch.
        sImportLineBuffer = ReadRecords.ReadSydbankDanskeRecord(oFile)
        Do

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
            If oFile.AtEndOfStream = True Or Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
            If sImportLineBuffer = "ERROR" Then 'Raised in ScaBatch if the message read is an error message (EC-error)
                Exit Do
            End If

        Loop

        bMORE = AddInvoiceAmountOnBabelFile()

        ReadSydbank = sImportLineBuffer
    End Function
    ''' <summary>
    ''' Same loop as ReadDanskeBankLokaleDanske, with ReadFentaNorRecord supplying the first record.
    ''' </summary>
    Private Function ReadFentaNor() As String
        Dim oBatch As valdeNia.Batch
        Dim bNewBatch As Boolean
        Dim bMORE As Boolean

        sImportLineBuffer = ReadRecords.ReadFentaNorRecord(oFile)

        Do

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
            If oFile.AtEndOfStream = True Or Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
            If sImportLineBuffer = "ERROR" Then 'Raised in ScaBatch if the message read is an error message (EC-error)
                Exit Do
            End If

        Loop

        bMORE = AddInvoiceAmountOnBabelFile()

        ReadFentaNor = sImportLineBuffer
    End Function
    ''' <summary>
    ''' Same loop as ReadFentaNor. ReadNSARecord supplies the first record, and the batch layer
    ''' parses the record kinds named below.
    ''' </summary>
    Private Function ReadNSA() As String
        Dim oBatch As valdeNia.Batch
        Dim bNewBatch As Boolean
        Dim bMORE As Boolean

        ' 06.03.2018 - New format
        ' Nets = UTBET
        ' IB = Combined in PelnoVik
        ' OD = Avdragsoppdrag, sales
        sImportLineBuffer = ReadRecords.ReadNSARecord(oFile)

        Do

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
            If oFile.AtEndOfStream = True Or Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
            If sImportLineBuffer = "ERROR" Then 'Raised in ScaBatch if the message read is an error message (EC-error)
                Exit Do
            End If

        Loop

        bMORE = AddInvoiceAmountOnBabelFile()

        ReadNSA = sImportLineBuffer
    End Function
    ''' <summary>
    ''' Same loop again, with the first record from ReadMiderelDK_EDIRecord.
    ''' </summary>
    Private Function ReadMiderelDK_EDI() As String
        Dim oBatch As valdeNia.Batch
        Dim bNewBatch As Boolean
        Dim bMORE As Boolean

        sImportLineBuffer = ReadRecords.ReadMiderelDK_EDIRecord(oFile)

        Do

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
            If oFile.AtEndOfStream = True Or Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
            If sImportLineBuffer = "ERROR" Then 'Raised in ScaBatch if the message read is an error message (EC-error)
                Exit Do
            End If

        Loop

        bMORE = AddInvoiceAmountOnBabelFile()

        ReadMiderelDK_EDI = sImportLineBuffer
    End Function
    ''' <summary>
    ''' Same loop again, with the first record from ReadValvoro_DK_DomesticRecord.
    ''' </summary>
    Private Function ReadValvoro_DK_Domestic() As String
        Dim oBatch As valdeNia.Batch
        Dim bNewBatch As Boolean
        Dim bMORE As Boolean

        sImportLineBuffer = ReadRecords.ReadValvoro_DK_DomesticRecord(oFile)

        Do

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
            If oFile.AtEndOfStream = True Or Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
            If sImportLineBuffer = "ERROR" Then 'Raised in ScaBatch if the message read is an error message (EC-error)
                Exit Do
            End If

        Loop

        bMORE = AddInvoiceAmountOnBabelFile()

        ReadValvoro_DK_Domestic = sImportLineBuffer
    End Function
    ''' <summary>
    ''' The first record must be either a header or a trailer, and anything else aborts with error
    ''' 11010. After that, the next record starts the usual batch loop.
    ''' </summary>
    Private Function ReadErhvervsGiro() As String
        Dim oBatch As valdeNia.Batch
        Dim bNewBatch As Boolean
        Dim bMORE As Boolean
        Dim sTmp As String

        ' oCargo.Special and 125 are passed straight to the record reader, both here and for the
        ' second read below.
        sImportLineBuffer = ReadRecords.ReadErhvervsgiroRecord(oFile, oCargo.Special, 125)


        ' A header starts with "000000010". The account is built from 4 characters at column 11
        ' plus 10 at column 16, giving 14 characters.
        If Mid(sImportLineBuffer, 1, 9) = "000000010" Then
            ' Header
            sTmp = Mid(sImportLineBuffer, 11, 4) & Mid(sImportLineBuffer, 16, 10)
            oCargo.I_Account = sTmp
            sTmp = Mid(sImportLineBuffer, 31, 6)
            ' The six characters from column 31 are read as YYMMDD, with the year prefixed by
            ' "20". Non-numeric text makes CInt throw.
            dDATE_Production = DateSerial(CInt("20" & Left(sTmp, 2)), CInt(Mid(sTmp, 3, 2)), CInt(Right(sTmp, 2)))
            sTmp = Mid(sImportLineBuffer, 75, 3)
            ' An empty currency field falls back to DKK.
            If EmptyString(sTmp) Then
                oCargo.MONCurrency = "DKK"
            Else
                oCargo.MONCurrency = sTmp
            End If
        ElseIf Mid(sImportLineBuffer, 1, 9) = "999999999" Then
            ' EndOfFile
            nNo_Of_Records = Val(Mid(sImportLineBuffer, 26, 10))
            ' For a trailer record, the record count, transaction count and invoice amount come
            ' from fixed columns via Val, which gives 0 when a field has no leading number.
            nNo_Of_Transactions = Val(Mid(sImportLineBuffer, 46, 10))
            nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 74, 14))
        Else
            sImportLineBuffer = "ERROR"
            ' The "ERROR" marker is set before raising, so the buffer holds it if the caller
            ' handles the error.
            Err.Raise(11010, "ReadErhvervsGiro", LRS(11010, sFilenameIn, Nothing, Nothing))
        End If

        ' Read after both header and trailer, so even a trailer-first file goes on to create at
        ' least one batch.
        sImportLineBuffer = ReadRecords.ReadErhvervsgiroRecord(oFile, oCargo.Special, 125)

        Do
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
            If oFile.AtEndOfStream = True Or Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
            If sImportLineBuffer = "ERROR" Then 'Raised in ScaBatch if the message read is an error message (EC-error)
                Exit Do
            End If

        Loop

        bMORE = AddInvoiceAmountOnBabelFile()

        ReadErhvervsGiro = sImportLineBuffer
    End Function
End Class
