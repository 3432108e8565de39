Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.IO
Imports valdeNia.BabelFiles

Partial Public Class Batch

#Region "Local variables used for export"
    'Fields we are exporting

    ' Fields pointing back to other objects:

    ' Addon 22.10:
#End Region

    ''' <summary>
    ''' Reads payments into this batch. The result is the first unconsumed line, or "ERROR".
    ''' </summary>
    Private Function ReadDanskeBankCollection() As String
        Dim bReturnValue As Boolean = False
        Dim oPayment As Payment

        sFormatType = "DanskeBankCollection"

        ' Each pass hands the current line to a new Payment, and Import returns the next
        ' unconsumed line. That line is also the function result, so the caller resumes from
        ' it.
        Do
            ' Add Payment-object
            oPayment = oPayments.Add()
            With oPayment
                .objFile = oFile
                .VB_Profile = oProfile
                .ImportFormat = iImportFormat
                ' Added 18.04.2016:
                sImportLineBuffer = .Import(sImportLineBuffer)

                bReturnValue = True
                ReadDanskeBankCollection = sImportLineBuffer
                If sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End With

            ' When the stream is exhausted but a non-empty line is still buffered, the loop
            ' runs once more so that line becomes a Payment.
            If oFile.AtEndOfStream = True AndAlso (sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR") Then
                Exit Do
            End If
        Loop
        AddInvoiceAmountOnBatch()
    End Function

    ''' <summary>
    ''' Reads one Avtalegiro batch, from its "20" header up to the next header, a "89" record or
    ''' end of input.
    ''' </summary>
    Private Function ReadAvtalegiroFile() As String
        Dim bReturnValue As Boolean = False
        Dim oPayment As Payment
        Dim sTempAccount As String
        Dim bCreateNewPayment As Boolean
        Dim bCreateNewFreetext As Boolean

        Do While True ' one pass for each line
            bCreateNewPayment = False
            ' The record type is in columns 7-8. Every branch works on the line already held
            ' in sImportLineBuffer.
            Select Case Mid(sImportLineBuffer, 7, 2)

                Case "20" ' Date Batch, new Avtalegiro-batch
                    ' A second "20" header means this batch is complete. Leaving here keeps
                    ' that header in sImportLineBuffer, so the next call starts the next batch
                    ' from it.
                    If bReturnValue Then
                        ' Read only one batch, thus return;
                        Exit Do
                    End If

                    ' Own reference is in columns 9-17, batch ID in 18-24 and account in
                    ' 25-35. The account is stamped on every payment until the next header.
                    sBatch_ID = Mid(sImportLineBuffer, 18, 7)
                    sREF_Own = Mid(sImportLineBuffer, 9, 9)
                    sTempAccount = Mid(sImportLineBuffer, 25, 11)
                    sFormatType = "Avtalegiro"
                    bCreateNewPayment = True
                    bCreateNewFreetext = False

                Case "30" ' Payment
                    ' Create new Payment object;
                    bCreateNewPayment = False
                    bCreateNewFreetext = True

                Case "70" 'Freetext
                    ' Add Freetext:
                    bCreateNewPayment = False
                    bCreateNewFreetext = True

                Case "88" ' Controlrecord
                    ' Total amount
                    nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 25, 17))
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    bAmountSetInvoice = True
                    bAmountSetTransferred = True

                    nNo_Of_Transactions = Val(Mid(sImportLineBuffer, 9, 8))
                    nNo_Of_Records = Val(Mid(sImportLineBuffer, 17, 8))
                    ' The production date is in columns 42-47 as DDMMYY, while DateSerial
                    ' takes year, month, day, so the slices are passed in reverse order.
                    ' "150316" becomes DateSerial(16, 3, 15). CInt throws on non-numeric text.
                    dDATE_Production = DateSerial(CInt(Mid(sImportLineBuffer, 46, 2)), CInt(Mid(sImportLineBuffer, 44, 2)), CInt(Mid(sImportLineBuffer, 42, 2)))
                    bCreateNewPayment = True
                    bCreateNewFreetext = False
                    ' Marks the batch as read, so a following "20" header closes it.
                    bReturnValue = True

                ' A "89" record ends the file. It stays in the buffer and is returned to the
                ' caller.
                Case "89" 'Date or Amount TotalTransfer-record
                    Exit Do

                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-010", , , , 0) '* Invalid code for Recordtype - Transaction %1 has invalid Recordtype

            End Select

            If oFile.AtEndOfStream Then
                Exit Do
            End If

            ' Header and control lines are consumed here. Payment and freetext lines are
            ' consumed by Payment.Import, which returns the first line it did not use.
            If bCreateNewPayment Then
                sImportLineBuffer = ReadRecords.ReadAvtalegiroRecord(oFile)
            End If

            If bCreateNewFreetext Then
                ' Add Payment-object
                oPayment = oPayments.Add
                With oPayment
                    .objFile = oFile
                    .VB_Profile = oProfile
                    .I_Account = sTempAccount
                    .ImportFormat = iImportFormat
                    .StatusCode = sStatusCode
                    sImportLineBuffer = .Import(sImportLineBuffer)
                    bReturnValue = True
                End With
            End If 'If bNewPayment Then

            ' An empty buffer means there are no more lines.
            If sImportLineBuffer = "" Then
                Exit Do
            End If
        Loop

        ReadAvtalegiroFile = sImportLineBuffer

    End Function
    Private Function ReadSEBScreen_UK() As String
        ' Collection of one or several Payments from a SEBScreen_UK-file;
        Dim bReturnValue As Boolean = False
        Dim oPayment As Payment
        Dim bCreateNewPayment As Boolean
        ' False until the first Payment is imported. The first pass therefore works on the
        ' line passed in, and every later pass reads a fresh line before checking for the end
        ' marker.
        Dim bFirstRecord As Boolean
        bFirstRecord = False

        sFormatType = "SEBScreen_UK"
        bReturnValue = False

        Do While True
            bCreateNewPayment = True

            ' Used for each paymentrecord:
            If bFirstRecord Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile)
            End If
            ' ":Z1:" ends the payments. The marker line stays in the buffer and is returned.
            If Left(sImportLineBuffer, 4) = ":Z1:" Then
                Exit Do
            End If

            If bCreateNewPayment Then

                ' Add Payment-object
                oPayment = oPayments.Add()
                With oPayment
                    .objFile = oFile
                    .VB_Profile = oProfile
                    .ImportFormat = iImportFormat
                    .StatusCode = sStatusCode
                    sImportLineBuffer = .Import(sImportLineBuffer)
                    bReturnValue = True
                    bFirstRecord = True
                End With
            End If 'If bCreateNewPayment Then

            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

            ' At end of stream, a line that is neither empty nor "ERROR" still goes round once
            ' more and becomes a Payment.
            If oFile.AtEndOfStream Then
                ' Last line has to be break loop after generic read is done;
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If
        Loop

        ' After Loop
        AddInvoiceAmountOnBatch()
        ' No totals are read from the file in this format, so both are derived after the loop.
        AddTransferredAmountOnBatch()
        ReadSEBScreen_UK = sImportLineBuffer

    End Function
    Private Function ReadCalvoRa_UK() As String
        ' Collection of one or several Payments from a CalvoRa_UK-file;
        ' Has no batches or other groupings;
        Dim bReturnValue As Boolean = False
        Dim oPayment As Payment

        On Error GoTo ERR_ReadCalvoRa_UK

        sFormatType = "CalvoRa_UK"

        ' The whole file forms one batch. The loop ends only when Import returns an empty
        ' string.
        Do While True
            ' Add Payment-object
            oPayment = oPayments.Add()
            With oPayment
                .objFile = oFile
                .VB_Profile = oProfile
                .ImportFormat = iImportFormat
                .StatusCode = sStatusCode
                sImportLineBuffer = .Import(sImportLineBuffer)
                bReturnValue = True
            End With
            If Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
        Loop

        'After Loop
        AddInvoiceAmountOnBatch()
        ReadCalvoRa_UK = sImportLineBuffer

        Exit Function

ERR_ReadCalvoRa_UK:

        ' Re-raises with the same number and description, adding this function as the source
        ' so the failing reader is named.
        Err.Raise(Err.Number, "ReadCalvoRa_UK - Batch", Err.Description)


    End Function
    Private Function ReadDorbevio_Salary_UK() As String
        ' Collection of one or several Payments from a Dorbevio_Salary_UK-file;
        ' Has no batches or other groupings;
        Dim bReturnValue As Boolean = False
        Dim oPayment As Payment

        On Error GoTo ERR_ReadDorbevio_Salary_UK

        sFormatType = "Dorbevio_Salary_UK"

        ' Same single-batch loop as ReadCalvoRa_UK. It ends only when Import returns an empty
        ' string.
        Do While True
            ' Add Payment-object
            oPayment = oPayments.Add()
            With oPayment
                .objFile = oFile
                .VB_Profile = oProfile
                .ImportFormat = iImportFormat
                .StatusCode = sStatusCode
                sImportLineBuffer = .Import(sImportLineBuffer)
                bReturnValue = True
            End With
            If Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
        Loop

        'After Loop
        AddInvoiceAmountOnBatch()
        ReadDorbevio_Salary_UK = sImportLineBuffer

        Exit Function

ERR_ReadDorbevio_Salary_UK:

        Err.Raise(Err.Number, "ReadDorbevio_Salary_UK - Batch", Err.Description)

    End Function
    Private Function ReadBELNEZA_UK() As String
        ' Collection of one or several Payments from a BELNEZA_UK-file;
        ' Has no batches or other groupings;
        Dim bReturnValue As Boolean = False
        Dim oPayment As Payment

        On Error GoTo ERR_ReadBELNEZA_UK

        sFormatType = "BELNEZA_UK"

        ' Same single-batch loop as ReadCalvoRa_UK. It ends only when Import returns an empty
        ' string.
        Do While True
            ' Add Payment-object
            oPayment = oPayments.Add()
            With oPayment
                .objFile = oFile
                .VB_Profile = oProfile
                .ImportFormat = iImportFormat
                .StatusCode = sStatusCode
                sImportLineBuffer = .Import(sImportLineBuffer)
                bReturnValue = True
            End With
            If Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
        Loop

        'After Loop
        AddInvoiceAmountOnBatch()
        ReadBELNEZA_UK = sImportLineBuffer

        Exit Function

ERR_ReadBELNEZA_UK:

        Err.Raise(Err.Number, "ReadBELNEZA_UK - Batch", Err.Description)

    End Function
    Private Function ReadSpike_UK() As String
        ' Collection of one or several Payments from a Spike_UK-file;
        ' Has no batches or other groupings;
        Dim bReturnValue As Boolean = False
        Dim oPayment As Payment

        On Error GoTo ERR_ReadSpike_UK

        sFormatType = "Spike_UK"

        ' Same single-batch loop as ReadCalvoRa_UK. It ends only when Import returns an empty
        ' string.
        Do While True
            ' Add Payment-object
            oPayment = oPayments.Add()
            With oPayment
                .objFile = oFile
                .VB_Profile = oProfile
                .ImportFormat = iImportFormat
                .StatusCode = sStatusCode
                sImportLineBuffer = .Import(sImportLineBuffer)
                bReturnValue = True
            End With
            If Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
        Loop

        'After Loop
        AddInvoiceAmountOnBatch()
        ReadSpike_UK = sImportLineBuffer

        Exit Function

ERR_ReadSpike_UK:
        Err.Raise(Err.Number, "ReadSpike_UK - Batch", Err.Description)

    End Function
    Private Function ReadMiderel_SE_Plusgiro_FakturabetalningService() As String
        ' Collection of one or several Payments from an import-file;

        Dim bReturnValue As Boolean = False
        Dim oPayment As Payment
        Dim sTempAccount As String
        Dim bCreateNewPayment As Boolean
        Dim bCreateNewFreetext As Boolean

        Do While True ' one pass for each line
            bCreateNewPayment = False
            'Always a statuscode for this format
            sStatusCode = "02"
            ' Import can return "ERROR". This is checked before the record type is read.
            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
            ' The record type is the first character of the line.
            Select Case Mid(sImportLineBuffer, 1, 1)
                Case "0" ' Date Batch
                    ' A second "0" record ends this batch and stays buffered for the next
                    ' call.
                    If bReturnValue Then
                        ' Read only one batch, thus return;
                        Exit Do
                    End If
                    sFormatType = "Miderel_Fakturabetalingsservice"
                    bCreateNewPayment = True
                    bCreateNewFreetext = False

                Case "1" ' Payment
                    ' The enterprise number is in columns 5-19, trimmed. The pay type comes
                    ' from column 4: "0" or "9" gives "I", any other value gives "D". The pay
                    ' type is written on the shared Cargo, so each "1" record replaces the
                    ' previous value.
                    sI_EnterpriseNo = Trim(Mid(sImportLineBuffer, 5, 15))
                    ' Create new Payment object;
                    bCreateNewPayment = True
                    bCreateNewFreetext = False
                    If Mid(sImportLineBuffer, 4, 1) = "0" Or Mid(sImportLineBuffer, 4, 1) = "9" Then
                        oCargo.PayType = "I"
                    Else
                        oCargo.PayType = "D"
                    End If

                Case "2" ' NameAdr (EndToEndId)
                    ' The name in columns 35-67 goes on the Cargo, not on a payment.
                    oCargo.E_Name = Mid(sImportLineBuffer, 35, 33)
                    bCreateNewPayment = True
                    bCreateNewFreetext = False

                ' These cases are numeric literals, so with Option Strict Off a record type
                ' that reaches them is compared as a number.
                Case 3 ' Invoicenumber
                    bCreateNewPayment = False
                    bCreateNewFreetext = True

                Case 4 ' Adminnumber
                    bCreateNewPayment = False
                    bCreateNewFreetext = True

                Case 5 ' Autogiro Insbet
                    bCreateNewPayment = False
                    bCreateNewFreetext = True

                Case 6 ' Autogiro Extbet
                    bCreateNewPayment = False
                    bCreateNewFreetext = True

                Case "8" ' Controlrecord
                    ' Total Amount
                    If Not EmptyString(Mid(sImportLineBuffer, 32, 17)) Then
                        nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 32, 17))
                    Else
                        nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 19, 13))
                    End If
                    bAmountSetInvoice = True
                    If sStatusCode = "02" Then
                        nMON_TransferredAmount = nMON_InvoiceAmount
                        bAmountSetTransferred = True
                    End If
                    nNo_Of_Transactions = Val(Mid(sImportLineBuffer, 49, 6))
                    bCreateNewPayment = True
                    bCreateNewFreetext = False
                    bReturnValue = True

                Case Else
                    ' An unknown record type is reported, and reading of this batch stops.
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-006", , , , 0) '* Invalid Type of Record: %1 - Transaction %2 has invalid Recordtype %1.
                    Exit Do

            End Select

            If oFile.AtEndOfStream Then
                Exit Do
            End If

            If bCreateNewPayment Then
                sImportLineBuffer = ReadRecords.ReadReadMiderel_SE_FakturabetalningService(oFile)
            End If

            If bCreateNewFreetext Then
                ' Add Payment-object
                oPayment = oPayments.Add
                With oPayment
                    .objFile = oFile
                    .VB_Profile = oProfile
                    .I_Account = sTempAccount
                    .ImportFormat = iImportFormat
                    .StatusCode = sStatusCode
                    sImportLineBuffer = .Import(sImportLineBuffer)
                    bReturnValue = True
                End With
            End If 'If bNewPayment Then
        Loop

        ' Totals here come only from the "8" record and are not summed from the payments.
        ReadMiderel_SE_Plusgiro_FakturabetalningService = sImportLineBuffer

    End Function
    Private Function ReadTotal_IN() As String
        ' Collection of one or several Payments from a TotalIn-file;
        Dim bReturnValue As Boolean = False
        Dim oPayment As Payment
        Dim sTempAccount, sTempCurrency, sDATE_Payment As String
        Dim bCreateNewPayment As Boolean
        Dim bCreateNewFreetext As Boolean
        ' Declared Double so it compares directly with nNo_Of_Transactions.
        Dim i As Double
        Dim oInvoice As Invoice

        sFormatType = "TotalIn"

        Do While True ' one pass for each line
            bCreateNewFreetext = False

            Select Case Left(sImportLineBuffer, 2)
                Case "10" ' Avdragsoppdrag
                    ' A second "10" opening record ends this batch and remains buffered for
                    ' the next call.
                    If bReturnValue Then
                        ' Read only one batch, thus return;
                        bCreateNewPayment = False
                        bCreateNewFreetext = False
                        Exit Do
                    End If
                    ' The account is in columns 3-38, trimmed. The currency is in 39-41, and
                    ' the payment date in 42-49 is kept as text. All three are stamped on
                    ' every payment until the next "10" record.
                    sTempAccount = Trim(Mid(sImportLineBuffer, 3, 36))
                    sTempCurrency = Mid(sImportLineBuffer, 39, 3)
                    sDATE_Payment = Mid(sImportLineBuffer, 42, 8)

                    bCreateNewPayment = True
                    bCreateNewFreetext = False

                Case "20"
                    bCreateNewPayment = False
                    bCreateNewFreetext = True

                Case "25"
                    bCreateNewPayment = False
                    bCreateNewFreetext = True

                Case "90" ' Controlrecord
                    ' Total amount
                    nNo_Of_Transactions = CDbl(Val(Mid(sImportLineBuffer, 3, 8)))

                    ' v1.0.93: Keep track of no of transactions;
                    i = 0
                    ' Counts this batch's payments to compare with the count in columns 3-10
                    ' of the "90" record. A mismatch raises 11016 with the expected and actual
                    ' counts, with the file name put into %3.
                    For Each oPayment In Payments
                        i = i + 1
                    Next oPayment
                    If i <> nNo_Of_Transactions Then
                        Err.Raise(11016, "ReadTotalIn", Replace(LRS(11016, Str$(nNo_Of_Transactions), Str$(i)), "%3", oCargo.FilenameIn))
                    End If
                    bCreateNewPayment = True
                    bCreateNewFreetext = False
                    ' Leaves at once, so the "90" line itself stays in the buffer and is
                    ' returned, and the flags just set are not acted on.
                    Exit Do

                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-002", , , , 0) '* Not a valid TIN-file:  the data needed for recordtype %1 is missing or invalid.

            End Select

            If bCreateNewPayment Then
                ' Batch level
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile)
            End If

            If bCreateNewFreetext Then
                ' Add Payment-object
                oPayment = oPayments.Add
                With oPayment
                    .objFile = oFile
                    .VB_Profile = oProfile
                    .I_Account = sTempAccount
                    .MON_AccountCurrency = sTempCurrency
                    .DATE_Payment = sDATE_Payment
                    .ImportFormat = iImportFormat
                    .StatusCode = sStatusCode
                    sImportLineBuffer = .Import(sImportLineBuffer)
                    bReturnValue = True
                End With
            End If

            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

            ' Version 1.1.7;
            ' If EOF, accept only end or error
            If oFile.AtEndOfStream Then
                ' At end of stream, a pending line other than empty or "ERROR" loops once more
                ' so it is imported.
                If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If
        Loop

        ' After Loop
        AddInvoiceAmountOnBatch()
        AddTransferredAmountOnBatch()
        ReadTotal_IN = sImportLineBuffer

    End Function

    Private Function ReadPelvenor_UK() As String
        ' Collection of one or several Payments from a Pelvenor_UK-file;
        ' Has no batches or other groupings;
        Dim bReturnValue As Boolean = False
        Dim oPayment As Payment

        On Error GoTo ERR_ReadPelvenor_UK

        sFormatType = "Pelvenor_UK"

        ' Same single-batch loop as ReadCalvoRa_UK. It ends only when Import returns an empty
        ' string.
        Do While True
            ' Add Payment-object
            oPayment = oPayments.Add()
            With oPayment
                .objFile = oFile
                .VB_Profile = oProfile
                .ImportFormat = iImportFormat
                .StatusCode = sStatusCode
                sImportLineBuffer = .Import(sImportLineBuffer)
                bReturnValue = True
            End With
            If Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
        Loop

        'After Loop
        AddInvoiceAmountOnBatch()
        ReadPelvenor_UK = sImportLineBuffer

        Exit Function

ERR_ReadPelvenor_UK:

        Err.Raise(Err.Number, "ReadPelvenor_UK - Batch", Err.Description)


    End Function

    Private Function ReadBeldevel_UK() As String
        ' Collection of one or several Payments from a Beldevel_UK-file;
        ' Has no batches or other groupings;
        Dim bReturnValue As Boolean = False
        Dim oPayment As Payment

        On Error GoTo ERR_ReadBeldevel_UK

        sFormatType = "Beldevel_UK"

        ' Same single-batch loop as ReadCalvoRa_UK. It ends only when Import returns an empty
        ' string.
        Do While True
            ' Add Payment-object
            oPayment = oPayments.Add()
            With oPayment
                .objFile = oFile
                .VB_Profile = oProfile
                .ImportFormat = iImportFormat
                .StatusCode = sStatusCode
                sImportLineBuffer = .Import(sImportLineBuffer)
                bReturnValue = True
            End With
            If Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
        Loop

        'AfterLoop
        AddInvoiceAmountOnBatch()
        ReadBeldevel_UK = sImportLineBuffer

        Exit Function

ERR_ReadBeldevel_UK:

        Err.Raise(Err.Number, "ReadBeldevel_UK - Batch", Err.Description)

    End Function
    Private Function ReadZenvaDex() As String
        ' Collection of one or several Payments from an ZenvaDex-file;
        ' Has no batches or other groupings;
        Dim bReturnValue As Boolean = False
        Dim oPayment As Payment

        On Error GoTo ERR_ReadZenvaDex

        sFormatType = "ZenvaDex"

        Do
            ' Blank lines are skipped by reading the next line instead of creating an empty
            ' Payment.
            If Not EmptyString(sImportLineBuffer) Then
                ' Add Payment-object
                oPayment = oPayments.Add()
                With oPayment
                    .objFile = oFile
                    .VB_Profile = oProfile
                    .ImportFormat = iImportFormat
                    .StatusCode = sStatusCode
                    sImportLineBuffer = .Import(sImportLineBuffer)
                    bReturnValue = True
                End With
            Else
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile)
            End If
            ' Stops only when the stream is exhausted and nothing is buffered, so a last line
            ' read at end of stream is still imported.
            If oFile.AtEndOfStream And sImportLineBuffer = vbNullString Then
                Exit Do
            End If
        Loop

        'After Loop
        AddInvoiceAmountOnBatch()
        ReadZenvaDex = sImportLineBuffer

        Exit Function

ERR_ReadZenvaDex:

        Err.Raise(Err.Number, "ZenvaDex - Batch", Err.Description)

    End Function
    Private Function ReadObvoNex_UK() As String
        ' Collection of one or several Payments from a ObvoNex_UK-file;
        ' Has no batches or other groupings;
        Dim bReturnValue As Boolean = False
        Dim oPayment As Payment

        On Error GoTo ERR_ReadObvoNex_UK

        sFormatType = "ObvoNex_UK"

        ' Same single-batch loop as ReadCalvoRa_UK. It ends only when Import returns an empty
        ' string.
        Do While True
            ' Add Payment-object
            oPayment = oPayments.Add()
            With oPayment
                .objFile = oFile
                .VB_Profile = oProfile
                .ImportFormat = iImportFormat
                .StatusCode = sStatusCode
                sImportLineBuffer = .Import(sImportLineBuffer)
                bReturnValue = True
            End With
            If Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
        Loop

        'After Loop
        AddInvoiceAmountOnBatch()
        ReadObvoNex_UK = sImportLineBuffer

        Exit Function

ERR_ReadObvoNex_UK:

        Err.Raise(Err.Number, "ReadObvoNex_UK - Batch", Err.Description)

    End Function

End Class
