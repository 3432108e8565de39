' Imports files of four input formats into batches on this BabelFile. Each reader loads its first
' record from oFile into the shared sImportLineBuffer, and two of them check it against the
' expected layout, reporting error 10011 through BabelError when it does not match. Each then runs
' the same loop. It adds a Batch, gives it the file, profile, import format and status "00", and
' passes it the buffer. Batch.Import returns the next unread line, and the loop repeats until the
' stream is at its end. Option Compare Text makes every string comparison here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Linq
Imports ReadRecords = vbBabel.DBObjects.BBDB_File
Imports valdeNia.Logger
Imports bb = vbBabel.BabelFiles
Imports System.ServiceModel.Configuration

Partial Public Class BabelFile

    Private Function ReadSudjaca() As Boolean

        ' --- Read batchheader
        ' The header in this type of file seems to be located many lines down in the file

        ' ===== Read HeaderInfo begin =======
        sImportLineBuffer = Replace(ReadRecords.ReadGenericRecord(oFile, False), """", "")
        ' The first record, with double quotes removed, must begin with this heading text. The
        ' buffer is cleared before the error is reported, so the error carries an empty line.
        If Not Left(sImportLineBuffer, 26) = "Home Allotment Listing For" Then
            sImportLineBuffer = ""
            BabelError.BabelImportError("ReadSudjaca", resource.FilenameImported(""), sImportLineBuffer, "10011", "", "", "", 0)
        End If

        ' Six records are discarded. The seventh is kept, and the next five are appended to it
        ' with no separator, so Batch.Import receives six records joined into one string.
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        sImportLineBuffer = sImportLineBuffer & ReadRecords.ReadGenericRecord(oFile, False)
        sImportLineBuffer = sImportLineBuffer & ReadRecords.ReadGenericRecord(oFile, False)
        sImportLineBuffer = sImportLineBuffer & ReadRecords.ReadGenericRecord(oFile, False)
        sImportLineBuffer = sImportLineBuffer & ReadRecords.ReadGenericRecord(oFile, False)
        sImportLineBuffer = sImportLineBuffer & ReadRecords.ReadGenericRecord(oFile, False)

        ' Quotes are not stripped here. The joined buffer must open with a quoted first field of
        ' 1, written either as "1 ", or "1",.
        If Not Left(sImportLineBuffer, 5) = """1 ""," And Not Left(sImportLineBuffer, 4) = """1""," Then
            sImportLineBuffer = Nothing
            BabelError.BabelImportError("ReadSudjaca", resource.FilenameImported(""), sImportLineBuffer, "10011", "", "", "", 0)
        End If

        Dim FromAccount As String

DebitAccountLabel:
        ' Only an 8-character entry is accepted; any other non-empty length prompts again. An
        ' empty entry, which InputBox also returns on Cancel, jumps to Ready. That skips batch
        ' import and AddInvoiceAmountOnBabelFile.
        FromAccount = InputBox("Please input fromaccount", "DebitAccount")
        Select Case Len(FromAccount)
            Case 8 'Correct Length
                oCargo.I_Account = FromAccount
            Case 0 'Esc
                GoTo Ready
            Case Else
                GoTo DebitAccountLabel
        End Select

        Dim oTmpBatch As Batch
        Dim bContinue As Boolean
        Dim bLastcaseRead As Boolean

        ' Each pass adds one batch. Import's return value becomes the starting line of the next
        ' batch. End of stream is tested only after an import, so at least one batch is always
        ' created.
        Do
            bContinue = False
            bFileFromBank = False

            sStatusCode = "00"            ' Anything but "98" or "99"

            '-------------
            oTmpBatch = oBatches.Add("")
            oTmpBatch.objFile = oFile
            oTmpBatch.VB_Profile = oProfile
            oTmpBatch.ImportFormat = iImportFormat
            oTmpBatch.StatusCode = sStatusCode
            '-------------

            sImportLineBuffer = oTmpBatch.Import(sImportLineBuffer)
            bContinue = False

            bLastcaseRead = (Me.oFile).AtEndOfStream

            If bLastcaseRead Then
                Exit Do
            End If

        Loop

        ' Runs once, after every batch has been imported.
        Call AddInvoiceAmountOnBabelFile()

Ready:


    End Function
    Private Function ReadSage_UK_Bacs() As Boolean

        ' --- Read batchheader
        Dim oTmpBatch As Batch
        Dim bContinue As Boolean
        Dim bLastcaseRead As Boolean

        Dim InfoToBeneficiary As String

        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile, False)) 'Trim because the last line of the file can have a CR LF;

        ' Accepts a line whose first six characters, after hyphens are removed, are numeric with a
        ' comma at position 7. For example, 12-34-56,... becomes 123456, and passes. It also
        ' accepts a line starting with "S",.
        If Not (vb_Utils.vbIsNumeric(Left(Replace(sImportLineBuffer, "-", ""), 6), "") And Mid(Replace(sImportLineBuffer, "-", ""), 7, 1) = ",") And Not Left$(sImportLineBuffer, 4) = """S""," Then
            sImportLineBuffer = ""
            BabelError.BabelImportError("ReadSage_UK_Bacs", resource.FilenameImported(""), sImportLineBuffer, "10011", "", "", "", 0)
        End If

        ' Only for non-"S" lines is the debit account taken from the profile setup. The user is
        ' asked for beneficiary text only when the fifth comma-delimited field is empty.
        If Not Left(sImportLineBuffer, 4) = """S""," Then
            'Sage dont deliver account, we let user state account from a profilesetup with type=Bacs
            oCargo.I_Account = bb_utils.FindDebitAccountInSetup(oProfile, iFileSetup_ID, "ReadSage_UK_Bacs", True)

            'If not stated fetch answer from user;

            If vb_Utils.EmptyString(vb_Utils.xDelim(sImportLineBuffer, ",", 5, "", "", "")) Then
                ' Whatever is typed, including an empty string on Cancel, is stored in
                ' oCargo.FreeText.
                InfoToBeneficiary = InputBox("Please input info to beneficiary", "Info")
                oCargo.FreeText = InfoToBeneficiary

            End If
        End If

        ' This is the same batch loop as in ReadSudjaca, and each batch continues from the line
        ' returned by the previous Import.
        Do
            bContinue = False
            bFileFromBank = False

            sStatusCode = "00"            ' Anything but "98" or "99"

            '-------------
            oTmpBatch = oBatches.Add("")
            oTmpBatch.objFile = oFile
            oTmpBatch.VB_Profile = oProfile
            oTmpBatch.ImportFormat = iImportFormat
            oTmpBatch.StatusCode = sStatusCode
            '-------------

            sImportLineBuffer = oTmpBatch.Import(sImportLineBuffer)
            bContinue = False

            bLastcaseRead = (Me.oFile).AtEndOfStream

            If bLastcaseRead Then
                Exit Do
            End If

        Loop

        Call AddInvoiceAmountOnBabelFile()


    End Function
    ''' <summary>
    ''' The first record comes from a reader specific to this format, with no header check here, and
    ''' then goes through the shared batch loop.
    ''' </summary>
    Private Function ReadISS_LonnsTrekk() As Boolean

        ' --- Read batchheader
        Dim oTmpBatch As Batch
        Dim bContinue As Boolean
        Dim bLastcaseRead As Boolean

        sImportLineBuffer = ReadRecords.ReadISS_LonnsTrekkRecord(oFile)


        Do
            bContinue = False
            bFileFromBank = False

            sStatusCode = "00"            ' Anything but "98" or "99"

            '-------------
            oTmpBatch = oBatches.Add("")
            oTmpBatch.objFile = oFile
            oTmpBatch.VB_Profile = oProfile
            oTmpBatch.ImportFormat = iImportFormat
            oTmpBatch.StatusCode = sStatusCode
            '-------------

            sImportLineBuffer = oTmpBatch.Import(sImportLineBuffer)
            bContinue = False

            bLastcaseRead = (Me.oFile).AtEndOfStream

            If bLastcaseRead Then
                Exit Do
            End If

        Loop

        Call AddInvoiceAmountOnBabelFile()


    End Function
    ''' <summary>
    ''' This follows the same pattern as ReadISS_LonnsTrekk, but uses the SRI_Access record reader
    ''' for the first line.
    ''' </summary>
    Private Function ReadSRI_Access() As Boolean

        ' --- Read batchheader
        Dim oTmpBatch As Batch
        Dim bContinue As Boolean
        Dim bLastcaseRead As Boolean

        sImportLineBuffer = ReadRecords.ReadSRI_AccessRecord(oFile)


        Do
            bContinue = False
            bFileFromBank = False

            sStatusCode = "00"            ' Anything but "98" or "99"

            '-------------
            oTmpBatch = oBatches.Add("")
            oTmpBatch.objFile = oFile
            oTmpBatch.VB_Profile = oProfile
            oTmpBatch.ImportFormat = iImportFormat
            oTmpBatch.StatusCode = sStatusCode
            '-------------

            sImportLineBuffer = oTmpBatch.Import(sImportLineBuffer)
            bContinue = False

            bLastcaseRead = (Me.oFile).AtEndOfStream

            If bLastcaseRead Then
                Exit Do
            End If

        Loop

        Call AddInvoiceAmountOnBabelFile()


    End Function
End Class
