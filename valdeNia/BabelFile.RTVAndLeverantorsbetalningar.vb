' Imports payment files into batches that share one open file. Each reader works out or assumes a
' record layout. It then adds Batch objects to oBatches, gives each one the file, profile, import
' format and status code, and lets Batch.Import consume records. Import returns the first line it
' did not handle, and that line decides whether a new batch starts, a trailer is checked or
' reading stops. The shared fields sImportLineBuffer, oFile, oCargo, sStatusCode and bFileFromBank
' carry state between these readers and the batch import, so the buffer must hold the next
' unprocessed line whenever Import is called. Each reader calls AddInvoiceAmountOnBabelFile once
' its records are in.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports valdeNia.DATA
Partial Public Class BabelFile

#Region "Local variables used in propertysets/gets"
#End Region

    ''' <summary>
    ''' Reads a bank return file in one of three layouts, chosen from the first recognised line: "H"
    ''' for a semicolon-separated text layout, "00001" for the ISO layout, and "0" or "1" for a
    ''' fixed-width layout. Each branch imports batches until its trailer ("9", "99999" or "T") and
    ''' checks that trailer against the imported data. A mismatch or an unexpected record raises an
    ''' error instead of returning.
    ''' </summary>
    Private Function ReadRTVFile() As Boolean
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim bLastPaymentReturned As Boolean
        Dim lCounter As Long
        Dim bAddInvoiceAmount As Boolean
        Dim sTotalAmount As String
        Dim dTotalAmount As Double
        Dim sLineBuffer As String
        Dim bISO_RTV As Boolean
        Dim bRTV As Boolean
        Dim bText As Boolean

        ' Set before any import so that Batch.Import and the EVDAREL-SLP check below see the same
        ' special code.
        oCargo.Special = sSpecial

        bISO_RTV = False  'New ISO20022-format
        bRTV = False
        bText = False

        'Find first line with information
        Do While Not oFile.AtEndOfStream
            ' Lines with none of the known prefixes are skipped, and reading goes on until a
            ' prefix matches or the stream ends.
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            '------- Which file type
            If Left(sImportLineBuffer, 1) = "H" Then
                bText = True
                Exit Do
            End If
            ' The "00001" test must come before the one-character test below, because "00001" also
            ' starts with "0" and would otherwise be taken as the fixed-width layout.
            If Left(sImportLineBuffer, 5) = "00001" Then
                bISO_RTV = True
                Exit Do
            End If
            If Left(sImportLineBuffer, 1) = "0" Or Left(sImportLineBuffer, 1) = "1" Then
                bRTV = True
                Exit Do
            End If
        Loop

        ' All three flags stay False when the stream ends before any recognised line, so a file
        ' with no header line is refused here.
        If Not bRTV And Not bISO_RTV And Not bText Then
            Err.Raise(27001, "ReadRTVFile", "PelnoVik finner ingen overskriftrad på filen " & sFilenameIn)
        End If


        If bRTV Then
            Do
                bLastPaymentReturned = False
                bFileFromBank = True
                sStatusCode = "02"

                ' The header line is still in the buffer and is passed to Import as the batch's
                ' first record.
                oBatch = oBatches.Add
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)

                ' A line starting with "9" is the trailer. Any other line returned by Import
                ' raises error 27004 in the Else branch.
                If Left(sImportLineBuffer, 1) = "9" Then
                    ' Counts records over every batch imported so far: one per invoice plus two
                    ' per payment. For example, one batch with two payments holding three invoices
                    ' gives 3 + 2*2 = 7, so the count at columns 21-27 of the trailer must be 8
                    ' (lCounter + 1). The loop reuses oBatch, which is reassigned below anyway.
                    lCounter = 0
                    For Each oBatch In Me.Batches
                        For Each oPayment In oBatch.Payments
                            lCounter = lCounter + oPayment.Invoices.Count
                        Next oPayment
                        lCounter = lCounter + (oBatch.Payments.Count * 2)
                    Next oBatch

                    'Add last invoice/payment amounts
                    bAddInvoiceAmount = AddInvoiceAmountOnBabelFile()

                    'Check totalamount
                    If oCargo.Special = "EVDAREL-SLP" Then
                        ' EVDAREL-SLP keeps a 7-digit unsigned amount at columns 13-19 with the
                        ' sign in column 20. "0001250" followed by "-" compares as -1250. Only
                        ' digits pass vbIsNumeric, so Val never sees a sign or a decimal point.
                        sTotalAmount = Mid(sImportLineBuffer, 13, 7)
                        ' Because only digits are accepted, an amount such as "00012,5" raises
                        ' 27002 instead of being read as a partial number by Val.
                        If vbIsNumeric(sTotalAmount, "0123456789") Then
                            dTotalAmount = Val(sTotalAmount)
                            If Mid(sImportLineBuffer, 20, 1) = "-" Then
                                dTotalAmount = dTotalAmount * -1
                            End If

                            ' The amount check replaces the record-count check for this special
                            ' code. Files with other codes are checked only on the count.
                            If dTotalAmount <> nMON_InvoiceAmount Then

                                Err.Raise(27003, "ReadRTVFile", "Totalbeløp angitt i fil," & vbCrLf & _
                                " avviker fra sum av alle poster importert." & vbCrLf & _
                                "Totalbeløp i fil:     " & Trim$(Str(dTotalAmount)) & vbCrLf & _
                                "Totalbeløp importert: " & Trim$(Str(nMON_InvoiceAmount)) & vbCrLf & vbCrLf & _
                                 "Pelnovik avbrytes!", vbOKOnly, "FEIL I KONTROLL AV BELØP")

                            End If
                        Else
                            Err.Raise(27002, "ReadRTVFile", "Totalbeløpsfeltet inneholder ugyldige tegn." & vbCrLf & _
                            "Beløp:            " & sTotalAmount & vbCrLf & vbCrLf & _
                             "Pelnovik avbrytes!", vbOKOnly, "FEIL I BELØP")
                        End If
                    Else


                        'Check totalrecords
                        If lCounter + 1 <> Val(Mid(sImportLineBuffer, 21, 7)) Then
                            Err.Raise(27003, "ReadRTVFile", "Totalt antall transaksjoner angitt i fil," & vbCrLf & _
                            " avviker fra antall transaksjoner importert." & vbCrLf & _
                            "Antall i fil:     " & Trim$(Str(Val(Mid(sImportLineBuffer, 21, 7)))) & vbCrLf & _
                            "Antall importert: " & Trim$(Str(lCounter)) & vbCrLf & vbCrLf & _
                             "Pelnovik avbrytes!", vbOKOnly, "FEIL I KONTROLL AV ANTALL TRANSAKSJONER")

                        End If

                    End If
                    ' The trailer ends the import even if more lines follow it in the file.
                    Exit Do
                Else
                    'Check for erroneous recordcodes
                    Err.Raise(27004, "ReadRTVFile", "Uventet record i fil." & vbCrLf & _
                        "Linje lest:     " & sImportLineBuffer & vbCrLf & vbCrLf & _
                        "Pelnovik avbrytes!")
                End If

                If oFile.AtEndOfStream Or Len(sImportLineBuffer) = 0 Then Exit Do
                If sImportLineBuffer = "ERROR" Then Exit Do
            Loop

        ElseIf bISO_RTV Then
            Do
                bLastPaymentReturned = False
                bFileFromBank = True
                sStatusCode = "02"

                oBatch = oBatches.Add
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                ' The ISO layout always uses the fixed ISO_RTV format, not the format chosen for
                ' the file as a whole.
                oBatch.ImportFormat = BabelFiles.FileType.ISO_RTV
                oBatch.StatusCode = sStatusCode

                sImportLineBuffer = oBatch.Import(sImportLineBuffer)

                ' The trailer's total is read from columns 41-51 as 11 unsigned digits. For
                ' example, "00000125000" gives Val = 125000, which must equal nMON_InvoiceAmount
                ' exactly.
                If Left(sImportLineBuffer, 5) = "99999" Then

                    'Add last invoice/payment amounts
                    bAddInvoiceAmount = AddInvoiceAmountOnBabelFile()

                    'Check totalamount
                    sTotalAmount = Mid(sImportLineBuffer, 41, 11)
                    If vbIsNumeric(sTotalAmount, "0123456789") Then
                        dTotalAmount = Val(sTotalAmount)

                        If dTotalAmount <> nMON_InvoiceAmount Then

                            Err.Raise(27003, "ReadRTVFile", "Totalbeløp angitt i fil," & vbCrLf & _
                            " avviker fra sum av alle poster importert." & vbCrLf & _
                            "Totalbeløp i fil:     " & Trim$(Str(dTotalAmount)) & vbCrLf & _
                            "Totalbeløp importert: " & Trim$(Str(nMON_InvoiceAmount)) & vbCrLf & vbCrLf & _
                             "Pelnovik avbrytes!")

                        End If
                    Else
                        Err.Raise(27002, "ReadRTVFile", "Totalbeløpsfeltet inneholder ugyldige tegn." & vbCrLf & _
                        "Beløp:            " & sTotalAmount & vbCrLf & vbCrLf & _
                         "Pelnovik avbrytes!")
                    End If
                    Exit Do

                ElseIf EmptyString(sImportLineBuffer) Then
                    'Not really sure what to do here
                Else
                    'Check for erroneous recordcodes
                    Err.Raise(27004, "ReadRTVFile", "Uventet record i fil." & vbCrLf & _
                        "Linje lest:     " & sImportLineBuffer & vbCrLf & vbCrLf & _
                        "Pelnovik avbrytes!")
                End If

                ' An empty buffer from the EmptyString branch above raises no error. If it has
                ' zero length, this test ends the loop without any trailer check.
                If oFile.AtEndOfStream Or Len(sImportLineBuffer) = 0 Then Exit Do
                If sImportLineBuffer = "ERROR" Then Exit Do
            Loop

        Else 'TextBased
            Do
                ' Field 2 of the "H" line is the production date. It is rebuilt from its first
                ' four characters, characters 5-6 and its last two characters, so an
                ' eight-character field is passed on unchanged.
                sLineBuffer = xDelim(sImportLineBuffer, ";", 2)
                dDATE_Production = StringToDate(Left(sLineBuffer, 4) & Mid(sLineBuffer, 5, 2) & Right(sLineBuffer, 2))
                ' Header fields are picked by position (10 payment date, 7 account, 3 name, 8
                ' message number, 5 receiver) and stored before the batch is created and imported.
                oCargo.DATE_Payment = xDelim(sImportLineBuffer, ";", 10)
                oCargo.E_Account = xDelim(sImportLineBuffer, ";", 7)
                oCargo.E_Name = xDelim(sImportLineBuffer, ";", 3)
                sEDI_MessageNo = xDelim(sImportLineBuffer, ";", 8)

                sIDENT_Receiver = xDelim(sImportLineBuffer, ";", 5)

                bLastPaymentReturned = False
                bFileFromBank = True
                sStatusCode = "02"

                oBatch = oBatches.Add
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = BabelFiles.FileType.TEXT_Leverandorbetalinger
                oBatch.StatusCode = sStatusCode
                oBatch.DATE_Production = xDelim(sImportLineBuffer, ";", 2)

                ' Unlike the other two layouts, the "H" header is not passed to Import. The next
                ' line is read first and becomes the batch's first record.
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)

                ' A "T" line is the trailer. Its second semicolon field holds the total, which
                ' must contain digits only and equal the imported invoice amount.
                If Left(sImportLineBuffer, 1) = "T" Then
                    'Add last invoice/payment amounts
                    bAddInvoiceAmount = AddInvoiceAmountOnBabelFile()

                    'Check totalamount
                    sTotalAmount = xDelim(sImportLineBuffer, ";", 2)
                    If vbIsNumeric(sTotalAmount, "0123456789") Then
                        dTotalAmount = Val(sTotalAmount)

                        If dTotalAmount <> nMON_InvoiceAmount Then

                            Err.Raise(27003, "ReadRTVFileAltInn", "Totalbeløp angitt i fil," & vbCrLf & _
                            " avviker fra sum av alle poster importert." & vbCrLf & _
                            "Totalbeløp i fil:     " & Trim$(Str(dTotalAmount)) & vbCrLf & _
                            "Totalbeløp importert: " & Trim$(Str(nMON_InvoiceAmount)) & vbCrLf & vbCrLf & _
                             "Pelnovik avbrytes!")

                        End If
                    Else
                        Err.Raise(27002, "ReadRTVFileAltInn", "Totalbeløpsfeltet inneholder ugyldige tegn." & vbCrLf & _
                        "Beløp:            " & sTotalAmount & vbCrLf & vbCrLf & _
                         "Pelnovik avbrytes!")
                    End If
                    Exit Do

                ElseIf EmptyString(sImportLineBuffer) Then
                    'Not much to do here
                Else
                    'Check for erroneous recordcodes
                    Err.Raise(27004, "ReadRTVFile", "Uventet record i fil." & vbCrLf & _
                        "Linje lest:     " & sImportLineBuffer & vbCrLf & vbCrLf & _
                        "Pelnovik avbrytes!")
                End If

                If oFile.AtEndOfStream Or Len(sImportLineBuffer) = 0 Then Exit Do
                If sImportLineBuffer = "ERROR" Then Exit Do
            Loop

        End If

    End Function

    ''' <summary>
    ''' Reads a supplier payment file record by record and chooses the action from the first two
    ''' characters, or else the first one. "11" opens a batch with its reference and status, and "0"
    ''' opens a batch keyed by a debit account. "29" and "9" control lines are skipped, a blank line
    ''' ends reading, and anything else is reported and stops the import. Credit-note merging for
    ''' some special codes and the invoice totals follow.
    ''' </summary>
    Private Function Readleverantorsbetalningar() As Boolean
        '
        Dim oBatch As Batch
        Dim bReadNextLine As Boolean
        Dim bLastPaymentReturned As Boolean
        Dim sBatchref As String
        Dim bAddInvoiceAmount As Boolean
        Dim oPayment As Payment

        ' These files are outgoing, so status "00" is the default until an "11" record sets
        ' another one.
        bFileFromBank = False
        sStatusCode = "00"

        ' The special code is passed so the record reader can handle that customer's layout. The
        ' same call is repeated below.
        sImportLineBuffer = ReadRecords.ReadLeverantorsbetalningarRecord(oFile, oCargo.Special)

        bLastPaymentReturned = False
        Do While True
            ' False means Import already returned the next unprocessed line, so no read is needed
            ' at the end of this pass.
            bReadNextLine = False
            Select Case Left$(sImportLineBuffer, 2)

                Case "11" 'First line Batch
                    ' The batch reference is columns 3-12 with leading zeros removed: "0000123456"
                    ' becomes "123456". An all-zero field ends up empty, because Mid of a single
                    ' character from position 2 returns "".
                    sBatchref = Mid$(sImportLineBuffer, 3, 10)
                    'Changed 05.10.2006, because of EVDAREL. On some problem files, some zeros are added
                    ' In front of the batchref
                    Do While Left$(sBatchref, 1) = "0"
                        sBatchref = Mid(sBatchref, 2)
                    Loop
                    ' Currency is taken from columns 60-62 of the batch header.
                    oCargo.MONCurrency = Mid$(sImportLineBuffer, 60, 3)
                    'Status
                    If Mid$(sImportLineBuffer, 47, 1) = "1" Then
                        ' Column 47 sets the status: "1" gives "02", "6" gives "06" and anything
                        ' else gives "00".
                        oCargo.StatusCode = "02"
                    ElseIf Mid$(sImportLineBuffer, 47, 1) = "6" Then
                        oCargo.StatusCode = "06"
                    Else
                        oCargo.StatusCode = "00"
                    End If

                    ' sStatusCode keeps this value, so later batches started by "0" records get
                    ' the status of the last "11" header.
                    sStatusCode = oCargo.StatusCode

                    oBatch = oBatches.Add
                    oBatch.objFile = oFile
                    oBatch.VB_Profile = oProfile
                    oBatch.ImportFormat = iImportFormat
                    oBatch.StatusCode = sStatusCode
                    oBatch.REF_Own = sBatchref
                    sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                    bReadNextLine = False

                Case "29" 'Control Batch
                    bReadNextLine = True

                Case Else
                    Select Case Left$(sImportLineBuffer, 1)

                        Case "0" 'Paymentline with Account, info about Debit
                            ' Columns 2-9 hold the debit account. It always goes to I_Account and
                            ' becomes the batch reference only when a profile is in use.
                            sBatchref = Mid$(sImportLineBuffer, 2, 8)

                            oBatch = oBatches.Add
                            oBatch.objFile = oFile
                            oBatch.VB_Profile = oProfile
                            oBatch.ImportFormat = iImportFormat
                            oBatch.StatusCode = sStatusCode
                            oCargo.I_Account = sBatchref
                            If bProfileInUse Then
                                oBatch.REF_Own = sBatchref
                            End If

                            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                            bReadNextLine = False

                        Case "9"
                            'Totalline
                            bReadNextLine = True

                        Case ""
                            Exit Do

                        Case Else
                            ' An unknown record code is reported with code 10010-001 and reading
                            ' stops. Batches imported before it stay in oBatches.
                            BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-001", "", "", "", 0)
                            Exit Do
                    End Select
            End Select

            If bLastPaymentReturned Then
                Exit Do
            End If
            If bReadNextLine Then
                sImportLineBuffer = ReadRecords.ReadLeverantorsbetalningarRecord(oFile, oCargo.Special)
            End If
            ' The flag is tested only at the top of the next pass, so the line already in the
            ' buffer is still classified once before the loop exits.
            If oFile.AtEndOfStream Then
                bLastPaymentReturned = True
            End If
        Loop

        'Special treatment for merging creditnotas with KID
        If sSpecial = "DRANONEX" Or sSpecial = "JALRAREX" Or sSpecial = "RECOVER_SE" Then

            'Set all payments to "D" for merging in later part of PelnoVik
            For Each oBatch In Batches
                ' Every payment gets the same PayType and a MergeCriteria built from these fields.
                ' Payments equal in all of them can be merged, so the criteria must be set before
                ' Visma_MergeCreditNotes runs. Invoice totals are summed only after the merge.
                For Each oPayment In oBatch.Payments
                    oPayment.PayType = "D"
                    oPayment.MergeThis = True
                    ' Values are joined without separators, except that a double quote and "/d"
                    ' come before the payment date, so only payments equal in every field share a
                    ' criteria string.
                    oPayment.MergeCriteria = oPayment.I_Account & oPayment.MON_TransferCurrency & _
                        oPayment.E_Account & oPayment.BANK_SWIFTCode & oPayment.BANK_BranchNo & _
                        CStr(oPayment.MON_ChargeMeDomestic) & CStr(oPayment.MON_ChargeMeAbroad) & """/d" & oPayment.DATE_Payment
                Next
            Next
            ' from here on, PelnoVikMergesCreditNotes
            Call Visma_MergeCreditNotes()

        End If

        'Add last invoice/payment amounts
        bAddInvoiceAmount = AddInvoiceAmountOnBabelFile()

    End Function
    ''' <summary>
    ''' Reads a semicolon-separated sheet export. It skips the heading line, passes over rows whose
    ''' ninth field is blank and starts a new batch for every other row reached, then returns
    ''' whatever line is left in the buffer.
    ''' </summary>
    Private Function ReadVB_InternalFile() As String
        Dim bAddInvoiceAmount As Boolean
        Dim oBatch As Batch
        Dim bLastPaymentReturned As Boolean

        ' The first line is heading, skip it
        sImportLineBuffer = ReadRecords.ReadExcelRecord(oFile)
        ' This second read loads the first data row into the buffer.
        sImportLineBuffer = ReadRecords.ReadExcelRecord(oFile)

        Do
            bLastPaymentReturned = False
            bFileFromBank = False
            sStatusCode = "00"

            ' The inner loop stops only at the end of the stream, and the outer test then exits as
            ' well, so the outer loop makes a single pass.
            Do While Not oFile.AtEndOfStream 'Don't read next line if already at the end
                ' A blank ninth field marks a row that is not imported. The next row is read
                ' without creating a batch.
                If Len(Trim(xDelim(sImportLineBuffer, ";", 9))) = 0 Then
                    ' only seen imported credits, skip the rest
                    sImportLineBuffer = ReadRecords.ReadExcelRecord(oFile)

                Else
                    oBatch = oBatches.Add
                    oBatch.objFile = oFile
                    oBatch.VB_Profile = oProfile
                    oBatch.ImportFormat = iImportFormat
                    oBatch.StatusCode = sStatusCode
                    sImportLineBuffer = oBatch.Import(sImportLineBuffer)

                    bLastPaymentReturned = False

                End If
            Loop

            If oFile.AtEndOfStream Then Exit Do
        Loop

        'Add last invoice/payment amounts
        bAddInvoiceAmount = AddInvoiceAmountOnBabelFile()

        ' The caller gets the last line read, which no batch has consumed.
        ReadVB_InternalFile = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads an outgoing file whose first line must start with "8101" and have at least 13
    ''' semicolon-separated fields. Batches are then imported until the stream ends, and the last
    ''' unconsumed line is returned.
    ''' </summary>
    Private Function ReadVelrizaOutgoing() As String
        Dim bAddInvoiceAmount As Boolean
        Dim oBatch As Batch
        Dim bLastPaymentReturned As Boolean
        ' The first line starts with 8101 in column 1
        ' one record only

        sImportLineBuffer = ReadRecords.ReadExcelRecord(oFile)
        ' Semicolons are counted from the drop in length after removing them. A line of 80
        ' characters that shrinks to 68 has 12 semicolons and passes, while 11 would be reported.
        If Left(sImportLineBuffer, 4) <> "8101" Or Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ";", "")) < 12 Then
            ' The error is reported but the method goes on, so the first line is still passed to
            ' Import below.
            BabelError.BabelImportError(BabelFiles.FileType.VelrizaOutgoing, resource.FilenameImported(""), sImportLineBuffer, "10010", "", "", "", 0)
        End If

        Do
            bLastPaymentReturned = False
            bFileFromBank = False
            sStatusCode = "00"

            oBatch = oBatches.Add
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bLastPaymentReturned = False

            ' The end-of-stream test comes after Import, so at least one batch is always created,
            ' even when the file holds only the first line.
            If oFile.AtEndOfStream Then Exit Do

        Loop

        'Add last invoice/payment amounts
        bAddInvoiceAmount = AddInvoiceAmountOnBabelFile()

        ReadVelrizaOutgoing = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Reads with no header handling. The buffer enters holding whatever the shared field already
    ''' contains, and each Import call creates a new batch until the stream ends.
    ''' </summary>
    Private Function ReadVelveraFile() As String
        Dim bAddInvoiceAmount As Boolean
        Dim oBatch As Batch
        Dim bLastPaymentReturned As Boolean

        Do
            bLastPaymentReturned = False
            bFileFromBank = False
            sStatusCode = "00"

            ' When the stream is already at its end, no batch is created and only the invoice
            ' totals run.
            Do While Not oFile.AtEndOfStream 'Don't read next line if already at the end 
                oBatch = oBatches.Add
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)

                bLastPaymentReturned = False
            Loop

            ' The inner loop has already reached the end of the stream, so this exits on the first
            ' pass.
            If oFile.AtEndOfStream Then Exit Do

        Loop

        'Add last invoice/payment amounts
        bAddInvoiceAmount = AddInvoiceAmountOnBabelFile()

        ReadVelveraFile = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads a file whose first line is fetched with the generic reader's flag set to True. Batches
    ''' are then imported until the stream ends, and the leftover line is returned.
    ''' </summary>
    Private Function ReadGarrofenAutogiro() As String
        Dim bAddInvoiceAmount As Boolean
        Dim oBatch As Batch
        Dim bLastPaymentReturned As Boolean

        ' skip first line
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, True)
        Do
            bLastPaymentReturned = False
            bFileFromBank = False
            sStatusCode = "00"

            oBatch = oBatches.Add
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bLastPaymentReturned = False

            ' At least one batch is created before the end of the stream is checked.
            If oFile.AtEndOfStream Then Exit Do

        Loop

        'Add last invoice/payment amounts
        bAddInvoiceAmount = AddInvoiceAmountOnBabelFile()

        ReadGarrofenAutogiro = sImportLineBuffer

    End Function


End Class
