' Four readers turn fixed-width bank files into Batch objects, one record at a time, with the
' current line always held in the shared sImportLineBuffer. Each reader handles header and footer
' records itself: headers fill the sender and receiver identifiers and the file ID, and footers
' fill totals, counts and the production date. On a transaction start record, the reader adds a
' Batch and gives it the stream, profile, format and status. Batch.Import then consumes lines and
' returns the first line it did not use, which the reader examines next. The loops end only
' through Exit Function, at the end of the stream or on a look-ahead line that is not a new
' header.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles
Imports Scripting

Partial Public Class BabelFile


    'Variabler for å lagre data om avsender

    Private Function ReadAutogiroFile() As Boolean
        ' Reads an Autogiro-family file; columns 7-8 of each line choose between header (10),
        ' batch start (20) and footer (89), and anything else is reported as an import error.
        Dim bNewBatch As Boolean
        Dim bNewPayment As Boolean
        Dim oBatch As Batch
        Dim bx As Boolean

        ' A line already left in the buffer by a caller is reused instead of reading a new one, so
        ' no record is skipped.
        If Len(Trim$(sImportLineBuffer)) = 0 Then
            sImportLineBuffer = ReadAutogiroRecord(oFile)
        End If
        Do While True 'You must always be able to read at least two records. Two lines make up one OCR transaction.
            ' The format is chosen again for every record from its first four characters, so one
            ' file can mix OCR, Dirrem and AutoGiro batches; each Batch gets the format current
            ' when its 20 record is seen.
            If Left$(sImportLineBuffer, 4) = "NY09" Or Left$(sImportLineBuffer, 4) = "NY21" Then
                iImportFormat = valdeNia.BabelFiles.FileType.OCR
            ElseIf Left$(sImportLineBuffer, 4) = "NY04" Then
                iImportFormat = valdeNia.BabelFiles.FileType.Dirrem
            Else
                iImportFormat = valdeNia.BabelFiles.FileType.AutoGiro
            End If
            bNewBatch = False
            Select Case Mid$(sImportLineBuffer, 7, 2)
                Case "10" 'Start header record
                    ' When columns 9-16 match this fixed code, the file is marked as from the bank
                    ' with status "02", and the sender and receiver come from columns 9-16 and
                    ' 24-31; otherwise the two positions swap roles and the status is "00".
                    If Mid$(sImportLineBuffer, 9, 8) = "00008080" Then
                        bFileFromBank = True
                        sStatusCode = "02"
                        sIDENT_Sender = Mid$(sImportLineBuffer, 9, 8) 'Receiving bank
                        sIDENT_Receiver = Mid$(sImportLineBuffer, 24, 8) 'Our own bank
                    Else
                        bFileFromBank = False
                        sStatusCode = "00"
                        sIDENT_Receiver = Mid$(sImportLineBuffer, 9, 8)
                        sIDENT_Sender = Mid$(sImportLineBuffer, 24, 8)
                    End If
                    ' The file ID is the seven characters in columns 17-23.
                    sFile_ID = Mid$(sImportLineBuffer, 17, 7)
                    bNewBatch = True
                    bNewPayment = False
                Case "20" 'Start post/transaction record
                    bNewBatch = False
                    bNewPayment = True
                Case "89" 'Stop transaction record
                    '16.12.2009 - New logic for total amount
                    'Now totals goes in the 89-record, and in no other place(s)
                    nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 25, 17)) 'Ut-beløp
                    ' Amount and counts are assigned, not added, so when a file holds several 89
                    ' records only the values of the last one remain; the transferred amount
                    ' always copies the invoice amount.
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    bAmountSetInvoice = True
                    bAmountSetTransferred = True
                    nNo_Of_Transactions = Val(Mid$(sImportLineBuffer, 9, 8))
                    nNo_Of_Records = Val(Mid$(sImportLineBuffer, 17, 8))
                    ' DateSerial takes year, month, day, while the footer holds day, month, year
                    ' in columns 42-47; for "150609" at column 42 the call is DateSerial(9, 6,
                    ' 15).
                    dDATE_Production = DateSerial(CInt(Mid$(sImportLineBuffer, 46, 2)), CInt(Mid$(sImportLineBuffer, 44, 2)), CInt(Mid$(sImportLineBuffer, 42, 2)))
                    bNewBatch = True
                    bNewPayment = False
                    ' An 89 record at the end of the stream ends the read; otherwise bNewBatch
                    ' makes the loop read the next line below.
                    If oFile.AtEndOfStream Then Exit Function
                Case Else
                    ' Unknown record types are reported with code 10010-009, and the read stops
                    ' here only if the stream has ended.
                    BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-009", "", "", "", 0)
                    If oFile.AtEndOfStream Then Exit Function
            End Select


            ' Header and footer lines are consumed here by reading the next line; a 20 record is
            ' not consumed, because Batch.Import starts from it.
            If bNewBatch Then
                sImportLineBuffer = ReadAutogiroRecord(oFile)
            End If
            If bNewPayment Then
                ' The new batch shares this file's stream, profile, format and status; the line
                ' that Import returns becomes the next record this loop examines.
                oBatch = oBatches.Add()
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                bx = True
                'Changed 05.04.2006 due to the use of ImportLineBuffer
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            End If
        Loop
    End Function
    ''' <summary>
    ''' Same scheme as ReadAutogiroFile, but any prefix other than NY09, NY21, NY04 or NY01 gives
    ''' the AutogiroEngangs format, and footer totals accumulate across footers.
    ''' </summary>
    Private Function ReadAutogiroEngangs() As Boolean
        Dim bNewBatch As Boolean
        Dim bNewPayment As Boolean
        Dim oBatch As Batch
        Dim bx As Boolean

        If Len(Trim$(sImportLineBuffer)) = 0 Then
            sImportLineBuffer = ReadAutogiroRecord(oFile)
        End If
        Do While True 'You must always be able to read at least two records. Two lines make up one OCR transaction.
            If Left$(sImportLineBuffer, 4) = "NY09" Or Left$(sImportLineBuffer, 4) = "NY21" Then
                iImportFormat = valdeNia.BabelFiles.FileType.OCR
            ElseIf Left$(sImportLineBuffer, 4) = "NY04" Then
                iImportFormat = valdeNia.BabelFiles.FileType.Dirrem
            ElseIf Left$(sImportLineBuffer, 4) = "NY01" Then
                iImportFormat = valdeNia.BabelFiles.FileType.AutoGiro
            Else
                iImportFormat = valdeNia.BabelFiles.FileType.AutogiroEngangs
            End If
            bNewBatch = False
            Select Case Mid$(sImportLineBuffer, 7, 2)
                Case "10" 'Start header record
                    If Mid$(sImportLineBuffer, 9, 8) = "00008080" Then
                        bFileFromBank = True
                        sStatusCode = "02"
                        sIDENT_Sender = Mid$(sImportLineBuffer, 9, 8) 'Receiving bank
                        sIDENT_Receiver = Mid$(sImportLineBuffer, 24, 8) 'Our own bank
                    Else
                        bFileFromBank = False
                        sStatusCode = "00"
                        sIDENT_Receiver = Mid$(sImportLineBuffer, 9, 8)
                        sIDENT_Sender = Mid$(sImportLineBuffer, 24, 8)
                    End If
                    sFile_ID = Mid$(sImportLineBuffer, 17, 7)
                    bNewBatch = True
                    bNewPayment = False
                Case "20" 'Start post/transaction record
                    bNewBatch = False
                    bNewPayment = True
                Case "89" 'Stop transaction record
                    '16.12.2009 - New logic for total amount
                    'Now totals goes in the 89-record, and in no other place(s)
                    nMON_InvoiceAmount = nMON_InvoiceAmount + Val(Mid$(sImportLineBuffer, 25, 17)) 'Ut-beløp
                    ' Amount, transaction count and record count are added to the running fields,
                    ' so two 89 records of 100 and 250 raise the invoice total by 350; the
                    ' transferred amount copies the running sum, while the production date is
                    ' taken from the last footer.
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    bAmountSetInvoice = True
                    bAmountSetTransferred = True
                    nNo_Of_Transactions = nNo_Of_Transactions + Val(Mid$(sImportLineBuffer, 9, 8))
                    nNo_Of_Records = nNo_Of_Records + Val(Mid$(sImportLineBuffer, 17, 8))
                    dDATE_Production = DateSerial(CInt(Mid$(sImportLineBuffer, 46, 2)), CInt(Mid$(sImportLineBuffer, 44, 2)), CInt(Mid$(sImportLineBuffer, 42, 2)))
                    bNewBatch = True
                    bNewPayment = False
                    If oFile.AtEndOfStream Then Exit Function
                Case Else
                    BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-009", "", "", "", 0)
                    If oFile.AtEndOfStream Then Exit Function
            End Select


            If bNewBatch Then
                sImportLineBuffer = ReadAutogiroRecord(oFile)
            End If
            If bNewPayment Then
                oBatch = oBatches.Add()
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                bx = True
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            End If
        Loop
    End Function
    ''' <summary>
    ''' Reads an OCR file through ReadOCRRecord; NY01 and NY02 lines are imported as AutoGiro and
    ''' all others as OCR, and several header-to-footer sections may follow each other in one file.
    ''' </summary>
    Private Function ReadOCRFile() As Boolean
        Dim bNewBatch As Boolean
        Dim bNewPayment As Boolean
        Dim oBatch As Batch
        Dim bx As Boolean
        Dim bEndOfFile As Boolean

        ' If the buffer is empty and the reader also returns nothing, the function returns at once
        ' with no batches added.
        If Len(Trim$(sImportLineBuffer)) = 0 Then
            sImportLineBuffer = ReadOCRRecord(oFile)
            If EmptyString(sImportLineBuffer) Then
                Exit Function
            End If
        End If
        bEndOfFile = False

        ' For this special setting, the account comes from the file name: the upper-cased name
        ' must contain "OCR_PAYMENT_" after its first character (IndexOf > 0 excludes a match at
        ' index 0), and then "_FKAS_" or "_TKAS_" picks one of two fixed accounts; a name with
        ' neither leaves oCargo.I_Account unchanged.
        If sSpecial = "TORSATIA" Then
            If sFilenameIn.ToUpper().IndexOf("OCR_PAYMENT_") > 0 Then
                If sFilenameIn.ToUpper.IndexOf("_FKAS_") > 0 Then
                    oCargo.I_Account = "99990000001"
                ElseIf sFilenameIn.ToUpper.IndexOf("_TKAS_") > 0 Then
                    oCargo.I_Account = "99990000002"
                End If
            End If
        End If

        Do While True

            If Left$(sImportLineBuffer, 4) = "NY01" Or Left$(sImportLineBuffer, 4) = "NY02" Then
                'imports infonr. 001 and -002 as Autogiro
                iImportFormat = valdeNia.BabelFiles.FileType.AutoGiro
            Else
                iImportFormat = valdeNia.BabelFiles.FileType.OCR
            End If


            bNewBatch = False
            Select Case Mid$(sImportLineBuffer, 7, 2)
                Case "10" 'Start header record
                    ' bEndOfFile is set only after a footer has been followed by another header,
                    ' so only the first header fills the file ID and identifiers, and later
                    ' headers are just consumed.
                    If Not bEndOfFile Then
                        ' Unlike the Autogiro readers, the header here always marks the file as
                        ' coming from the bank with status "02", with the sender in columns 9-16
                        ' and the receiver in 24-31.
                        bFileFromBank = True
                        sStatusCode = "02"
                        sFile_ID = Mid$(sImportLineBuffer, 17, 7)
                        sIDENT_Sender = Mid$(sImportLineBuffer, 9, 8)
                        sIDENT_Receiver = Mid$(sImportLineBuffer, 24, 8)
                    Else
                        'Don't change the earlier data from the last start-header
                    End If
                    bNewBatch = True
                    bNewPayment = False
                Case "20" 'Start post/transaction record
                    bNewBatch = False
                    bNewPayment = True
                Case "89" 'Stop transaction record
                    '16.12.2009 - New logic for total amount
                    'Now totals goes in the 89-record, and in no other place(s)
                    nMON_InvoiceAmount = nMON_InvoiceAmount + Val(Mid$(sImportLineBuffer, 25, 17)) 'Ut-beløp
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    bAmountSetInvoice = True
                    bAmountSetTransferred = True
                    nNo_Of_Transactions = nNo_Of_Transactions + Val(Mid$(sImportLineBuffer, 9, 8))
                    nNo_Of_Records = nNo_Of_Records + Val(Mid$(sImportLineBuffer, 17, 8))
                    ' A year field of "00" in columns 46-47 leaves dDATE_Production unchanged;
                    ' otherwise the date is built as in the other readers, so the last footer with
                    ' a nonzero year sets it.
                    If Mid$(sImportLineBuffer, 46, 2) <> "00" Then 'Spesialhåndtering av Nets 850XXX-postene
                        dDATE_Production = DateSerial(CInt(Mid$(sImportLineBuffer, 46, 2)), CInt(Mid$(sImportLineBuffer, 44, 2)), CInt(Mid$(sImportLineBuffer, 42, 2)))
                    End If
                    If oFile.AtEndOfStream Then Exit Function
                    ' The line after a footer is read raw for look-ahead: only a line of exactly
                    ' 80 characters starting with "NY000010" keeps the loop going, and it is then
                    ' handled as a header on the next pass; any other line ends the read and stays
                    ' in sImportLineBuffer.
                    sImportLineBuffer = oFile.ReadLine 'read next record to see if next record is a footer record

                    If Len(sImportLineBuffer) = 80 Then
                        If Left$(sImportLineBuffer, 8) = "NY000010" Then
                            'I'm at the end of the file,.. treat as EndOfFile
                            bNewBatch = False
                            bNewPayment = False
                            bEndOfFile = True
                        Else
                            Exit Function
                        End If
                    Else
                        Exit Function
                    End If

                Case Else
                    BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-009", "", "", "", 0)
                    If oFile.AtEndOfStream Then Exit Function
            End Select


            ' The header line is consumed with the same record reader used at the start of the
            ' file.
            If bNewBatch Then
                'NEW BatchCode here 30.10.2005
                sImportLineBuffer = ReadOCRRecord(oFile)
            End If
            ' Each 20 record opens a new Batch, which imports lines until it returns one it does
            ' not handle.
            If bNewPayment Then
                oBatch = oBatches.Add()
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                bx = True
                'Changed 05.04.2006 due to the use of ImportLineBuffer
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            End If
        Loop
    End Function

    ''' <summary>
    ''' Reads a file whose record type sits in columns 1-2, through
    ''' ReadRecords.ReadLeverantorsbetalningarRecord: 11 opens a section and sets payment code,
    ''' account, dates and currency in oCargo, 26 or 27 starts a batch, and 29 closes the section
    ''' and checks its invoice count.
    ''' </summary>
    Private Function ReadAvprickning() As Boolean
        Dim bNewBatch As Boolean
        Dim bNewPayment As Boolean
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim bx As Boolean
        Dim iposition As Integer
        Dim nCountedTransactions As Double
        Dim nCountedInEarlierSections As Double

        ' Unlike the other readers, the buffer is always overwritten with a fresh line here, so
        ' any line left in it beforehand is not examined.
        Me.sImportLineBuffer = ReadRecords.ReadLeverantorsbetalningarRecord(oFile)
        Do While True
            bNewBatch = False
            Select Case Mid$(sImportLineBuffer, 1, 2)
                Case "11" 'Start ny betalingstransaksjon posteringsnr. 01
                    ' PayCode is "601" when columns 19-23 read "LEVER" and "602" for anything
                    ' else.
                    If Mid$(sImportLineBuffer, 19, 5) = "LEVER" Then
                        oCargo.PayCode = "601"
                    Else
                        oCargo.PayCode = "602"
                    End If
                    ' The account is taken from columns 3-12, and up to ten leading zeros are
                    ' stripped, so "0001234567" becomes "1234567".
                    oCargo.I_Account = Mid$(sImportLineBuffer, 3, 10)
                    For iposition = 1 To 10
                        If Left$(oCargo.I_Account, 1) = "0" Then
                            oCargo.I_Account = Mid$(oCargo.I_Account, 2)
                        Else
                            Exit For
                        End If
                    Next iposition
                    ' Columns 13-18 hold YYMMDD; the payment date becomes the string "20" followed
                    ' by those six digits, and dDATE_Production is built from the same digits with
                    ' "20" put before the year.
                    oCargo.DATE_Payment = "20" & Mid$(sImportLineBuffer, 13, 6) ' Production date
                    dDATE_Production = DateSerial(CInt("20" & Mid$(sImportLineBuffer, 13, 2)), CInt(Mid$(sImportLineBuffer, 15, 2)), CInt(Mid$(sImportLineBuffer, 17, 2))) 'Changed 14.12.2012
                    oCargo.MONCurrency = Mid$(sImportLineBuffer, 60, 3)
                    ' Any currency other than EUR, including a blank field, is stored as SEK.
                    If oCargo.MONCurrency <> "EUR" Then oCargo.MONCurrency = "SEK"

                    bNewBatch = True
                    bNewPayment = False
                Case "26", "27" 'Start post/transaction record
                    bNewBatch = False
                    bNewPayment = True
                Case "29" 'Stop transaction record
                    ' The amount comes from columns 21-32 and the transaction count from columns
                    ' 13-20; both are overwritten by each 29 record.
                    nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 21, 12))  'Ut-beløp
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    bAmountSetInvoice = True
                    bAmountSetTransferred = True
                    nNo_Of_Transactions = Val(Mid$(sImportLineBuffer, 13, 8)) 'Antall transaksjoner
                    ' The loop below counts invoices in every batch of the file, earlier sections
                    ' included, so the count starts at minus the earlier total; with 3 invoices in
                    ' section one and 5 in section two, it starts at -3, sums to 5 and is compared
                    ' with the second footer.
                    nCountedTransactions = -nCountedInEarlierSections

                    'Transaksjonsnr. 29-posteringen + antall invoices, må være lik totalantall records i detaljpostene på banken.
                    For Each oBatch In Me.Batches
                        For Each oPayment In oBatch.Payments
                            nCountedTransactions = nCountedTransactions + oPayment.Invoices.Count
                        Next oPayment
                    Next oBatch
                    If nCountedTransactions <> nNo_Of_Transactions Then
                        ' A mismatch raises error 11016 with an LRS message naming both counts,
                        ' with "%3" replaced by the input file name, and this aborts the read.
                        Err.Raise(11016, "ReadAvprickning", Replace(LRS(11016, Str(nNo_Of_Transactions), Str(nCountedTransactions)), "%3", sFilenameIn))
                    End If
                    ' Adding the count just checked keeps the running total for later sections;
                    ' after the example above it becomes 8.
                    nCountedInEarlierSections = nCountedInEarlierSections + nCountedTransactions

                    ' A footer at the end of the stream ends the read; otherwise the next line is
                    ' read below.
                    If oFile.AtEndOfStream Then Exit Function
                    bNewBatch = True
                    bNewPayment = False
                Case Else
                    ' Unknown record types are reported with code 10010-009, and the read stops
                    ' here only if the stream has ended.
                    BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-009", "", "", "", 0)
                    If oFile.AtEndOfStream Then Exit Function
            End Select

            ' Section headers and footers are consumed here by reading the next line.
            If bNewBatch Then
                sImportLineBuffer = ReadRecords.ReadLeverantorsbetalningarRecord(oFile)
            End If
            ' Batch.Import starts on the 26 or 27 line itself and returns the next line it did not
            ' consume.
            If bNewPayment Then
                oBatch = oBatches.Add
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                bx = True
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            End If
        Loop
    End Function


End Class
