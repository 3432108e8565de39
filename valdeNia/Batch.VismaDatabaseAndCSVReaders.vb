' Reads payment batches from several import formats. Each reader loops over the shared line buffer
' and hands each payment record to a new Payment added to the batch's payment collection. It stops
' on a trailer, a new batch header, an empty buffer or the end of the file. Each Payment gets the
' batch's file, profile, import format and status code before Import, which takes the current
' record and returns the next line to look at. After the loop the batch totals are summed from its
' payments, and the leftover buffer is returned so the caller can start the next batch with it.
' The database reader instead walks an open data reader and starts a new batch when key columns
' change.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Batch

    ' local variable(s) to hold property value(s)
    '   specific Profile.ProfileType

    ' Variables needed for reading of Visma_Database

#Region "Format readers"

    ''' <summary>
    ''' Lines longer than 70 characters are treated as payment lines; shorter lines are skipped by
    ''' reading the next record. The loop ends at end of file or when the buffer comes back empty.
    ''' </summary>
    Private Function Read_SageReport() As String
        On Error GoTo ERR_Read_SageReport

        Dim oPayment As Payment
        Dim bContinue As Boolean = False

        Const bDeleteEachRecord As Boolean = False

        sFormatType = "SageReport"
        Do While True
            ' For example a 71-character line becomes a payment, while a 70-character or blank
            ' line is discarded and replaced by the next record.
            If Len(sImportLineBuffer) > 70 Then
                'Read paymentline
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bContinue = True 'Always ok to continue after readin records
            Else
                If Not oFile.AtEndOfStream Then
                    'Read next line
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, bDeleteEachRecord)
                Else
                    ' Clearing the buffer at end of file makes the function return an empty
                    ' string, which tells the caller nothing is left to read.
                    sImportLineBuffer = ""
                    Exit Do
                End If

            End If

            If Len(sImportLineBuffer) = 0 Then Exit Do

        Loop

        ' Totals are summed only after every payment of the batch has been added.
        AddInvoiceAmountOnBatch()

        Read_SageReport = sImportLineBuffer

        Exit Function

ERR_Read_SageReport:
        ' Re-raises the original error number and description with this method named as the
        ' source, so the caller sees where the import failed.
        Err.Raise(Err.Number, "Read_SageReport - Batch", Err.Description)
        Exit Function

    End Function

    ''' <summary>
    ''' Every record is treated as a payment; the loop ends only when Payment.Import hands back an
    ''' empty buffer, so Import is what moves through the file.
    ''' </summary>
    Private Function ReadDaldeTra_UK() As String
        On Error GoTo ERR_ReadDaldeTra_UK

        Dim oPayment As Payment
        Dim bContinue As Boolean = False

        sFormatType = "DaldeTra_UK"

        Do While True

            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bContinue = True 'Always ok to continue after readin records

            If Len(sImportLineBuffer) = 0 Then Exit Do

        Loop

        AddInvoiceAmountOnBatch()

        ReadDaldeTra_UK = sImportLineBuffer

        Exit Function

ERR_ReadDaldeTra_UK:
        Err.Raise(Err.Number, "ReadDaldeTra_UK - Batch", Err.Description)
        Exit Function

    End Function

    ''' <summary>
    ''' Also gives no error handler, so any error from the record readers or Import reaches the
    ''' caller unchanged.
    ''' </summary>
    Private Function ReadSEB_Sisu() As String
        ' creates a Payment
        ' accepts fixedlength file SEB Sisu Corporate / EBTRANS
        '

        Dim oPayment As Payment

        Dim bContinue As Boolean = False
        Dim bCreditorReady As Boolean = False
        Dim bPaymentReady As Boolean = False
        Dim bFooterRecordRead As Boolean = False

        Do While True

            bCreditorReady = False
            bPaymentReady = False

            ' The first character is the record type. A type 1 record met here ends the batch
            ' without being consumed, so it stays in the returned buffer for the next batch.
            Select Case Left(sImportLineBuffer, 1)

                Case "1"
                    Exit Do

                Case "2"
                    bCreditorReady = False
                    bPaymentReady = True

                Case "6"
                    bCreditorReady = False
                    bPaymentReady = False
                    bFooterRecordRead = True
                    Exit Do

                Case Else
                    ' Unknown record types are reported to the import error handler together with
                    ' the file name and the offending line, and reading stops.
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-006", "", "", "", 0)
                    Exit Do

            End Select

            'Added AtEndOfStream because the else-part 01.12.05
            If oFile.AtEndOfStream Or EmptyString(sImportLineBuffer) Then
                Exit Do
            Else

                If bCreditorReady Then
                    sImportLineBuffer = ReadRecords.ReadSEBSisuRecord(oFile)
                End If

                If bPaymentReady Then
                    'Create a new payment object
                    oPayment = oPayments.Add("")
                    oPayment.objFile = oFile
                    oPayment.VB_Profile = oProfile
                    oPayment.StatusCode = oCargo.StatusCode
                    oPayment.ImportFormat = iImportFormat
                    ' This assignment overrides the cargo status code set two lines above, so the
                    ' payment keeps the batch's own status code.
                    oPayment.StatusCode = sStatusCode
                    ' Import returns the next line, which the Select above classifies on the next
                    ' pass.
                    sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                    bContinue = True
                End If

            End If

        Loop

        AddInvoiceAmountOnBatch()

        ReadSEB_Sisu = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Records of type 01, 02, 03 and 30 each become a payment, type 80 ends the batch, and any
    ''' other type is reported and stops reading.
    ''' </summary>
    Private Function ReadSwedbank_SUS() As String
        ' creates a Payment
        ' accept fixedlength file Swedbank YMY / EBTRANS
        '

        Dim oPayment As Payment

        Dim bContinue As Boolean = False
        Dim bCreditorReady As Boolean = False
        Dim bPaymentReady As Boolean = False

        Do While True

            bCreditorReady = False
            bPaymentReady = False

            ' The first two characters give the record type; for example a line starting with 30
            ' both creates a payment and asks for the next record to be read.
            Select Case Left(sImportLineBuffer, 2)
                Case "01", "02", "03"
                    bCreditorReady = True
                    bPaymentReady = True
                Case "30"
                    bCreditorReady = True
                    bPaymentReady = True
                Case "80"
                    bCreditorReady = False
                    bPaymentReady = False
                    Exit Do
                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-006", "", "", "", 0)
                    Exit Do
            End Select

            If bPaymentReady Then
                'Create a new payment object
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.StatusCode = oCargo.StatusCode
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bContinue = True

            End If

            'Added AtEndOfStream because the else-part 01.12.05
            If oFile.AtEndOfStream Or EmptyString(sImportLineBuffer) Then
                Exit Do
            Else
                If bCreditorReady Then
                    ' The next record, read with the format's own record reader, replaces whatever
                    ' buffer Import returned.
                    sImportLineBuffer = ReadRecords.ReadSwedbankSUSRecord(oFile)
                End If

            End If


        Loop

        AddInvoiceAmountOnBatch()

        ReadSwedbank_SUS = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Every record goes to a new payment until Import returns an empty buffer; errors are
    ''' re-raised with this method as the source.
    ''' </summary>
    Private Function ReadPelvenor_Scotland() As String
        On Error GoTo ERR_ReadPelvenor_Scotland

        Dim oPayment As Payment
        Dim bContinue As Boolean = False

        sFormatType = "Pelvenor_Scotland"

        Do While True

            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bContinue = True 'Always ok to continue after readin records

            If Len(sImportLineBuffer) = 0 Then Exit Do

        Loop

        AddInvoiceAmountOnBatch()

        ReadPelvenor_Scotland = sImportLineBuffer

        Exit Function

ERR_ReadPelvenor_Scotland:
        Err.Raise(Err.Number, "ReadPelvenor_Scotland - Batch", Err.Description)
        Exit Function

    End Function

    ''' <summary>
    ''' This reader reads the next line itself after each import. It stops when the buffer is blank
    ''' after trimming or the file has ended.
    ''' </summary>
    Private Function ReadValrobex_Kontovask() As String
        On Error GoTo ERR_ReadValrobex_Kontovask

        Dim oPayment As Payment
        Dim bContinue As Boolean = False
        Const bDeleteEachRecord As Boolean = False

        sFormatType = "ReadValrobex_Kontovask"

        Do While True

            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bContinue = True 'Always ok to continue after readin records

            ' Trim makes a line of only spaces count as empty, so for example a buffer of three
            ' blanks ends the batch.
            If Len(sImportLineBuffer.Trim) = 0 Or oFile.AtEndOfStream Then
                Exit Do
            End If

            'Read next line
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, bDeleteEachRecord)

        Loop

        AddInvoiceAmountOnBatch()

        ReadValrobex_Kontovask = sImportLineBuffer

        Exit Function

ERR_ReadValrobex_Kontovask:
        Err.Raise(Err.Number, "ReadValrobex_Kontovask - Batch", Err.Description)
        Exit Function

    End Function

    Private Function ReadObvoNex_Evriren() As String
        On Error GoTo ERR_ReadObvoNex_Evriren

        Dim oPayment As Payment
        Dim bContinue As Boolean = False

        sFormatType = "ObvoNex_Evriren"

        Do While True

            ' When xDelim, given the comma separator, index 23 and a double-quote qualifier,
            ' returns CONTRA, the buffer is cleared and reading stops, so that line is neither
            ' imported nor handed back. Option Compare Text makes the match case-insensitive.
            If xDelim(sImportLineBuffer, ",", 23, """", "", "") = "CONTRA" Then
                sImportLineBuffer = ""
                Exit Do
            End If

            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bContinue = True 'Always ok to continue after readin records

            If Len(sImportLineBuffer) = 0 Then Exit Do

        Loop

        AddInvoiceAmountOnBatch()

        ReadObvoNex_Evriren = sImportLineBuffer

        Exit Function

ERR_ReadObvoNex_Evriren:
        Err.Raise(Err.Number, "ReadObvoNex_Evriren - Batch", Err.Description)
        Exit Function

    End Function
    ''' <summary>
    ''' Builds one batch from the current and following rows of an open data reader. The batch ends
    ''' when CustNoBank, Division or LineType differ from the previous row, or when no rows remain.
    ''' In the last case bContinue is set False so the caller stops asking for batches. The reader
    ''' is returned so the caller continues from the row that started the next batch.
    ''' </summary>
    Friend Function ReadVisma_Database(ByVal oMyExternalDal As valdeNia.DAL, ByVal sMySQL As String, ByRef bContinue As Boolean) As valdeNia.DAL
        On Error GoTo ERR_ReadVisma_Database

        Dim oPayment As valdeNia.Payment
        Dim bLastBatchRead As Boolean
        ' Static locals keep their values between calls on the same Batch instance and hold the
        ' last row's key values. The Count > 0 guards below mean the first row of a batch can
        ' never end it.
        Static sCustNoBank, sDivision, sLineType As String
        Dim sErrorString As String
        Dim bBatchPossibleToExtend As Boolean

        sFormatType = "Visma_Database"
        bLastBatchRead = False
        bContinue = True

        Do While True
            ' For example, with CustNoBank A on earlier rows and B on this one, the stored value
            ' becomes B and the loop exits before adding a payment. That leaves the B row current
            ' in the reader for the next call.
            If StripSpecialChars(oMyExternalDal.Reader_GetString("CustNoBank", True)) <> sCustNoBank And oPayments.Count > 0 Then
                sCustNoBank = StripSpecialChars(oMyExternalDal.Reader_GetString("CustNoBank", True))
                'Batch has changed
                Exit Do
            Else
                sCustNoBank = StripSpecialChars(oMyExternalDal.Reader_GetString("CustNoBank", True))
            End If
            If StripSpecialChars(oMyExternalDal.Reader_GetString("Division", True)) <> sDivision And oPayments.Count > 0 Then
                sDivision = StripSpecialChars(oMyExternalDal.Reader_GetString("Division", True))
                'Batch has changed
                Exit Do
            Else
                sDivision = StripSpecialChars(oMyExternalDal.Reader_GetString("Division", True))
            End If
            ' LineType is compared without StripSpecialChars, unlike the two columns above. Option
            ' Compare Text makes all three comparisons case-insensitive.
            If oMyExternalDal.Reader_GetString("LineType", True) <> sLineType And oPayments.Count > 0 Then
                sLineType = oMyExternalDal.Reader_GetString("LineType", True)
                'Batch has changed
                Exit Do
            Else
                sLineType = oMyExternalDal.Reader_GetString("LineType", True)
            End If

            ' sErrorString records which column was being read, so an error raised here names it
            ' in the error source.
            sErrorString = "CustNoBank"
            ' Spaces are removed before StripSpecialChars runs, so a value of "12 34" reaches it
            ' as "1234".
            sI_EnterpriseNo = StripSpecialChars(oMyExternalDal.Reader_GetString("CustNoBank", True).Replace(" ", "")) '23.03.2021
            sErrorString = "Division"
            sI_Branch = StripSpecialChars(oMyExternalDal.Reader_GetString("Division", True))

            bBatchPossibleToExtend = False

            'Read paymentline
            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            If bProfileInUse Then
                oPayment.VB_Profile = oProfile
            Else
                bProfileInUse = False
            End If
            ' The flag is passed on so the payment knows whether a profile was attached.
            oPayment.VB_ProfileInUse = bProfileInUse
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            oPayment.Visma_FrmNo = sVisma_FrmNo
            oPayment.Visma_DatabaseName = sVisma_DatabaseName
            ' 08.01.2020
            ' We need to give the invoice access to cargo for fromaccount
            oPayment.Cargo = oCargo
            ' The payment reads its own data from the reader and returns it; the batch carries on
            ' with the returned reader.
            oMyExternalDal = oPayment.ReadVisma_Database(oMyExternalDal, sMySQL)
            bContinue = True

            ' Advancing the reader moves to the next row. When none remains, bContinue False tells
            ' the caller this was the last batch.
            If Not oMyExternalDal.Reader_ReadRecord Then
                ' breaks the loop
                bContinue = False
                Exit Do
            End If

        Loop

        ReadVisma_Database = oMyExternalDal

        bLastBatchRead = AddInvoiceAmountOnBatch()

        ' The transferred amount is set equal to the summed invoice amount; invoices summing to
        ' 1500 give a transferred amount of 1500.
        nMON_TransferredAmount = nMON_InvoiceAmount


        'No need to chech balance and set iImportFormat - done in payment.

        Exit Function

ERR_ReadVisma_Database:

        ' The source text includes the last column name stored in sErrorString, which is blank if
        ' the error came before the enterprise number was read.
        Err.Raise(Err.Number, "ReadVisma_Database - Batch, Errorstring: " & sErrorString, Err.Description)

    End Function

    ''' <summary>
    ''' Four-character record codes drive the loop: MH headers, MT trailers, and DR00 and PI00
    ''' payment records.
    ''' </summary>
    Private Function ReadCorporateFilePayments() As String
        Dim sI_Account As String

        On Error GoTo ERR_ReadFi

        Dim oPayment As Payment
        Dim bCreditorReady As Boolean
        Dim bPaymentReady As Boolean
        Dim bContinue As Boolean = False


        Do While True

            bCreditorReady = False
            bPaymentReady = False

            ' A buffer holding exactly ERROR ends the batch without further reading.
            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If


            Select Case Mid$(sImportLineBuffer, 1, 4)
                ' A header met after payments have been imported starts the next batch, so it is
                ' left in the buffer and returned. Only the first header sets the format type and
                ' asks for the next record.
                Case "MH00", "MH01", "MH10"
                    '****** Norwegian banks
                    If bContinue Then
                        Exit Do
                    Else
                        sFormatType = "CorporateFilePayments"
                        bCreditorReady = True
                        bPaymentReady = False
                    End If
                Case "MT00", "MT01"
                    '****** Norwegian banks
                    'Exit of the file reading !!! No more records to read
                    Exit Do
                Case "DR00"
                    bCreditorReady = False
                    bPaymentReady = True
                Case "PI00"
                    bCreditorReady = False
                    bPaymentReady = True
                Case Else
                    ' Unknown codes are reported with the file name and line, then reading stops.
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-006", "", "", "", 0)
                    Exit Do
            End Select

            'Added AtEndOfStream because the else-part 01.12.05
            If oFile.AtEndOfStream Then
                Exit Do
            Else

                If bCreditorReady Then
                    ' Only headers read the next record here; payment records go through
                    ' Payment.Import, which returns the next line.
                    sImportLineBuffer = ReadRecords.ReadCorporateFilePayments_Record(oFile)
                End If

                ' Make the paymentobject here:
                If bPaymentReady Then
                    'Create a new payment object
                    oPayment = oPayments.Add("")
                    oPayment.objFile = oFile
                    oPayment.VB_Profile = oProfile
                    oPayment.I_Account = sI_Account
                    oPayment.ImportFormat = iImportFormat
                    oPayment.StatusCode = sStatusCode
                    sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                    bContinue = True
                End If

            End If

            ' The status code is refreshed from the cargo on every pass, so payments created later
            ' use the cargo's current code.
            sStatusCode = oCargo.StatusCode

        Loop

        ReadCorporateFilePayments = sImportLineBuffer
        ' The return value is taken from the buffer first; both invoice and transferred totals are
        ' then summed.
        AddInvoiceAmountOnBatch()
        AddTransferredAmountOnBatch()

        Exit Function

ERR_ReadFi:
        Err.Raise(Err.Number, "ReadCorporateFilePayments - Batch", Err.Description)
        Exit Function

    End Function

    ''' <summary>
    ''' Every record goes to a new payment until Import returns an empty buffer.
    ''' </summary>
    Private Function ReadZennolor_Oil() As String
        On Error GoTo ERR_ReadZennolor_Oil

        Dim oPayment As Payment
        Dim bContinue As Boolean = False

        sFormatType = "Zennolor_Oil"

        Do While True

            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bContinue = True 'Always ok to continue after readin records

            If Len(sImportLineBuffer) = 0 Then Exit Do

        Loop

        AddInvoiceAmountOnBatch()

        ReadZennolor_Oil = sImportLineBuffer

        Exit Function

ERR_ReadZennolor_Oil:
        Err.Raise(Err.Number, "ReadZennolor_Oil - Batch", Err.Description)
        Exit Function

    End Function

    ''' <summary>
    ''' Stops when Import returns an empty buffer or the next line carries CONTRA; that contra line
    ''' is returned to the caller without being imported.
    ''' </summary>
    Private Function ReadVelreraBACS() As String
        On Error GoTo ERR_ReadVelreraBACS

        Dim oPayment As Payment
        Dim bContinue As Boolean = False

        sFormatType = "VelreraBACS"

        Do While True

            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bContinue = True 'Always ok to continue after readin records

            If Len(sImportLineBuffer) = 0 Then
                Exit Do
            ElseIf Mid(sImportLineBuffer, 65, 6) = "CONTRA" Then
                Exit Do
            End If

        Loop

        AddInvoiceAmountOnBatch()

        ReadVelreraBACS = sImportLineBuffer

        Exit Function

ERR_ReadVelreraBACS:
        Err.Raise(Err.Number, "ReadVelreraBACS - Batch", Err.Description)
        Exit Function

    End Function

    ''' <summary>
    ''' An FH4 header is followed by F400 transaction records and ends with an FT4 trailer, whose
    ''' totals and count are stored on the batch with flags marking the amounts as set.
    ''' </summary>
    Private Function ReadSwedbank_CardReconciliation() As String
        ' creates a Payment
        ' accept fixedlength file Swedbank Reconciliation  / EBTRANS
        '

        Dim oPayment As Payment
        Dim oInvoice As Invoice

        Dim bContinue As Boolean = False
        Dim bCreditorReady As Boolean = False
        Dim bPaymentReady As Boolean = False

        Do While True

            bCreditorReady = False
            bPaymentReady = False

            ' Taking four characters and trimming lets the three-character codes match; for
            ' example "FH4 " trims to FH4, while "F400" stays whole.
            Select Case Left(sImportLineBuffer, 4).Trim

                Case "FH4"
                    ' Characters 54 to 60 of the header become the cargo's name, and characters 84
                    ' to 87 the bank reference.
                    oCargo.I_Name = Mid(sImportLineBuffer, 54, 7)
                    ' sannsynligvis lokalt for hvert kort, se på et billig men inneholder joker 0 og 9 ?????
                    sREF_Bank = Mid(sImportLineBuffer, 84, 4)
                    bCreditorReady = True
                    bPaymentReady = False
                Case "F400"
                    bCreditorReady = False
                    bPaymentReady = True
                Case "FT4"
                    ' The total comes from columns 153 to 166 with commas stripped before Val, so
                    ' "1,234.50" becomes 1234.5.
                    nMON_InvoiceAmount = Val(Replace(Mid(sImportLineBuffer, 153, 14), ",", ""))
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    bAmountSetInvoice = True
                    bAmountSetTransferred = True
                    ' Columns 140 to 150 hold the transaction count.
                    nNo_Of_Transactions = Val(Mid(sImportLineBuffer, 140, 11))
                    Exit Do
                Case Else
                    ' Unknown record codes are reported here but do not end the loop.
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-010", "", "", "", 0)

            End Select

            If oFile.AtEndOfStream Then Exit Do

            If bCreditorReady Then
                sImportLineBuffer = ReadRecords.ReadSwedbank_CardReconciliationRecord(oFile, "")
            End If

            If bPaymentReady Then
                'Create a new payment object
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bContinue = True
            End If

        Loop

        AddInvoiceAmountOnBatch()

        ReadSwedbank_CardReconciliation = sImportLineBuffer

    End Function

    Private Function ReadCommerzbank_CSV_Incoming() As String
        ' creates a Payment for each semicolon separated line with a positive amount
        '

        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim sDebetAccount As String
        Dim nAmount As Double
        Dim bPaymentReady As Boolean

        sDebetAccount = ""
        bPaymentReady = False

        Do While True

            ' Field 11 of the semicolon line is the amount. Math.Round uses banker's rounding, so
            ' 0.4 and 0.5 both give 0 and the line is skipped, while 0.6 gives 1 and becomes a
            ' payment. A value CDbl cannot convert raises an error to the caller, as there is no
            ' handler here.
            sDebetAccount = xDelim(sImportLineBuffer, ";", 11, "", "", "")
            nAmount = Math.Round(CDbl(sDebetAccount))
            If nAmount > 0 Then
                'Read paymentline
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bPaymentReady = True
            Else
                ' ignore all creditlines
            End If

            ' The next line is read after every pass, replacing whatever Import returned.
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

            ' When this read reaches end of file, the loop ends before the line just read is
            ' examined.
            If oFile.AtEndOfStream Then Exit Do
            If sImportLineBuffer = vbNullString Then Exit Do

        Loop

        AddInvoiceAmountOnBatch()
        AddTransferredAmountOnBatch()

        ReadCommerzbank_CSV_Incoming = sImportLineBuffer

    End Function
    Private Function ReadSG_CSV_Incoming() As String
        ' creates a Payment for each semicolon separated line with a positive amount
        '

        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim sDebetAccount As String
        Dim nAmount As Double
        Dim bPaymentReady As Boolean

        sDebetAccount = ""
        bPaymentReady = False

        Do While True

            ' Field 14 of the semicolon line is the amount here, rounded the same way, so 0.5 is
            ' skipped and 0.6 becomes a payment.
            sDebetAccount = xDelim(sImportLineBuffer, ";", 14, "", "", "")
            nAmount = Math.Round(CDbl(sDebetAccount))
            If nAmount > 0 Then
                'Read paymentline
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bPaymentReady = True
            Else
                ' ignore all creditlines
            End If

            ' As in the reader above, this read replaces the buffer Import returned, and end of
            ' file after it ends the loop.
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

            If oFile.AtEndOfStream Then Exit Do
            If sImportLineBuffer = vbNullString Then Exit Do

        Loop

        AddInvoiceAmountOnBatch()
        AddTransferredAmountOnBatch()

        ReadSG_CSV_Incoming = sImportLineBuffer

    End Function

#End Region 'Format readers

End Class
