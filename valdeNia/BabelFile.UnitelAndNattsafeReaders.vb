Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class BabelFile

	'Local variable to hold collection

    ' Flag used to indicate which format the import file is in

    ' Flag used to indicate if the file is imported or the file is created in the bank
    ' Important especially for OCR-files, where the filename has to be created prior to writing
    ' records

    ' if not, a relevant errmessage is set in the calling function.

    ' buffer to hold last line imported, must be public to be able to "push bak"
    ' information to this one when 2 different companies are in one file (DnBNOR)

    Private Function ReadMiderelUnitel() As Boolean
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim lCounter As Long
        Dim bx As Boolean
        Dim bNewBatch As Boolean

        ' The first record has to sit in the buffer before the loop, because every Import starts
        ' from the buffered line.
        sImportLineBuffer = ReadRecords.ReadMiderelUnitelRecord(oFile)

        Do While True

            bNewBatch = False

            bFileFromBank = False
            sStatusCode = "00"

            oBatch = oBatches.Add
            With oBatch
                .objFile = oFile
                .VB_Profile = oProfile
                .ImportFormat = iImportFormat
                .StatusCode = sStatusCode
            End With

            ' Import reads this batch's lines and returns the first unread line, which seeds the
            ' next batch.
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bNewBatch = False

            ' The exit test runs after Import, so at least one batch is always added, even when
            ' the first record is empty.
            If oFile.AtEndOfStream Or Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

        Loop

        bx = AddInvoiceAmountOnBabelFile()

    End Function

    Private Function ReadZenmeTroNattsafe() As Boolean
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim dX As Double
        Dim dY As Double
        Dim dX_Batch As Double
        Dim dY_Batch As Double

        Dim bx As Boolean
        Dim bNewBatch As Boolean
        Dim bImported As Boolean
        Dim sLastAccount As String
        Dim sLine As String

        Dim sTmpBuffer As String

        ' New rutine in ver 2.70
        ' Reads both Batch, Payment, INvoice in one step
        ' No importinformation is lost
        ' Ends with writing information from all files in buffer
        sImportLineBuffer = ReadRecords.ReadZenmeTroNattsafeRecord(oFile)

        ' set date_production here
        sTmpBuffer = vb_Utils.xDelim(sImportLineBuffer, ",", 8, "", "", "")
        ' The production date comes from field 8 of the first record only. Its first four
        ' characters are the year, the next two the month and the next two the day, and CInt
        ' throws if they are not numeric.
        dDATE_Production = DateSerial(CInt(Mid(sTmpBuffer, 1, 4)), CInt(Mid(sTmpBuffer, 5, 2)), CInt(Mid(sTmpBuffer, 7, 2)))

        Do While True

            ' Night-safe files are marked as coming from the bank with status "02". Unitel files
            ' use False and "00".
            bFileFromBank = True

            sStatusCode = "02"

            bNewBatch = False
            bx = False

            If oFile.AtEndOfStream Then
                Exit Do
            End If

            ' Only TOT and INN records start a batch. Any other record type in the buffer ends the
            ' import.
            Select Case vb_Utils.xDelim(sImportLineBuffer, ",", 1, "", "", "")
                Case "TOT"
                    bNewBatch = False
                    bx = True
                Case "INN"
                    bNewBatch = False
                    bx = True
                Case Else
                    Exit Do
            End Select

            If bx = True Then

                oBatch = oBatches.Add
                With oBatch
                    .objFile = oFile
                    .VB_Profile = oProfile
                    .ImportFormat = iImportFormat
                    .StatusCode = sStatusCode
                    ' A TOT record carries its own reference in field 3, an INN record in field 4.
                    If vb_Utils.xDelim(sImportLineBuffer, ",", 1, "", "", "") = "TOT" Then
                        .REF_Own = vb_Utils.xDelim(sImportLineBuffer, ",", 3, "", "", "")
                    Else
                        .REF_Own = vb_Utils.xDelim(sImportLineBuffer, ",", 4, "", "", "")
                    End If
                End With

                sImportLineBuffer = oBatch.Import(sImportLineBuffer)

                bImported = True
            End If

            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

        Loop

        AddInvoiceAmountOnBabelFile()

        ' NBNNOK 'kontrollsum'
        For Each oBatch In Me.Batches
            For Each oPayment In oBatch.Payments
                dX_Batch = dX_Batch + oPayment.MON_InvoiceAmount
                dY_Batch = dY_Batch + oPayment.MON_TransferredAmount

                For Each oInvoice In oPayment.Invoices
                    dX = dX + oInvoice.MON_InvoiceAmount
                    dY = dY + oInvoice.MON_TransferredAmount
                Next
                ' dX and dY add up one bag's detail lines and are reset only when they match the
                ' bag, so every bag must have invoice sums equal to its payment amounts. For
                ' example, details of 100 and 250 need a bag amount of 350, or error 1 is raised.
                If dX <> oPayment.MON_InvoiceAmount Then
                    ' Going by the error texts, MON_InvoiceAmount is the registered amount and
                    ' MON_TransferredAmount is the counted amount.
                    Err.Raise(1, "ReadZenmeTroNattsafe", "Feil i registrert beløp" & vbCrLf & "Den enkelte poses detaljbeløp," & vbCrLf & "stemmer ikke overens med sum av alle poser på denne dagen." & vbCrLf & "Sum detaljbeløp:  " & Str(dX) & vbCrLf & "Sum poser:        " & Str(oPayment.MON_InvoiceAmount))
                ElseIf dY <> oPayment.MON_TransferredAmount Then
                    Err.Raise(1, "ReadZenmeTroNattsafe", "Feil i opptalt beløp" & vbCrLf & "Den enkelte poses detaljbeløp," & vbCrLf & "stemmer ikke overens med sum av alle poser på denne dagen." & vbCrLf & "Sum detaljbeløp:  " & Str(dY) & vbCrLf & "Sum poser:        " & Str(oPayment.MON_TransferredAmount))
                Else
                    dX = 0
                    dY = 0
                End If
            Next
            ' Bag totals for one department, collected in dX_Batch and dY_Batch, must equal the
            ' batch totals. A mismatch raises error 1 and stops the checks for any later batches.
            If dX_Batch <> oBatch.MON_InvoiceAmount Then
                Err.Raise(1, "ReadZenmeTroNattsafe", "Feil i registrert beløp" & vbCrLf & "Summen av alle poser på en avdeling," & vbCrLf & "stemmer ikke overens med sum av alle poser på fil." & vbCrLf & "Sum poser:  " & Str(dX_Batch) & vbCrLf & "Sum i fil:  " & Str(oBatch.MON_InvoiceAmount))
            ElseIf dY_Batch <> oBatch.MON_TransferredAmount Then
                Err.Raise(1, "ReadZenmeTroNattsafe", "Feil i opptaltt beløp" & vbCrLf & "Summen av alle poser på en avdeling," & vbCrLf & "stemmer ikke overens med sum av alle poser på fil." & vbCrLf & "Sum poser:  " & Str(dY_Batch) & vbCrLf & "Sum i fil:  " & Str(oBatch.MON_TransferredAmount))
            Else
                dX_Batch = 0
                dY_Batch = 0
            End If

        Next

    End Function

    Private Function ReadSecuritasNattsafe() As Boolean
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim bx As Boolean
        Dim bNewBatch As Boolean
        Dim sLastAccount As String
        Dim sLine As String

        Dim sTmpBuffer As String

        ' New rutine in ver 2.70
        ' Reads both Batch, Payment, INvoice in one step
        ' No importinformation is lost
        ' Ends with writing information from all files in buffer
        sImportLineBuffer = ReadRecords.ReadSecuritasNattsafeRecord(oFile)

        Do While True

            bFileFromBank = True

            sStatusCode = "02"

            bNewBatch = False

            If oFile.AtEndOfStream Then
                Exit Do
            End If

            ' set date_production here
            sTmpBuffer = vb_Utils.xDelim(sImportLineBuffer, ";", 6, "", "", "")
            ' The date is taken from field 6 of each batch's first record, so the last batch read
            ' decides dDATE_Production.
            dDATE_Production = DateSerial(CInt(Mid(sTmpBuffer, 1, 4)), CInt(Mid(sTmpBuffer, 5, 2)), CInt(Mid(sTmpBuffer, 7, 2)))

            oBatch = oBatches.Add
            With oBatch
                .objFile = oFile
                .VB_Profile = oProfile
                .ImportFormat = iImportFormat
                .StatusCode = sStatusCode
            End With

            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            If sImportLineBuffer = "ERROR" Or Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If

        Loop

        AddInvoiceAmountOnBabelFile()

    End Function

End Class
