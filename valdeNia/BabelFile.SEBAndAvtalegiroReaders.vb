Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Partial Public Class BabelFile


    ' added variables to get statuscodes from setup

    ''' <summary>
    ''' Reads the SEB incoming file as a series of batches. Each Batch.Import call consumes lines
    ''' and returns the first line it did not use, which becomes the start of the next batch.
    ''' </summary>
    Private Function ReadSEB_CI_Incoming() As String
        Dim oBatch As valdeNia.Batch
        Dim bContinue As Boolean
        Dim bReadLine As Boolean
        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oAccount As Account

        'Handle special SEB-type incoming file
        'Must add 1. batchheader, 2.readline, 3. use special pattern
        oCargo.Special = UCase(sSpecial)
        oCargo.StatusCode = "first"
        oCargo.I_Account = ""

        ' This first record is read and then overwritten by the next read, so it never reaches a
        ' batch.
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        'Check the first 4 digits of the record, must read until first TFO-record
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)


        'XNET 18.03.2012 - The file has a weird buffer where not all fields are marked
        ' with ";" as expected. In one placethere is a chr(0) followed by EN Single
        '  value that should be translated to 1
        ' This leads to some weird problems further on.
        ' This problem is corrected further on, when creating the import record.

        Do While True
            ' Lines whose fields 3, 4 and 5 are all empty are skipped. Fields are split on ";" and
            ' quoted with Chr(34), so a ";" inside quotes does not start a new field.
            If EmptyString(xDelim(sImportLineBuffer, ";", 3, Chr(34), "", "")) And _
              EmptyString(xDelim(sImportLineBuffer, ";", 4, Chr(34), "", "")) And _
              EmptyString(xDelim(sImportLineBuffer, ";", 5, Chr(34), "", "")) Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            Else
                Exit Do
            End If
            ' An empty line at end of stream means the file held no data record, so the method
            ' returns before any batch is created.
            If EmptyString(sImportLineBuffer) And oFile.AtEndOfStream Then
                ' 3. Return if end of file.
                ReadSEB_CI_Incoming = sImportLineBuffer
                Exit Function
            End If
        Loop
        ' If the first data line is also the last line of the stream, the method returns here and
        ' no batch is built.
        If oFile.AtEndOfStream Then
            ' 3. Return if end of file.
            ReadSEB_CI_Incoming = sImportLineBuffer
            Exit Function
        End If

        Do While True

            ' Nothing reads this flag in this method.
            bReadLine = False 'Do not read new line at end of Do

            ' This file send errormessage 01 when a BE file is read from SEB !!!!!!
            ' Added special handling to Batches, to set status 01 on
            bFileFromBank = True
            ' Every batch from this file gets status "02" and is flagged as coming from the bank.
            sStatusCode = "02"  ' OK

            oBatch = oBatches.Add("")

            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            'XNET - this file sends statuscode 01 when Payment is rejected !!!!
            'Fix-problem handles differently, no need for statuscode
            oBatch.StatusCode = sStatusCode

            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bReadLine = False 'Do not read new line at end of Do

            ' An empty return or "ERROR" from Batch.Import ends the file, even if lines remain in
            ' the stream.
            If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

            ' Check the first x digits of the record, must read until first TRA-record
            Do While True
                ' This uses the same skip rule as the first loop, applied between batches, so the
                ' next Import starts on a line with data in fields 3 to 5.
                If EmptyString(xDelim(sImportLineBuffer, ";", 3, Chr(34), "", "")) And _
                EmptyString(xDelim(sImportLineBuffer, ";", 4, Chr(34), "", "")) And _
                EmptyString(xDelim(sImportLineBuffer, ";", 5, Chr(34), "", "")) Then
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                Else
                    Exit Do
                End If
                If EmptyString(sImportLineBuffer) And oFile.AtEndOfStream Then
                    ' 3. Return if end of file.
                    ReadSEB_CI_Incoming = sImportLineBuffer
                    Exit Function
                End If
            Loop

            If oFile.AtEndOfStream Then
                ' 1. Return if end of file.
                Exit Do
            ElseIf sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

        Loop

        Return sImportLineBuffer

    End Function

    ''' <summary>
    ''' Reads Danske Bank collection records into batches and returns the last line read.
    ''' </summary>
    Private Function ReadDanskeBankCollection() As String
        Dim oBatch As valdeNia.Batch
        Dim bReadLine As Boolean
        Dim bWriteAccount As Boolean

        ' The debit account must be in oCargo before any batch is imported, because batches read
        ' it during Import.
        oCargo.I_Account = bb_utils.FindDebitAccountInSetup(oProfile, iFileSetup_ID, "ReadDanskeBankCollection", True)


        sImportLineBuffer = ReadRecords.ReadDanskeBankCollectionRecord(oFile)

        Do While True

            bReadLine = False 'Do not read new line at end of Do


            bFileFromBank = False
            sStatusCode = "00"  ' OK

            oBatch = oBatches.Add("")

            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode

            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bReadLine = False 'Do not read new line at end of Do


            ' An empty buffer also ends the loop. Without that check an empty return that is not
            ' at end of stream would create empty batches forever.
            If oFile.AtEndOfStream Or Len(sImportLineBuffer) = 0 Then
                ' 1. Return if end of file.
                Exit Do
            ElseIf sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

        Loop

        ' File totals are summed from the batches, so this must run after the loop has added every
        ' batch.
        bWriteAccount = AddInvoiceAmountOnBabelFile()


        Return sImportLineBuffer

    End Function


    ' --------------------------------------------------------------------------------
    ' Function added 10.10.2008
    ' ---------------------------------------------------------------------------------
    '************************************************************************************************
    'Reads a Avtalegiro-file
    '************************************************************************************************
    Private Function ReadAvtalegiroFile() As Boolean
        Dim oBatch As valdeNia.Batch
        Dim bIncludeBatchTotal As Boolean
        Dim bContinue As Boolean

        'Answer on transfer from bank
        ' ---------------------------------------------
        ' Statuscode 00: ok
        ' Statuscode 01: Record not found (or Error in data)
        ' Statuscode 02: Duplicate transfer (record already received)
        sImportLineBuffer = ReadRecords.ReadAvtalegiroRecord(oFile)

        'Build the structure of the BabelFile
        Do While True
            ' Mid$ is 1-based, so "6 + 1" starts at the seventh character. All offsets below are
            ' written as a 0-based position plus one. The two characters here are the record type.
            Select Case Mid$(sImportLineBuffer, 6 + 1, 2)  'XNET 30.01.2012 - Changed from 5 to 6
                Case "10"  'Start of file
                    ' Nothing of importance here!
                    'Except: statuscode and the Nets-ID
                    If Mid$(sImportLineBuffer, 8 + 1, 8) = "00008080" Then
                        bFileFromBank = True
                        sStatusCode = "02"
                        sIDENT_Sender = Mid$(sImportLineBuffer, 8 + 1, 8)
                        sIDENT_Receiver = Mid$(sImportLineBuffer, 23 + 1, 8)
                    Else
                        'Have to anticipate a statuscode 02.
                        bFileFromBank = False
                        sStatusCode = "00"
                        sIDENT_Receiver = Mid$(sImportLineBuffer, 8 + 1, 8)
                        sIDENT_Sender = Mid$(sImportLineBuffer, 23 + 1, 8)
                    End If
                    sFile_ID = Mid$(sImportLineBuffer, 16 + 1, 7)

                    ' This is set so that the line after the start record is read before the next
                    ' Select.
                    bIncludeBatchTotal = True 'First batch ???
                    bContinue = False
                Case "20" 'New batch/Oppdragstransaksjon
                    ' A "20" record is not read past here, because Batch.Import must receive the
                    ' batch start record itself.
                    bIncludeBatchTotal = False
                    bContinue = True
                Case "89" 'End of file
                    ' The file total sits in characters 25 to 41 and is used as both the invoice
                    ' and the transferred amount. Val stops at the first non-numeric character.
                    nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 24 + 1, 17))
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    bAmountSetInvoice = True
                    bAmountSetTransferred = True
                    ' The transaction count is in characters 9 to 16 and the record count is in
                    ' characters 17 to 24.
                    nNo_Of_Transactions = Val(Mid$(sImportLineBuffer, 8 + 1, 8))
                    nNo_Of_Records = Val(Mid$(sImportLineBuffer, 16 + 1, 8))
                    ' The date is DDMMYY in characters 42 to 47, and the two-digit year goes
                    ' straight to DateSerial. For example, "150312" gives DateSerial(12, 3, 15).
                    ' CInt throws if these characters are not numeric.
                    dDATE_Production = DateSerial(CInt(Mid$(sImportLineBuffer, 45 + 1, 2)), CInt(Mid$(sImportLineBuffer, 43 + 1, 2)), CInt(Mid$(sImportLineBuffer, 41 + 1, 2)))
                    ' The end record stops the loop only at end of stream. Otherwise the flag left
                    ' set by the last batch makes the next line be read.
                    If oFile.AtEndOfStream Then
                        Exit Do
                    End If
                ' An unknown record type is reported but does not stop the import unless the
                ' stream is exhausted.
                Case Else 'should never happen!
                    Call BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-009", "", "", "", 0)
                    If oFile.AtEndOfStream Then
                        Exit Do
                    End If
            End Select

            'Readling of new line

            If bIncludeBatchTotal Then
                sImportLineBuffer = ReadRecords.ReadAvtalegiroRecord(oFile)
            End If

            If bContinue Then

                oBatch = oBatches.Add("")

                bContinue = False

                '26.12.2008
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode

                ' This ensures that an end record returned by Import is followed by a fresh read
                ' rather than processed twice.
                bIncludeBatchTotal = True
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            End If
        Loop

        Return True

    End Function

    ' --------------------------------------------------------------------------------
    ' ---------------------------------------------------------------------------------
    '************************************************************************************************
    'Reads an SEB-screenprintfile from UK (BGC, FPO, BANK GIROCREDIT)
    Private Function ReadSEBScreen_UK() As Boolean
        ' Tested against example 16.02.03
        ' ---------------------------------
        Dim bContinue As Boolean
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim bFirstInBatch As Boolean
        Dim bCheckForEndOfBatch As Boolean
        Dim nAccumulatedAmount As Double
        Dim bFirstFPOInBatch As Boolean
        Dim bSeveralBatches As Boolean

        ' A new batch is created on every pass until a ":Z1:" or ":Z2:" totals line is seen. After
        ' that, lines are only scanned for totals.
        bFirstInBatch = True
        bContinue = True
        bCheckForEndOfBatch = False
        nAccumulatedAmount = 0
        bFirstFPOInBatch = False

        sImportLineBuffer = Nothing
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        Do While True
            bFileFromBank = False
            sStatusCode = "00"

            ' bContinue = True means the current buffer, for example the line returned by
            ' Batch.Import, has not been examined yet, so no new line is read.
            If bContinue = False Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If

            Select Case Mid$(sImportLineBuffer, 1, 4)

                Case ":Z1:"
                    'Tautotal Z1:000010
                    nNo_Of_Transactions = Val(Mid$(sImportLineBuffer, 5))
                    bFirstInBatch = False
                    bContinue = False

                Case ":Z2:"
                    'Nettotal Z2:000000000200.16
                    ' GBP15235.00
                    nMON_InvoiceAmount = CDbl(ConvertToAmount(Mid$(sImportLineBuffer, 5), "", ".", True, False))
                    bAmountSetInvoice = True
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    bAmountSetTransferred = True
                    bFirstInBatch = False
                    ' test added 31.07.2008
                    bContinue = False

                Case Else
                    'Error: should never be here!

            End Select

            If bFirstInBatch Then

                oBatch = oBatches.Add("")
                ''26.12.2008
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode

                sImportLineBuffer = oBatch.Import(sImportLineBuffer)

                bContinue = True
                bSeveralBatches = True

            End If

            If oFile.AtEndOfStream Or Len(sImportLineBuffer) = 0 Then
                ' 1. Return if end of file.
                Exit Do
            ElseIf sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
        Loop

        ' These run after the loop so that every batch added above is included.
        AddTransferredAmountOnBabelFile()
        AddInvoiceAmountOnBabelFile()

        Return True

    End Function

    '************************************************************************************************
    ' *********************************************
    ' READ CalvoRa_UK
    ' *********************************************
    '************************************************************************************************
    Private Function ReadCalvoRa_UK() As Boolean
        ' Tested against example: 16tastet 16.02.03
        ' -----------------------------------
        ' Import actual reconciliation record (16.02.03)
        Dim bContinue As Boolean
        Dim oBatch As valdeNia.Batch
        Dim bWriteAccount As Boolean

        ' Any run-time error is raised again with the same number and description, and this method
        ' is named as the source.
        On Error GoTo ERR_ReadCalvoRa_UK

        ' The leading and trailing spaces are trimmed before the first line is handed to
        ' Batch.Import.
        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile, False))

        Do While True
            bFileFromBank = False
            sStatusCode = "00"

            oBatch = oBatches.Add("")
            '26.12.2008
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode

            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            ' The loop stops at end of stream even if Import returned a line that has not been
            ' used.
            If oFile.AtEndOfStream Then
                ' 1. Return if end of file.
                Exit Do
            ElseIf sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
        Loop

        bWriteAccount = AddInvoiceAmountOnBabelFile()

        Exit Function

ERR_ReadCalvoRa_UK:

        Err.Raise(Err.Number, "ReadCalvoRa_UK - BabelFile", Err.Description)
    End Function


    '************************************************************************************************
    ' *********************************************
    ' READ Dorbevio_Salary_UK
    ' *********************************************
    '************************************************************************************************
    Private Function ReadDorbevio_Salary_UK() As Boolean
        Dim bContinue As Boolean
        Dim oBatch As valdeNia.Batch
        Dim bWriteAccount As Boolean
        Dim sTmp As String = ""

        On Error GoTo ERR_ReadDorbevio_Salary_UK

        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile, False))

        ' XokNET 08.01.2014
        oCargo.I_Account = bb_utils.FindDebitAccountInSetup(oProfile, iFileSetup_ID, "ReadDorbevio_Salary_UK_Bacs", True)

        If EmptyString(oCargo.I_Account) Then
            ' Only an 8-character entry is accepted. Any other non-empty length prompts again.
            Do Until Len(sTmp) = 8
                sTmp = InputBox("Please input fromacount", "DebitAccount")
                ' An empty entry or Cancel ends the import with True before any batch is created.
                If Len(sTmp) = 0 Then
                    ReadDorbevio_Salary_UK = True
                    Exit Function
                End If
            Loop

            oCargo.I_Account = sTmp

        End If

        Do While True
            bFileFromBank = False
            sStatusCode = "00"

            oBatch = oBatches.Add("")
            '26.12.2008
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode

            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            If oFile.AtEndOfStream Then
                ' 1. Return if end of file.
                Exit Do
            ElseIf sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
        Loop

        bWriteAccount = AddInvoiceAmountOnBabelFile()

        Exit Function

ERR_ReadDorbevio_Salary_UK:

        Err.Raise(Err.Number, "ReadDorbevio_Salary_UK - BabelFile", Err.Description)

    End Function

    '************************************************************************************************
    ' *********************************************
    ' READ BELNEZA_UK
    ' *********************************************
    '************************************************************************************************
    Private Function ReadBELNEZA_UK() As Boolean

        Dim bContinue As Boolean
        Dim oBatch As valdeNia.Batch
        Dim bWriteAccount As Boolean

        On Error GoTo ERR_ReadBELNEZA_UK

        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile, False))

        Do While True
            bFileFromBank = False
            sStatusCode = "00"

            oBatch = oBatches.Add("")
            '26.12.2008
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode

            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            If oFile.AtEndOfStream Then
                ' 1. Return if end of file.
                Exit Do
            ElseIf sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
        Loop

        bWriteAccount = AddInvoiceAmountOnBabelFile()

        Exit Function

ERR_ReadBELNEZA_UK:

        Err.Raise(Err.Number, "ReadBELNEZA_UK - BabelFile", Err.Description)


    End Function
    '************************************************************************************************
    ' *********************************************
    ' READ Spike_UK
    ' *********************************************
    '************************************************************************************************
    Private Function ReadSpike_UK() As Boolean
        ' Tested with example on 13.01.06 (LystFil.txt)
        Dim bContinue As Boolean
        Dim oBatch As valdeNia.Batch
        Dim bWriteAccount As Boolean

        On Error GoTo ERR_ReadSpike_UK

        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile, False))
        ' The first line is read and replaced, so it is never imported.
        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile, False))

        Do While True
            bFileFromBank = False
            sStatusCode = "00"

            oBatch = oBatches.Add("")
            '26.12.2008
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode

            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            If oFile.AtEndOfStream Then
                ' 1. Return if end of file.
                Exit Do
            ElseIf sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
        Loop

        bWriteAccount = AddInvoiceAmountOnBabelFile()

        Exit Function

ERR_ReadSpike_UK:

        Err.Raise(Err.Number, "ReadSpike_UK - BabelFile", Err.Description)


    End Function


    Private Function ReadMiderel_SE_Plusgiro_FakturabetalningServiceRedovisning() As Boolean
        ' Import actual reconciliation record form Nodrea's FakturabetalningService.dat
        ' Later de volgt een FakturabetalningService.dat-bestand 08.10.2009

        ' Tested against example: FakturabetalningService.dat 08.10.2009

        'Added 28.10.2009
        'Variables added for handling of batches
        Dim bContinue As Boolean
        Dim oBatch As valdeNia.Batch
        Dim oImportedLine As ImportedLine
        Dim bFirstInBatch As Boolean
        Dim bCheckForEndOfBatch As Boolean
        Dim bNewReadNeeded As Boolean

        sStatusCode = "00"
        oCargo.StatusCode = "00"

        ' The method reads Miderel Plusgiro reconciliation records. A "0" record starts a batch
        ' group and an "8" record carries that group's totals.
        sImportLineBuffer = CStr(ReadRecords.ReadReadMiderel_SE_FakturabetalningService(oFile))

        'Build up Babelobject
        ' --------------------
        Do While Not oFile.AtEndOfStream
            Select Case Mid$(sImportLineBuffer, 1, 1)
                Case "0"
                    'Start of batchewise group
                    'Header
                    '  - Skulle du bara vilja läsa av början på fältet
                    sIDENT_Receiver = Mid$(sImportLineBuffer, 7, 5)
                    oCargo.I_Account = Trim$(Mid$(sImportLineBuffer, 12, 10))
                    'Datum för överföring 2009.02.17
                    If Len(Trim$(Mid$(sImportLineBuffer, 49, 6))) = 6 Then
                        dDATE_Production = StringToDate("20" & Mid$(sImportLineBuffer, 49, 2) & Mid$(sImportLineBuffer, 51, 2) & Mid$(sImportLineBuffer, 53, 2))
                        'Global result statuses:
                        ' 02 - began withdrawal (from impor)
                        ' 01 - Processing started
                        ' 00 - ended successfully
                        ' 25.11.2009 - matching of statuscodes to Special-value.
                        sStatusCode = "02"
                        ' Status "02" is set only together with a valid date. Otherwise the "00"
                        ' set at the start remains.
                        oCargo.StatusCode = "02"
                    End If

                    bNewReadNeeded = False

                    bContinue = True

                Case "8"
                    'Total amount and number of transactions
                    nMON_InvoiceAmount = nMON_InvoiceAmount + TranslateSignedAmount(Mid$(sImportLineBuffer, 19, 13), BabelFiles.Bank.No_Bank_Specified, BabelFiles.FileType.Unknown)
                    bAmountSetInvoice = True
                    nMON_TransferredAmount = nMON_TransferredAmount + TranslateSignedAmount(Mid$(sImportLineBuffer, 19, 13), BabelFiles.Bank.No_Bank_Specified, BabelFiles.FileType.Unknown)
                    bAmountSetTransferred = True
                    ' The record count is taken from characters 49 to 54 and summed across groups.
                    nNo_Of_Records = nNo_Of_Records + Val(Mid$(sImportLineBuffer, 49, 6))

                    ' 28.10.2009
                    ' For some reason - I have to include theese lines to have the file imported
                    ' Even though they are in the original script
                    If oFile.AtEndOfStream Then
                        Exit Do
                    End If

                    sImportLineBuffer = CStr(ReadRecords.ReadReadMiderel_SE_FakturabetalningService(oFile))

                    ' A line shorter than 5 characters is treated as the end of the file.
                    If Len(sImportLineBuffer) < 5 Then
                        Exit Do
                    End If

                    If Mid$(sImportLineBuffer, 1, 1) = "0" Then
                        'New header found
                        bNewReadNeeded = False
                    End If

                Case Else
                    Call BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-005", "", "", "", 0)

            End Select

            If bNewReadNeeded Then
                sImportLineBuffer = CStr(ReadRecords.ReadReadMiderel_SE_FakturabetalningService(oFile))
            End If

            ' The batch starts from the current buffer, and Batch.Import returns the first line
            ' after the batch, which the next pass examines.
            If bContinue Then

                oBatch = oBatches.Add("")

                bContinue = False

                ''26.12.2008
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode

                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bFirstInBatch = False
                bCheckForEndOfBatch = False
            End If

        Loop 'End DO WHILE Not.....

        Return True

    End Function

End Class
