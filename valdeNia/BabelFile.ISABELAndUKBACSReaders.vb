Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting

Partial Public Class BabelFile

    Private Function ReadISABEL_APS130_Foreign() As Boolean
        'This function reads both HovedBok and ReskontroBok , modified for APS130
        'Ta hensyn til at vi kan få flere batches på slutten av filen.
        'At the end of file we will get one extra record per batch with total sums for
        'all record on the batch just finished

        ' 0 - Her comes batch-headers. Only usefull info is the Account.
        ' 1 - Here comes a transaction. You don't know in advance how many
        '       records there will be in the transaction
        ' 9 - Here comes summarized info for last transaction. The amounts here can be compared 
        '       to .MON_InvoiceAmount. A control of this can be done ?
        bFileFromBank = False
        sStatusCode = "00"
        sImportLineBuffer = ReadRecords.ReadISABEL_APS130_ForeignRecord(oFile)
        Do While True
            Dim bFinishedReadingTransaction As Boolean

            bFinishedReadingTransaction = False

            ' The first character gives the record type: 0 for a batch header, 9 for the trailer
            ' with totals.
            Select Case Left(sImportLineBuffer, 1)
                Case "0"    'BatchHeaderInfo

                    ' The sender ident is the 11 characters from column 46 of the batch header
                    ' record.
                    sIDENT_Sender = Mid(sImportLineBuffer, 46, 11)
                    oCargo.StatusCode = "00"
                    sStatusCode = oCargo.StatusCode
                    'Create a new batch
                    Dim oBatch As Batch
                    oBatch = oBatches.Add("")
                    oBatch.objFile = oFile
                    oBatch.VB_Profile = oProfile
                    oBatch.ImportFormat = iImportFormat
                    oBatch.StatusCode = sStatusCode
                    ' Batch.Import receives the line already read and returns the first line it
                    ' did not consume, so the buffer must be reassigned here before the record
                    ' type is tested again.
                    sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                    bFinishedReadingTransaction = False

                Case "9"
                    bAmountSetInvoice = True
                    bAmountSetTransferred = True
                    ' Record and transaction counts and amounts from trailers are added together.
                    nNo_Of_Records = nNo_Of_Records + Val(Mid(sImportLineBuffer, 2, 6))
                    nNo_Of_Transactions = nNo_Of_Transactions + Val(Mid(sImportLineBuffer, 8, 6))
                    nMON_InvoiceAmount = nMON_InvoiceAmount + Val(Mid(sImportLineBuffer, 14, 15))
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    ' Reading goes on to the next record, and invoice and transferred amounts are
                    ' set to the same value.
                    If oFile.AtEndOfStream Then Exit Do
                    bFinishedReadingTransaction = True
            End Select

            If bFinishedReadingTransaction Then
                sImportLineBuffer = ReadRecords.ReadISABEL_APS130_ForeignRecord(oFile)
            End If

            If EmptyString(sImportLineBuffer) Then Exit Do
        Loop

        AddInvoiceAmountOnBabelFile()

    End Function

    Private Function ReadSEBScreen_Finland() As Boolean
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim bImportbatchCalled As Boolean
        Dim bGetNextRecord As Boolean
        Dim bNewBatch As Boolean
        Dim bReturn As Boolean
        ':Z1: Start of Batch, holds the number of transactions in the batch
        ':Z2: Start of Payment, holds the amount

        bImportbatchCalled = False
        bNewBatch = True
        bGetNextRecord = False
        sImportLineBuffer = ""
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        Do While True

            bFileFromBank = False
            sStatusCode = "00"

            If bGetNextRecord Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If

            Select Case Mid$(sImportLineBuffer, 1, 4)
                Case ":Z1:"    'BatchStart
                    ' The transaction count is the whole text after the :Z1: tag.
                    nNo_Of_Transactions = Val(Mid$(sImportLineBuffer, 5))
                    bNewBatch = False
                    bGetNextRecord = True

                Case ":Z2:"    'PaymentStart
                    ' Under Option Strict Off the text after :Z2: is converted to Double with the
                    ' current culture; with a dot as decimal separator, "1234.50" gives 123450, an
                    ' amount in hundredths.
                    nMON_InvoiceAmount = Mid$(sImportLineBuffer, 5) * 100
                    bAmountSetInvoice = True
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    bAmountSetTransferred = True
                    bNewBatch = False
                    ' Reading stops at the first :Z2: record, so only that payment's amount is
                    ' stored.
                    Exit Do
            End Select

            If bNewBatch Then
                'Create a new batch
                oBatch = oBatches.Add("")
                'Connect to the FileObject to the PelnoVik-class
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bImportbatchCalled = True
            End If

            If oFile.AtEndOfStream Or Len(sImportLineBuffer) = 0 Then
                Exit Do
            ElseIf sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

        Loop

        bReturn = AddInvoiceAmountOnBabelFile()

    End Function

    Private Function ReadGC_Galtarel_UK() As String
        'This import function reads both the frame and the detaljrecord
        Dim oBatch As Batch
        Dim bFinishedReadingTransaction As Boolean
        Dim bReturnValue As Boolean

        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        Do While True

            bFinishedReadingTransaction = False
            bFileFromBank = False
            sStatusCode = "00"

            'Create a new batch
            oBatch = oBatches.Add("")
            'Connect to the FileObject to the PelnoVik-class
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bFinishedReadingTransaction = False

            ' Only the end of the stream ends this loop; the last line Import returned is passed
            ' back to the caller at 182.
            If oFile.AtEndOfStream Then Exit Do

        Loop

        bReturnValue = AddInvoiceAmountOnBabelFile()

        ReadGC_Galtarel_UK = sImportLineBuffer

    End Function

    Private Function ReadBACSTel() As Boolean
        Dim oBatch As Batch
        Dim bContinue As Boolean
        Dim bOneOK As Boolean
        Dim sDate As String

        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        Do While True

            bContinue = True
            bOneOK = False

            bFileFromBank = False
            sStatusCode = "00"

            ' A UHL1 or UHL2 header carries the payment date for the batch read next; only after
            ' such a header is a batch created at 215.
            If EmptyString(sImportLineBuffer) Or Left$(sImportLineBuffer, 4) = "UHL1" Or Left$(sImportLineBuffer, 4) = "UHL2" Then
                sDate = Mid$(sImportLineBuffer, 6, 5)

                ' The date in columns 6-10 is YYDDD, a two-digit year and a day of year; "24032"
                ' gives day 32 of 2024, that is 1 February 2024.
                oCargo.DATE_Payment = DateToString(DateAdd("d", Val(Mid$(sDate, 3, 3)) - 1, StringToDate("20" & Left$(sDate, 2) & "0101")))

                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                bOneOK = True
            End If

            If EmptyString(sImportLineBuffer) Or Left$(sImportLineBuffer, 4) = "UTL1" Then
                ' The UTL1 trailer amount, columns 5-21, is added across all batches in the file.
                nMON_InvoiceAmount = nMON_InvoiceAmount + Val(Mid$(sImportLineBuffer, 5, 17))
            End If

            If bOneOK Then
                'Create a new batch
                oBatch = oBatches.Add("")
                'Connect to the FileObject to the PelnoVik-class
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            End If

            ' The loop ends at end of stream, on an empty line, or when Import returns "ERROR".
            If oFile.AtEndOfStream Or Len(sImportLineBuffer) = 0 Then
                Exit Do      'Changed from Exit Loop 21.06.2008
            ElseIf sImportLineBuffer = "ERROR" Then
                Exit Do      'Changed from Exit Loop 22.06.2008
            End If

            If bContinue Then
                If oFile.AtEndOfStream Then
                    sImportLineBuffer = ""
                Else
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                End If
            End If

        Loop

        AddInvoiceAmountOnBabelFile()

    End Function
    Private Function ReadFenbeZa_UK() As String
        'This import function reads both the frame and the detaljrecord
        Dim oBatch As Batch
        Dim bFinishedReadingTransaction As Boolean
        Dim bReturnValue As Boolean

        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        ' A first line beginning with the quoted column name "TRANSFER_TYPE" is a heading row and
        ' is skipped.
        If Left$(sImportLineBuffer, 15) = """TRANSFER_TYPE""" Then sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        Do While True

            bFinishedReadingTransaction = False
            bFileFromBank = False
            sStatusCode = "00"

            'Create a new batch
            oBatch = oBatches.Add("")
            'Connect to the FileObject to the PelnoVik-class
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bFinishedReadingTransaction = False


            ' Only the end of the stream ends this loop; the last line Import returned is passed
            ' back to the caller at 275.
            If oFile.AtEndOfStream Then Exit Do

        Loop

        bReturnValue = AddInvoiceAmountOnBabelFile()
        ReadFenbeZa_UK = sImportLineBuffer

    End Function

    Private Function ReadMT942_Ralnebex() As Boolean
        'This import function reads both the frame and the detaljrecord
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim bContinue As Boolean
        Dim bImportBatchCalled As Boolean
        Dim bReturnValue As Boolean
        Dim bGetNextRecord As Boolean

        bContinue = False
        bImportBatchCalled = False
        sImportLineBuffer = Nothing
        Do Until oFile.AtEndOfStream
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

            ' The message reference is the text from column 41 of the line holding "Message Output
            ' Reference".
            If InStr(sImportLineBuffer, "Message Output Reference", vbTextCompare) > 0 Then
                sEDI_MessageNo = Mid$(sImportLineBuffer, 41)
            End If

            ' Lines before the "Message Text" separator are header; the first line after it is
            ' where batch import starts.
            If InStr(sImportLineBuffer, "--------------------------- Message Text ---------------------------", vbTextCompare) > 0 Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                bImportBatchCalled = True
                Exit Do
            End If
        Loop
        Do While True

            ' Statements from the bank are marked with bFileFromBank True and status "02"; the
            ' other readers use False and "00".
            bFileFromBank = True
            sStatusCode = "02"

            ' The field tag starts at column 9; a 20: tag marks a point where a payment can be
            ' handed to Import.
            Select Case Mid$(sImportLineBuffer, 9, 3)
                Case "20:"       'Once we get 20: we know that all the relevant information about an Invoice/payment...
                    bGetNextRecord = False
                    bImportBatchCalled = True    'and we can send the payment for further dissolution

            End Select

            If bGetNextRecord Then
                sImportLineBuffer = ReadRecords.ReadMT940Record(oFile, False)
            End If

            If bImportBatchCalled Then
                'Create a new batch
                oBatch = oBatches.Add("")
                'Connect to the FileObject to the PelnoVik-class
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bContinue = True
            End If

            If oFile.AtEndOfStream Or Len(sImportLineBuffer) = 0 Then
                Exit Do      'Changed from Exit Loop 21.06.2008
            ElseIf sImportLineBuffer = "ERROR" Then
                Exit Do      'Changed from Exit Loop 22.06.2008
            End If

        Loop

        bReturnValue = AddInvoiceAmountOnBabelFile()
    End Function


    Private Function Read_MelveNix_UK_BACS() As Boolean
        Dim oBatch As Batch
        Dim bContinue As Boolean
        Dim strUserInput As String
        Dim strDay As String
        Dim strMonth As String
        Dim strYear As String

        On Error GoTo ERR_Read_MelveNix_UK_Bacs
        Do While True

            ' The default offered is today's date without zero padding, for example "5.3.2024".
            strUserInput = InputBox("Please enter paymentdate (dd.mm.yyyy)", "Paymentdate", Trim$(Str$(Day(Now))) & "." & Trim$(Str$(Month(Now))) & "." & Trim$(Str$(Year(Now))))

            ' InputBox returns an empty string on Cancel as well as on empty input; the loop then
            ' ends and no payment date is set, but the file is still read.
            If strUserInput = vbNullString Then
                bContinue = False
                Exit Do
            ElseIf Len(strUserInput) - Len(Replace(strUserInput, ".", vbNullString)) = 2 Then
                bContinue = True

                strDay = Left$(strUserInput, InStr(strUserInput, ".") - 1)
                If Len(strDay) = 1 Then strDay = "0" & strDay
                ' Day and month may be one or two digits; "5.3.2024" gives day "05", month "3."
                ' and then "03", year "2024", stored at 403 as "20240305".
                strMonth = Mid$(strUserInput, InStr(strUserInput, ".") + 1, 2)
                If Right$(strMonth, 1) = "." Then strMonth = "0" & Left$(strMonth, 1)
                strYear = Right$(strUserInput, 4)

                If Val(strYear) < 2001 Or Val(strYear) > 2099 Then
                    MsgBox("Error in Year - Please try again!")
                    bContinue = False
                End If
                If Val(strMonth) < 1 Or Val(strMonth) > 12 Then
                    MsgBox("Error in Month - Please try again!")
                    bContinue = False
                End If
                If Val(strDay) < 1 Or Val(strDay) > 31 Then
                    MsgBox("Error in Day - Please try again!")
                    bContinue = False
                End If
                If Val(strMonth) = 4 Or Val(strMonth) = 6 Or Val(strMonth) = 9 Or Val(strMonth) = 11 Then
                    If Val(strDay) > 30 Then
                        MsgBox("Invalid date - Please try again!")
                        bContinue = False
                    End If
                End If
                If Val(strMonth) = 2 Then
                    If Val(strDay) > 29 Then
                        MsgBox("Error in Day - Please try again!")
                        bContinue = False
                    End If
                End If
            Else
                MsgBox("Error in dateformat!" & vbCrLf & "Please enter in format dd.mm.yyyy" & vbCrLf & "Remember point (.) as separator!")
                bContinue = False
            End If

            ' Every failed check sets bContinue to False, so the prompt repeats until all checks
            ' pass or the user cancels.
            If bContinue Then Exit Do
        Loop
        If strUserInput = vbNullString Then
            bContinue = False
        Else
            oCargo.DATE_Payment = strYear & strMonth & strDay
        End If

        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        Do While True

            bFileFromBank = False
            sStatusCode = "00"

            'Create a new batch
            oBatch = oBatches.Add("")
            'Connect to the FileObject to the PelnoVik-class
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            If oFile.AtEndOfStream Or Len(sImportLineBuffer) = 0 Then
                Exit Do      'Changed from Exit Loop 21.06.2008
            ElseIf sImportLineBuffer = "ERROR" Then
                Exit Do      'Changed from Exit Loop 22.06.2008 
            End If

        Loop

        AddInvoiceAmountOnBabelFile()
        Exit Function

ERR_Read_MelveNix_UK_Bacs:
        ' The error is raised again with the same number and description, naming this function as
        ' the source.
        Err.Raise(Err.Number, "Read_MelveNix_UK_Bacs - BabelFile", Err.Description)

        Exit Function
    End Function
    Private Function Read_Zaldenia_UK_BACS() As Boolean
        Dim oBatch As Batch
        Dim strUserInput As String
        On Error GoTo ERR_Read_Zaldenia_UK_BACS
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)    'Read "A";"00000000";etc
        ' When the first record is already a "B" record, the debit account is asked for.
        If Left$(sImportLineBuffer, 3) = """B""" Then
            Do While True
                strUserInput = ""
                strUserInput = InputBox("Please input fromacount", "DebitAccount")
                ' Only an 8-character account is accepted; an empty answer leaves the function
                ' with no batches created.
                If Len(strUserInput) = 8 Then Exit Do
                If Len(strUserInput) = 0 Then Exit Function
            Loop
            oCargo.I_Account = strUserInput
        End If
        Do While True

            bFileFromBank = False
            sStatusCode = "00"

            'Create a new batch
            oBatch = oBatches.Add("")
            'Connect to the FileObject to the PelnoVik-class
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            If oFile.AtEndOfStream Or Len(sImportLineBuffer) = 0 Then
                Exit Do      'Changed from Exit Loop 21.06.2008
            ElseIf sImportLineBuffer = "ERROR" Then
                Exit Do      'Changed from Exit Loop 22.06.2008
            End If
        Loop
        AddInvoiceAmountOnBabelFile()
        Exit Function
ERR_Read_Zaldenia_UK_BACS:
        Err.Raise(Err.Number, "Read_Zaldenia_UK_Bacs - BabelFile", Err.Description)
        Exit Function
    End Function
    Private Function ReadGivertelefon() As Boolean
        Dim oBatch As Batch
        Dim bContinue As Boolean
        Dim iCounter As Integer  'Check for infinite loop only
        bContinue = False
        Do Until oFile.AtEndOfStream
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            ' A UTF-8 byte order mark read as ANSI text shows as these three characters; they are
            ' removed together with the following space so the columns below line up.
            If Left$(sImportLineBuffer, 4) = "ï»¿ " Then
                sImportLineBuffer = Mid$(sImportLineBuffer, 5)
            End If
            ' The file is recognised by "Givertelefonen" in columns 266-287 or "SMSGiver" in
            ' columns 267-274.
            If InStr(1, Mid$(sImportLineBuffer, 266, 22), "Givertelefonen", vbTextCompare) > 0 Or Mid$(sImportLineBuffer, 267, 8) = "SMSGiver" Then
                bContinue = True
                Exit Do
            End If
            iCounter = iCounter + 1
            ' After 101 records without the marker no batch is created, but invoice amounts are
            ' still added at 522.
            If iCounter > 100 Then
                'should seldom be this many records before the row with "Givertelefonen"
                Exit Do
            End If
        Loop

        If bContinue Then
            Do While True

                bFileFromBank = True
                sStatusCode = "02"
                Dim bReadNextRecord As Boolean
                bReadNextRecord = False

                'Create a new batch
                oBatch = oBatches.Add("")
                'Connect to the FileObject to the PelnoVik-class
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)

                ' Unlike the other readers this loop does not test AtEndOfStream; it ends only
                ' when Import returns "ERROR" or an empty line.
                If sImportLineBuffer = "ERROR" Or Len(sImportLineBuffer) = 0 Then
                    Exit Do
                End If

            Loop
        End If
        AddInvoiceAmountOnBabelFile()

    End Function
    Private Function ReadZalraVio_UK() As Boolean
        Dim bReturnValue As Boolean
        Dim oBatch As Batch
        Dim bNewBatch As Boolean
        Dim sPaymentDate As String

        On Error GoTo ERR_ReadZalraVio_UK

        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile, False))
        ' Must get the debitaccount, which is in postion 13
        oCargo.I_Account = Mid(xDelim(sImportLineBuffer, ",", 13, "", "", ""), 7)

        'Then get the paymentdate, position 19
        'Change from ddmmyyyy to yyyymmdd
        sPaymentDate = xDelim(sImportLineBuffer, ",", 19, "", "", "")
        ' Converts ddmmyyyy to yyyymmdd; "05032024" becomes "20240305".
        oCargo.DATE_Payment = Right$(sPaymentDate, 4) & Mid$(sPaymentDate, 3, 2) & Left$(sPaymentDate, 2)

        ' This second header line is passed to the first batch's Import.
        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile, False))  'Read the rest of the headerinfo

        Do While True

            bNewBatch = False
            bFileFromBank = False
            sStatusCode = "00"

            'Create a new batch
            oBatch = oBatches.Add("")
            'Connect to the FileObject to the PelnoVik-class
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bNewBatch = False

            ' Only the end of the stream ends this loop, so every line Import returns, empty or
            ' not, starts another batch.
            If oFile.AtEndOfStream Then
                Exit Do
            End If

        Loop

        bReturnValue = AddInvoiceAmountOnBabelFile()

        Exit Function

ERR_ReadZalraVio_UK:

        Err.Raise(Err.Number, "ReadZalraVio_UK - BabelFile", Err.Description)

    End Function
    Private Function ReadGarnoto_Migrering() As Boolean
        'This import function reads both the frame and the detaljrecord
        Dim oBatch As Batch
        Dim bNewBatch As Boolean
        Dim bReturnValue As Boolean

        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile, False))
        ' Skip the header record
        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile, False))

        Do While True

            bNewBatch = False
            bFileFromBank = True
            sStatusCode = "02"

            'Create a new batch
            oBatch = oBatches.Add("")
            'Connect to the FileObject to the PelnoVik-class
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bNewBatch = False

            If oFile.AtEndOfStream Then
                Exit Do
            End If

        Loop

        bReturnValue = AddInvoiceAmountOnBabelFile()

        'Set the transferred amount 
        nMON_TransferredAmount = nMON_InvoiceAmount

    End Function
End Class
