Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Public Class Batch

    ' Added 28.02.2020 - changed from local variable in ImportElements to minimize padding/memory-use

    ''' <summary>
    ''' Reads one batch of Excel-type receipts. The reading rules come from iImportFormat, or, for
    ''' the generic Excel type, from oCargo.Bank and oCargo.Special. It returns the line that ended
    ''' the batch.
    ''' </summary>
    Private Function ReadExcelInnbetalingFile() As String

        Dim bRetValue As Boolean
        Dim oPayment As Payment
        Dim bFileStartWrite As Boolean
        Dim bAbort As Boolean = False

        sFormatType = "Excel"
        bFileStartWrite = False

        Do While True

            If iImportFormat = BabelFiles.FileType.FellesdatafilIN Then

                ' An empty buffer creates no payment, and the empty-string check below then ends
                ' the loop.
                If Len(sImportLineBuffer) > 0 Then
                    oPayment = oPayments.Add("")
                    With oPayment
                        .objFile = oFile
                        .VB_Profile = oProfile
                        .ImportFormat = iImportFormat
                        .StatusCode = sStatusCode
                        sImportLineBuffer = .Import(sImportLineBuffer)
                    End With

                    bFileStartWrite = True
                End If
                ' The return value is updated on every pass, so the caller gets the line that
                ' stopped the loop. That line has not been imported into this batch.
                ReadExcelInnbetalingFile = sImportLineBuffer

                'EXIT DO if last record has been read
                If oFile.AtEndOfStream Then Exit Do
                ' Import returns the next unread line, or "ERROR" when it fails. Either an empty
                ' result or "ERROR" ends the batch.
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then Exit Do

                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

            ElseIf iImportFormat = BabelFiles.FileType.EXCEL_Innbetaling Then

                Dim sDelimeter As String = ";"
                Dim sFirstLetter As String
                Dim sTmpDate As String
                Dim nTmpTotalAmount As Double
                Dim nTmpFeeAmount As Double
                Dim nTmpMerchantNetto As Double
                Dim lTmpTransactions As Long
                Dim sQuotechar As String = ""

                If Len(sImportLineBuffer) > 0 Then

                    ' Safe because of the length check above. Lines that start with neither "F"
                    ' nor "T" are read past without creating a payment.
                    sFirstLetter = sImportLineBuffer.Substring(0, 1)
                    If sFirstLetter = "F" Then
                        'File Header
                        sTmpDate = xDelim(sImportLineBuffer, sDelimeter, 2, sQuotechar, "", "")
                        If Not EmptyString(sTmpDate) Then
                            If sTmpDate.Length = 10 Then
                                ' A 10-character header date has its separators dropped before
                                ' parsing. For example, "2020-03-15" becomes "20200315". Any other
                                ' length, or an empty field, falls back to Today.
                                dDATE_Production = StringToDate(sTmpDate.Substring(0, 4) & sTmpDate.Substring(5, 2) & sTmpDate.Substring(8, 2))
                            Else
                                dDATE_Production = Today
                            End If
                        Else
                            dDATE_Production = Today
                        End If

                        ' Amounts are scaled by 100 to minor units, so "123.45" becomes 12345.
                        ' CDbl and CLng throw if the header field is not numeric.
                        nTmpTotalAmount = CDbl(xDelim(sImportLineBuffer, sDelimeter, 3, sQuotechar, "", "")) * 100
                        nTmpFeeAmount = CDbl(xDelim(sImportLineBuffer, sDelimeter, 4, sQuotechar, "", "")) * 100
                        nTmpMerchantNetto = CDbl(xDelim(sImportLineBuffer, sDelimeter, 5, sQuotechar, "", "")) * 100
                        lTmpTransactions = CLng(xDelim(sImportLineBuffer, sDelimeter, 6, sQuotechar, "", ""))

                        ' REF_Bank reads field 5, the same field used for the merchant net amount
                        ' above.
                        REF_Bank = xDelim(sImportLineBuffer, sDelimeter, 5, sQuotechar, "", "")

                    ElseIf sFirstLetter = "T" Then
                        'Transaction
                        oPayment = oPayments.Add("")
                        With oPayment
                            .objFile = oFile
                            .VB_Profile = oProfile
                            .ImportFormat = iImportFormat
                            .StatusCode = sStatusCode
                            sImportLineBuffer = .Import(sImportLineBuffer)
                        End With
                        bFileStartWrite = True
                    End If

                End If
                ReadExcelInnbetalingFile = sImportLineBuffer

                'EXIT DO if last record has been read
                If oFile.AtEndOfStream Then Exit Do
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then Exit Do

                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

            ElseIf iImportFormat = BabelFiles.FileType.ICA_Payment_EU Then

                Dim sDelimeter As String = ";"
                Dim sQuotechar As String = ""

                'Intialize the date from this file, on batch-level!
                'The payments has a transactiondate into the file, line level - but if this is unvalid
                ' we want to have a valid date
                dDATE_Production = Today

                ' A payment is created on every pass with no check on the buffer. There is no read
                ' at the bottom of this branch, so Import has to return the next line itself.
                oPayment = oPayments.Add("")
                With oPayment
                    .objFile = oFile
                    .VB_Profile = oProfile
                    .ImportFormat = iImportFormat
                    .StatusCode = sStatusCode
                    sImportLineBuffer = .Import(sImportLineBuffer)
                End With
                bFileStartWrite = True
                ReadExcelInnbetalingFile = sImportLineBuffer

                'EXIT DO if last record has been read
                If oFile.AtEndOfStream Then Exit Do
                If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then Exit Do

            Else
                ' Profile has selected imptype = excel innbetaling, but bank-specific Setup decides further reading
                '--------------------------------------------
                'Nya objekt skall hämtas ut
                Select Case oCargo.Bank
                    Case BabelFiles.Bank.No_Bank_Specified
                        Select Case oCargo.Special

                            Case "TORSATIA_TEMP"
                                ' Only lines whose first field is "1" become payments. Any other
                                ' line is skipped by reading the next record.
                                If Len(sImportLineBuffer) > 0 And _
                                    (xDelim(sImportLineBuffer, ";", 1, "", "", "") = "1") Then
                                    oPayment = oPayments.Add("")
                                    With oPayment
                                        .objFile = oFile
                                        .VB_Profile = oProfile
                                        .ImportFormat = iImportFormat
                                        .StatusCode = sStatusCode
                                        sImportLineBuffer = .Import(sImportLineBuffer)
                                    End With
                                    bFileStartWrite = True
                                Else
                                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                                End If
                                ReadExcelInnbetalingFile = sImportLineBuffer

                                'EXIT DO if last record has been read
                                If oFile.AtEndOfStream Then Exit Do
                                If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then Exit Do

                            Case "UAVST_RAPP"
                                If Len(sImportLineBuffer) > 0 Then
                                    oPayment = oPayments.Add("")
                                    With oPayment
                                        .objFile = oFile
                                        .VB_Profile = oProfile
                                        .ImportFormat = iImportFormat
                                        .StatusCode = sStatusCode
                                        sImportLineBuffer = .Import(sImportLineBuffer)
                                    End With
                                    bFileStartWrite = True
                                Else
                                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                                End If
                                ReadExcelInnbetalingFile = sImportLineBuffer

                                'EXIT DO if last record has been read
                                If oFile.AtEndOfStream Then Exit Do
                                If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then Exit Do

                            Case Else
                                Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))

                        End Select

                    Case BabelFiles.Bank.ZenmeTro

                        If Len(sImportLineBuffer) > 0 Then
                            oPayment = oPayments.Add("")
                            With oPayment
                                .objFile = oFile
                                .VB_Profile = oProfile
                                .ImportFormat = iImportFormat
                                .StatusCode = sStatusCode
                                sImportLineBuffer = .Import(sImportLineBuffer)
                            End With
                            bFileStartWrite = True
                        End If
                        ReadExcelInnbetalingFile = sImportLineBuffer

                        'EXIT DO if last record has been read
                        If oFile.AtEndOfStream Then Exit Do
                        If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then Exit Do
                        ' Only NOK payments belong in this batch. The first non-NOK payment ends
                        ' the loop, and the buffer keeps its next line for the caller. oPayment is
                        ' always set here, because an empty buffer has already exited at the
                        ' previous check.
                        If oPayment.MON_InvoiceCurrency <> "NOK" Then
                            ' Bare lovlig data i TBIO for ZenmeTro akseptkonto
                            Exit Do
                        End If

                    Case Else
                        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))

                End Select
            End If

        Loop 'End of file, or wrong record on line-type detected

        If Not bAbort Then
            ' The batch totals are built from the imported payments, and the transferred amount is
            ' then copied from the invoice total.
            bRetValue = AddInvoiceAmountOnBatch()
            nMON_TransferredAmount = nMON_InvoiceAmount
        Else
            ' Error 10000 is raised to the caller instead of totalling the batch.
            Err.Raise(10000, "ReadExcelInnbetaling", "Brukeren har avbrutt prosessen")
        End If

    End Function
    ''' <summary>
    ''' Reads one batch of Vingcard netting lines. It expects sImportLineBuffer to hold the caption
    ''' line when called.
    ''' </summary>
    Private Function ReadVingcardNettingFile() As String

        Dim BRecord As Boolean
        Dim oPayment As Payment
        Dim bFileStartWrite As Boolean
        Dim sHeaderText1, sHeaderText2, sHeaderText3 As String

        sFormatType = "Vingcard netting"
        bFileStartWrite = False

        ' The caption texts in fields 3, 4 and 7 of the first line are kept. Every later line must
        ' repeat them, and the first line that differs ends the batch without creating a payment.
        sHeaderText1 = xDelim(sImportLineBuffer, ",", 3, """", "", "")
        sHeaderText2 = xDelim(sImportLineBuffer, ",", 4, """", "", "")
        sHeaderText3 = xDelim(sImportLineBuffer, ",", 7, """", "", "")

        Do While True

            BRecord = False

            'Check if only Indexedpart of caption or emty record delimited
            If VB.Left(sImportLineBuffer, 11) = ",,,,,,,,,,," _
                Or EmptyString(sImportLineBuffer) Then

                ' Holde leser på egen post. Krever at innestående kunden styres vha MatchBy i Profile
                Do While True
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                    ' The last line of the file is never checked for a caption. Reaching end of
                    ' stream during the scan leaves BRecord False, and the loop then exits at the
                    ' end-of-stream check.
                    If Not oFile.AtEndOfStream Then
                        If VB.Left(sImportLineBuffer, 19) = "INVOICES RECEIVABLE" Then
                            ' Tilgodebeløp
                            oCargo.PayCode = "902"
                            ' The caption line itself is not imported. The first record after it
                            ' is read with the Vingcard reader.
                            sImportLineBuffer = ReadRecords.ReadAlnetroRecord(oFile, False)
                            BRecord = True
                            Exit Do
                        ElseIf VB.Left(sImportLineBuffer, 16) = "INVOICES PAYABLE" Then
                            ' Utlegg
                            oCargo.PayCode = "901"
                            sImportLineBuffer = ReadRecords.ReadAlnetroRecord(oFile, False)
                            BRecord = True
                            Exit Do
                        End If
                    Else
                        BRecord = False
                        Exit Do
                    End If
                Loop
            Else
                BRecord = True
            End If

            'Check on caption or emty record delimited with semicolon
            If sHeaderText1 <> xDelim(sImportLineBuffer, ",", 3, """", "", "") Then
                BRecord = False
                Exit Do
            End If
            If sHeaderText2 <> xDelim(sImportLineBuffer, ",", 4, """", "", "") Then
                BRecord = False
                Exit Do
            End If
            If sHeaderText3 <> xDelim(sImportLineBuffer, ",", 7, """", "", "") Then
                BRecord = False
                Exit Do
            End If

            'OK, we have found a TransactionRecord within a valid control message
            If BRecord Then
                oPayment = oPayments.Add("")
                With oPayment
                    .objFile = oFile
                    .VB_Profile = oProfile
                    .ImportFormat = iImportFormat
                    .StatusCode = sStatusCode
                    sImportLineBuffer = .Import(sImportLineBuffer)
                End With
                bFileStartWrite = True
            End If
            ReadVingcardNettingFile = sImportLineBuffer

            'EXIT DO if last record has been read
            If oFile.AtEndOfStream Then Exit Do
            If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then Exit Do

            sImportLineBuffer = ReadRecords.ReadAlnetroRecord(oFile, False)

        Loop

        AddInvoiceAmountOnBatch()
        nMON_TransferredAmount = nMON_InvoiceAmount
        ReadVingcardNettingFile = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads one batch of Elavon specification lines. Chargeback and break lines are skipped rather
    ''' than netted.
    ''' </summary>
    Private Function ReadElavonFile() As String

        Dim BRecord As Boolean
        Dim oPayment As Payment
        Dim bFileStartWrite As Boolean

        sFormatType = "Elavon specifications"
        bFileStartWrite = False

        Do While True

            'Nya objekt skall hämtas ut
            oPayment = oPayments.Add("")
            With oPayment
                .objFile = oFile
                .VB_Profile = oProfile
                .ImportFormat = iImportFormat
                .StatusCode = sStatusCode
                sImportLineBuffer = .Import(sImportLineBuffer)
            End With
            bFileStartWrite = True

            ReadElavonFile = sImportLineBuffer

            'EXIT DO if last record has been read
            If oFile.AtEndOfStream Then Exit Do
            If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then Exit Do

            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

            ' A line with fields 5 and 9 both empty is skipped by reading one more line, and both
            ' branches below do the same. Only one line is skipped this way. The line after it is
            ' imported unconditionally on the next pass.
            If xDelim(sImportLineBuffer, ";", 5, """", "", "") = "" And xDelim(sImportLineBuffer, ";", 9, """", "", "") = "" Then

                ' Merk: vi har dropped å forhandssjekke at vi har et mellomregning-rad som skal nettes.
                ' Dropper nettingen fullt og helt, fordi kunden da kommer korrekt terminalavregning data TilgodeDebet
                ' og BackOffice-data KravDebet
                ' Pr. nå dropper vi å skille på ulike chargeback-typer. Vi tenker oss uansett å sende
                ' ulik KID på for chargeback-type.

                If xDelim(sImportLineBuffer, ";", 4, """", "", "") = "CHARGEBACK" Then

                    'Do not import ChargeBack in Elavon-files - manually handled by the customer. 16.06.2011
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

                Else

                    ' 30.09.2011 added, since Chargeback not precisely defined
                    ' If break within a transaction, go to next record
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

                End If

            End If

        Loop 'End of file, or wrong record on line-type detected

        AddInvoiceAmountOnBatch()
        nMON_TransferredAmount = nMON_InvoiceAmount
        ReadElavonFile = sImportLineBuffer

    End Function
    Private Function ReadElavon_2017() As String

        Dim BRecord As Boolean
        Dim oPayment As Payment
        Dim bFileStartWrite As Boolean

        'Added 17.04.2017 for Spec from Elavon spring 2017
        sFormatType = "Elavon_2017"

        bFileStartWrite = False

        Do While True

            ' A Settlement Descriptor line ends the batch. It stays in the buffer and is returned
            ' to the caller unimported.
            If VB.Left(sImportLineBuffer, 3) = "SD;" Then
                'Do not import Settlement Descriptor records.
                Exit Do
            End If

            'Nya objekt skall hämtas ut
            oPayment = oPayments.Add("")
            With oPayment
                .objFile = oFile
                .VB_Profile = oProfile
                .ImportFormat = iImportFormat
                .StatusCode = sStatusCode
                sImportLineBuffer = .Import(sImportLineBuffer)
            End With
            bFileStartWrite = True

            ReadElavon_2017 = sImportLineBuffer

            'EXIT DO if last record has been read
            If oFile.AtEndOfStream Then Exit Do
            If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then Exit Do

            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

            If xDelim(sImportLineBuffer, ";", 5, """", "", "") = "" And xDelim(sImportLineBuffer, ";", 9, """", "", "") = "" Then

                ' Merk: vi har dropped å forhandssjekke at vi har et mellomregning-rad som skal nettes.
                ' Dropper nettingen fullt og helt, fordi kunden da kommer korrekt terminalavregning data TilgodeDebet
                ' og BackOffice-data KravDebet
                ' Pr. nå dropper vi å skille på ulike chargeback-typer. Vi tenker oss uansett å sende
                ' ulik KID på for chargeback-type.

                If xDelim(sImportLineBuffer, ";", 4, """", "", "") = "CHARGEBACK" Then

                    'Do not import ChargeBack in Elavon-files - manually handled by the customer. 16.06.2011
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

                Else

                    ' 30.09.2011 added, since Chargeback not precisely defined
                    ' If break within a transaction, go to next record
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

                End If

            End If

        Loop 'End of file, or wrong record on line-type detected

        ' Unlike the other readers, this one sums the transferred amount on its own rather than
        ' copying the invoice total.
        AddInvoiceAmountOnBatch()
        AddTransferredAmountOnBatch()
        ReadElavon_2017 = sImportLineBuffer

    End Function
End Class
