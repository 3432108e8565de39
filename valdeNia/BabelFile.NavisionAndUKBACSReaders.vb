Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO
Imports System.IO
Imports valdeNia.BabelFiles

Partial Public Class BabelFile

#Region "Private functions"

    ''' <summary>
    ''' Returns the line left in the buffer after the last batch was imported.
    ''' </summary>
    Private Function ReadNavision_SIData_Reskontro() As String

        'Dette formatet sendes Navision fra Exact for å få inn et importformat for reskontro som er noenlunde likt
        'standard betalingsstandard.
        'Feltavgrensning mellom verdier
        'Feltrydding for alfanumeriske felt, ikke flyttall
        'Desimalseparator .
        'Datoformat yyyyMMdd
        'Har mulighet for å sende kommentarer, samme som betalingsmelding 2 (unstructured)

        Dim Batch As valdeNia.Batch
        Dim oInvoice As valdeNia.Invoice

        Dim bMANCreateBatch As Boolean
        Dim bContinue As Boolean

        ' The first record is read here and handed to the first batch as its starting line.
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        sStatusCode = "02"
        '------------------------------------------------------------------------------------------------------
        'Start reading the lines in the importfile until end of file
        'NB! All recordtypes (embedded classes) read down to "lowest level" will be added to Batch class.
        'All higher recordtypes than above must therefore be handeled here
        '------------------------------------------------------------------------------------------------------
        Do
            bMANCreateBatch = False
            bFileFromBank = False
            sStatusCode = "00"

            ' Each pass adds a new batch to the collection and gives it the open file, profile and
            ' import format.
            Batch = oBatches.Add
            Batch.objFile = oFile
            Batch.VB_Profile = oProfile
            Batch.ImportFormat = iImportFormat
            Batch.StatusCode = sStatusCode

            ' Batch.Import reads from the shared stream and returns the first line it did not
            ' consume. That line starts the next batch, so the buffer must carry over between
            ' iterations.
            sImportLineBuffer = Batch.Import(sImportLineBuffer)
            bMANCreateBatch = False

            ' This loop stops only at end of stream. Unlike the other readers, an empty returned
            ' buffer does not end it.
            If oFile.AtEndOfStream Then Exit Do
        Loop

        ' Totals are added only after the loop, so they cover every batch read from the file.
        bContinue = AddInvoiceAmountOnBabelFile()

        ReadNavision_SIData_Reskontro = sImportLineBuffer

    End Function
    Private Function ReadBACS_for_Agresso() As Boolean

        'Dette formatet benyttes for å overføre BACSbetalinger til Agresso
        'Feltavgrensning mellom verdier
        'Feltrydding for alfanumeriske felt, ikke flyttall
        'Desimalseparator .
        'Datoformat yyyy.MM.dd

        Dim Batch As valdeNia.Batch
        Dim bMANCreateBatch As Boolean
        Dim bContinue As Boolean

        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile, False))

        '------------------------------------------------------------------------------------------------------
        'Start reading the lines in the importfile until end of file
        'NB! All recordtypes (embedded classes) read down to "lowest level" will be added to Batch class.
        'All higher recordtypes than above must therefore be handeled here
        '------------------------------------------------------------------------------------------------------
        Do
            bMANCreateBatch = False
            bFileFromBank = False
            sStatusCode = "00"

            Batch = oBatches.Add
            Batch.objFile = oFile
            Batch.VB_Profile = oProfile
            Batch.ImportFormat = iImportFormat
            Batch.StatusCode = sStatusCode

            sImportLineBuffer = Batch.Import(sImportLineBuffer)
            bMANCreateBatch = False

            If oFile.AtEndOfStream Then Exit Do
            ' An empty buffer means Batch.Import left no pending line, so no further batch can
            ' start.
            If Len(sImportLineBuffer) = 0 Then Exit Do
        Loop

        bContinue = AddInvoiceAmountOnBabelFile()

        ReadBACS_for_Agresso = True

    End Function
    Private Function ReadElravia_Scotland() As Boolean

        Dim Batch As valdeNia.Batch
        Dim bMANCreateBatch As Boolean
        Dim bContinue As Boolean
        Dim sTmp As String


        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile, False))

        'Drive on, and read the FromAcc and TransDate from the header
        '                                        43226  7
        'BABEL_37   124655  04-04-13 12:40           12345
        '1.2 Running Totals:
        '   Debit Transactions:   35,995.53           2,608
        '   Credit Transactions:   2,608.00             177
        '  Net Transactions:        2,431
        oCargo.I_Account = xDelim(sImportLineBuffer, ",", 1)
        ' The fourth comma-separated field of the header holds the payment date.
        sTmp = xDelim(sImportLineBuffer, ",", 4)
        ' Rearranges a dd-MM-yyyy style date into yyyyMMdd by position: "04-04-2013" gives "2013"
        ' & "04" & "04" = "20130404". Any other length or layout gives a wrong date.
        oCargo.DATE_Payment = Right$(sTmp, 4) & Mid$(sTmp, 4, 2) & Left$(sTmp, 2)
        '-------------------

        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile, False))
        ' A line under 5 characters is treated as a blank line after the header. Only one such
        ' line is skipped.
        If Len(sImportLineBuffer) < 5 Then
            'We may have an empty line
            sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile, False))
        End If

        '------------------------------------------------------------------------------------------------------
        'Start reading the lines in the importfile until end of file
        'NB! All recordtypes (embedded classes) read down to "lowest level" will be added to Batch class.
        'All higher recordtypes than above must therefore be handeled here
        '------------------------------------------------------------------------------------------------------
        Do
            bMANCreateBatch = False
            bFileFromBank = False
            sStatusCode = "00"

            Batch = oBatches.Add
            Batch.objFile = oFile
            Batch.VB_Profile = oProfile
            Batch.ImportFormat = iImportFormat
            Batch.StatusCode = sStatusCode

            sImportLineBuffer = Batch.Import(sImportLineBuffer)
            bMANCreateBatch = False

            If oFile.AtEndOfStream Then Exit Do
            If Len(sImportLineBuffer) = 0 Then Exit Do
        Loop

        bContinue = AddInvoiceAmountOnBabelFile()

        ReadElravia_Scotland = True

    End Function
    Private Function Read_Renberex_UK() As Boolean
        'Dette formatet for OCR-giro er 42 tegn pr rad
        Dim sTrio As String
        Dim Batch As valdeNia.Batch
        Dim bMANCreateBatch As Boolean
        Dim bContinue As Boolean


        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile, False))
        ' The first record must start with "01,", otherwise an import error is raised with code
        ' 10010-001.
        If Left$(sImportLineBuffer, 3) <> "01," Then
            Call BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-001")
        End If
        ' The file name is stored on the cargo before any batch is imported.
        oCargo.FilenameIn = Me.FilenameIn


        Do
            bMANCreateBatch = False
            bFileFromBank = False
            sStatusCode = "00"

            Batch = oBatches.Add
            Batch.objFile = oFile
            Batch.VB_Profile = oProfile
            Batch.ImportFormat = iImportFormat
            Batch.StatusCode = sStatusCode

            sImportLineBuffer = Batch.Import(sImportLineBuffer)
            bMANCreateBatch = False

            If oFile.AtEndOfStream Then Exit Do
            If Len(sImportLineBuffer) = 0 Then Exit Do
        Loop

        bContinue = AddInvoiceAmountOnBabelFile()

        Read_Renberex_UK = True

    End Function

    ''' <summary>
    ''' Returns False only when the user leaves the debit account prompt empty, otherwise True.
    ''' </summary>
    Private Function Read_VelreTec_BACS() As Boolean
        'Dette formatet er tilnærmet lik MT940 men er comma-delimited, og mangler fradragskonto.
        Dim Batch As valdeNia.Batch
        Dim bMANCreateBatch As Boolean
        Dim bContinue As Boolean
        Dim skonto As String

        sImportLineBuffer = Trim$(ReadRecords.ReadGenericRecord(oFile, False))

        'Check the lenght of the line. Should have 6 commas, but there will be
        If (Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ",", ""))) < 5 Then
            'NO match, create an error message and quit
            ' Ask the users to send a sample of the file
            Call BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-001")
        End If
        ' The file name is stored on the cargo before the account prompt and the batch import.
        oCargo.FilenameIn = Me.FilenameIn

        'If the creditaccount is empty we have to add it.
        If (Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ",", ""))) = 5 Then
            ' Five commas means the debit account field is missing, so the user must supply it.
            ' Input of 1 to 4 characters prompts again, and an empty reply or Cancel returns False
            ' before any batch is created.
            Do
                skonto = Trim$(InputBox("Please input fromaccount", "DebitAccount", ""))
                If Len(skonto) > 4 Then
                    oCargo.I_Account = skonto
                    Exit Do
                ElseIf Len(skonto) = 0 Then
                    Return False
                End If
            Loop
        End If

        Do
            bMANCreateBatch = False
            bFileFromBank = False
            sStatusCode = "00"

            Batch = oBatches.Add
            Batch.objFile = oFile
            Batch.VB_Profile = oProfile
            Batch.ImportFormat = iImportFormat
            Batch.StatusCode = sStatusCode

            sImportLineBuffer = Batch.Import(sImportLineBuffer)
            bMANCreateBatch = False

            If oFile.AtEndOfStream Then Exit Do
            If Len(sImportLineBuffer) = 0 Then Exit Do
        Loop

        bContinue = AddInvoiceAmountOnBabelFile()

        Return True

    End Function
#End Region

End Class
