Option Compare Text
Option Strict Off
Option Explicit On
Imports valdeNia.DataLayer
Imports valdeNia.BabelFiles

Partial Public Class Batch

    ''' <summary>
    ''' Reads one batch of an S2000 PAYMUL file. It returns the unconsumed line: a 000, 084 or
    ''' second 020 record hands control back to the caller. The status strings set in each case only
    ''' feed error messages, because ExitSub always overwrites the return value with the buffer.
    ''' </summary>
    Private Function ReadValrobex_S2000_PAYMULFile() As String

        Dim oPayment As Payment
        Dim bContinue, bContinueOnThisLevel As Boolean
        Dim bFromLevelUnder As Boolean = False
        Dim sTag As String

        ' The batch ID arrives through Temp and is cleared straight away, so a later batch cannot
        ' pick up the same value.
        sBatch_ID = oCargo.Temp        'When trick with freetext to pass the Batch ID
        oCargo.Temp = ""

        'CodePage has to be ANSI when dealing with S2000 files

        Do While True

            bContinue = True
            bContinueOnThisLevel = False

            sTag = Mid$(sImportLineBuffer, 1, 3)
            Select Case sTag

                Case "000" 'Start Batch
                    ReadValrobex_S2000_PAYMULFile = "Leser 000-record, BabelFile / ReadValrobex_S2000_PAYMULFile()"
                    GoTo ExitSub

                Case "020" 'Batch Header
                    '(continue)
                    If bFromLevelUnder = True Then
                        ReadValrobex_S2000_PAYMULFile = "Leser 020-record, bFromLevelUnder = True, Batch / ReadValrobex_S2000_PAYMULFile()"
                        GoTo ExitSub
                    End If
                    ReadValrobex_S2000_PAYMULFile = "Tolker 020-record, Batch / ReadValrobex_S2000_PAYMULFile()"

                    dDATE_Production = StringToDate(Mid$(sImportLineBuffer, 4, 8))
                    ' The 18 characters are read with dots removed and no scaling. For example,
                    ' "000000000001234.56" becomes "00000000000123456", and Val gives 123456.
                    nMON_InvoiceAmount = Val(Replace(Mid$(sImportLineBuffer, 50, 18), ".", ""))
                    oCargo.MONCurrency = Mid$(sImportLineBuffer, 68, 3)
                    'Changed 11.02.2011
                    sREF_Own = Mid$(sImportLineBuffer, 12, 11)
                    oCargo.REF = Mid$(sImportLineBuffer, 74, 3)
                    bContinue = True
                    bContinueOnThisLevel = False

                Case "021" 'Transaction info BETFOR
                    ReadValrobex_S2000_PAYMULFile = "Tolker 021-record, Batch / ReadValrobex_S2000_PAYMULFile()"
                    oCargo.PayType = Mid$(sImportLineBuffer, 20, 2)
                    bContinue = True
                    bContinueOnThisLevel = False

                Case "022" 'Transaction Info from BETFOR
                    ReadValrobex_S2000_PAYMULFile = "Leser 022-record, DENNE ER ENNÅ IKKE PROGRAMMERT. BabelFile / ReadValrobex_S2000_PAYMULFile()"
                    ' A 022 record is reported but not interpreted. bContinue keeps the True set
                    ' at the top of the loop, so reading goes on with the next line.
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, ReadValrobex_S2000_PAYMULFile & " " & sImportLineBuffer, "10010-005", "", "", "", oFile.Line)

                Case "030" 'Client_Fra PelnoVik
                    ReadValrobex_S2000_PAYMULFile = "Tolker 030-record, Batch / ReadValrobex_S2000_PAYMULFile()"
                    oCargo.I_Account = Mid$(sImportLineBuffer, 4, 11)
                    bContinue = True
                    bContinueOnThisLevel = False

                Case "040" 'Invoice Information from Client_Fra MENY
                    ReadValrobex_S2000_PAYMULFile = "Leser 040-record, Batch / ReadValrobex_S2000_PAYMULFile()"
                    ' The 040 line is not consumed here. Because bContinue is False, no new line
                    ' is read, and the 040 line itself is what oPayment.Import receives below.
                    bContinue = False
                    bContinueOnThisLevel = True

                Case "080" 'Transaction info MENY
                    ReadValrobex_S2000_PAYMULFile = "Tolker 080-record, Batch / ReadValrobex_S2000_PAYMULFile()"

                Case "084" 'Recordtype new Invoice
                    ReadValrobex_S2000_PAYMULFile = "Tolker 084-record, Invoice / ReadValrobex_S2000_PAYMULFile()"
                    GoTo ExitSub

                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, ReadValrobex_S2000_PAYMULFile & " " & sImportLineBuffer, "10010-005", "", "", "", oFile.Line)

            End Select

            ' The end-of-stream check comes before the read. The last line in the file is
            ' therefore processed once and the loop then stops, instead of reading past the end.
            If oFile.AtEndOfStream Then Exit Do
            If bContinue Then
                'UPGRADE_WARNING: Couldn't resolve default property of object ReadRecords(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
                sImportLineBuffer = ReadRecords.ReadValrobex_S2000_PAYMULRecord(oFile)
            End If

            ' Import returns the first line it did not consume. The next pass of the loop
            ' dispatches on that line, so the payment's own records never reach the Select above.
            If bContinueOnThisLevel Then
                'Add item
                oPayment = oPayments.Add("")
                'UPGRADE_WARNING: Couldn't resolve default property of object oFile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
                oPayment.objFile = oFile
                'UPGRADE_WARNING: Couldn't resolve default property of object oProfile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                ' Cleared before every payment import, so each payment starts with empty cargo
                ' free text.
                oCargo.FreeText = ""
                'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.Import(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFromLevelUnder = True
            End If
        Loop

ExitSub:

        ' Every exit path passes through here, so the caller always gets the pending line, never
        ' the status text.
        ReadValrobex_S2000_PAYMULFile = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads one Velriza batch. A PAYMENT; line carries the batch header, and a second PAYMENT;
    ''' line after payments have been imported ends the batch.
    ''' </summary>
    Private Function ReadVelrizaIncoming() As String

        Dim oPayment As Payment
        Dim bContinue As Boolean
        Dim bContinueOnThisLevel As Boolean
        Dim bFromLevelUnder As Boolean
        Dim sTemp As String

        bFromLevelUnder = False

        Do While Not oFile.AtEndOfStream

            If Left$(sImportLineBuffer, 8) = "PAYMENT;" Then
                ' The new PAYMENT; line stays in the buffer so the next batch can start with it.
                If bFromLevelUnder Then Exit Do

                ' Semicolon-separated fields: 2 is the amount, 4 the date, 9 the bank reference
                ' and 10 the own reference. CDbl follows the current culture, so the decimal
                ' separator in field 2 has to match it.
                nMON_InvoiceAmount = CDbl(xDelim(sImportLineBuffer, ";", 2, "", "", ""))
                sREF_Bank = xDelim(sImportLineBuffer, ";", 9, "", "", "")
                sREF_Own = xDelim(sImportLineBuffer, ";", 10, "", "", "")
                sTemp = xDelim(sImportLineBuffer, ";", 4, "", "", "")
                ' Field 4 is read as yyyymmdd: year from characters 1-4, month from 5-6, day from
                ' the last two. DateSerial rolls an out-of-range month or day forward instead of
                ' raising an error.
                dDATE_Production = DateSerial(CInt(Left$(sTemp, 4)), CInt(Mid$(sTemp, 5, 2)), CInt(Right$(sTemp, 2)))
                bContinueOnThisLevel = False
                bContinue = True

            ElseIf Left$(sImportLineBuffer, 6) = "ALLOC;" Then
                ' ALLOC; lines are accepted only after a payment has been imported. An ALLOC; line
                ' ahead of any payment is reported as an error.
                If bFromLevelUnder Then
                    bContinue = True
                    bContinueOnThisLevel = False
                Else
                    '16021 - No allocationrecord allowed on level 2 from Velriza
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-005", "", "", "", oFile.Line)
                    'Error
                End If

            Else
                '16021 - No record allowed from Velriza
                BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-005", "", "", "", oFile.Line)
                'No record allowed from Velriza
            End If

            If bContinueOnThisLevel Then
                'UPGRADE_WARNING: Couldn't resolve default property of object oFile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If

            'Add item
            oPayment = oPayments.Add("")
            'UPGRADE_WARNING: Couldn't resolve default property of object oFile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
            oPayment.objFile = oFile
            'UPGRADE_WARNING: Couldn't resolve default property of object oProfile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            'Add payments to batch
            'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.Import(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            bFromLevelUnder = True

        Loop
        ReadVelrizaIncoming = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Imports the whole input as a single payment. Format 1089 is set directly instead of taking
    ''' iImportFormat.
    ''' </summary>
    Private Function ReadQuaneRia_SaldoAq() As String

        Dim oPayment As Payment
        Dim bContinue As Boolean
        Dim bContinueOnThisLevel As Boolean
        Dim bFromLevelUnder As Boolean = False

        Do While True

            bContinueOnThisLevel = False

            ' ERROR here means there is no record to import. The loop ends without adding a
            ' payment, and the batch total is still computed below.
            If sImportLineBuffer = "ERROR" Then
                '16020' - No record allowed from SaldoAq!!
                Exit Do
            End If

            bContinueOnThisLevel = False
            bContinue = True

            If bContinue Then
                'Add item
                oPayment = oPayments.Add("")
                'UPGRADE_WARNING: Couldn't resolve default property of object oFile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
                oPayment.objFile = oFile
                'UPGRADE_WARNING: Couldn't resolve default property of object oProfile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = 1089
                'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.Import(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFromLevelUnder = True
                ' Leaves after the first payment, so one Import call has to consume the rest of
                ' the input.
                Exit Do
            End If

        Loop

        'XNET - 28.03.2013
        AddInvoiceAmountOnBatch()
        ' Totals are added after the loop so that every payment added above is included.
        ReadQuaneRia_SaldoAq = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Like the SaldoAq reader, but it imports format 1091 and keeps adding payments until Import
    ''' returns an empty line.
    ''' </summary>
    Private Function ReadQuaneRia_FakturaHistorikkAq() As String

        Dim oPayment As Payment
        Dim bContinue As Boolean
        Dim bContinueOnThisLevel As Boolean
        Dim bFromLevelUnder As Boolean = False

        Do While True

            bContinueOnThisLevel = False

            If sImportLineBuffer = "ERROR" Then
                '16021 - No record allowed from Velriza!!
                Exit Do
            End If

            bContinueOnThisLevel = False
            bContinue = True

            If bContinue Then
                'Add item
                oPayment = oPayments.Add("")
                'UPGRADE_WARNING: Couldn't resolve default property of object oFile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
                oPayment.objFile = oFile
                'UPGRADE_WARNING: Couldn't resolve default property of object oProfile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = 1091
                'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.Import(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFromLevelUnder = True
            End If
            ' An empty result from Import ends the batch. Any other result starts the next payment
            ' in this batch.
            If EmptyString(sImportLineBuffer) Then
                Exit Do
            End If

        Loop

        'XNET - 28.03.2013
        AddInvoiceAmountOnBatch()
        ReadQuaneRia_FakturaHistorikkAq = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Imports mapped payments; each payment gets the text file, the Excel sheet and the mapping.
    ''' </summary>
    Private Function ReadPelnoVikMappingOut() As String
        Dim oPayment As Payment
        Dim bFromLevelUnder As Boolean = False

        sFormatType = "BabeBank_Mapping_Out"
        'NOTE! Please take note of the ImportFormat in the Format specification:

        Do
            'Add item
            oPayment = oPayments.Add("")
            'UPGRADE_WARNING: Couldn't resolve default property of object oFile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
            oPayment.objFile = oFile
            oPayment.objXLSheet = oXLWSheet
            'UPGRADE_WARNING: Couldn't resolve default property of object oProfile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
            oPayment.VB_Profile = oProfile
            oPayment.Mapping = oMapping
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.Import(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            bFromLevelUnder = True
            ' Set on every pass, so the function returns the result of the last Import.
            ReadPelnoVikMappingOut = sImportLineBuffer
            ' ERROR or EXIT from Import ends the batch even when the stream has more lines. At end
            ' of stream, an empty result also ends it.
            If sImportLineBuffer = "ERROR" Or sImportLineBuffer = "EXIT" Then
                Exit Do
            ElseIf oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If
        Loop

        'XNET - 28.03.2013
        AddInvoiceAmountOnBatch()
    End Function


    ''' <summary>
    ''' Creates exactly one payment for the batch; its Import handles all the remaining lines.
    ''' </summary>
    Private Function ReadOBSADEX_ExcelUtbetaling() As String
        Dim oPayment As Payment
        Dim bReturnValue As Boolean
        Dim sTempColumnValue As String

        sFormatType = "OBSADEX ExcelUtbetaling"

        oPayment = oPayments.Add("")
        'UPGRADE_WARNING: Couldn't resolve default property of object oFile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
        oPayment.objFile = oFile
        'UPGRADE_WARNING: Couldn't resolve default property of object oProfile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
        oPayment.VB_Profile = oProfile
        oPayment.ImportFormat = iImportFormat
        oPayment.StatusCode = sStatusCode

        ' The account is taken from tab field 9 with dots and spaces removed before Import runs.
        ' For example, "1234.56.78901" becomes "12345678901".
        If sImportLineBuffer <> "ERROR" Then
            ' fiks kontonr
            sTempColumnValue = Replace(Replace(xDelim(sImportLineBuffer, vbTab, 9, "", "", ""), ".", ""), " ", "")
            oPayment.I_Account = sTempColumnValue
        End If

        'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.Import(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
        sImportLineBuffer = oPayment.Import(sImportLineBuffer)

        ReadOBSADEX_ExcelUtbetaling = sImportLineBuffer

        'XNET - 28.03.2013
        bReturnValue = AddInvoiceAmountOnBatch()

        bReturnValue = AddTransferredAmountOnBatch()
        'Set the transerred amount to the same as the invoiceamount, because
        '  these payments are usually done not by PelnoVik
        nMON_TransferredAmount = nMON_InvoiceAmount
    End Function

    ''' <summary>
    ''' Adds payments until the stream is exhausted and Import returns an empty line or ERROR.
    ''' Before end of stream, an ERROR result does not stop the loop.
    ''' </summary>
    Private Function ReadPayEx_CSV() As String
        Dim oPayment As Payment
        Dim bFromLevelUnder As Boolean = False

        sFormatType = "PayEx_CSV"

        Do
            'Add item
            oPayment = oPayments.Add("")
            'UPGRADE_WARNING: Couldn't resolve default property of object oFile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
            oPayment.objFile = oFile
            'UPGRADE_WARNING: Couldn't resolve default property of object oProfile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.Import(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            bFromLevelUnder = True
            ReadPayEx_CSV = sImportLineBuffer

            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If
        Loop

        'XNET - 28.03.2013
        AddInvoiceAmountOnBatch()
    End Function

    ''' <summary>
    ''' Lines with an empty field 43 (comma-separated, with double quotes as the text qualifier) are
    ''' skipped. Each line with a value there starts a payment.
    ''' </summary>
    Private Function ReadPayPal_EvriTor() As String
        Dim bReturnValue As Boolean
        Dim oPayment As Payment
        Dim sTmpInvNo As String
        Dim sDelim As String
        Dim bFromLevelUnder As Boolean = False

        sTmpInvNo = ""
        sDelim = ","
        sFormatType = "PayPal_EvriTor"

        Do While True

            sTmpInvNo = xDelim(sImportLineBuffer, sDelim, 43, Chr(34), "", "")

            If EmptyString(sTmpInvNo) Then
                If Not oFile.AtEndOfStream() Then
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                Else
                    ' At end of stream the buffer is emptied, so the exit check below stops the
                    ' loop.
                    sImportLineBuffer = ""
                End If
            Else
                oPayment = oPayments.Add("")
                'UPGRADE_WARNING: Couldn't resolve default property of object oFile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
                oPayment.objFile = oFile
                'UPGRADE_WARNING: Couldn't resolve default property of object oProfile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.Import(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)

                bFromLevelUnder = True
                ReadPayPal_EvriTor = sImportLineBuffer
            End If
            ' The loop ends only once the stream is exhausted and the buffer is empty or holds
            ' ERROR.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If

        Loop

        'XNET - 28.03.2013
        AddInvoiceAmountOnBatch()
    End Function

    ' XNET 16.09.2016 Added new import format
    Private Function ReadDnBNOR_US_Penta() As String
        Dim oPayment As Payment
        Dim bContinue As Boolean
        Dim bContinueOnThisLevel As Boolean
        Dim bFromLevelUnder As Boolean = False

        Do While True
            bContinueOnThisLevel = False
            bContinue = True

            ' An ERROR or zero-length buffer ends the batch before a payment is created. This also
            ' covers an empty line at the very start.
            If sImportLineBuffer = "ERROR" Or Len(sImportLineBuffer) = 0 Then  'XNET 18.12.2013 - Added = 0
                '16021' - No record allowed from SaldoAq!!
                Exit Do
            End If

            If bContinue Then
                'Add item
                oPayment = oPayments.Add("")
                'UPGRADE_WARNING: Couldn't resolve default property of object oFile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
                oPayment.objFile = oFile
                'UPGRADE_WARNING: Couldn't resolve default property of object oProfile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.Import(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFromLevelUnder = True
            End If
            ' Import returning an empty line ends the batch. Any other line starts another
            ' payment.
            If EmptyString(sImportLineBuffer) Then
                Exit Do
            End If

        Loop

        'XNET - 28.03.2013
        AddInvoiceAmountOnBatch()

        ReadDnBNOR_US_Penta = sImportLineBuffer
    End Function


    ''' <summary>
    ''' Payments are added until Import returns the literal "EOF". No other value, and no
    ''' end-of-stream check, ends this loop.
    ''' </summary>
    Private Function Read_MelveNix_UK_Sage() As String
        Dim oPayment As Payment
        Dim bReturnValue As Boolean
        Dim bFromLevelUnder As Boolean = False

        sFormatType = "MelveNix_UK_Sage"

        Do
            'Add item
            oPayment = oPayments.Add("")
            'UPGRADE_WARNING: Couldn't resolve default property of object oFile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
            oPayment.objFile = oFile
            'UPGRADE_WARNING: Couldn't resolve default property of object oProfile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.Import(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            bFromLevelUnder = True
            Read_MelveNix_UK_Sage = sImportLineBuffer

            If sImportLineBuffer = "EOF" Then
                Exit Do
            End If
        Loop

        bReturnValue = AddInvoiceAmountOnBatch()

    End Function
    ''' <summary>
    ''' Reads one MT101 batch, dispatching on the first four characters of each line.
    ''' </summary>
    Private Function ReadMT101() As String
        Dim oPayment As Payment
        Dim bContinue As Boolean
        Dim bContinueOnThisLevel As Boolean

        Dim bFromLevelUnder As Boolean = False

        sFormatType = "MT101"

        bFromLevelUnder = False

        Do While True

            bContinueOnThisLevel = False

            Select Case Left(sImportLineBuffer, 4)
                ' :20: only moves on to the next line; no payment is started.
                Case ":20:"
                    bContinue = True
                    bContinueOnThisLevel = False
                ' :21: and :21R start a payment without reading ahead, so Import receives that
                ' line itself.
                Case ":21:"
                    bContinue = False
                    bContinueOnThisLevel = True
                Case ":21R"
                    ' Position 6 is the first character after the five-character ":21R:" tag.
                    oCargo.REF = Trim(Mid(sImportLineBuffer, 6))
                    bContinue = False
                    bContinueOnThisLevel = True
                Case ":50H"
                    ' The account follows the five-character ":50H:" tag. It is passed through
                    ' CheckForValidCharacters before being stored.
                    oCargo.I_Account = Trim(Mid(sImportLineBuffer, 6))
                    oCargo.I_Account = CheckForValidCharacters(oCargo.I_Account, False, True, False, True, "", False, "", False)

                    'For this specific format the client account is on the next line, after the first line
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                    ' The line after :50H is skipped. The SWIFT code comes from the next line,
                    ' from position 6 with slashes removed.
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                    oCargo.BANK_I_SWIFTCode = Replace(Trim(Mid(sImportLineBuffer, 6)), "/", "")
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                    ' Six characters from position 5 are read as a two-digit-year date and
                    ' prefixed with "20", so "yymmdd" becomes "20yymmdd".
                    oCargo.DATE_Payment = "20" & Mid(sImportLineBuffer, 5, 6)
                    ' :50H both reads the next line and starts a payment, so Import gets the line
                    ' that follows the date line.
                    bContinue = True
                    bContinueOnThisLevel = True
                Case Else
                    ' Unknown tags are reported with line number 0, and the loop goes on.
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-029", "", "", "", 0)

            End Select

            If bContinue Then
                'UPGRADE_WARNING: Couldn't resolve default property of object oFile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If

            If bContinueOnThisLevel Then
                'Add item
                oPayment = oPayments.Add("")
                'UPGRADE_WARNING: Couldn't resolve default property of object oFile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
                oPayment.objFile = oFile
                'UPGRADE_WARNING: Couldn't resolve default property of object oProfile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.Import(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)

                bFromLevelUnder = True
            End If

            ' ERROR or an empty result from Import ends the batch, whether or not the stream is
            ' exhausted.
            If sImportLineBuffer = "ERROR" Then Exit Do
            If sImportLineBuffer = "" Then Exit Do
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If

        Loop
        ' Both totals are computed after all payments have been added.
        AddInvoiceAmountOnBatch()
        AddTransferredAmountOnBatch()

        ReadMT101 = sImportLineBuffer

    End Function

    ' XNET 21.03.2016 - New import format from Ralvador - only one line in Payrol report from Ebix, no info about wich EmployeeNo/name has what salary  
    Private Function ReadRalvadorWages() As String
        Dim oPayment As Payment
        Dim bReturnValue As Boolean
        Dim bFromLevelUnder As Boolean = False

        sFormatType = " RalvadorWages"

        Do
            'Add item
            oPayment = oPayments.Add("")
            ' Reads from the Excel sheet only; no text file is given to the payment.
            oPayment.objXLSheet = oXLWSheet
            'UPGRADE_WARNING: Couldn't resolve default property of object oProfile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.Import(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            bFromLevelUnder = True
            ReadRalvadorWages = sImportLineBuffer
            ' An empty or ERROR result from Import ends the batch.
            If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
        Loop

        bReturnValue = AddInvoiceAmountOnBatch()

    End Function

    Private Function ReadValrobexUtbytte() As String
        Dim oPayment As Payment
        Dim bReturnValue As Boolean
        Dim bFromLevelUnder As Boolean = False
        Dim sClientNo As String

        sFormatType = "ValrobexUtbytte"

        System.GC.Collect()

        Do
            'Add item
            oPayment = oPayments.Add("")
            'UPGRADE_WARNING: Couldn't resolve default property of object oFile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
            oPayment.objFile = oFile
            'UPGRADE_WARNING: Couldn't resolve default property of object oProfile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
            oPayment.VB_Profile = oProfile
            oPayment.I_Account = sClientNo
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.Import(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-9A1B-2EC21300C9F2"'
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            bFromLevelUnder = True
            ReadValrobexUtbytte = sImportLineBuffer
            ' The loop ends only at end of stream, when Import has also returned an empty line or
            ' ERROR.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If
        Loop

        bReturnValue = AddInvoiceAmountOnBatch()
    End Function

End Class
