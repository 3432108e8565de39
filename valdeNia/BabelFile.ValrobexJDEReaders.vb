' Each reader here fills this BabelFile from one import format. It reads the opening record or
' records itself, sets sender and status fields, then adds a Batch configured with the open file,
' profile and import format. It passes the buffered line to Batch.Import and stores the line that
' Import returns back in the shared sImportLineBuffer field. Some readers first skip or scan
' header records and copy values such as an account, date or currency into the shared oCargo
' object. Afterwards the file totals are built with AddInvoiceAmountOnBabelFile and, in most
' readers, AddTransferredAmountOnBabelFile. Option Compare Text makes every string comparison
' below, such as the record-prefix tests, case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Security.Cryptography
Imports System.Math

Partial Public Class BabelFile

    ''' <summary>
    ''' Reads the first record with the F2100-specific reader, tags the file with sender "F2100" and
    ''' status "00", and imports everything through one batch. Any runtime error is rethrown as a
    ''' plain Exception whose message carries the function label, Err.Description and the input file
    ''' name, so the original exception type is not kept.
    ''' </summary>
    Private Function ReadValrobexJDE_F2100_SE_DK() As String
        Dim oBabelBatch As Batch
        Dim bFileWithOutTransactions As Boolean
        Dim bAccountFound As Boolean
        Dim bReturn As Boolean
        Dim oImportedLine As ImportedLine

        'This is the code for reading Valrobex data from I-sys in the JDE/BOM-standard
        On Error GoTo errCode_Renamed

        'INPUT specifik for reading the file into PelnoVik
        ' ***********************************
        '! Valrobex must be contacted about names for the INPUT variables

        sImportLineBuffer = ReadRecords.Read_ValrobexJDE_F2100_Record(Me.oFile)

        'Identifies the sender
        sIDENT_Sender = "F2100"
        'Set statuscode on this file
        sStatusCode = "00" 'Message - not useful

        bFileWithOutTransactions = True
        ' bAccountFound is set to True right before the test, so the batch below is always
        ' created.
        bAccountFound = True

        If bAccountFound Then

            oBabelBatch = Me.oBatches.Add("")
            ' The batch gets the open file, profile and import format before Import is called, so
            ' these are in place when it starts on the buffered record.
            oBabelBatch.objFile = oFile
            oBabelBatch.VB_Profile = Me.oProfile
            oBabelBatch.ImportFormat = Me.iImportFormat

            ' The record read above goes in as the starting line; the returned line replaces the
            ' buffer as the next unconsumed record.
            sImportLineBuffer = oBabelBatch.Import(sImportLineBuffer)
            bReturn = True
        End If
        ' Each result overwrites bReturn and is never tested, so a failed totalling step does not
        ' stop the function or change how it exits.
        bReturn = AddInvoiceAmountOnBabelFile()
        bReturn = AddTransferredAmountOnBabelFile()

        ' Leaves before the label so that a normal run does not fall into the error handler.
        Exit Function

errCode_Renamed:

        Throw New Exception("Function: ReadValrobexJDE_F2100_SE_DK_BabelFile" & vbNewLine & Err.Description & vbNewLine & vbNewLine & "Filnavn: " & vbNewLine & Me.sFilenameIn)

    End Function
    ''' <summary>
    ''' Runs exactly the same steps as ReadValrobexJDE_F2100_SE_DK, including the F2100 record
    ''' reader and sender "F2100". Only the function label in the error message differs.
    ''' </summary>
    Private Function ReadValrobexJDE_F2100_SE_DK_GL02b() As String
        Dim oBabelBatch As Batch
        Dim bFileWithOutTransactions As Boolean
        Dim bAccountFound As Boolean
        Dim bReturn As Boolean
        Dim oImportedLine As ImportedLine

        'This is the code for reading Valrobex data from I-sys in the JDE/BOM-standard
        On Error GoTo errCode_Renamed

        'INPUT specifik for reading the file into PelnoVik
        ' ***********************************
        '! Valrobex must be contacted about names for the INPUT variables

        sImportLineBuffer = ReadRecords.Read_ValrobexJDE_F2100_Record(Me.oFile)

        'Identifies the sender
        sIDENT_Sender = "F2100"
        'Set statuscode on this file
        sStatusCode = "00" 'Message - not useful

        bFileWithOutTransactions = True
        bAccountFound = True

        If bAccountFound Then

            oBabelBatch = Me.oBatches.Add("")
            oBabelBatch.objFile = oFile
            oBabelBatch.VB_Profile = Me.oProfile
            oBabelBatch.ImportFormat = Me.iImportFormat

            sImportLineBuffer = oBabelBatch.Import(sImportLineBuffer)
            bReturn = True
        End If
        bReturn = AddInvoiceAmountOnBabelFile()
        bReturn = AddTransferredAmountOnBabelFile()

        Exit Function

errCode_Renamed:

        Throw New Exception("Function: ReadValrobexJDE_F2100_SE_DK_GL02b_BabelFile" & vbNewLine & Err.Description & vbNewLine & vbNewLine & "Filnavn: " & vbNewLine & Me.sFilenameIn)


    End Function
    ''' <summary>
    ''' Works like the F2100 reader, but the first record comes from the generic reader (called with
    ''' False) and the sender is "GL02b".
    ''' </summary>
    Private Function ReadValrobexJDE_GL02b() As String
        Dim oBabelBatch As Batch
        Dim bFileWithOutTransactions As Boolean
        Dim bAccountFound As Boolean
        Dim bReturn As Boolean
        Dim oImportedLine As ImportedLine

        'This is the code for reading Valrobex data from I-sys in the JDE/BOM-standard
        On Error GoTo errCode_Renamed

        'INPUT specifik for reading the file into PelnoVik
        ' ***********************************
        '! Valrobex must be contacted about names for the INPUT variables

        sImportLineBuffer = ReadRecords.ReadGenericRecord(Me.oFile, False)

        'Identifies the sender
        sIDENT_Sender = "GL02b"
        'Set statuscode on this file
        sStatusCode = "00" 'Message - not useful

        bFileWithOutTransactions = True
        bAccountFound = True

        If bAccountFound Then

            oBabelBatch = Me.oBatches.Add("")
            oBabelBatch.objFile = oFile
            oBabelBatch.VB_Profile = Me.oProfile
            oBabelBatch.ImportFormat = Me.iImportFormat

            sImportLineBuffer = oBabelBatch.Import(sImportLineBuffer)
            bReturn = True
        End If
        bReturn = AddInvoiceAmountOnBabelFile()
        bReturn = AddTransferredAmountOnBabelFile()

        Exit Function

errCode_Renamed:

        Throw New Exception("Function: ReadValrobexJDE_GL02b_BabelFile" & vbNewLine & Err.Description & vbNewLine & vbNewLine & "Filnavn: " & vbNewLine & Me.sFilenameIn)


    End Function
    ''' <summary>
    ''' Reads the first record with the HB01_H1 reader, sets sender "H01_H1" and imports through one
    ''' batch. Errors are wrapped the same way as in the F2100 reader.
    ''' </summary>
    Private Function ReadValrobexJDE_HB01_H1() As String
        Dim oBabelBatch As Batch
        Dim bFileWithOutTransactions As Boolean
        Dim bAccountFound As Boolean
        Dim bReturn As Boolean
        Dim oImportedLine As ImportedLine

        'This is the code for reading Valrobex data from I-sys in the JDE/BOM-standard
        On Error GoTo errCode_Renamed

        'INPUT specifik for reading the file into PelnoVik
        ' ***********************************
        '! Valrobex must be contacted about names for the INPUT variables

        sImportLineBuffer = ReadRecords.Read_ValrobexJDE_HB01_H1_Record(Me.oFile)

        'Identifies the sender
        sIDENT_Sender = "H01_H1"
        'Set statuscode on this file
        sStatusCode = "00" 'Message - not useful

        bFileWithOutTransactions = True
        ' The current nIndex value is stored as text in oCargo.Temp before the batch is created,
        ' so it is already on the shared cargo when Import runs.
        oCargo.Temp = CStr(nIndex)
        bAccountFound = True

        If bAccountFound Then

            oBabelBatch = Me.oBatches.Add("")
            oBabelBatch.objFile = oFile
            oBabelBatch.VB_Profile = Me.oProfile
            oBabelBatch.ImportFormat = Me.iImportFormat

            sImportLineBuffer = oBabelBatch.Import(sImportLineBuffer)
            bReturn = True
        End If
        bReturn = AddInvoiceAmountOnBabelFile()
        bReturn = AddTransferredAmountOnBabelFile()

        Exit Function

errCode_Renamed:

        Throw New Exception("Function: ReadValrobexJDE_HB01_H1_BabelFile" & vbNewLine & Err.Description & vbNewLine & vbNewLine & "Filnavn: " & vbNewLine & Me.sFilenameIn)


    End Function
    ''' <summary>
    ''' Uses the same HB01_H1 record reader but sets sender "Aditro". It has no On Error handler, so
    ''' any exception reaches the caller unchanged.
    ''' </summary>
    Private Function ReadValrobexJDE_Aditro() As String
        Dim oBabelBatch As Batch
        Dim bFileWithOutTransactions As Boolean
        Dim bAccountFound As Boolean
        Dim bReturn As Boolean
        Dim oImportedLine As ImportedLine

        'INPUT specifik for reading the file into PelnoVik
        ' ***********************************

        sImportLineBuffer = ReadRecords.Read_ValrobexJDE_HB01_H1_Record(Me.oFile)
        ' Resets LastPayment_ID on the shared cargo before import, so a value left by an earlier
        ' read does not carry into this file.
        oCargo.LastPayment_ID = 0

        'Identifies the sender
        sIDENT_Sender = "Aditro"
        'Set statuscode on this file
        sStatusCode = "00" 'Message - not useful

        bFileWithOutTransactions = True
        bAccountFound = True

        If bAccountFound Then

            oBabelBatch = Me.oBatches.Add("")
            oBabelBatch.objFile = oFile
            oBabelBatch.VB_Profile = Me.oProfile
            oBabelBatch.ImportFormat = Me.iImportFormat

            sImportLineBuffer = oBabelBatch.Import(sImportLineBuffer)
            bReturn = True
        End If
        bReturn = AddInvoiceAmountOnBabelFile()
        bReturn = AddTransferredAmountOnBabelFile()

        Exit Function

    End Function
    ''' <summary>
    ''' Reads the first record with the generic reader, resets LastPayment_ID, sets sender "IDIT"
    ''' and imports through one batch. There is no error handler.
    ''' </summary>
    Private Function ReadValrobexJDE_IDIT() As String
        Dim oBabelBatch As Batch
        Dim bFileWithOutTransactions As Boolean
        Dim bAccountFound As Boolean
        Dim bReturn As Boolean
        Dim oImportedLine As ImportedLine

        sImportLineBuffer = ReadRecords.ReadGenericRecord(Me.oFile, False)
        oCargo.LastPayment_ID = 0

        'Identifies the sender
        sIDENT_Sender = "IDIT"
        'Set statuscode on this file
        sStatusCode = "00" 'Message - not useful

        bFileWithOutTransactions = True
        bAccountFound = True

        If bAccountFound Then

            oBabelBatch = Me.oBatches.Add("")
            oBabelBatch.objFile = oFile
            oBabelBatch.VB_Profile = Me.oProfile
            oBabelBatch.ImportFormat = Me.iImportFormat

            sImportLineBuffer = oBabelBatch.Import(sImportLineBuffer)
            bReturn = True
        End If
        bReturn = AddInvoiceAmountOnBabelFile()
        bReturn = AddTransferredAmountOnBabelFile()

        Exit Function

    End Function
    ''' <summary>
    ''' For the GoudaFaktura formats, the record passed to Import depends on the exact import
    ''' format.
    ''' </summary>
    Private Function ReadValrobexJDE_GoudaFaktura() As String
        Dim oBabelBatch As Batch
        Dim bFileWithOutTransactions As Boolean
        Dim bAccountFound As Boolean
        Dim bReturn As Boolean
        Dim oImportedLine As ImportedLine

        sImportLineBuffer = ReadRecords.ReadGenericRecord(Me.oFile, False)
        ' For ValrobexJDE_GoudaFaktura_SE_A and _NO_A, the first record goes to Import. For every
        ' other format, a second read overwrites it, so the first record is skipped.
        If Me.iImportFormat <> BabelFiles.FileType.ValrobexJDE_GoudaFaktura_SE_A And Me.iImportFormat <> BabelFiles.FileType.ValrobexJDE_GoudaFaktura_NO_A Then
            sImportLineBuffer = ReadRecords.ReadGenericRecord(Me.oFile, False)
        End If
        oCargo.LastPayment_ID = 0

        'Identifies the sender
        sIDENT_Sender = "GoudaFaktura"
        'Set statuscode on this file
        sStatusCode = "00" 'Message - not useful

        bFileWithOutTransactions = True
        bAccountFound = True

        If bAccountFound Then

            oBabelBatch = Me.oBatches.Add("")
            oBabelBatch.objFile = oFile
            oBabelBatch.VB_Profile = Me.oProfile
            oBabelBatch.ImportFormat = Me.iImportFormat

            sImportLineBuffer = oBabelBatch.Import(sImportLineBuffer)
            bReturn = True
        End If
        bReturn = AddInvoiceAmountOnBabelFile()
        bReturn = AddTransferredAmountOnBabelFile()

        ' With Option Strict Off, True is converted to the string "True" for this String function.
        Return True

    End Function
    ''' <summary>
    ''' Reads two records and keeps only the second, so the first record is always skipped before
    ''' import. Sender is "GoudaNets".
    ''' </summary>
    Private Function ReadValrobexJDE_GoudaNets() As String
        Dim oBabelBatch As Batch
        Dim bFileWithOutTransactions As Boolean
        Dim bAccountFound As Boolean
        Dim bReturn As Boolean
        Dim oImportedLine As ImportedLine

        sImportLineBuffer = ReadRecords.ReadGenericRecord(Me.oFile, False)
        sImportLineBuffer = ReadRecords.ReadGenericRecord(Me.oFile, False)
        oCargo.LastPayment_ID = 0

        'Identifies the sender
        sIDENT_Sender = "GoudaNets"
        'Set statuscode on this file
        sStatusCode = "00" 'Message - not useful

        bFileWithOutTransactions = True
        bAccountFound = True

        If bAccountFound Then

            oBabelBatch = Me.oBatches.Add("")
            oBabelBatch.objFile = oFile
            oBabelBatch.VB_Profile = Me.oProfile
            oBabelBatch.ImportFormat = Me.iImportFormat

            sImportLineBuffer = oBabelBatch.Import(sImportLineBuffer)
            bReturn = True
        End If
        bReturn = AddInvoiceAmountOnBabelFile()
        bReturn = AddTransferredAmountOnBabelFile()

        Return True

    End Function
    ''' <summary>
    ''' Scans header records until one starting with "FI030". That record stays in the buffer as the
    ''' first line handed to Import.
    ''' </summary>
    Private Function ReadValrobexJDE_GoudaFIKC5() As String
        Dim oBabelBatch As Batch
        Dim bFileWithOutTransactions As Boolean
        Dim bAccountFound As Boolean
        Dim bReturn As Boolean
        Dim oImportedLine As ImportedLine

        Do
            sImportLineBuffer = ReadRecords.ReadGenericRecord(Me.oFile, False)
            ' Mid is 1-based, so the account is taken from characters 14 through 27. If several
            ' "FI020" records come before "FI030", the last one wins.
            If Left(sImportLineBuffer, 5) = "FI020" Then
                oCargo.I_Account = Mid(sImportLineBuffer, 14, 14)
            End If
            ' The exit test runs after the account test, so an "FI030" record is never mined for
            ' an account.
            If Left(sImportLineBuffer, 5) = "FI030" Then
                Exit Do
            End If
        Loop

        oCargo.LastPayment_ID = 0

        'Identifies the sender
        sIDENT_Sender = "GoudaFIKC5"
        'Set statuscode on this file
        sStatusCode = "00" 'Message - not useful

        bFileWithOutTransactions = True
        bAccountFound = True

        If bAccountFound Then

            oBabelBatch = Me.oBatches.Add("")
            oBabelBatch.objFile = oFile
            oBabelBatch.VB_Profile = Me.oProfile
            oBabelBatch.ImportFormat = Me.iImportFormat

            sImportLineBuffer = oBabelBatch.Import(sImportLineBuffer)
            bReturn = True
        End If
        bReturn = AddInvoiceAmountOnBabelFile()
        bReturn = AddTransferredAmountOnBabelFile()

        Return True

    End Function
    ''' <summary>
    ''' Same scanning pattern as the FIKC5 reader, using the "NY090020" and "NY091330" prefixes and
    ''' sender "GoudaOCRBBS".
    ''' </summary>
    Private Function ReadValrobexJDE_GoudaOCRBBS() As String
        Dim oBabelBatch As Batch
        Dim bFileWithOutTransactions As Boolean
        Dim bAccountFound As Boolean
        Dim bReturn As Boolean
        Dim oImportedLine As ImportedLine

        Do
            sImportLineBuffer = ReadRecords.ReadGenericRecord(Me.oFile, False)
            If Left(sImportLineBuffer, 8) = "NY090020" Then
                ' Takes 11 characters starting at position 25, which is characters 25 through 35
                ' of the record.
                oCargo.I_Account = Mid(sImportLineBuffer, 25, 11)
            End If
            If Left(sImportLineBuffer, 8) = "NY091330" Then
                Exit Do
            End If
        Loop

        oCargo.LastPayment_ID = 0

        'Identifies the sender
        sIDENT_Sender = "GoudaOCRBBS"
        'Set statuscode on this file
        sStatusCode = "00" 'Message - not useful

        bFileWithOutTransactions = True
        bAccountFound = True

        If bAccountFound Then

            oBabelBatch = Me.oBatches.Add("")
            oBabelBatch.objFile = oFile
            oBabelBatch.VB_Profile = Me.oProfile
            oBabelBatch.ImportFormat = Me.iImportFormat

            sImportLineBuffer = oBabelBatch.Import(sImportLineBuffer)
            bReturn = True
        End If
        bReturn = AddInvoiceAmountOnBabelFile()
        bReturn = AddTransferredAmountOnBabelFile()

        Return True

    End Function
    ''' <summary>
    ''' Loops over DTAZV records and creates one batch per record that contains a Q section. There
    ''' is no error handler, so parse errors such as a failing CInt reach the caller.
    ''' </summary>
    Private Function ReadDTAZV() As Boolean
        Dim bReturn As Boolean
        Dim oBabelBatch As Batch

        ' The buffer is cleared first because ReadDTAZVRecord receives the previous buffer as its
        ' second argument.
        sImportLineBuffer = vbNullString
        Do While True

            sImportLineBuffer = ReadRecords.ReadDTAZVRecord(oFile, sImportLineBuffer)
            ' A record that is empty or all spaces ends the loop, and this is the only way out.
            If Len(Trim(sImportLineBuffer)) = 0 Then
                Exit Do
            End If

            'Only handle Intrest DTAZV files
            If Left(sImportLineBuffer, 5) <> "0256P" And Left(sImportLineBuffer, 5) <> "0256Q" Then
                ' Records that start with neither prefix are reported to
                ' BabelError.BabelImportError under code "10020-020".
                BabelError.BabelImportError(Me.iImportFormat, Me.FilenameIn, sImportLineBuffer, "10020-020", "", "", "", 0)
            End If

            ' A "0256P" record has its first 256 characters dropped, so the Q section that follows
            ' starts at position 1.
            If Left(sImportLineBuffer, 5) = "0256P" Then
                sImportLineBuffer = Mid$(sImportLineBuffer, 257)
            End If

            'Reading first section Intrest (Zins) --------------------------------------------
            If Mid$(sImportLineBuffer, 1, 5) <> "0256Q" Then
                ' After that optional strip, the record must start with "0256Q". Otherwise it is
                ' reported under the same code.
                BabelError.BabelImportError(Me.iImportFormat, Me.FilenameIn, sImportLineBuffer, "10020-020", "", "", "", 0)
            End If

            'Idetify reciever (Arvesparer) and account (konto)
            sIDENT_Receiver = Mid(sImportLineBuffer, 14, 10)
            ' The sender is characters 6 through 13 and the receiver is characters 14 through 23
            ' of the Q section.
            sIDENT_Sender = Mid(sImportLineBuffer, 6, 8)

            ' Characters 164 to 169 are read as two-digit year, month and day, and "20" is put in
            ' front of the year. For example, digits "yy","mm","dd" become DateSerial(20yy, mm,
            ' dd). Any non-digit there makes CInt throw.
            dDATE_Production = DateSerial(CInt("20" & Mid(sImportLineBuffer, 164, 2)), CInt(Mid(sImportLineBuffer, 166, 2)), CInt(Mid(sImportLineBuffer, 168, 2)))
            ' The file ID is the same six date characters followed by characters 170 and 171,
            ' giving eight characters.
            sFile_ID = Mid(sImportLineBuffer, 164, 2) & Mid(sImportLineBuffer, 166, 2) & Mid(sImportLineBuffer, 168, 2) & Mid(sImportLineBuffer, 170, 2)

            ' Drops the 256-character Q section, so Import starts at the data that follows it.
            sImportLineBuffer = Mid(sImportLineBuffer, 257)

            ' This is a problem, since no account is read first, no profile is recognized!!!! Is resolved by inserting two new access in Helptables
            ' and the correct clientnumbers. 10020-020 ==> GJ NOK; 10020-020F ==> GJ EUR

            oBabelBatch = Me.oBatches.Add("")
            oBabelBatch.objFile = oFile
            oBabelBatch.VB_Profile = Me.oProfile
            oBabelBatch.ImportFormat = Me.iImportFormat
            ' sStatusCode is not assigned in this function, so each batch takes whatever value the
            ' field already holds.
            oBabelBatch.StatusCode = sStatusCode

            oBabelBatch.DATE_Production = vb_Utils.DateToString(dDATE_Production)

            ' The returned buffer is passed back into ReadDTAZVRecord on the next pass.
            sImportLineBuffer = oBabelBatch.Import(sImportLineBuffer)
        Loop

        ' On status "00" or "01" only invoice totals are built; any other status also builds
        ' transferred totals. VB's Or evaluates both comparisons.
        If sStatusCode = "00" Or StatusCode = "01" Then
            ' OK
            bReturn = AddInvoiceAmountOnBabelFile()
        Else
            bReturn = AddInvoiceAmountOnBabelFile()
            bReturn = AddTransferredAmountOnBabelFile()
        End If

    End Function
    ''' <summary>
    ''' Creates batches one after another until the stream is exhausted, with status "00" and
    ''' bFileFromBank False. It returns True on success. Errors are re-raised with the same number
    ''' and description, and the source is set to "ReadSyronex - BabelFile".
    ''' </summary>
    Private Function ReadSyronex() As Boolean
        Dim oBabelBatch As Batch
        Dim bEOF As Boolean
        Dim bReturn As Boolean

        On Error GoTo errhandler

        ' Only this first record is trimmed; later lines come back from Import unchanged.
        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile, False))
        Do While True
            bEOF = False
            bFileFromBank = False
            'Set statuscode on this file
            sStatusCode = "00" 'Message - not useful

            oBabelBatch = Me.oBatches.Add("")
            oBabelBatch.objFile = oFile
            oBabelBatch.VB_Profile = Me.oProfile
            oBabelBatch.ImportFormat = Me.iImportFormat
            oBabelBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBabelBatch.Import(sImportLineBuffer)
            bEOF = False
            ' The end-of-stream check comes after Import, so at least one batch is always created,
            ' even for a one-line file.
            If Me.oFile.AtEndOfStream Then
                Exit Do
            End If
        Loop

        bReturn = AddInvoiceAmountOnBabelFile()
        ReadSyronex = True

        Exit Function

errhandler:
        Err.Raise(Err.Number, "ReadSyronex - BabelFile", Err.Description)
    End Function

    ''' <summary>
    ''' Scans the netting report header for the payment date, currency and stated totals, then
    ''' imports batches and checks imported amounts against the stated totals. It returns the last
    ''' buffered line.
    ''' </summary>
    Private Function ReadAlnetroNettingFile() As String
        Dim oBabelBatch As Batch
        Dim bEOF As Boolean
        Dim bReturn As Boolean
        Dim oBabelPayment As Payment
        Dim oFileSetup As FileSetup
        Dim oBabelClient As Client
        Dim oBabelAccount As Account
        ' Both stated totals start at 0, so a file without a matching TOTAL line is checked
        ' against zero.
        Dim dMON_TotalAmount As Double = 0
        Dim s901 As Double
        Dim nTotalInPayments As Double = 0
        Dim s902 As Double
        Dim bBatchHeaderFound As Boolean = False
        Dim bRecurringBatchLine As Boolean = False
        Dim sTxt As String = ""

        On Error GoTo errhandler

        ' Special is stored uppercased on the cargo before any record is read.
        oCargo.Special = UCase(sSpecial)

        Do
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            If Left(sImportLineBuffer, 8) = "NETTING," Then
                sTxt = vb_Utils.xDelim(sImportLineBuffer, ",", 5, """", "", "")
                ' Turns a DDMMYYYY value from field 5 into YYYYMMDD: characters 5 to 8 give the
                ' year, 3 to 4 the month and 1 to 2 the day.
                oCargo.DATE_Payment = Mid(sTxt, 5, 4) & Mid(sTxt, 3, 2) & Left(sTxt, 2)
            ElseIf Mid$(sImportLineBuffer, 5, 9) = "PAYMENTS:" Then
                ' The currency is read from field 6 of the line after the "PAYMENTS:" line, not
                ' from the heading itself.
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                oCargo.MONCurrency = vb_Utils.xDelim(sImportLineBuffer, ",", 6, """", "", "")
                bBatchHeaderFound = True
                bRecurringBatchLine = False
            ElseIf Mid$(sImportLineBuffer, 5, 9) = "RECEIPTS:" Then
                bBatchHeaderFound = False
                bRecurringBatchLine = True
            ElseIf Left(sImportLineBuffer, 9) = ",,,TOTAL," Then
                ' A TOTAL line read after "PAYMENTS:" sets the outgoing total. One read after
                ' "RECEIPTS:", or before either heading, sets the incoming total.
                If bBatchHeaderFound Then
                    dMON_TotalAmount = CDbl(vb_Utils.ConvertToAmount(vb_Utils.xDelim(sImportLineBuffer, ",", 6, """", "", ""), "", ".", True, False))
                Else
                    nTotalInPayments = CDbl(vb_Utils.ConvertToAmount(vb_Utils.xDelim(sImportLineBuffer, ",", 6, """", "", ""), "", ".", True, False))
                End If
            ElseIf Left(sImportLineBuffer, 19) = "INVOICES PAYABLE BY" Then
                ' For payables, one more line is read past the heading before import begins;
                ' receivables start import on the heading line itself.
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                oCargo.PayCode = "901"
                Exit Do
            ElseIf Left(sImportLineBuffer, 19) = "INVOICES RECEIVABLE" Then
                oCargo.PayCode = "902"
                Exit Do
            ElseIf oFile.AtEndOfStream Then
                Exit Do
            End If
        Loop

        ' If the scan reached end of stream, no batch is created, and both checks below compare
        ' against zero imported amounts.
        If Not oFile.AtEndOfStream Then
            'Beregn feltene på batch- og betalingsnivå

            Do While True
                bEOF = False
                ' Every batch here is marked as coming from the bank, with status "02".
                bFileFromBank = True
                'Set statuscode on this file
                sStatusCode = "02" 'Accepted

                oBabelBatch = Me.oBatches.Add("")
                oBabelBatch.objFile = oFile
                oBabelBatch.VB_Profile = Me.oProfile
                oBabelBatch.ImportFormat = Me.iImportFormat
                oBabelBatch.StatusCode = sStatusCode
                sImportLineBuffer = oBabelBatch.Import(sImportLineBuffer)
                bEOF = False
                If Me.oFile.AtEndOfStream Then
                    Exit Do
                End If
            Loop

        End If

        bReturn = AddInvoiceAmountOnBabelFile()

        'Sjekk at samlet beløp stemmer
        s901 = 0
        s902 = 0
        ' Sums MON_LocalAmount per PayCode across all batches; payments with any other code are
        ' ignored in both checks.
        For Each oBabelBatch In Me.Batches
            For Each oBabelPayment In oBabelBatch.Payments
                If oBabelPayment.PayCode = "901" Then
                    s901 = s901 + oBabelPayment.MON_LocalAmount
                ElseIf oBabelPayment.PayCode = "902" Then
                    s902 = s902 + oBabelPayment.MON_LocalAmount
                End If
            Next
        Next

        ' A difference above 1000 raises error 10999. For example, stated 500000 against imported
        ' 499500 (difference 500) passes, while 498900 (difference 1100) fails. The raise jumps to
        ' errhandler, which re-raises it.
        If System.Math.Abs(dMON_TotalAmount - s901) > 1000 Then
            Err.Raise(10999, "ReadAlnetroNettingFile", "The total amount of outgoing payments stated differs from the total amount of payments imported." & vbCrLf & "The total amount stated:     " & vb_Utils.ConvertFromAmountToString(dMON_TotalAmount, ".", ",") & vbCrLf & "The total amount imported: " & vb_Utils.ConvertFromAmountToString(s901, ".", ",") & vbCrLf & "Filename:   " & Me.oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates")
        End If

        ' Same tolerance for incoming payments, which raises 10998 instead.
        If System.Math.Abs(nTotalInPayments - s902) > 1000 Then
            Err.Raise(10998, "ReadAlnetroNettingFile", "The total amount of incoming payments stated differs from the total amount of receipts imported." & vbCrLf & "The total amount stated:     " & vb_Utils.ConvertFromAmountToString(nTotalInPayments, ".", ",") & vbCrLf & "The total amount imported: " & vb_Utils.ConvertFromAmountToString(s902, ".", ",") & vbCrLf & "Filename:   " & Me.oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates")
        End If

        ReadAlnetroNettingFile = sImportLineBuffer

        Exit Function

errhandler:
        ' Re-raises with the same number and description, and the source is set to this function's
        ' name.
        Err.Raise(Err.Number, "ReadAlnetroNettingFile", Err.Description)

    End Function
End Class
