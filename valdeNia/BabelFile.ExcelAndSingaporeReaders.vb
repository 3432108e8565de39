' Reads delimited text files and Excel worksheets of payments into batches of the enclosing
' BabelFile, with one reader per import format or profile. Each reader first moves the shared line
' buffer sImportLineBuffer past header rows. It then repeatedly adds a Batch to oBatches, gives it
' the file or worksheet, profile, import format and status code, and lets Batch.Import work from
' the buffered line, keeping the string it returns as the next buffered line. The loop stops at
' end of stream or when Import returns an empty string, and AddInvoiceAmountOnBabelFile then works
' over the finished batches. Option Compare Text makes every string comparison below
' case-insensitive, so header tests such as "Fra konto" or "NAVN1;NAVN2;" also match other
' casings.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class BabelFile
#Region "SpecialCodeForImports"
    ''' <summary>
    ''' Picks oCargo.Special from the import format or from sSpecial, skips header records, and then
    ''' builds batches until the file ends, returning the last buffered line.
    ''' </summary>
    Private Function ReadExcelInnbetalingFile() As String
        'ReadExcelInnbetalingFile - general function for reading excelfiles

        Dim oBatch As Batch
        Dim bIsEmptyRow As Boolean
        Dim bRet As Boolean

        ' For the test-migration format, one record is read here and the read below replaces it at
        ' once, so that record never reaches a batch.
        If iImportFormat = BabelFiles.FileType.Ralraren_Internal Then
            oCargo.Special = "RALRAREN INTERNAL"
        ElseIf iImportFormat = BabelFiles.FileType.Evdemex_NetsEasy Then
            oCargo.Special = "EVDEMEX_NETSEASY"
        ElseIf iImportFormat = BabelFiles.FileType.Garnoto_TestMigrering Then
            sImportLineBuffer = ReadGenericRecord(oFile, False)
            oCargo.Special = "GARNOTO_TESTMIGRERING"
        Else
            oCargo.Special = UCase(sSpecial)
        End If

        ' This read runs for every format; for the two internal formats it is the second record
        ' read.
        sImportLineBuffer = ReadGenericRecord(oFile, False)

        oCargo.Bank = eBank

        ' Example: a Ralraren internal file has its first record read above and this one read
        ' here, so the third record is the first passed to Batch.Import.
        If oCargo.Special = "RALRAREN INTERNAL" Then
            ' Ralraren internal files skip one more line than the others.
            sImportLineBuffer = ReadGenericRecord(oFile, False)
        ElseIf oCargo.Bank = BabelFiles.Bank.ZenmeTro Then
            'Jump over up to first beneficiaryaccount
            Do While True
                ' Lines with "Fra konto" at column 1 or column 4, and empty lines, are skipped;
                ' the first other line stays in the buffer and starts the first batch.
                If Left(sImportLineBuffer, 9) = "Fra konto" Or EmptyString(sImportLineBuffer) Then
                    sImportLineBuffer = ReadGenericRecord(oFile, False)
                ElseIf Mid(sImportLineBuffer, 4, 9) = "Fra konto" Or EmptyString(sImportLineBuffer) Then
                    sImportLineBuffer = ReadGenericRecord(oFile, False)
                Else
                    Exit Do
                End If
            Loop
        End If

        ' This check runs after the header reads, so a profile with no bank and no special value
        ' fails with error 99999 only after those records are consumed.
        If oCargo.Bank = BabelFiles.Bank.No_Bank_Specified And EmptyString(oCargo.Special) Then
            Err.Raise(99999, "ReadExcelInnbetalingFile", "Du må velge bank i profilen!")
        End If

        ' Unlike the other readers here, this one marks the file as coming from the bank and gives
        ' each batch status code "02" rather than "00".
        Do While True
            bIsEmptyRow = False

            bFileFromBank = True
            sStatusCode = "02"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bIsEmptyRow = False
            ' End of stream is checked only after Import, so at least one batch is added even when
            ' the header reads reached the end of the file.
            If oFile.AtEndOfStream Then
                Exit Do
            End If
        Loop

        ' Runs only after all batches exist, so the amounts it works on include every imported
        ' batch.
        bRet = AddInvoiceAmountOnBabelFile() ' Added 30.12.2020

        ReadExcelInnbetalingFile = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Uses ReadExcelRecord for the first record and skips no header, so the first record goes
    ''' straight to Batch.Import.
    ''' </summary>
    Private Function ReadNortalixExcelFile() As String
        Dim oBatch As Batch
        Dim bx As Boolean
        Dim bRet As Boolean

        sImportLineBuffer = ReadExcelRecord(oFile)
        Do While True
            bx = False

            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bx = False
            If oFile.AtEndOfStream Then
                Exit Do
            End If
        Loop

        bRet = AddInvoiceAmountOnBabelFile() ' Added 30.12.2020

        ReadNortalixExcelFile = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Scans header records before any batch is built, and may copy a value from a "Forfall" row
    ''' into oCargo.REF on the way.
    ''' </summary>
    Private Function ReadCyraTorExcelFile() As String
        Dim oBatch As Batch
        Dim bIsEmptyRow As Boolean
        Dim sTmp As String
        Dim bRet As Boolean

        Do While True
            sImportLineBuffer = ReadGenericRecord(oFile, False)
            ' When the first field is "T", the loop ends with that line still buffered, so it
            ' becomes the first input to Batch.Import.
            If xDelim(sImportLineBuffer, ";", 1, "", "", "") = "T" Then
                Exit Do
            End If
            ' The value is taken from the seventh field of the same row that has "Forfall" in its
            ' sixth field.
            If xDelim(sImportLineBuffer, ";", 6, "", "", "") = "Forfall" Then
                ' payment date
                sTmp = xDelim(sImportLineBuffer, ";", 7, "", "", "")
                oCargo.REF = sTmp
            End If
            ' The "K.nr;NN;" row is a column header, so the record after it is loaded and becomes
            ' the first data row.
            If Left(sImportLineBuffer, 8) = "K.nr;NN;" Then
                sImportLineBuffer = ReadGenericRecord(oFile, False)
                Exit Do
            End If
            ' With neither marker found before the file ends, the buffer is set to "ERROR", which
            ' stops the batch loop below from running.
            If oFile.AtEndOfStream Then
                sImportLineBuffer = "ERROR"
                Exit Do
            End If
        Loop
        ' The loop runs while data remains in the stream, or while a real line is still buffered.
        ' Example: header scan ended in "ERROR" at end of stream, so both parts are false and no
        ' batch is created.
        Do While Not oFile.AtEndOfStream Or (sImportLineBuffer <> "ERROR" And Not EmptyString(sImportLineBuffer))
            bIsEmptyRow = False

            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bIsEmptyRow = False
            If oFile.AtEndOfStream Then
                Exit Do
            End If
        Loop

        bRet = AddInvoiceAmountOnBabelFile() ' Added 30.12.2020

        ReadCyraTorExcelFile = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Builds batches from a semicolon-delimited file after finding the row that starts with
    ''' "NAVN1;NAVN2;".
    ''' </summary>
    Private Function ReadZenmeTroStockholmExcelFile() As String
        ' ZenmeTro,Stockholm, Svenske SEK-kunder som ikke har Svensk IBAN
        ' Leverer Svenske kontonumre i kolonne 4 (fra Excel full Pdf-Bankgirot).

        Dim oBatch As Batch
        Dim bIsEmptyRow As Boolean
        Dim bRet As Boolean

        Do While True
            sImportLineBuffer = ReadGenericRecord(oFile, False)
            ' Two more reads follow the header, so the row right after it is discarded and the
            ' second row after it is the first data row.
            If Left(sImportLineBuffer, 12) = "NAVN1;NAVN2;" Then
                sImportLineBuffer = ReadGenericRecord(oFile, False)
                sImportLineBuffer = ReadGenericRecord(oFile, False)
                Exit Do
            End If
            If oFile.AtEndOfStream Then
                sImportLineBuffer = "ERROR"
                Exit Do
            End If
        Loop

        ' Same condition as the reader above: a buffered "ERROR" at end of stream means no batch
        ' is built.
        Do While Not oFile.AtEndOfStream Or (sImportLineBuffer <> "ERROR" And Not EmptyString(sImportLineBuffer))
            bIsEmptyRow = False

            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bIsEmptyRow = False
            If oFile.AtEndOfStream Then
                Exit Do
            End If
        Loop

        bRet = AddInvoiceAmountOnBabelFile() ' Added 30.12.2020

        ReadZenmeTroStockholmExcelFile = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads rows either from a tab-separated file or from oXLWSheet through ReadLineFromLansalia,
    ''' and rewrites each sheet row as 14 semicolon-joined fields before Import.
    ''' </summary>
    Private Function ReadLansaliaSingapore() As String
        Dim oBatch As Batch
        Dim bIsEmptyRow As Boolean
        Dim bRet As Boolean
        Dim sDelim As String
        Dim i As Integer

        ' This first record only decides whether the loop runs; the loop body reads the next
        ' record before import, so the first is not imported.
        If sSpecial = "TAB_SEPARATED" Then
            sImportLineBuffer = ReadGenericRecord(oFile, False)
        Else
            sImportLineBuffer = ReadLineFromLansalia(oXLWSheet, 14, 99999999)
        End If

        Do While sImportLineBuffer <> vbNullString

            If sSpecial = "TAB_SEPARATED" Then
                sImportLineBuffer = ReadGenericRecord(oFile, False)
                ' Tabs become semicolons so that Batch.Import gets the same delimiter as the
                ' rebuilt sheet rows.
                sImportLineBuffer = Replace(sImportLineBuffer, vbTab, ";")
            Else
                sImportLineBuffer = ReadLineFromLansalia(oXLWSheet, 14, 99999999)
                If Not EmptyString(sImportLineBuffer) Then
                    ' Strips trailing semicolons only. Example: "a;b;;;" becomes "a;b", while a
                    ' semicolon inside the row stays.
                    For i = Len(sImportLineBuffer) To 1 Step -1
                        If Mid(sImportLineBuffer, i, 1) = ";" Then
                            sImportLineBuffer = Left(sImportLineBuffer, i - 1)
                        Else
                            Exit For
                        End If
                    Next i
                    'Assume that there are always at least 10 delimiters in number of t_ fields:
                    If Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ";", "")) > 10 Then
                        sDelim = ";"
                    ElseIf Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ",", "")) > 10 Then
                        sDelim = ","
                    ElseIf Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, " ", "")) > 10 Then
                        sDelim = " "
                    ElseIf Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, vbTab, "")) > 10 Then
                        sDelim = vbTab
                    End If
                    ' Rebuilds the row as fields 1 to 14 in order, joined by ";", and passes a
                    ' double quote as the fourth argument to xDelim. Fields past the fourteenth
                    ' are left out.
                    sImportLineBuffer = xDelim(sImportLineBuffer, sDelim, 1, Chr(34), "", "") & _
                        ";" & xDelim(sImportLineBuffer, sDelim, 2, Chr(34), "", "") & _
                        ";" & xDelim(sImportLineBuffer, sDelim, 3, Chr(34), "", "") & _
                        ";" & xDelim(sImportLineBuffer, sDelim, 4, Chr(34), "", "") & _
                        ";" & xDelim(sImportLineBuffer, sDelim, 5, Chr(34), "", "") & _
                        ";" & xDelim(sImportLineBuffer, sDelim, 6, Chr(34), "", "") & _
                        ";" & xDelim(sImportLineBuffer, sDelim, 7, Chr(34), "", "") & _
                        ";" & xDelim(sImportLineBuffer, sDelim, 8, Chr(34), "", "") & _
                        ";" & xDelim(sImportLineBuffer, sDelim, 9, Chr(34), "", "") & _
                        ";" & xDelim(sImportLineBuffer, sDelim, 10, Chr(34), "", "") & _
                        ";" & xDelim(sImportLineBuffer, sDelim, 11, Chr(34), "", "") & _
                        ";" & xDelim(sImportLineBuffer, sDelim, 12, Chr(34), "", "") & _
                        ";" & xDelim(sImportLineBuffer, sDelim, 13, Chr(34), "", "") & _
                        ";" & xDelim(sImportLineBuffer, sDelim, 14, Chr(34), "", "")
                Else
                    Exit Do
                End If
            End If
            bIsEmptyRow = False
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objXLSheet = oXLWSheet
            oBatch.VB_Profile = oProfile
            oBatch.objFile = oFile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            ' The worksheet, the file and the profile are all handed to the batch, because rows
            ' may come from either source depending on sSpecial.
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bIsEmptyRow = False
            ' An empty return from Import ends reading for both the file and the sheet paths.
            If Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
        Loop

        bRet = AddInvoiceAmountOnBabelFile() ' Added 30.12.2020

        ReadLansaliaSingapore = sImportLineBuffer

    End Function
    ''' <summary>
    ''' The first record only decides whether the loop runs; the loop body reads the next one before
    ''' import, so the first record never reaches a batch.
    ''' </summary>
    Private Function ReadRECSingapore() As String
        Dim oBatch As Batch
        Dim bIsEmptyRow As Boolean
        Dim bRet As Boolean

        sImportLineBuffer = ReadGenericRecord(oFile, False)
        Do While sImportLineBuffer <> ""
            sImportLineBuffer = ReadGenericRecord(oFile, False)

            bIsEmptyRow = False
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bIsEmptyRow = False
            ' Reading stops when Import returns an empty string; end of stream is not tested here.
            If Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
        Loop

        bRet = AddInvoiceAmountOnBabelFile() ' Added 30.12.2020

        ReadRECSingapore = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Follows the same read-then-replace pattern as the reader above: the first record is read,
    ''' tested as non-empty, and replaced before the first import.
    ''' </summary>
    Private Function ReadDorrorelSingapore() As String
        Dim oBatch As Batch
        Dim bIsEmptyRow As Boolean
        Dim bRet As Boolean

        sImportLineBuffer = ReadGenericRecord(oFile, False)
        Do While sImportLineBuffer <> ""

            sImportLineBuffer = ReadGenericRecord(oFile, False)

            bIsEmptyRow = False
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bIsEmptyRow = False
            If Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
        Loop

        bRet = AddInvoiceAmountOnBabelFile() ' Added 30.12.2020

        ReadDorrorelSingapore = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads the worksheet oXLWSheet: the leading reads place the buffer on a row, and then batches
    ''' are built until Import returns an empty string.
    ''' </summary>
    Private Function ReadVippsXLS() As String
        ' Vipps

        Dim oBatch As Batch
        Dim bExit As Boolean
        Dim sLine As String
        ' Number of first Records (rows)
        Dim lCounter As Long
        Dim counter As Integer
        Dim iCounter As Integer
        Dim bIsEmptyRow As Boolean
        Dim bRet As Boolean
        Dim bSpecialCase As Boolean

        bSpecialCase = False
        bRet = False

        oCargo.Special = UCase(sSpecial)

        sSpecial = UCase(sSpecial)

        ' ReadLineFromExcel is called counter + 1 = 8 times with lCounter starting at 9; only the
        ' last result stays in the buffer for the first batch.
        lCounter = 9
        counter = 7
        bExit = True
        ' read Records before
        For iCounter = 1 To counter + 1
            sImportLineBuffer = ReadLineFromExcel(oXLWSheet, lCounter, 99999999)
        Next

        Do While True
            bIsEmptyRow = False

            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objXLSheet = oXLWSheet
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bIsEmptyRow = False
            ' Only an empty return ends the loop, so each Import call must use up rows until it
            ' reaches the sheet's end.
            If Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
        Loop

        bRet = AddInvoiceAmountOnBabelFile() ' Added 30.12.2020

        ReadVippsXLS = sLine

    End Function
    ''' <summary>
    ''' Sets the start row and lead-in read count from the profile in sSpecial, optionally asks for
    ''' one payment date for all rows, and then builds batches from oXLWSheet.
    ''' </summary>
    Private Function ReadExcel_IncomingXLS() As String
        Dim oBatch As Batch
        Dim bExit, bOCR As Boolean
        ' Number of first Records (rows)
        Dim lCounter As Long
        Dim counter As Integer
        Dim iCounter As Integer
        Dim bIsEmptyRow As Boolean
        Dim bRet As Boolean
        Dim bSpecialCase As Boolean

        bSpecialCase = False
        bOCR = False

        oCargo.Special = UCase(sSpecial)

        sSpecial = UCase(sSpecial)

        ' Each profile sets the sheet row passed to ReadLineFromExcel and the number of leading
        ' reads. For example, HELSE_QUARINIX_BAX passes row 27 and reads 3 times.
        Select Case sSpecial
            ' A value matching no Case leaves lCounter and counter at 0, so the loop below makes
            ' one read with row argument 0.
            Case "GARTEVO"
                lCounter = 26
                counter = 1
            Case "HELSE_GALVIVAN_NETS"
                lCounter = 27
                counter = 1
            Case "HELSE_QUARINIX_BAX"
                lCounter = 27
                counter = 2
                ' The debit account comes from the file setup and is stored in oCargo for the
                ' batch import to use.
                oCargo.I_Account = FindDebitAccountInSetup(oProfile, iFileSetup_ID, "ReadExcel_IncomingXLS", False)
            Case "BOOTS_OCR"
                lCounter = 2
                counter = 1
                oCargo.I_Account = FindDebitAccountInSetup(oProfile, iFileSetup_ID, "ReadExcelXLS", False)
                bOCR = True
            Case "CYRATIX_EXCELTOCREMUL"
                lCounter = 4
                counter = 1
                bOCR = False
            Case "WELRARIO_EQ"
                lCounter = 9
                counter = 3
                ' This profile sets a fixed account literal instead of looking one up in the
                ' setup.
                oCargo.I_Account = "99998888777"
                ' WELRARIO_EQ takes today's date as the payment date without asking.
                oCargo.DATE_Payment = DateToString(Now())
        End Select
        ' Only BOOTS_OCR sets bOCR, so only that profile prompts for a date; the default answer is
        ' today's date.
        If bOCR Then
            Dim sQuestion As String = LRS(60092, Nothing, Nothing, Nothing) '"Oppgi forfallsdato for alle transaksjoner i denne filen!"
            Dim dDateToUse As Date = Now() '20211021, endret fra String til Date
            Dim bAnsweredOK As Boolean
            Dim dReturnDate As Date '20211021, endret fra String til Date
            dReturnDate = AskForDate(sQuestion, bAnsweredOK, Trim(DateToString(dDateToUse)))
            If bAnsweredOK Then
                oCargo.DATE_Payment = DateToString(dReturnDate)
            Else
                ' When the user does not answer OK, the function returns before any rows are read,
                ' so no batches are added and no totals are computed.
                Exit Function
            End If
        End If
        bExit = True

        ' read Records before
        For iCounter = 1 To counter + 1
            ' Example: BOOTS_OCR calls ReadLineFromExcel twice with row 2, and
            ' CYRATIX_EXCELTOCREMUL twice with row 4.
            sImportLineBuffer = ReadLineFromExcel(oXLWSheet, lCounter, 99999999)
        Next

        Do While True
            bIsEmptyRow = False

            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objXLSheet = oXLWSheet
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bIsEmptyRow = False
            If Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
        Loop

        ' Both totals run after the last batch is added, and this reader is the only one here that
        ' also calls AddTransferredAmountOnBabelFile.
        bRet = AddInvoiceAmountOnBabelFile() ' Added 30.12.2020
        bRet = AddTransferredAmountOnBabelFile() ' Added 19.10.2021

    End Function
#End Region
End Class
