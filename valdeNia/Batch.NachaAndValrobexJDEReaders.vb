' Reads one batch of payments from an already open import file, with one reader for each of
' several UK, MT100, US ACH/NACHA and JDE-style layouts. All readers share the class state:
' sImportLineBuffer holds the current unprocessed line, oFile is the open stream, and oCargo
' carries header values such as REF, PayCode and DATE_Payment from record to record. A reader
' repeatedly adds a Payment to oPayments, gives it the file, the profile, the import format and
' usually the status code, and hands it the buffered line. Payment.Import returns the next line it
' did not consume, and that line becomes the new buffer. When the format's stop condition is met,
' the reader updates the batch totals and returns the buffer, so the caller can pass that line on
' to the next batch. Option Compare Text makes every string comparison here case-insensitive,
' including the Select Case tests.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting
Imports VB = Microsoft.VisualBasic

Partial Public Class Batch

#Region "Local variables to hold property values"

#End Region

    ' -------------------------------------------------------------
    ' Import specialfunctions:
    ' -------------------------------------------------------------

    Private Function Read_Almevio_UK() As String
        ' Builds one payment per pass from the buffered line and never parses records itself. It
        ' stops when Import returns "ERROR", or when the stream is at its end and nothing is left
        ' in the buffer. A line still buffered at end of stream therefore yields one more payment.
        Dim oPayment As Payment
        Dim bFileStartWritten As Boolean = False

        ' Any runtime error is re-raised with the same number and description, but with this
        ' method named as its source.
        On Error GoTo modErr

        sFormatType = "Almevio_UK"

        Do
            'Create a new payment
            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            ' Import returns the first line it did not use, or "ERROR"; the exit tests below look
            ' only at that returned value.
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bFileStartWritten = True

            ' This is set on every pass, so the function already holds the last buffer when Exit
            ' Do leaves the loop.
            Read_Almevio_UK = sImportLineBuffer

            If sImportLineBuffer = "ERROR" Then Exit Do
            If oFile.AtEndOfStream = True AndAlso (sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR") Then Exit Do

        Loop

        ' Update Batch total on Invoiceamount
        AddInvoiceAmountOnBatch()

        ' Ends a normal run before the handler label; without it, execution would fall through
        ' into Err.Raise.
        Exit Function

modErr:
        Err.Raise(Err.Number, "Read_Almevio_UK - Batch", Err.Description)

    End Function
    ''' <summary>
    ''' A ":20:" line is only read past with the generic record reader. Each ":32A" line starts a
    ''' payment, which Payment.Import builds starting from that line. Errors are not trapped here,
    ''' so they reach the caller unchanged.
    ''' </summary>
    Private Function ReadMT100() As String
        Dim lCounter As Double
        Dim bReadRecord As Boolean
        Dim bWritePayment As Boolean
        Dim oPayment As Payment

        Dim bFileStartWritten As Boolean = False

        sFormatType = "MT100"

        bFileStartWritten = False
        Do While True
            ' Only bWritePayment is cleared on each pass. bReadRecord keeps its value from the
            ' previous pass, so after an unexpected tag whether the next line is read depends on
            ' the tag seen before it.
            bWritePayment = False
            Select Case VB.Left$(sImportLineBuffer, 4)
                Case ":20:"
                    bReadRecord = True
                Case ":32A"
                    bReadRecord = False
                    bWritePayment = True
                Case Else
                    ' The unexpected line is reported with code "10010-029", but the loop is not
                    ' stopped.
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-029", "", "", "", 0)
            End Select
            If bReadRecord Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If
            If bWritePayment Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFileStartWritten = True
            End If

            If sImportLineBuffer = "ERROR" Then Exit Do
            If oFile.AtEndOfStream = True AndAlso (sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR") Then Exit Do
        Loop

        ' Update Batch total on Invoiceamount
        AddInvoiceAmountOnBatch()
        ' Update Batch total on Transferredamount
        AddTransferredAmountOnBatch()

        ' Both invoice and transferred totals are updated before the last unconsumed line is
        ' returned.
        ReadMT100 = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Only a zero-length buffer from Payment.Import ends this loop; there is no end-of-stream
    ''' test. Len returns 0 for both an empty string and Nothing, so either one stops it.
    ''' </summary>
    Private Function ReadTeldafen_UK() As String
        Dim oPayment As Payment
        Dim bFileStartWritten As Boolean = False

        On Error GoTo modErr

        sFormatType = "Teldafen_UK"

        Do
            'Create a new payment
            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bFileStartWritten = True

            If Len(sImportLineBuffer) = 0 Then Exit Do
        Loop

        ' Update Batch total on Invoiceamount
        AddInvoiceAmountOnBatch()

        ' The only way out of the loop is a zero-length buffer, so the value returned here is
        ' always empty.
        ReadTeldafen_UK = sImportLineBuffer

        Exit Function

modErr:
        Err.Raise(Err.Number, "ReadTeldafen_UK - Batch", Err.Description)
    End Function
    ''' <summary>
    ''' Reads a fixed-position ACH file and dispatches on the first character: header "A", batch
    ''' "5", entry "6", addenda "7", batch control "8" and end "9". Header and batch values are kept
    ''' in locals and in oCargo, and are copied into every payment created after them.
    ''' </summary>
    Private Function Read_DnBNORUS_ACH_820() As String
        Dim oPayment As Payment
        Dim bFileStartWritten As Boolean = False
        Dim sFileDate As String
        Dim sCurrency As String
        Dim lBatchCounter As Long
        Dim sBatchAmount As String
        Dim sCreditReceiptsAmount As Double
        Dim sDebitReceiptsAmount As Double
        Dim bContinue As Boolean
        Dim bReadRecord As Boolean
        Dim bWritePayment As Boolean
        Dim sI_Name As String
        Dim sE_Name As String
        Dim sBANK_BranchNo As String
        Dim sExtraD1 As String
        Dim sExtraD2 As String
        Dim bExported As Boolean

        ' The status code is forced to "02" for this format. It is tested at the batch control
        ' record to decide whether transferred amounts are totalled as well.
        sStatusCode = "02"


        On Error GoTo modErr

        Do While True
            bReadRecord = False
            ' A line still in the buffer when the stream reports its end is not dispatched. The
            ' loop also stops on "ERROR" or on an empty buffer.
            If sImportLineBuffer = "ERROR" Or sImportLineBuffer = vbNullString Or oFile.AtEndOfStream = True Then
                Exit Do
            Else
                Select Case VB.Left$(sImportLineBuffer, 1)
                    Case "A" ' Header
                        ' A second header after a payment has been created ends this batch and
                        ' leaves the header in the buffer for the caller.
                        If bFileStartWritten Then Exit Do
                        sFormatType = "DnBUS ACH 820"
                        ' REF starts as "ACH". Each batch record appends its three-character code
                        ' to it, giving values such as "ACHCTX" that later choose the pay code.
                        oCargo.REF = "ACH"
                        sFileDate = VB.Mid$(sImportLineBuffer, 8, 8) 'DDMMYY
                        sCurrency = Mid$(sImportLineBuffer, 16, 3)
                        ' The trimmed 20 characters at positions 19-38 become I_Name of every
                        ' payment in the file.
                        sI_Branch = Trim(VB.Mid$(sImportLineBuffer, 19, 20))
                        dDATE_Production = StringToDate(VB.Mid$(sImportLineBuffer, 39, 8)) ' YYYYMMDD
                        bReadRecord = True
                        bWritePayment = False
                    Case "5" ' Batch
                        'Set NEW BatchID
                        sBatch_ID = VB.Mid$(sImportLineBuffer, 2, 4)
                        ' The batch ID that is kept is the trimmed text at positions 41-50. It is
                        ' also stored as oCargo.E_Account, while the same field, untrimmed, goes
                        ' to ExtraD1.
                        sBatch_ID = Trim(VB.Mid$(sImportLineBuffer, 41, 10))
                        oCargo.E_Account = sBatch_ID
                        lBatchCounter = lBatchCounter + 1
                        ' Left$ keeps only "ACH", so the code from a previous batch is replaced
                        ' rather than appended a second time.
                        oCargo.REF = Left$(oCargo.REF, 3) & Mid$(sImportLineBuffer, 51, 3) 'AcCode
                        sVersion = Mid$(sImportLineBuffer, 51, 3) 'AcCode

                        oCargo.PayCode = Mid$(sImportLineBuffer, 51, 3) 'ACCode

                        ' Positions 76-78 hold a day number counted within the year 20YY, where YY
                        ' comes from positions 70-71. For example, "24" and "032" give 2024-01-01
                        ' plus 32 days, which is 2024-02-02, and then one day less through the OLE
                        ' date, which is 2024-02-01. "000" uses today's date instead. Three blanks
                        ' give Val 0, so the date becomes 31 December of the previous year.
                        If Mid$(sImportLineBuffer, 76, 3) = "000" Then
                            oCargo.DATE_Payment = DateToString(Date.Today)
                        Else
                            oCargo.DATE_Payment = DateToString(Date.FromOADate(DateAdd(DateInterval.Day, Val(Mid$(sImportLineBuffer, 76, 3)), StringToDate("20" & Mid$(sImportLineBuffer, 70, 2) & "0101")).ToOADate - 1))
                        End If


                        ' Only trailing blanks are removed from the name at positions 5-20;
                        ' leading blanks are kept.
                        sE_Name = RTrim(VB.Mid$(sImportLineBuffer, 5, 16))
                        sExtraD2 = Trim(Mid$(sImportLineBuffer, 54, 10))
                        sBANK_BranchNo = Trim(Mid$(sImportLineBuffer, 80, 8))

                        sExtraD1 = Mid$(sImportLineBuffer, 41, 10)

                        sI_Name = vbNullString

                        bReadRecord = False
                        ' The batch record itself is handed to Payment.Import, with the values
                        ' above already collected.
                        bWritePayment = True
                    Case "6"
                        ' Entry lines whose positions 2-3 are "27" or "37" create no payment and
                        ' are only read past. Any other entry line starts a payment.
                        If Mid$(sImportLineBuffer, 2, 2) = "27" Or Mid$(sImportLineBuffer, 2, 2) = "37" Then
                            bWritePayment = False
                            bReadRecord = True
                        Else
                            bWritePayment = True
                            bReadRecord = False
                        End If

                    Case "7" 'Addenda
                        bWritePayment = False
                        bReadRecord = True

                    Case "8" 'Batch total
                        ' Both branches add the invoice total; only the else branch adds
                        ' transferred amounts too. The totals are computed once more after the
                        ' loop.
                        If sStatusCode = "00" Or StatusCode = "01" Then
                            AddInvoiceAmountOnBatch()
                        Else
                            ' Update Batch total on Invoiceamount
                            AddInvoiceAmountOnBatch()
                            ' Update Batch total on Transferredamount
                            AddTransferredAmountOnBatch()
                        End If

                        ' The record count and the amounts come from positions 5-10, 11-20, 21-32
                        ' and 33-44. Val turns a blank field into 0.
                        nNo_Of_Records = CLng(Val(Mid$(sImportLineBuffer, 5, 6)))
                        sBatchAmount = Mid$(sImportLineBuffer, 11, 10)
                        ' Mid$ from position 4 is the code appended from the batch record; for
                        ' example, "ACHCTX" gives "CTX".
                        If Mid$(oCargo.REF, 4) = "CTX" Then 'Debet and Credit normall not reversed, but in healthcare payment it is (first credit, then debit)
                            sCreditReceiptsAmount = Val(Mid$(sImportLineBuffer, 21, 12)) 'Total amount of credit transaction
                            sDebitReceiptsAmount = Val(Mid$(sImportLineBuffer, 33, 12)) 'Total amount of debet transaction
                        Else
                            sDebitReceiptsAmount = Val(Mid$(sImportLineBuffer, 21, 12)) 'Total amount of debet transaction
                            sCreditReceiptsAmount = Val(Mid$(sImportLineBuffer, 33, 12)) 'Total amount of credit transaction
                        End If

                        bWritePayment = False
                        bReadRecord = True

                    Case "9" ' End of File 
                        Exit Do

                    Case Else
                        ' Any other record type is reported with code "10010-025" and ends the
                        ' batch.
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-025", "", "", "", 0)
                        Exit Do
                End Select

                If bReadRecord Then
                    sImportLineBuffer = ReadRecords.Read_DnBNORUS_ACH_IncomingRecord(oFile, oCargo)
                End If

                If bWritePayment Then
                    ' Write the new record which is to be written.
                    oPayment = oPayments.Add("")
                    oPayment.objFile = oFile
                    oPayment.VB_Profile = oProfile
                    oPayment.PayCode = oCargo.PayCode
                    oPayment.DATE_Payment = oCargo.DATE_Payment
                    ' The value date is always the same as the payment date taken from the batch
                    ' record.
                    oPayment.DATE_Value = oCargo.DATE_Payment
                    oPayment.MON_AccountCurrency = sCurrency
                    oPayment.I_Name = sI_Branch
                    oPayment.E_Name = sE_Name
                    oPayment.BANK_BranchNo = sBANK_BranchNo
                    oPayment.ExtraD1 = sExtraD1
                    oPayment.ExtraD2 = sExtraD2
                    oPayment.REF_Own = sREF_Own
                    oPayment.Exported = bExported

                    ' The pay code is replaced only for the CTX, CCD and PPD codes. Any other code
                    ' stays as it was read from positions 51-53.
                    If Left(oCargo.REF, 6) = "ACHCTX" Then
                        oPayment.PayCode = "661"
                    ElseIf Left(oCargo.REF, 6) = "ACHCCD" Then
                        oPayment.PayCode = "662"
                    ElseIf Left(oCargo.REF, 6) = "ACHPPD" Then
                        oPayment.PayCode = "663"
                    End If

                    ' The last thing which happens when oPayment is Imported is that
                    ' sImportLineBuffer is set to vbNullstring
                    oPayment.ImportFormat = iImportFormat
                    sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                    bFileStartWritten = True
                End If

            End If

            If EmptyString(sImportLineBuffer) Then Exit Do
        Loop
        ' Update Batch total on Invoiceamount
        AddInvoiceAmountOnBatch()
        ' Update Batch total on Transferredamount
        AddTransferredAmountOnBatch()

        ' Returns the line that stopped the loop, such as a second header, an end record, "ERROR"
        ' or nothing.
        Read_DnBNORUS_ACH_820 = sImportLineBuffer

        Exit Function

modErr:
        Err.Raise(Err.Number, "Read_DnBNORUS_ACH_820 - Batch", Err.Description)
    End Function
    ''' <summary>
    ''' Reads one NACHA batch. Unlike the ACH 820 reader, it stops at the batch control record "8"
    ''' and leaves that line in the buffer. It sets no payment fields beyond the file, the profile
    ''' and the format.
    ''' </summary>
    Private Function Read_Nacha_US() As String
        Dim oPayment As Payment
        Dim bFileStartWritten As Boolean = False
        Dim dPaymentDate As Date
        Dim dPayDate As Date
        Dim bContinue As Boolean
        Dim bReadRecord As Boolean
        Dim bWritePayment As Boolean

        ' With "00", the batch control test below takes its first branch, which totals invoice
        ' amounts only. Transferred amounts are still added after the loop.
        sStatusCode = "00"

        On Error GoTo modErr

        Do While True
            bReadRecord = False
            If sImportLineBuffer = "ERROR" Or sImportLineBuffer = vbNullString Or oFile.AtEndOfStream = True Then
                Exit Do
            Else
                Select Case VB.Left$(sImportLineBuffer, 1)
                    Case "1" ' File Header
                        ' A second file header after a payment has been created ends the batch and
                        ' stays in the buffer.
                        If bFileStartWritten Then Exit Do
                    Case "5" ' Batch
                        'Set NEW BatchID
                        sBatch_ID = VB.Mid$(sImportLineBuffer, 88, 7)
                        sVersion = Mid$(sImportLineBuffer, 51, 3)
                        oCargo.PayCode = Mid$(sImportLineBuffer, 51, 3) 'ACCode
                        ' Uses the same day-number rule as the ACH 820 reader, except that a blank
                        ' field here also means today.
                        If Mid$(sImportLineBuffer, 76, 3) = "000" Or Mid$(sImportLineBuffer, 76, 3) = "   " Then
                            oCargo.DATE_Payment = DateToString(Date.Today)
                        Else
                            oCargo.DATE_Payment = DateToString(Date.FromOADate(DateAdd(DateInterval.Day, Val(Mid$(sImportLineBuffer, 76, 3)), StringToDate("20" & Mid$(sImportLineBuffer, 70, 2) & "0101")).ToOADate - 1))
                        End If
                        oCargo.I_Account = Mid$(sImportLineBuffer, 41, 10)
                        sREF_Bank = Trim(Mid$(sImportLineBuffer, 54, 10))
                        ' Both flags are set, and the read below runs before the write. So the
                        ' payment starts from the record after the batch line, not from the batch
                        ' line itself.
                        bReadRecord = True
                        bWritePayment = True
                    Case "6"
                        bReadRecord = False
                        bWritePayment = True
                    Case "8" ' End of Batch
                        ' Update Batch total on Invoiceamount
                        If sStatusCode = "00" Or StatusCode = "01" Then
                            AddInvoiceAmountOnBatch()
                        Else
                            ' Update Batch total on Invoiceamount
                            AddInvoiceAmountOnBatch()
                            ' Update Batch total on Transferredamount
                            AddTransferredAmountOnBatch()
                        End If
                        bReadRecord = False
                        bWritePayment = False
                        ' Leaves the control record in the buffer and returns it to the caller as
                        ' the end of this batch.
                        Exit Do
                    Case "9"
                        Exit Do
                    Case Else
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-025", "", "", "", 0)
                        Exit Do
                End Select

                If bReadRecord Then
                    sImportLineBuffer = ReadRecords.Read_NachaUS_Record(oFile)
                End If

                If bWritePayment Then
                    ' The last thing which happens when oPayment is Imported is that
                    ' sImportLineBuffer is set to vbNullstring
                    oPayment = oPayments.Add("")
                    oPayment.objFile = oFile
                    oPayment.VB_Profile = oProfile
                    oPayment.ImportFormat = iImportFormat
                    sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                    bFileStartWritten = True

                End If
            End If

            If EmptyString(sImportLineBuffer) Then Exit Do
        Loop

        ' Update Batch total on Invoiceamount
        AddInvoiceAmountOnBatch()
        ' Update Batch total on Transferredamount
        AddTransferredAmountOnBatch()

        Read_Nacha_US = sImportLineBuffer

        Exit Function

modErr:
        Err.Raise(Err.Number, "Read_Nacha_US - Batch", Err.Description)
    End Function
    ''' <summary>
    ''' Uses the same loop as ReadTeldafen_UK: only a zero-length buffer from Payment.Import ends
    ''' it, and only invoice totals are updated.
    ''' </summary>
    Private Function ReadVelrera_UK() As String
        Dim oPayment As Payment
        Dim bFileStartWritten As Boolean = False

        On Error GoTo modErr

        sFormatType = "Velrera_UK"

        Do
            'Create a new payment
            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bFileStartWritten = True

            If Len(sImportLineBuffer) = 0 Then Exit Do
        Loop

        ' Update Batch total on Invoiceamount
        AddInvoiceAmountOnBatch()

        ReadVelrera_UK = sImportLineBuffer

        Exit Function

modErr:
        Err.Raise(Err.Number, "Readvelrera_UK - Batch", Err.Description)
    End Function



    ''' <summary>
    ''' Imports payments until the stream is at its end and the buffer is empty. Failures are
    ''' rethrown as a new exception that carries only the function label and the original message.
    ''' </summary>
    Private Function ReadValrobexJDE_Basware() As String
        Dim oPayment As Payment
        Dim bFileStartWritten As Boolean = False

        Try

            sFormatType = "ReadValrobexJDE_Basware"

            Do
                ' add complete fixed length record
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFileStartWritten = True

                ' And evaluates both sides; the loop goes on while the stream still has lines or
                ' Import has left one in the buffer.
                If oFile.AtEndOfStream And EmptyString(sImportLineBuffer) Then
                    Exit Do
                End If

            Loop

            ' Update Batch total on Invoiceamount
            AddInvoiceAmountOnBatch()

            ReadValrobexJDE_Basware = sImportLineBuffer

        Catch ex As Exception
            Throw New Exception("Function: ReadValrobexJDE_Basware_BabelFile" & vbCrLf & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Uses the same loop as ReadValrobexJDE_Basware, plus a stop for the P2000 variants. The first
    ''' payment is always imported before any stop test runs.
    ''' </summary>
    Private Function ReadValrobexJDE_FileNet() As String
        Dim oPayment As Payment
        Dim bFileStartWritten As Boolean = False

        Try

            sFormatType = "ReadValrobexJDE_FileNet"

            Do
                ' add complete fixed length record
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFileStartWritten = True

                If oFile.AtEndOfStream And EmptyString(sImportLineBuffer) Then
                    Exit Do
                End If

                ' Because of Option Compare Text, both the Special values and "HB01" match
                ' regardless of case.
                If oCargo.Special = "P2000" Or oCargo.Special = "P2000_NY" Then
                    ' For P2000 and P2000_NY an "HB01" line at positions 3-6 ends this batch. The
                    ' line stays in the buffer so ReadValrobexJDE_HB01 can start from it.
                    If Mid$(sImportLineBuffer, 3, 4) = "HB01" Then
                        Exit Do
                    End If
                End If

            Loop

            ' Update Batch total on Invoiceamount
            AddInvoiceAmountOnBatch()

            ReadValrobexJDE_FileNet = sImportLineBuffer

        Catch ex As Exception
            Throw New Exception("Function: ReadValrobexJDE_FileNet_Batch" & vbCrLf & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Uses the same loop as ReadValrobexJDE_Basware, with only its own format name and error
    ''' label.
    ''' </summary>
    Private Function ReadValrobexJDE_P2000_XLedger() As String
        Dim oPayment As Payment
        Dim bFileStartWritten As Boolean = False

        Try

            sFormatType = "ReadValrobexJDE_P2000_XLedger"

            Do
                ' add complete fixed length record
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFileStartWritten = True

                If oFile.AtEndOfStream And EmptyString(sImportLineBuffer) Then
                    Exit Do
                End If

            Loop

            ' Update Batch total on Invoiceamount
            AddInvoiceAmountOnBatch()

            ReadValrobexJDE_P2000_XLedger = sImportLineBuffer

        Catch ex As Exception
            Throw New Exception("Function: ReadValrobexJDE_P2000_XLedger_Batch" & vbCrLf & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Uses the same loop as ReadValrobexJDE_Basware; no HB01 split is made here.
    ''' </summary>
    Private Function ReadValrobexJDE_FileNet_XLedger() As String
        Dim oPayment As Payment
        Dim bFileStartWritten As Boolean = False

        Try

            ' The format type is the same text that ReadValrobexJDE_FileNet sets, so code reading
            ' sFormatType sees no difference between the two readers.
            sFormatType = "ReadValrobexJDE_FileNet"

            Do
                ' add complete fixed length record
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFileStartWritten = True

                If oFile.AtEndOfStream And EmptyString(sImportLineBuffer) Then
                    Exit Do
                End If

            Loop

            ' Update Batch total on Invoiceamount
            AddInvoiceAmountOnBatch()

            ReadValrobexJDE_FileNet_XLedger = sImportLineBuffer

        Catch ex As Exception
            Throw New Exception("Function: ReadValrobexJDE_FileNet_XLedger_Batch" & vbCrLf & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' For Special values other than P2000 and P2000_NY, this runs like ReadValrobexJDE_Basware
    ''' until the end of the file. The first payment is imported from whatever line is buffered,
    ''' because the HB01 test only applies to the lines returned after it.
    ''' </summary>
    Private Function ReadValrobexJDE_HB01() As String
        Dim oPayment As Payment
        Dim bFileStartWritten As Boolean = False

        Try

            sFormatType = "ReadValrobexJDE_HB01"

            Do
                ' add complete fixed length record
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFileStartWritten = True

                If oFile.AtEndOfStream And EmptyString(sImportLineBuffer) Then
                    Exit Do
                End If

                If oCargo.Special = "P2000" Or oCargo.Special = "P2000_NY" Then
                    ' This is the counterpart of ReadValrobexJDE_FileNet. For P2000 and P2000_NY it
                    ' keeps importing only while the next line has "HB01" at positions 3-6, and
                    ' returns the first other line to the caller.
                    If Mid$(sImportLineBuffer, 3, 4) <> "HB01" Then
                        Exit Do
                    End If
                End If

            Loop

            ' Update Batch total on Invoiceamount
            AddInvoiceAmountOnBatch()

            ReadValrobexJDE_HB01 = sImportLineBuffer

        Catch ex As Exception
            Throw New Exception("Function: ReadValrobexJDE_HB01_Batch" & vbCrLf & ex.Message)

        End Try

    End Function
End Class
