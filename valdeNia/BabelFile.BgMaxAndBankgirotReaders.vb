' Reads several bank and interchange file layouts into this BabelFile's batch collection. Each
' reader first loads the first record into the shared sImportLineBuffer, then loops. File-level
' header and trailer records are parsed in the loop, while a record that begins payment data
' creates a new Batch. That batch gets the shared file, profile, import format and status code,
' and its Import consumes lines and returns the first line it did not consume, which becomes the
' next line to dispatch. The BgMax, Bankgirot OCR and SEK2 readers dispatch on a record-type code;
' the BEC, Coda, VALMELOR and Hexagon readers pass nearly every line to Batch.Import until the
' stream ends.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class BabelFile

    ' Added 02.02.2010

    Private Function ReadBgMax() As Boolean
        ' Reads a BgMax file by record type, taken from the first two characters. Records 01 and
        ' 05 fill file and cargo header fields, 15 closes a group, each 20, 21 or 25 that reaches
        ' this dispatch starts a new Batch, and 70 is a trailer. The loop ends only at a 70 or an
        ' unknown record when the stream is exhausted.
        Dim eBatch As valdeNia.Batch
        Dim bCreateBatch As Boolean
        Dim bInvoicePostingFound As Boolean
        Dim ePayment As valdeNia.Payment
        Dim bContinue As Boolean
        Dim nTotalNumberOfPayments As Double
        Dim nNoOfPaymentsInBatch As Double
        Dim nTotalSumInBatch As Double
        Dim nTotalSumInFile As Double
        Dim nConfirmedNoOfPayments As Double
        Dim nConfirmedSumOfPayments As Double
        Dim nTotalPayments As Double
        Dim i As Integer

        ' Counts 21 records seen at this level, and each 70 trailer's payment count is added to it
        ' later; it is read only in the 70 comparison.
        nTotalPayments = 0

        ' Loads the first line into the buffer; each branch below either consumes this line by
        ' reading the next record or leaves it for Batch.Import.
        sImportLineBuffer = ReadRecords.ReadLeverantorsbetalningarRecord(oFile, "")

        Do While True
            ' Reset on each pass, so the next record is read only when the branch consumed the
            ' current one. bContinue is not reset here and keeps its last value in branches that
            ' do not set it.
            bCreateBatch = False
            ' Registerart
            Select Case Mid(sImportLineBuffer, 1, 2)

                Case "01" ' Start av fil
                    ' Under Option Compare Text this and the other literal comparisons ignore
                    ' case. Characters 3 to 22 must hold BGMAX once trimmed; otherwise
                    ' BabelImportError is called with 10011-212.
                    If Not Trim(Mid(sImportLineBuffer, 3, 20)) = "BGMAX" Then
                        ' must be BgMaxBetalningshuvud
                        BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10011-212", "", "", "", 0)
                    End If

                    sVersion = Mid(sImportLineBuffer, 23, 2)
                    ' Characters 25 to 32 are read as a four-digit year, two-digit month and
                    ' two-digit day; a non-numeric part makes CInt throw.
                    dDATE_Production = DateSerial(CInt(Mid(sImportLineBuffer, 25, 4)), CInt(Mid(sImportLineBuffer, 29, 2)), CInt(Mid(sImportLineBuffer, 31, 2)))
                    ' The message number spans 20 characters from position 25, so it starts with
                    ' the same eight date digits, and the file ID is given the same value.
                    sEDI_MessageNo = Mid(sImportLineBuffer, 25, 20)
                    sFile_ID = sEDI_MessageNo

                    ' Status 02 is copied onto every batch created later from this file.
                    sStatusCode = "02"
                    bCreateBatch = True
                    bContinue = False

                Case "05" ' Start z
                    ' Maybe betalningshuvud or samlingsbetalning
                    oCargo.I_Account = Mid(sImportLineBuffer, 3, 10) ' hmm, not knowing how many digits, so let's count
                    ' Strips up to ten leading zeros from the account in positions 3 to 12, e.g.
                    ' 0000123456 becomes 123456; an all-zero field ends up empty after ten passes.
                    For i = 1 To 10
                        If Left(oCargo.I_Account, 1) = "0" Then
                            oCargo.I_Account = Mid(oCargo.I_Account, 2)
                        Else
                            Exit For
                        End If
                    Next
                    oCargo.MONCurrency = Mid(sImportLineBuffer, 23, 3)
                    ' Any currency code other than EUR, including blanks, is stored as SEK.
                    If oCargo.MONCurrency <> "EUR" Then
                        oCargo.MONCurrency = "SEK"
                    End If

                    ' Both header records consume their line and read the next one without
                    ' starting a batch.
                    bCreateBatch = True
                    bContinue = False

                Case "15" ' Start av grupp, ie some paymentinformation
                    '10 or 50 must be found first
                    If bInvoicePostingFound = True Then
                        ' A 15 group record is accepted only if a batch import has run since the
                        ' last 15; clearing the flag means the next group needs its own payment
                        ' data.
                        bInvoicePostingFound = False
                        bCreateBatch = True
                        bContinue = False
                    Else
                        ' A 15 with no batch import before it reports 10010-212 and does not read
                        ' ahead.
                        BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-212", "", "", "", 0)
                    End If


                Case "20" ' Mottagarpostpost, ie "Leverantõr"
                    ' Records 20, 21 and 25 are not consumed here: the line stays in the buffer
                    ' and is the first line passed to a new Batch.Import below.
                    bCreateBatch = False
                    bContinue = True

                Case "21" ' Kreditteringsunderpost
                    bCreateBatch = False
                    bContinue = True
                    ' Only 21 records that reach this dispatch are counted; lines consumed inside
                    ' Batch.Import are not.
                    nTotalPayments = nTotalPayments + 1

                Case "25" ' Referenspost; followup from 20 og 21
                    bCreateBatch = False
                    bContinue = True

                Case "70" ' Slutsummerad post
                    ' The trailer holds four eight-digit numbers at positions 3, 11, 19 and 27,
                    ' read with Val, which ignores spaces, stops at the first other non-numeric
                    ' character and gives 0 for an empty field.
                    nConfirmedNoOfPayments = Val(Mid(sImportLineBuffer, 3, 8))
                    nConfirmedSumOfPayments = Val(Mid(sImportLineBuffer, 11, 8))
                    nTotalSumInBatch = Val(Mid(sImportLineBuffer, 19, 8))
                    nTotalNumberOfPayments = Val(Mid(sImportLineBuffer, 27, 8))

                    ' Sums the payments of every batch in the file so far, not only those after
                    ' the previous 70, so with several groups this total keeps growing across
                    ' trailers.
                    nNoOfPaymentsInBatch = 0

                    For Each eBatch In oBatches
                        nNoOfPaymentsInBatch = nNoOfPaymentsInBatch + eBatch.Payments.Count
                    Next

                    If Not nTotalNumberOfPayments = nNoOfPaymentsInBatch - nTotalPayments - oCargo.MON_InvoiceAmount Then
                        ' bug in Datapost's statementoutput
                        ' In version 0001, a batch header (5¤) has number of payments + 1.
                        ' However, at least in version 01, the 70-number is outside the batch, the number that should be 1 to high, so it can match.
                        ' Added 11.04.06 because of Pelnovik 2.20.2006. Need to check upgrade of software in Datapost
                        If Not nTotalNumberOfPayments = Me.Batches.Count - nTotalPayments - oCargo.MON_InvoiceAmount Then

                        End If

                    End If
                    ' The trailer's payment count is added to the running counter, so a later 70
                    ' comparison also subtracts the counts of earlier trailers.
                    nTotalPayments = nTotalPayments + nTotalNumberOfPayments
                    ' A 70 at end of stream ends the loop; otherwise the trailer is consumed and
                    ' reading continues, so several sections can follow one another.
                    If oFile.AtEndOfStream Then
                        Exit Do
                    End If
                    bCreateBatch = True

                Case Else
                    ' Unknown record types are reported with 10010-212; at end of stream this also
                    ' ends the loop.
                    BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-212", "", "", "", 0)
                    ' fikk feilmelding på norsk overførselsfil (spesmappe), den slutter nemlig med ----
                    ' Dermed kommer vi hit, gitt en feilmelding i stedet for å avslutte innlesing
                    If oFile.AtEndOfStream Then
                        Exit Do
                    End If
            End Select

            ' bCreateBatch only advances the buffer by one record; batches are created under
            ' bContinue.
            If bCreateBatch Then
                sImportLineBuffer = ReadRecords.ReadLeverantorsbetalningarRecord(oFile, "")
            End If
            If bContinue Then
                ' Each new batch shares the open file, profile, format and current status code;
                ' Import reads from oFile itself and returns the first line it did not consume,
                ' which is dispatched on the next pass.
                eBatch = oBatches.Add("")
                eBatch.objFile = oFile
                eBatch.VB_Profile = oProfile
                eBatch.ImportFormat = iImportFormat
                eBatch.StatusCode = sStatusCode
                sImportLineBuffer = eBatch.Import(sImportLineBuffer)
                ' Records that payment data has been imported, which the next 15 record requires.
                bInvoicePostingFound = True

            End If
        Loop

    End Function

    ''' <summary>
    ''' Reads a Bankgirot OCR file: 00 is the file header, 20 starts a batch, 50 checks the latest
    ''' batch against its trailer and 90 checks the file totals. Count and amount mismatches raise
    ''' error 10999.
    ''' </summary>
    Private Function ReadOCR_Bankgirot(Optional ByRef bKeepKID As Boolean = True) As Boolean
        Dim lCounter As Boolean
        Dim bInvoicePostingFound As Boolean
        Dim ePayment As valdeNia.Payment
        Dim bContinue As Boolean
        Dim nNoOfPaymentsInBatch As Double
        Dim nNoOfPaymentsInFile As Double
        Dim nTotalSumInBatch As Double
        Dim nTotalSumInFile As Double
        Dim nConfirmedNoOfPayments As Double
        Dim nConfirmedSumOfPayments As Double
        Dim eBatch As Batch

        ' Loads the first record into the buffer.
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        nNoOfPaymentsInBatch = 0
        nNoOfPaymentsInFile = 0
        nTotalSumInBatch = 0
        nTotalSumInFile = 0

        If Not bKeepKID Then
            ' With bKeepKID False the cargo pay code is set to 601 before the first batch is
            ' created.
            oCargo.PayCode = "601"
        End If

        Do While True
            ' lCounter does what bCreateBatch does in the BgMax reader: True means this branch
            ' consumed the line and the next record must be read.
            lCounter = False

            ' Registerart
            Select Case Mid(sImportLineBuffer, 1, 2)
                Case "00" ' Start av fil
                    ' Positions 72 to 80 must read BANKGIROT, ignoring case; unlike the BgMax
                    ' reader, this raises error 10999 instead of calling BabelImportError.
                    If Not Mid(sImportLineBuffer, 72, 9) = "BANKGIROT" Then
                        ' must be start av transferfile
                        Err.Raise(10999, "ReadOCR_Bankgirot", "The file " & oCargo.FilenameIn & " is not a valid OCR-file from bankgirot.")
                        ' Feil i sjekk, vi har flyttet teksten ut, fra posisjon. 61, 9 til 72,9
                    End If
                    ' The header has a two-digit year at 50 and month and day at 52 and 54; the
                    ' year is prefixed with 20, so 99 gives 2099.
                    dDATE_Production = DateSerial(CInt("20" & Mid(sImportLineBuffer, 50, 2)), CInt(Mid(sImportLineBuffer, 52, 2)), CInt(Mid(sImportLineBuffer, 54, 2)))

                    lCounter = True
                    bContinue = False

                Case "10" ' Underpostpost-faktura
                    ' not in use (due to backward compatibility

                    lCounter = True
                    ' A 10 record is consumed and nothing from it is stored.
                    bContinue = False

                Case "20" ' Underpostpost-leverantõrsbetalning
                    ' Must first reach this line to be ready to gather informations to init
                    ' Collect Accountnumber. MON_InvoiceAmount, Text for description and ID (OCRRef). (bContinue = True)
                    ' Collect Date at line 30

                    lCounter = False
                    ' A 20 record is left in the buffer and becomes the first line the new batch
                    ' imports.
                    bContinue = True

                Case "50" ' Slutsummerad post
                    ' eBatch is the batch created most recently, so a 20 must have started a batch
                    ' before any 50; that batch's payment count and invoice amount are added to
                    ' the file totals.
                    nNoOfPaymentsInBatch = eBatch.Payments.Count
                    nNoOfPaymentsInFile = nNoOfPaymentsInFile + nNoOfPaymentsInBatch
                    nTotalSumInBatch = eBatch.MON_InvoiceAmount
                    nTotalSumInFile = nTotalSumInFile + nTotalSumInBatch

                    ' The trailer's count is seven digits at 25 and its sum fifteen digits at 32,
                    ' both read with Val.
                    nConfirmedNoOfPayments = Val(Mid(sImportLineBuffer, 25, 7))
                    nConfirmedSumOfPayments = Val(Mid(sImportLineBuffer, 32, 15))

                    ' The count must match exactly and the amount is compared with IsEqualAmount;
                    ' the file-level amount check at the 90 record uses plain equality instead.
                    If Not nNoOfPaymentsInBatch = nConfirmedNoOfPayments Then
                        Err.Raise(10999, "ReadOCR_Bankgirot", "The total number of payments stated on the batch differs from the number of payments imported." & vbCrLf & "The number of payments stated:     " & Str(nConfirmedNoOfPayments) & vbCrLf & "The number of payments imported: " & Str(nNoOfPaymentsInBatch) & vbCrLf & "Filename:   " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates")
                    End If

                    If Not IsEqualAmount(nTotalSumInBatch, nConfirmedSumOfPayments) Then
                        Err.Raise(10999, "ReadOCR_Bankgirot", "The total amount of payments stated on the batch differs from the total amount of payments imported." & vbCrLf & "The total amount stated:     " & ConvertFromAmountToString(nConfirmedSumOfPayments, ".", ",") & vbCrLf & "The total amount imported: " & ConvertFromAmountToString(nTotalSumInBatch, ".", ",") & vbCrLf & "Filename:   " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates")
                    End If
                    lCounter = True
                    bContinue = False

                Case "90" ' Slutsummerad post
                    ' The 90 trailer's fifteen-digit sum at 32 becomes both the invoice amount and
                    ' the transferred amount of the file, and both amount-set flags are raised
                    ' before the totals are compared.
                    Me.nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 32, 15))
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    bAmountSetInvoice = True
                    bAmountSetTransferred = True
                    nConfirmedNoOfPayments = Val(Mid(sImportLineBuffer, 25, 7))

                    ' Example: batches of 3 and 2 payments give nNoOfPaymentsInFile 5, which must
                    ' equal the 90 record's count; the amount check likewise compares the summed
                    ' batch amounts with the stated total.
                    If Not nNoOfPaymentsInFile = nConfirmedNoOfPayments Then
                        Err.Raise(10999, "ReadOCR_Bankgirot", "The total number of payments stated in the file differs from the number of payments imported." & vbCrLf & "The number of payments stated:     " & Str(nConfirmedNoOfPayments) & vbCrLf & "The number of payments imported: " & Str(nNoOfPaymentsInFile) & vbCrLf & "Filename:   " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates")
                    End If

                    If Not nTotalSumInFile = nMON_InvoiceAmount Then
                        Err.Raise(10999, "ReadOCR_Bankgirot", "The grand total amount of payments stated differs from the total amount of payments imported." & vbCrLf & "The total amount stated:     " & ConvertFromAmountToString(nMON_InvoiceAmount, ".", ",") & vbCrLf & "The total amount imported: " & ConvertFromAmountToString(nTotalSumInFile, ".", ",") & vbCrLf & "Filename:   " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates")
                    End If

                    ' A 90 at end of stream ends the loop; otherwise it is consumed and another
                    ' section can follow.
                    If oFile.AtEndOfStream Then
                        Exit Do
                    End If

                    lCounter = True

                Case Else
                    ' Unknown records report 10010-009; at end of stream this also ends the loop.
                    BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-009", "", "", "", 0)
                    If oFile.AtEndOfStream Then
                        Exit Do
                    End If
            End Select

            ' The read-ahead runs before batch creation, so a consumed record is never passed to
            ' Import.
            If lCounter Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If
            If bContinue Then
                ' Same batch setup as in the BgMax reader.
                eBatch = oBatches.Add("")
                eBatch.objFile = oFile
                eBatch.VB_Profile = oProfile
                eBatch.ImportFormat = iImportFormat
                eBatch.StatusCode = sStatusCode
                bInvoicePostingFound = True
                sImportLineBuffer = eBatch.Import(sImportLineBuffer)
            End If

        Loop
    End Function

    ''' <summary>
    ''' Reads a SEK2 file, dispatching on characters 3 to 5: 010 carries the identification segment,
    ''' 020 starts a batch and 090 closes the file. After a 090, reading goes on only if the next
    ''' line is an FI010 segment.
    ''' </summary>
    Private Function ReadSEK2File() As Boolean

        Dim bCreateBatch As Boolean
        Dim lCounter As Boolean
        Dim bContinue As Boolean
        Dim bEndOfFile As Boolean
        Dim eBatch As valdeNia.Batch
        ' Loads the first record into the buffer; CStr turns the value ReadSEK2Record returns into
        ' text.
        sImportLineBuffer = CStr(ReadRecords.ReadSEK2Record(oFile))

        bEndOfFile = False

        Do While True
            bCreateBatch = False
            ' Registerart
            Select Case Mid(sImportLineBuffer, 3, 3)

                Case "010" '       ID-segment
                    ' Header fields are taken only while bEndOfFile is False, that is from any 010
                    ' not preceded by a 090; an FI010 read after a 090 keeps the values already
                    ' stored.
                    If Not bEndOfFile Then
                        ' Only do this once/file
                        ' Not true for all banks, or ?
                        bFileFromBank = True
                        ' The file ID is positions 24 to 33, the sender 6 to 13 and the receiver
                        ' 14 to 23, and the production date is year, month and day starting at 44.
                        sStatusCode = "02"
                        ' Seems that identification be0tween payer and payee should be:
                        sFile_ID = Mid(sImportLineBuffer, 24, 10)
                        sIDENT_Sender = Mid(sImportLineBuffer, 6, 8)
                        sIDENT_Receiver = Mid(sImportLineBuffer, 14, 10)

                        dDATE_Production = DateSerial(CInt(Mid(sImportLineBuffer, 44, 4)), CInt(Mid(sImportLineBuffer, 48, 2)), CInt(Mid(sImportLineBuffer, 50, 2)))

                    Else

                    End If

                    ' The 010 line is consumed and the record after it is handed to a new batch,
                    ' so each 010 is followed by a batch import.
                    bCreateBatch = True
                    bContinue = True

                Case "020" '       Inledningssegment
                    bCreateBatch = False
                    ' A 020 segment is not consumed; it is the first line the new batch imports.
                    bContinue = True

                Case "090" '       Löpnummersummerad post 090
                    ' Transaction and record counts are eleven digits at 34 and 45 and are stored
                    ' on the file.
                    nNo_Of_Transactions = Val(Mid(sImportLineBuffer, 34, 11)) ' 1 per transaksjon, ikke total antall rader per transaksjon
                    nNo_Of_Records = Val(Mid(sImportLineBuffer, 45, 11))
                    ' bug in file from Sweden (4. april 2002, lest inn OK 4.11.02)
                    ' on the next page UV0601 starts without FI 090 informatin
                    ' because of this, VB gives number og page exceeding betwen backend

                    If oFile.AtEndOfStream Then
                        Exit Do
                    End If
                    ' read next line
                    sImportLineBuffer = oFile.ReadLine
                    ' The next line is read with oFile.ReadLine, not ReadSEK2Record. If it starts
                    ' with FI010, both flags are cleared and the next pass handles it in the 010
                    ' branch as a continuation; otherwise anything after the 090 is left unread.
                    If Left(sImportLineBuffer, 5) = "FI010" Then
                        bCreateBatch = False
                        bContinue = False
                        bEndOfFile = True
                    Else
                        Exit Do
                    End If

                    ' 090 er last record in File, -END-of-transmission, EOF

                Case Else

                    ' Unknown segments report 10010-009; at end of stream this also ends the loop.
                    BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-009", "", "", "", 0)
                    ' fikk feilmelding på norsk overførselsfil (spesmappe), den slutter nemlig med ----
                    ' Dermed kommer vi hit, gitt en feilmelding i stedet for å avslutte innlesing
                    If oFile.AtEndOfStream Then
                        Exit Do
                    End If
            End Select

            ' The next record is read before a batch is created, so the segment that set the flag
            ' never reaches Import.
            If bCreateBatch Then
                sImportLineBuffer = CStr(ReadRecords.ReadSEK2Record(oFile))
            End If


            If bContinue Then
                ' Same batch setup as in the other readers.
                eBatch = oBatches.Add("")
                eBatch.objFile = oFile
                eBatch.VB_Profile = oProfile
                eBatch.ImportFormat = iImportFormat
                eBatch.StatusCode = sStatusCode
                lCounter = True
                sImportLineBuffer = eBatch.Import(sImportLineBuffer)

            End If
        Loop


    End Function

    ''' <summary>
    ''' Reads a BEC file by passing nearly every line to Batch.Import; the loop recognises only two
    ''' header forms and otherwise creates a new batch on each pass until the stream ends.
    ''' </summary>
    Private Function ReadBEC() As Boolean

        Dim bCreateBatch As Boolean
        Dim eBatch As valdeNia.Batch
        Dim lCounter As Boolean

        ' Copies sSpecial to the cargo before any batch import.
        oCargo.Special = sSpecial

        sImportLineBuffer = CStr(ReadRecords.ReadBECRecord(oFile))

        Do While True
            ' The file-level flag and status 02 are set again on each pass, and lCounter is always
            ' True, so every pass that does not exit imports a batch.
            bFileFromBank = True
            sStatusCode = "02"
            lCounter = True

            ' A line starting with 20 and shorter than 28 characters is stored whole as the
            ' message number and is then passed to Import like any other line; the production date
            ' is the current time, not a value from the file.
            If Left(sImportLineBuffer, 2) = "20" And Len(sImportLineBuffer) < 28 Then
                Me.EDI_MessageNo = sImportLineBuffer
                dDATE_Production = Now
            ElseIf Left(sImportLineBuffer, 9) = "AH100TBFM" Then
                'Danske Bank?
                Me.EDI_MessageNo = Left(sImportLineBuffer, 20)
                ' For an AH100TBFM line the first 20 characters are the message number; unlike the
                ' 20 form, this header is consumed, so Import starts on the following record.
                dDATE_Production = Now
                sImportLineBuffer = CStr(ReadRecords.ReadBECRecord(oFile))
            End If

            ' If the stream is already exhausted here, the loop ends once a batch has been
            ' imported or when the buffer is empty.
            If oFile.AtEndOfStream And (bCreateBatch Or Len(sImportLineBuffer) = 0) Then
                Exit Do
            End If

            If lCounter Then
                eBatch = oBatches.Add("")
                eBatch.objFile = oFile
                eBatch.VB_Profile = oProfile
                eBatch.ImportFormat = iImportFormat
                eBatch.StatusCode = sStatusCode
                ' bCreateBatch records that at least one batch exists, which the exit test above
                ' uses.
                bCreateBatch = True
                sImportLineBuffer = eBatch.Import(sImportLineBuffer)
            End If
        Loop

    End Function

    '07.10.2009 Ny lesing Coda med hjelp av nye imp/export-rutiner 07.10.2009
    Private Function ReadCodaFile() As Boolean

        ' Reads a Coda file as a run of batches: each pass creates one batch with status 00 and
        ' lets Import consume lines, so even an empty file yields one batch.
        Dim lCounter As Boolean
        Dim eBatch As valdeNia.Batch
        Dim bDummy As Boolean

        ' Loads the first record into the buffer for the first batch.
        sImportLineBuffer = CStr(ReadRecords.ReadCodaRecord(oFile))

        Do

            lCounter = False

            bFileFromBank = False
            sStatusCode = "00"

            eBatch = oBatches.Add("")
            eBatch.objFile = oFile
            eBatch.VB_Profile = oProfile
            eBatch.ImportFormat = iImportFormat
            eBatch.StatusCode = sStatusCode
            sImportLineBuffer = eBatch.Import(sImportLineBuffer)

            lCounter = False

            ' The loop ends only when the stream is exhausted and the returned line is shorter
            ' than five characters; a longer leftover line at end of stream starts one more batch.
            If Len(sImportLineBuffer) < 5 And oFile.AtEndOfStream Then
                Exit Do
            End If

        Loop
        ' Runs once after all batches exist; its Boolean result is discarded.
        bDummy = AddInvoiceAmountOnBabelFile()

    End Function
    ' VALMELOR has changed its format
    Private Function ReadVALMELOR() As Boolean

        ' Reads a VALMELOR file like ReadCodaFile, one status-00 batch per pass, but stops as soon
        ' as the stream is exhausted whatever line Import returned.
        Dim lCounter As Boolean
        Dim eBatch As valdeNia.Batch
        Dim bDummy As Boolean

        sImportLineBuffer = CStr(ReadRecords.ReadVALMELORRecord(oFile))

        Do

            lCounter = False

            bFileFromBank = False
            sStatusCode = "00"

            eBatch = oBatches.Add("")
            eBatch.objFile = oFile
            eBatch.VB_Profile = oProfile
            eBatch.ImportFormat = iImportFormat
            eBatch.StatusCode = sStatusCode
            sImportLineBuffer = eBatch.Import(sImportLineBuffer)

            lCounter = False

            If oFile.AtEndOfStream Then
                Exit Do
            End If

        Loop

        ' As in the Coda reader, called once after all batches are imported.
        bDummy = AddInvoiceAmountOnBabelFile()

    End Function

    'Hexagon Import from XLS
    Private Function ReadHexagon() As Boolean

        ' new version, read SalaryFile
        Dim lCounter As Boolean
        ' Reads a Hexagon export: the header lines are checked and skipped here, then the buffer
        ' holding the $DS line is imported as batches until the stream ends.
        Dim eBatch As valdeNia.Batch
        Dim bDummy As Boolean

        ' 1) Read the header-row
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        ' The first line must be exactly "$FN:1".
        If Not sImportLineBuffer = "$FN:1" Then
            ' Error 10011 is reported under the name ReadHexagon and the buffer is cleared, but
            ' reading continues with the next lines.
            BabelError.BabelImportError("ReadHexagon", resource.FilenameImported(""), sImportLineBuffer, "10011", "", "", "", 0)
            sImportLineBuffer = ""
        End If

        ' Read "wrong" lines
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        ' The line after $FN:1 is read and discarded, and an optional $FC: line after it is
        ' skipped too, so $DS is expected as the third or fourth line.
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        If Left(sImportLineBuffer, 4) = "$FC:" Then
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        End If

        ' If this line is not $DS the buffer is cleared, so the first batch import starts from an
        ' empty line; otherwise it starts on $DS.
        If Not sImportLineBuffer = "$DS" Then
            sImportLineBuffer = ""
            BabelError.BabelImportError("ReadHexagon_Salary", resource.FilenameImported(""), sImportLineBuffer, "10011", "", "", "", 0)
        End If

        Do


            lCounter = False

            bFileFromBank = False
            sStatusCode = "00"


            ' 2) I prinsippet hele fila, men her vil ikke $DF/$DU-linja være med.
            eBatch = oBatches.Add("")
            ' Same batch creation on each pass and the same end-of-stream exit as in the VALMELOR
            ' reader.
            eBatch.objFile = oFile
            eBatch.VB_Profile = oProfile
            eBatch.ImportFormat = iImportFormat
            eBatch.StatusCode = sStatusCode
            sImportLineBuffer = eBatch.Import(sImportLineBuffer)

            lCounter = False

            If oFile.AtEndOfStream Then
                Exit Do
            End If

        Loop
        ' Called once after the loop, as in the other readers that import the whole file as
        ' batches.
        bDummy = AddInvoiceAmountOnBabelFile()

    End Function

End Class
