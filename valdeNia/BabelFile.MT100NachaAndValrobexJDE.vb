Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class BabelFile

    Private Function Read_Almevio_UK() As Boolean

        On Error GoTo ERR_Read_Almevio_UK

        Dim oBatch As Batch
        Dim bNewBatch As Boolean 'If True create a new batch

        ' The first record may be a SORT CODE header. When it is, the next record is read so that
        ' Import starts on data.
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False) ' SORT CODE is in the first record 

        ' Option Compare Text makes this match in any letter case.
        If Left(sImportLineBuffer, 9) = "SORT CODE" Then
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        End If

        Do
            bNewBatch = False
            bFileFromBank = False
            sStatusCode = "00"

            ' Each pass builds a batch from the line in the buffer. Import returns the first line
            ' it did not consume, and that line starts the next batch. Reading stops at end of
            ' stream, on an empty line or on "ERROR".
            oBatch = oBatches.Add("")

            ' Set the Batchobject.
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode

            ' Function returns "ERROR" if not successfull
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            If oFile.AtEndOfStream Or Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If

            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

        Loop

        ' Added 08.11.2004 - To handle last total amount given from bank. Only used for this fileformat
        AddInvoiceAmountOnBabelFile()


        Exit Function

ERR_Read_Almevio_UK:

        ' The error is raised again with this function named as source, keeping its number and
        ' text.
        Err.Raise(Err.Number, "Read_Almevio_UK - BabelFile", Err.Description)
        Exit Function
    End Function
    ' ReadMT100 added 01.03.2018
    ' MT100 - Swift
    Private Function ReadMT100() As Boolean
        ' Based on Swiftformat
        ' Might be different from bank to bank, but we try to comply to most banks!
        Dim oBatch As Batch
        Dim bNewBatch As Boolean 'If True create a new batch
        Dim bAtEndOfStream As Boolean
        Dim lTotalLines As Long
        bAtEndOfStream = False


        sImportLineBuffer = vbNullString
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        ' An MT100 message must open with field :20:. Any other first line is reported as import
        ' error 10011.
        If Left(sImportLineBuffer, 4) <> ":20:" Then
            ' Wrong
            BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10011", "", "", "", 0)
        End If
        Do Until oFile.AtEndOfStream = True
            ' added next check 05.12.2017
            lTotalLines = lTotalLines + 1
            ' More than 50 lines without a :32A: field are reported with the same error 10011.
            If lTotalLines > 50 Then
                ' Error - something wrong in Swift-format, not 32A-record
                BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10011", "", "", "", 0)
            End If
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

            ' The :32A: line stays in the buffer and is the first line handed to Import.
            If Left(sImportLineBuffer, 5) = ":32A:" Then
                Exit Do
            End If
        Loop

        bNewBatch = False
        ' bAtEndOfStream stays True and bNewBatch stays False. So every pass adds a batch, fed
        ' with the line the previous Import returned.
        bAtEndOfStream = True
        Do While True
            bFileFromBank = False
            sStatusCode = "00"
            If bNewBatch Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If
            If bAtEndOfStream Then
                oBatch = oBatches.Add("")
                ' Set the Batchobject.
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                ' Function returns "ERROR" if not successfull
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            End If
            If oFile.AtEndOfStream Or Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If

            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

        Loop

        ' Added 08.11.2004 - To handle last total amount given from bank. Only used for this fileformat
        AddInvoiceAmountOnBabelFile()

    End Function
    Private Function ReadTeldafen_UK() As Boolean

        '05.12.2019 - added check for Debitaccount

        On Error GoTo ERR_ReadTeldafen_UK

        Dim oBatch As Batch
        Dim bNewBatch As Boolean 'If True create a new batch
        Dim bOK As Boolean
        Dim sDebitAccount As String = vbNullString

        sImportLineBuffer = Trim(ReadRecords.ReadGenericRecord(oFile, False))
        ' SORT CODE is in the first record
        ' added next IF 05.12.2019
        If EmptyString(vb_Utils.xDelim(sImportLineBuffer, ",", 7, """", "", "")) And EmptyString(vb_Utils.xDelim(sImportLineBuffer, ",", 8, """", "", "")) Then
            ' get DebitAccount
            bOk = True
            Do While bOk
                ' Only an 8-character entry is accepted. An empty entry, which InputBox also
                ' returns on Cancel, ends the import with False and no batches. Any other length
                ' asks again.
                sDebitAccount = Trim(InputBox("Please input fromaccount", "DebitAccount", "63956001")) ' 63 95 60 01
                If Len(sDebitAccount) = 8 Then
                    oCargo.I_Account = sDebitAccount
                    Exit Do
                ElseIf Len(sDebitAccount) = 0 Then
                    ' quit reading
                    Exit Function
                Else
                    ' wrong length, try again
                    bOk = True
                End If
            Loop

        End If

        Do
            bNewBatch = False
            bFileFromBank = False
            sStatusCode = "00"

            oBatch = oBatches.Add("")

            ' Set the Batchobject.
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode

            ' Function returns "ERROR" if not successfull
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bNewBatch = False

            ' This loop stops only at end of stream, not on an empty or "ERROR" return from
            ' Import.
            If oFile.AtEndOfStream Then
                Exit Do
            End If

        Loop

        '20.11.2013 - New function, added above
        AddInvoiceAmountOnBabelFile()

        ' True is returned only when reading reached end of stream without an error.
        ReadTeldafen_UK = True

        Exit Function

ERR_ReadTeldafen_UK:

        Err.Raise(Err.Number, "ReadTeldafen_UK - BabelFile", Err.Description)
        Exit Function

    End Function
    Private Function Read_DnBNORUS_ACH_820() As Boolean
        Dim oBatch As valdeNia.Batch
        Dim bNewBatch As Boolean 'If True create a new batch
        Dim bReadThisBatch As Boolean

        sImportLineBuffer = ReadRecords.Read_DnBNORUS_ACH_IncomingRecord(oFile, oCargo)

        ' An ACH 820 file must open with an AHDR record. Otherwise import error 10009 is reported
        ' with the current line number.
        If Left$(sImportLineBuffer, 4) <> "AHDR" Then

            Call BabelError.BabelImportError("DnBUS_ACH_820", resource.FilenameImported(""), sImportLineBuffer, "10009", "", "", "", oFile.Line)

        End If
        ' The production date is the eight characters at positions 39-46 of the AHDR record.
        dDATE_Production = StringToDate(Mid$(sImportLineBuffer, 39, 8))
        sStatusCode = "02"

        Do While oFile.AtEndOfStream <> True
            ' The flags carry over between passes. After an AHDR line, every pass hands the buffer
            ' to a new batch's Import until an ATRL line is seen. After ATRL, records are read
            ' until the next AHDR.
            If Left$(sImportLineBuffer, 4) = "AHDR" Then
                bNewBatch = True
                bReadThisBatch = False
            End If

            If Left$(sImportLineBuffer, 4) = "ATRL" Then
                bNewBatch = False
                bReadThisBatch = True
            End If

            If bReadThisBatch = True Then
                sImportLineBuffer = ReadRecords.Read_DnBNORUS_ACH_IncomingRecord(oFile, oCargo)
            End If
            If bNewBatch = True Then
                oBatch = oBatches.Add("")
                ' Set the Batchobject.
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                ' Function returns "ERROR" if not successfull
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            End If


        Loop
        ' XNET - 09.11.2011
        AddInvoiceAmountOnBabelFile()

        AddTransferredAmountOnBabelFile()

    End Function
    Private Function Read_Nacha_US() As Boolean
        Dim oBatch As valdeNia.Batch
        Dim bNewBatch As Boolean 'If True create a new batch
        Dim bReadThisBatch As Boolean

        sImportLineBuffer = ReadRecords.Read_NachaUS_Record(oFile)

        ' A Nacha file must open with the file header, which is record type 1 with priority code
        ' 01.
        If Left$(sImportLineBuffer, 3) <> "101" Then

            Call BabelError.BabelImportError("Nacha_US", resource.FilenameImported(""), sImportLineBuffer, "10009", "", "", "", oFile.Line)

        End If

        ' The file creation date is YYMMDD at positions 24-29. Prefixing "20" gives an eight-digit
        ' YYYYMMDD string.
        dDATE_Production = StringToDate("20" & Mid$(sImportLineBuffer, 24, 6))
        ' In the Nacha file header, positions 41-63 hold the immediate destination name and
        ' positions 64-86 the immediate origin name.
        sIDENT_Receiver = Trim$(Mid$(sImportLineBuffer, 41, 23))
        sIDENT_Sender = Trim$(Mid$(sImportLineBuffer, 64, 23))
        sStatusCode = "00"

        ' This starts as True so that the first pass reads past the file header line.
        bReadThisBatch = True
        Do While oFile.AtEndOfStream <> True
            ' Record type 5 opens a batch, type 8 closes it, and type 9 is the file control.
            If Left$(sImportLineBuffer, 1) = "5" Then
                bNewBatch = True
                bReadThisBatch = False
            End If

            If Left$(sImportLineBuffer, 1) = "8" Then
                bNewBatch = False
                bReadThisBatch = True
            End If

            If Left$(sImportLineBuffer, 1) = "9" Then
                ' Lines of nines pad a Nacha file to full blocks. The first one ends reading, so
                ' no batch is built from padding.
                If Left$(sImportLineBuffer, 10) = "9999999999" Then
                    bNewBatch = False
                    Exit Do
                Else
                    bNewBatch = False
                    bReadThisBatch = True
                End If
            End If

            If bReadThisBatch = True Then
                sImportLineBuffer = ReadRecords.Read_NachaUS_Record(oFile)
            End If
            If bNewBatch = True Then
                oBatch = oBatches.Add("")
                ' Set the Batchobject.
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                ' Function returns "ERROR" if not successfull
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            End If


        Loop
        ' XNET - 09.11.2011
        AddInvoiceAmountOnBabelFile()
        AddTransferredAmountOnBabelFile()

    End Function
    Private Function ReadVelrera_UK() As Boolean

        '05.12.2019 - added check for Debitaccount

        On Error GoTo ERR_ReadVelrera_UK

        Dim oBatch As Batch
        Dim bNewBatch As Boolean 'If True create a new batch
        Dim bOK As Boolean
        Dim sDebitAccount As String = vbNullString

        sImportLineBuffer = Trim(ReadRecords.ReadGenericRecord(oFile, False))
        ' SORT CODE is in the first record
        '05.12.2019 - added next IF
        oCargo.I_Account = FindDebitAccountInSetup(oProfile, iFileSetup_ID, "ReadVelrera_UK_Bacs", True)
        If EmptyString(oCargo.I_Account) Then
            ' get DebitAccount
            bOk = True
            Do While bOk
                ' The same rule as above applies: 8 characters are accepted, empty ends the
                ' import, any other length asks again.
                sDebitAccount = InputBox("Please input fromacount", "DebitAccount", "")
                If Len(sDebitAccount) = 8 Then
                    oCargo.I_Account = sDebitAccount
                    Exit Do
                ElseIf Len(sDebitAccount) = 0 Then
                    ' quit reading
                    Exit Function
                Else
                    ' wrong length, try again
                    bOk = True
                End If
            Loop

        End If

        Do
            bNewBatch = False
            bFileFromBank = False
            sStatusCode = "00"

            oBatch = oBatches.Add("")

            ' Set the Batchobject.
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode

            ' Function returns "ERROR" if not successfull
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bNewBatch = False

            If oFile.AtEndOfStream Then
                Exit Do
            End If

        Loop

        ' Added 08.11.2004 - To handle last total amount given from bank. Only used for this fileformat
        AddInvoiceAmountOnBabelFile()

        Exit Function

ERR_ReadVelrera_UK:

        Err.Raise(Err.Number, "Readvelrera_UK - BabelFile", Err.Description)
        Exit Function

    End Function
    '------------------------------------------------------------------------------------------------------------
    ' New reader 10.06.2011 begin
    '------------------------------------------------------------------------------------------------------------
    Private Function ReadValrobexJDE_Basware() As Boolean

        Dim oBatch As Batch
        Dim bNewBatch As Boolean 'If True create a new batch
        Dim bReadThisBatch As Boolean

        Try

            sImportLineBuffer = ReadRecords.Read_ValrobexJDE_Basware_Record(oFile)
            ' The sender is fixed to the source system name rather than read from the file.
            sIDENT_Sender = "Basware"
            sStatusCode = "00"

            bNewBatch = True
            bReadThisBatch = True
            If bReadThisBatch Then

                ' Only one batch is created, so the whole file must be read by this one Import.
                oBatch = oBatches.Add("")
                ' Set the Batchobject.
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                ' Function returns "ERROR" if not successfull
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bNewBatch = True

            End If  ' If bReadThisBatch = True Then

            ' Added 08.11.2004 - To handle last total amount given from bank. Only used for this fileformat
            AddInvoiceAmountOnBabelFile()

            ' XNET 07.10.2013
            AddTransferredAmountOnBabelFile()


        Catch ex As System.Exception

            ' The error is raised again with the function name and the input file name added to
            ' the message.
            Throw New System.Exception("Function: ReadValrobexJDE_FileBasware_BabelFile" & vbCrLf & ex.Message & vbCrLf & vbCrLf & "Filnavn: " & vbCrLf & sFilenameIn)

        End Try

    End Function
    Private Function ReadValrobexJDE_FileNet() As String

        Dim oBatch As Batch
        Dim bNewBatch As Boolean 'If True create a new batch
        Dim bReadThisBatch As Boolean

        Try

            sImportLineBuffer = ReadRecords.Read_ValrobexJDE_FileNet_Record(oFile)
            sIDENT_Sender = "FileNet"
            sStatusCode = "00"

            bNewBatch = True
            bReadThisBatch = True
            If bReadThisBatch Then

                oBatch = oBatches.Add("")
                ' Set the Batchobject.
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                ' Function returns "ERROR" if not successfull
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bNewBatch = True

            End If  ' If bReadThisBatch = True Then

            ' Added 08.11.2004 - To handle last total amount given from bank. Only used for this fileformat
            AddInvoiceAmountOnBabelFile()

            ' XNET 07.10.2013
            AddTransferredAmountOnBabelFile()

        Catch ex As System.Exception

            Throw New System.Exception("Function: ReadValrobexJDE_FileNet_BabelFile" & vbCrLf & ex.Message & vbCrLf & vbCrLf & "Filnavn: " & vbCrLf & sFilenameIn)

        End Try

    End Function

    Private Function ReadValrobexJDE_P2000_XLedger() As String

        Dim oBatch As Batch
        Dim bNewBatch As Boolean 'If True create a new batch
        Dim bReadThisBatch As Boolean

        Try

            sImportLineBuffer = ReadRecords.Read_ValrobexJDE_P2000_XLedger_Record(oFile)
            sIDENT_Sender = "P2000_XLedger"
            sStatusCode = "00"

            bNewBatch = True
            bReadThisBatch = True
            If bReadThisBatch Then

                oBatch = oBatches.Add("")
                ' Set the Batchobject.
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                ' Function returns "ERROR" if not successfull
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bNewBatch = True

            End If  ' If bReadThisBatch = True Then

            ' Added 08.11.2004 - To handle last total amount given from bank. Only used for this fileformat
            AddInvoiceAmountOnBabelFile()

            ' XNET 07.10.2013
            AddTransferredAmountOnBabelFile()

        Catch ex As System.Exception

            Throw New System.Exception("Function: ReadValrobexJDE_P2000_XLedger_BabelFile" & vbCrLf & ex.Message & vbCrLf & vbCrLf & "Filnavn: " & vbCrLf & sFilenameIn)

        End Try

    End Function
    Private Function ReadValrobexJDE_FileNet_XLedger() As String

        Dim oBatch As Batch
        Dim bNewBatch As Boolean 'If True create a new batch
        Dim bReadThisBatch As Boolean

        Try

            sImportLineBuffer = ReadRecords.Read_ValrobexJDE_FileNet_Record(oFile)
            sIDENT_Sender = "FileNet"
            sStatusCode = "00"

            bNewBatch = True
            bReadThisBatch = True
            If bReadThisBatch Then

                oBatch = oBatches.Add("")
                ' Set the Batchobject.
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                ' Function returns "ERROR" if not successfull
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bNewBatch = True

            End If  ' If bReadThisBatch = True Then

            ' Added 08.11.2004 - To handle last total amount given from bank. Only used for this fileformat
            AddInvoiceAmountOnBabelFile()

            ' XNET 07.10.2013
            AddTransferredAmountOnBabelFile()

        Catch ex As System.Exception

            Throw New System.Exception("Function: ReadValrobexJDE_FileNet_XLedger_BabelFile" & vbCrLf & ex.Message & vbCrLf & vbCrLf & "Filnavn: " & vbCrLf & sFilenameIn)

        End Try

    End Function
    Private Function ReadValrobexJDE_CSV_S12() As String

        Dim oBatch As Batch
        Dim bNewBatch As Boolean 'If True create a new batch
        Dim bReadThisBatch As Boolean

        Try

            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            sIDENT_Sender = "CSV"
            sStatusCode = "00"

            bNewBatch = True
            bReadThisBatch = True
            If bReadThisBatch Then

                oBatch = oBatches.Add("")
                ' Set the Batchobject.
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                ' Function returns "ERROR" if not successfull
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bNewBatch = True

            End If  ' If bReadThisBatch = True Then

            ' Added 08.11.2004 - To handle last total amount given from bank. Only used for this fileformat
            AddInvoiceAmountOnBabelFile()

            ' XNET 07.10.2013
            AddTransferredAmountOnBabelFile()

        Catch ex As System.Exception

            Throw New System.Exception("Function: ReadValrobexJDE_CSV_S12" & vbCrLf & ex.Message & vbCrLf & vbCrLf & "Filnavn: " & vbCrLf & sFilenameIn)

        End Try

    End Function
    Private Function ReadValrobexJDE_INPAS() As String

        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim bNewBatch As Boolean 'If True create a new batch
        Dim bReadThisBatch As Boolean
        ' This local hides the field of the same name. Inside this function nMON_InvoiceAmount is
        ' the running sum of one merge group, and the file total can only be reached through Me,
        ' as in the reset below.
        Dim nMON_InvoiceAmount As Double = 0
        Dim sMergeCriteria As String = ""
        Dim lLastIndex As Long = 0

        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        sStatusCode = "00"

        bNewBatch = True
        bReadThisBatch = True
        If bReadThisBatch Then

            oBatch = oBatches.Add("")
            ' Set the Batchobject.
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            ' Function returns "ERROR" if not successfull
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bNewBatch = True

        End If  ' If bReadThisBatch = True Then

        ' added 08.11.2004 - to handle last total amount given from bank. Only used for this fileformat
        AddInvoiceAmountOnBabelFile()

        ' XNET 07.10.2013
        AddTransferredAmountOnBabelFile()

        ' XNET - 19.02.2016 - POLYMARK should be MERGECRITERIA due to Change in PayCriteria S12
        sSortCriteria1 = "MERGECRITERIA" 'Currently not supported in the Sortcriteria
        ' Sorting on MERGECRITERIA puts the parts of a split payment next to each other. The merge
        ' below only joins neighbouring payments with equal criteria, so it must run after this
        ' sort.
        SortPayment(False)


        ' ElneNex files skip the merge, and their payments keep their amounts as imported.
        If Not iImportFormat = BabelFiles.FileType.ValrobexJDE_ElneNex Then
            For Each oBatch In oBatches
                ' XNET - 23.01.2012
                ' If splitt then amount must be set on firstpayment
                ' New code 23.01.2012:
                ' 1) Sum all invoices in the same group
                ' 2) Set amount on first payment, mark all others as DELETED.
                ' Step 1
                nMON_InvoiceAmount = 0
                For Each oPayment In oBatch.Payments
                    ' Payments already marked Exported before the merge are not summed, but their
                    ' criteria still update sMergeCriteria below.
                    If oPayment.Exported = False Then
                        ' Option Compare Text makes this comparison case-insensitive, so criteria
                        ' that differ only in case fall in the same group. A change of criteria
                        ' closes the group, and its sum is written onto lLastIndex, the last
                        ' payment seen in that group.
                        If lLastIndex > 0 And sMergeCriteria <> oPayment.MergeCriteria Then
                            'We are starting to deal with a new payment
                            oBatch.Payments.Item(lLastIndex).MON_InvoiceAmount = nMON_InvoiceAmount
                            oBatch.Payments.Item(lLastIndex).MON_TransferredAmount = nMON_InvoiceAmount
                            ' The carrying payment must have at least one invoice. Only its first
                            ' invoice gets the group sum; any further invoices keep their amounts.
                            oBatch.Payments.Item(lLastIndex).Invoices.Item(1).MON_InvoiceAmount = nMON_InvoiceAmount
                            oBatch.Payments.Item(lLastIndex).Invoices.Item(1).MON_TransferredAmount = nMON_InvoiceAmount
                            nMON_InvoiceAmount = 0

                            oBatch.Payments.Item(lLastIndex).Exported = False
                        End If
                        lLastIndex = CLng(oPayment.Index)
                        ' Every payment in a group is marked Exported. Only the one that carries
                        ' the sum is set back to False. Example: a group of 100, 50 and 25 leaves
                        ' the third payment with 175 as invoiced and transferred amount, both on
                        ' the payment and on its first invoice.
                        oPayment.Exported = True
                        nMON_InvoiceAmount = nMON_InvoiceAmount + oPayment.MON_InvoiceAmount
                    End If
                    sMergeCriteria = oPayment.MergeCriteria
                Next oPayment
                ' Step 2
                If lLastIndex > 0 Then
                    oBatch.Payments.Item(lLastIndex).MON_InvoiceAmount = nMON_InvoiceAmount
                    oBatch.Payments.Item(lLastIndex).MON_TransferredAmount = nMON_InvoiceAmount
                    oBatch.Payments.Item(lLastIndex).Invoices.Item(1).MON_InvoiceAmount = nMON_InvoiceAmount
                    oBatch.Payments.Item(lLastIndex).Invoices.Item(1).MON_TransferredAmount = nMON_InvoiceAmount
                    nMON_InvoiceAmount = 0

                    oBatch.Payments.Item(lLastIndex).Exported = False
                End If

                ' for CREMUL-files; set all amounts = 0; we shall use group
                ' check on way out, and not change amounts on batch
                oBatch.MON_InvoiceAmount = 0
                oBatch.MON_TransferredAmount = 0

                ' On way out, check if Multi at payment level
                oBatch.AddInvoiceAmountOnBatch()
                oBatch.AddTransferredAmountOnBatch()

            Next oBatch

        End If


        ' The file totals were summed before the merge, so they are zeroed here and summed again
        ' from the merged batches.
        Me.nMON_InvoiceAmount = 0


        ' Added 08.11.2004 - To handle last total amount given from bank. Only used for this fileformat
        AddInvoiceAmountOnBabelFile()

        nMON_TransferredAmount = 0


        ' XNET 07.10.2013
        AddTransferredAmountOnBabelFile()

        Exit Function

    End Function
    ' ------------------------------------------------------------------------------------------------
    Private Function ReadValrobexJDE_HB01() As String

        Dim oBatch As Batch
        Dim bNewBatch As Boolean 'If True create a new batch
        Dim bReadThisBatch As Boolean

        Try

            sImportLineBuffer = ReadRecords.Read_ValrobexJDE_HB01_Record(oFile)
            sIDENT_Sender = "HB01"
            ' date = record 1 -> 18-27
            Dim sTemp As String = Mid$(sImportLineBuffer, 18, 10)
            ' Characters 18-27 hold the date as day, month and year, each part separated by one
            ' character. It is reordered so that DD.MM.YYYY becomes YYYYMMDD.
            dDATE_Production = StringToDate(Right$(sTemp, 4) & Mid$(sTemp, 4, 2) & Left$(sTemp, 2))
            sStatusCode = "00"

            bNewBatch = True
            bReadThisBatch = True
            If bReadThisBatch Then

                oBatch = oBatches.Add("")
                ' Set the Batchobject.
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                ' Function returns "ERROR" if not successfull
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bNewBatch = True

            End If  ' If bReadThisBatch = True Then

            ' Added 08.11.2004 - To handle last total amount given from bank. Only used for this fileformat
            AddInvoiceAmountOnBabelFile()

            ' XNET 07.10.2013
            AddTransferredAmountOnBabelFile()

        Catch ex As System.Exception

            Throw New System.Exception("Function: ReadValrobexJDE_HB01_BabelFile" & vbCrLf & ex.Message & vbCrLf & vbCrLf & "Filnavn: " & vbCrLf & sFilenameIn)

        End Try

    End Function

End Class
