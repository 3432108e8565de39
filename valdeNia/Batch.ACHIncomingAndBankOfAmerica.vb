' Reads one batch of incoming bank records and turns them into Payment objects on this batch: the
' first function handles both MT940/MT942-style tagged lines (starting with ":") and
' fixed-position ACH or lockbox files (records "A", "1", "2", "5", "6", "7", "8", "9"), and the
' second reads CRF/P20/P80 lines. Both work on the shared line buffer sImportLineBuffer: they act
' on the line already in it, and hand it to Payment.Import when a payment starts, which reads on
' and returns the next unread line. Header values are gathered into oCargo and local strings and
' copied onto each new payment. Each function returns the line that stopped it, so the caller can
' start the next batch from it. Option Compare Text makes every string comparison below
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
' Autopayments
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Partial Public Class Batch

    ' errorhandling ? / MON_InvoiceAmount

    '********* START PROPERTY SETTINGS ***********
    '******** END PROPERTY SETTINGS ***********

    Private Function Read_DnBNORUS_ACH_Incoming() As String

        ' Runs until a record ends the batch, for example a "9" record, a second header or an
        ' unknown record type. Amounts are added to the batch after the loop, and the line that
        ' stopped the loop is returned.
        Dim oPayment As Payment
        'New Constants for DnBNOR:
        Dim sFromAccount As String
        Dim sDnBUS_ACH_FileCreationDate As String
        Dim sSign As String
        Dim bNewPayment As Boolean, llngNofPayments As Long
        Dim sFreeText As String
        ' Stays False until the first payment is created; after that, a new ":20:", "A" or "1"
        ' header belongs to the next batch and ends this one.
        Dim bFirstLBXRecord As Boolean
        Dim sPayCode As String

        Dim lPos As Integer
        Dim sAmountString As String
        Dim lLengthDiff As Integer
        Dim sTempString As String
        Dim bDebit As Boolean
        Dim In_Renamed As Boolean
        Dim bNotCredit As Boolean
        Dim bExported As Boolean
        Dim lNofDays As Long
        Dim lNofTransaksjoner As Long
        Dim sEtterbetControl As String
        Dim sTotalCount As String
        Dim sAmount As String
        Dim sVoucherNo As String
        Dim sBranchNo As String
        Dim sAddi As String
        Dim nRefCurrAmount As Double, nCargoAmount As Double
        bFirstLBXRecord = False
        sStatusCode = "02"

        ' Each pass handles the current line and sets two flags. In_Renamed means this function
        ' reads the next line itself; bNewPayment means the current buffer starts a payment and
        ' goes to Payment.Import.
        Do While True
            In_Renamed = False
            ' "ERROR" or an empty buffer from the record readers, or an exhausted stream, ends the
            ' batch.
            If sImportLineBuffer = "ERROR" Or sImportLineBuffer = vbNullString Or oFile.AtEndOfStream = True Then
                Exit Do
            Else
                Select Case Left(sImportLineBuffer, 1)
                    ' Followers are alsways - :Record type indicator"
                    Case ":"
                        ' Tagged lines start no payment unless the ":61:" branch sets the flag
                        ' again.
                        bNewPayment = False
                        Select Case Trim(Mid(sImportLineBuffer, 1, 4))
                            Case ":20:"
                                ' A second ":20:" after a payment has been created opens the next
                                ' statement, so the batch stops and leaves that line in the
                                ' buffer.
                                If bFirstLBXRecord Then Exit Do
                                If bProfileInUse Then
                                    oCargo.I_Name = oProfile.CompanyName
                                End If
                                In_Renamed = True
                            Case ":13D"
                                ' The date after ":13D:" is YYMMDD at positions 6 to 11; prefixing
                                ' "20" gives the YYYYMMDD string that StringToDate expects.
                                oCargo.DATE_Payment = "20" & Mid(sImportLineBuffer, 6, 6)
                                dDATE_Production = vb_Utils.StringToDate(oCargo.DATE_Payment)
                                ' Setting "MT942" here keeps ":61:" from changing it to "MT940"
                                ' further down.
                                oCargo.REF = "MT942"
                                In_Renamed = True
                            Case ":25:"
                                ' The uppercased account field is run against the alphabet through
                                ' RemoveCharacters, then cut to its last eight characters when
                                ' anything remains.
                                oCargo.I_Account = Trim(bb_utils.RemoveCharacters(UCase(Mid(sImportLineBuffer, 5, 17)), "ABCDEFGHIJKLMNOPQRSTUVWXYZ", False))
                                If Len(oCargo.I_Account) Then
                                    oCargo.I_Account = Right(oCargo.I_Account, 8)
                                End If
                                In_Renamed = True
                            Case ":61:"
                                ' A digit at position 11 means an optional four-digit entry date
                                ' follows the YYMMDD value date, which moves the debit/credit mark
                                ' from position 11 to 15. "RD" counts as credit, and "R" followed
                                ' by anything else counts as debit. Only bDebit matters after this
                                ' block, because In_Renamed is set to False further down.
                                If VB.IsNumeric(Mid(sImportLineBuffer, 11, 1)) Then
                                    If Mid(sImportLineBuffer, 15, 1) = "D" Then
                                        bDebit = True
                                        In_Renamed = True
                                    ElseIf Mid(sImportLineBuffer, 15, 1) = "R" Then
                                        If Mid(sImportLineBuffer, 16, 1) = "D" Then
                                            bDebit = False
                                            In_Renamed = False
                                        Else
                                            bDebit = True
                                            In_Renamed = True
                                        End If
                                    Else
                                        bDebit = False
                                        In_Renamed = False
                                    End If
                                Else
                                    If Mid(sImportLineBuffer, 11, 1) = "D" Then
                                        bDebit = True
                                        In_Renamed = True
                                    ElseIf Mid(sImportLineBuffer, 11, 1) = "R" Then
                                        If Mid(sImportLineBuffer, 12, 1) = "D" Then
                                            bDebit = False
                                            In_Renamed = False
                                            bNewPayment = True
                                        Else
                                            bDebit = True
                                            In_Renamed = True
                                        End If
                                    Else
                                        bDebit = False
                                        In_Renamed = False
                                    End If
                                End If

                                ' lPos is the offset past the optional entry date and the "R" of a
                                ' reversal mark. Example ":61:0601020102C1234,56NTRFREF123":
                                ' position 11 holds "0", so lPos is 4; position 15 holds "C", so
                                ' bNotCredit is False.
                                If VB.IsNumeric(Mid(sImportLineBuffer, 11, 1)) Then
                                    lPos = 4
                                Else
                                    lPos = 0
                                End If
                                If Mid(sImportLineBuffer, 11 + lPos, 1) = "R" Then
                                    lPos = lPos + 1
                                End If
                                If Mid(sImportLineBuffer, 11 + lPos, 1) = "C" Then
                                    bNotCredit = False
                                Else
                                    bNotCredit = True
                                End If
                                ' A non-digit right after the mark is a one-letter code in front
                                ' of the amount, so it is skipped.
                                If Not VB.IsNumeric(Mid(sImportLineBuffer, 12 + lPos, 1)) Then
                                    lPos = lPos + 1
                                Else
                                End If
                                ' The amount ends two characters after its comma. In the example
                                ' the comma is at 20, so the length is 20+3-12-4 = 7, which gives
                                ' "1234,56".
                                lLengthDiff = InStr(12 + lPos, sImportLineBuffer, ",")
                                If lLengthDiff = 0 Then
                                    Err.Raise(1, "ReadMT940,", "No amount found")
                                Else
                                    'Set the amount
                                    sAmountString = Mid(sImportLineBuffer, 12 + lPos, lLengthDiff + 3 - 12 - lPos)
                                    'Check right and left for characters that are not accepted as NUMBERS/AMOUNTS
                                    If Not vbIsNumeric(Mid(sAmountString, Len(sAmountString) - 1, 1), "0123456789") Then
                                        sAmountString = Left(sAmountString, Len(sAmountString) - 2) & "00"
                                    Else
                                        If Not vbIsNumeric(Right(sAmountString, 1), "0123456789") Then
                                            sAmountString = Left(sAmountString, Len(sAmountString) - 1) & "0"
                                        End If
                                    End If
                                End If
                                ' 12+4+7+1 = 24 skips the amount and the one-letter type
                                ' character. The example yields "TRF", and the own reference
                                ' "REF123" starts at 27.
                                lLengthDiff = 12 + lPos + Len(sAmountString) + 1
                                ' find type of transaction:
                                sTempString = Mid(sImportLineBuffer, lLengthDiff, 3)

                                lLengthDiff = lLengthDiff + 3
                                sREF_Own = Trim(Mid(sImportLineBuffer, lLengthDiff, 16))
                                ' Example: a reference of "ABCDEFGHIJKLMNOP" becomes "EFGH" &
                                ' "LMNOP".
                                If oCargo.Special = "ZALRAVEX" Then
                                    sREF_Own = Mid(sREF_Own, 5, 4) & Right(sREF_Own, 5)
                                End If
                                ' Every ":61:" line creates a payment. Only credit lines of type
                                ' TRF or FEX are left unmarked as exported.
                                If (sTempString <> "TRF" And sTempString <> "FEX") Or bDebit Then
                                    bNewPayment = True
                                    bExported = True
                                Else
                                    bNewPayment = True
                                    bExported = False
                                End If
                                ' The comma is the decimal separator passed to ConvertToAmount.
                                ' The value date at positions 5 to 10 becomes the payment date.
                                oCargo.MON_InvoiceAmount = ConvertToAmount(sAmountString, vbNullString, ",", False, False)
                                oCargo.DATE_Payment = "20" & Mid(sImportLineBuffer, 5, 6)
                                dDATE_Production = vb_Utils.StringToDate(oCargo.DATE_Payment)
                                If oCargo.REF <> "MT942" Then
                                    oCargo.REF = "MT940"
                                End If
                                ' The ":61:" line itself stays in the buffer so that
                                ' Payment.Import reads it.
                                In_Renamed = False

                            Case ":86:"
                                ' Narrative lines after ":86:" are skipped until the next tagged
                                ' line, which stays in the buffer for the next pass. Otherwise the
                                ' batch ends here.
                                If sTempString <> "TRF" Or bDebit Then
                                    Do While Not oFile.AtEndOfStream
                                        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                                        If Left(sImportLineBuffer, 1) <> ":" Then
                                            In_Renamed = True
                                        Else
                                            In_Renamed = False
                                            Exit Do
                                        End If
                                    Loop
                                Else
                                    bNewPayment = False
                                    In_Renamed = False
                                    Exit Do
                                End If
                            Case Else
                                ' new 21.06.2006 ;
                                In_Renamed = True
                        End Select
                    ' File header: the reference, currency, branch, production date and sending
                    ' account are kept, and each later payment copies them.
                    Case "A"

                        If bFirstLBXRecord Then Exit Do
                        ' Use Format DnBUS ACH Incoming instead of DnBNORUS
                        sFormatType = "DnBUS ACH Incoming"
                        ' These three characters become the oCargo.REF prefix, and the "5" record
                        ' checks that prefix against "ACH".
                        oCargo.REF = Mid(sImportLineBuffer, 5, 3)
                        sDnBUS_ACH_FileCreationDate = Mid(sImportLineBuffer, 8, 8)
                        sSign = Mid(sImportLineBuffer, 16, 3)
                        sI_Branch = Trim(Mid(sImportLineBuffer, 19, 20))
                        dDATE_Production = vb_Utils.StringToDate(Mid(sImportLineBuffer, 39, 8))
                        sFromAccount = Trim(Mid(sImportLineBuffer, 47, 6))
                        In_Renamed = True
                        bNewPayment = False
                    ' Lockbox header: the currency is fixed to USD, the YYMMDD date at positions
                    ' 24 to 29 is stored, and the branch is also saved as the SWIFT code, from
                    ' which record "2" restores it.
                    Case "1"
                        If bFirstLBXRecord Then Exit Do
                        ' Use Format DnBUS ACH Incoming instead of DnBNORUS
                        sFormatType = "DnBUS ACH Incoming"
                        oCargo.REF = "LBX"
                        sSign = "USD"
                        sI_Branch = Trim(Mid(sImportLineBuffer, 4, 10))
                        dDATE_Production = vb_Utils.StringToDate("20" & Mid(sImportLineBuffer, 24, 6))
                        oCargo.DATE_Payment = "20" & Mid(sImportLineBuffer, 24, 6)
                        oCargo.BANK_I_SWIFTCode = sI_Branch
                        oCargo.MONCurrency = sSign
                        In_Renamed = True
                        bNewPayment = False

                        ' info fro posten(record 2):

                    Case "2"

                        ' Record "2" starts no payment. It restores the branch, currency and
                        ' production date saved from record "1".
                        sDnBUS_ACH_FileCreationDate = Mid(sImportLineBuffer, 29, 8)
                        dDATE_Production = vb_Utils.StringToDate(oCargo.DATE_Payment)
                        sI_Branch = oCargo.BANK_I_SWIFTCode
                        sSign = oCargo.MONCurrency
                        In_Renamed = True
                        bNewPayment = False
                        ' info from header per batch
                        ' remark: end of each batch will alsways be a control line
                    Case "5"
                        ' new : low value = records between 2 control records

                        sBatch_ID = Mid(sImportLineBuffer, 2, 4)
                        ' ACH batch header: the three-character class at 51 to 53 is appended to
                        ' the "ACH" prefix, for example "ACHCTX", and is later mapped to a pay
                        ' code. This record starts a payment with the header line still in the
                        ' buffer.
                        If Left(oCargo.REF, 3) = "ACH" Then
                            sBatch_ID = Trim(Mid(sImportLineBuffer, 41, 10))
                            oCargo.E_Account = sBatch_ID
                            lNofDays = lNofDays + 1
                            oCargo.REF = Left(oCargo.REF, 3) & Mid(sImportLineBuffer, 51, 3)
                            sVersion = Mid(sImportLineBuffer, 51, 3)
                            oCargo.PayCode = Mid(sImportLineBuffer, 51, 3)
                            ' Positions 76 to 78 hold a day-of-year, and the year comes from
                            ' positions 70 to 71. Adding the days to 1 January and subtracting one
                            ' day turns day 032 into 1 February; "000" gives today's date.
                            If Mid(sImportLineBuffer, 76, 3) = "000" Then
                                oCargo.DATE_Payment = DateToString(Date.Today)
                            Else
                                oCargo.DATE_Payment = DateToString(Date.FromOADate(DateAdd(DateInterval.Day, Val(Mid(sImportLineBuffer, 76, 3)), StringToDate("20" & Mid(sImportLineBuffer, 70, 2) & "0101")).ToOADate - 1))
                            End If
                            sEtterbetControl = RTrim(Mid(sImportLineBuffer, 5, 16))
                            sTotalCount = Trim(Mid(sImportLineBuffer, 54, 10))
                            sBranchNo = Trim(Mid(sImportLineBuffer, 80, 8))
                            sAmount = Mid(sImportLineBuffer, 41, 10)
                            sVoucherNo = vbNullString
                            In_Renamed = False
                            bNewPayment = True
                        Else
                            ' In the lockbox layout this record only stores voucher, date, branch,
                            ' account and name on oCargo for later payments, and then reads on.
                            lNofDays = lNofDays + 1
                            In_Renamed = True
                            bNewPayment = False
                            sVoucherNo = Mid(sImportLineBuffer, 9, 7)
                            oCargo.DATE_Payment = "20" & Mid(sImportLineBuffer, 16, 2) & Mid(sImportLineBuffer, 18, 2) & Mid(sImportLineBuffer, 20, 2)
                            sI_Branch = Mid(sImportLineBuffer, 22, 10) ' New 01.09.2003
                            oCargo.FreeText = Mid(sImportLineBuffer, 42, 3)
                            oCargo.I_Account = Mid(sImportLineBuffer, 45, 13)
                            oCargo.I_Account = Right(oCargo.I_Account, 8)
                            oCargo.I_Name = Mid(sImportLineBuffer, 58, 10)
                            If Left(oCargo.REF, 3) = "LBX" Then
                                oCargo.Temp = Mid(sImportLineBuffer, 32, 10)  ' New 01.09.2003
                            End If
                        End If

                    Case "6"
                        ' In ACH files, detail records with codes 27 or 37 at positions 2 and 3
                        ' are skipped. Any other detail record, and every "6" record outside ACH
                        ' files, starts a payment with itself as the first line.
                        If Left(oCargo.REF, 3) = "ACH" Then
                            ' Record Type 6 skal kunne ha 27 eller 37 i pos 2-3 i følge Nets
                            ' Setter derfor if-testen til å akseptere disse to verdien og ikke kun 27
                            If Mid(sImportLineBuffer, 2, 2) = "27" Or Mid(sImportLineBuffer, 2, 2) = "37" Then
                                bNewPayment = False
                                In_Renamed = True
                            Else
                                bNewPayment = True
                                In_Renamed = False
                            End If
                        Else
                            bNewPayment = True
                            In_Renamed = False
                        End If
                    Case "7"
                        ' new handling for foreign transactions
                        If Left(oCargo.REF, 3) = "LBX" Then
                            ' Both branches add the invoice amounts to the batch; only the second
                            ' also adds the transferred amounts.
                            If sStatusCode = "00" Or StatusCode = "01" Then
                                AddInvoiceAmountOnBatch()
                            Else
                                AddInvoiceAmountOnBatch()
                                AddTransferredAmountOnBatch()
                            End If

                            sBatch_ID = Mid(sImportLineBuffer, 2, 4)
                            ' The record count at 22 to 24 becomes the batch's record count. The
                            ' sum at 25 to 36 must equal the accumulated invoice amount, or an
                            ' import error is raised with both values.
                            lNofTransaksjoner = CLng(Val(Mid(sImportLineBuffer, 22, 3)))
                            nNo_Of_Records = lNofTransaksjoner
                            If (Val(Mid(sImportLineBuffer, 25, 12))) <> nMON_InvoiceAmount Then
                                Call BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10048-025", Trim(Str(nMON_InvoiceAmount)), Trim(Str(Val(Mid(sImportLineBuffer, 25, 12)))), "", CShort(oFile.Line)) ' "Antall transferte og oppgitt sum er feil interne tellefeil)"
                            End If
                            bNewPayment = False
                            In_Renamed = True
                            ' This batch ends on the control record when oCargo.Temp, which record
                            ' "5" fills from positions 32 to 41, equals "WELLSFARGO".
                            If oCargo.Temp = "WELLSFARGO" Then
                                Exit Do
                            End If
                        Else
                            bNewPayment = False
                            In_Renamed = True
                        End If
                    Case "8"
                        'Control record per account
                        If sStatusCode = "00" Or StatusCode = "01" Then
                            ' Control record per account: totals are added to the batch, and the
                            ' count at 5 to 10 becomes the batch's record count.
                            AddInvoiceAmountOnBatch()
                        Else
                            AddInvoiceAmountOnBatch()
                            AddTransferredAmountOnBatch()
                        End If
                        lNofTransaksjoner = CLng(Val(Mid(sImportLineBuffer, 5, 6)))
                        nNo_Of_Records = lNofTransaksjoner
                        sAddi = Mid(sImportLineBuffer, 11, 10)
                        ' For CTX batches the two twelve-digit amounts at 21 and 33 are read in
                        ' the opposite order.
                        If Mid(oCargo.REF, 4) = "CTX" Then
                            nRefCurrAmount = CDbl(Val(Mid(sImportLineBuffer, 21, 12)))
                            nCargoAmount = CDbl(Val(Mid(sImportLineBuffer, 33, 12)))
                        Else
                            nCargoAmount = CDbl(Val(Mid(sImportLineBuffer, 21, 12)))
                            nRefCurrAmount = CDbl(Val(Mid(sImportLineBuffer, 33, 12)))
                        End If
                        bNewPayment = False
                        In_Renamed = True

                    ' The file trailer ends the batch without reading past it.
                    Case "9"
                        Exit Do
                    ' An unknown first character raises an import error and stops the batch.
                    Case Else
                        Call BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-025", "", "", "", 0)
                        Exit Do
                End Select
            End If
            ' Reads the next record only when this pass did not leave the line for Payment.Import.
            If In_Renamed Then sImportLineBuffer = ReadRecords.Read_DnBNORUS_ACH_IncomingRecord(oFile, oCargo)

            ' The new payment takes header values gathered so far (date, currency, branch, batch
            ' fields and the own reference), so it must be created after the header records that
            ' set them.
            If bNewPayment Then
                ' create new payment
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.PayCode = oCargo.PayCode
                oPayment.DATE_Payment = oCargo.DATE_Payment
                oPayment.DATE_Value = oCargo.DATE_Payment
                oPayment.MON_AccountCurrency = sSign 'nei ?
                oPayment.I_Name = sI_Branch
                oPayment.E_Name = sEtterbetControl
                oPayment.BANK_BranchNo = sBranchNo
                oPayment.VoucherNo = sVoucherNo ' New 01.09.2003
                oPayment.ExtraD1 = sAmount
                oPayment.ExtraD2 = sTotalCount
                oPayment.ExtraD5 = sFromAccount
                oPayment.REF_Own = sREF_Own
                oPayment.Exported = bExported
                ' The pay code comes from the oCargo.REF prefix and overrides the one copied from
                ' oCargo just above. Anything other than the ACH classes or MT940 gets "660".
                If Left(oCargo.REF, 6) = "ACHCTX" Then
                    oPayment.PayCode = "661"
                ElseIf Left(oCargo.REF, 6) = "ACHCCD" Then
                    oPayment.PayCode = "662"
                ElseIf Left(oCargo.REF, 6) = "ACHPPD" Then
                    oPayment.PayCode = "663"
                ElseIf Left(oCargo.REF, 5) = "MT940" Then
                    oPayment.PayCode = "665"
                    ' A CMI transaction type from the last ":61:" line marks the payment as
                    ' exported.
                    If sTempString = "CMI" Then
                        oPayment.Exported = True
                    End If
                Else
                    oPayment.PayCode = "660"
                End If
                oPayment.ImportFormat = iImportFormat
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                ' Once any payment exists, a later header record ends the batch.
                bFirstLBXRecord = True
            End If
            ' An empty line returned by Payment.Import means nothing is left to read.
            If vb_Utils.EmptyString(sImportLineBuffer) Then Exit Do
        Loop
        ' Totals are added once more on exit so that batches without a control record still get
        ' them.
        AddInvoiceAmountOnBatch()
        AddTransferredAmountOnBatch()
        Read_DnBNORUS_ACH_Incoming = sImportLineBuffer
    End Function
    ''' <summary>
    ''' CRF and P20 lines each start a payment, which consumes lines through Payment.Import. A P80
    ''' line ends the batch, and any other leading code raises an import error. The stopping line is
    ''' returned to the caller.
    ''' </summary>
    Private Function ReadBankOfAmerica_UK() As String

        Dim oPayment As Payment
        Dim bNewPayment As Boolean
        Dim bNewBatch As Boolean
        Dim bEndOfBatch As Boolean

        bEndOfBatch = False
        Do While True
            bNewBatch = False
            ' Only the "ERROR" marker is checked here; an empty buffer reaches the Select and is
            ' reported as an invalid format.
            If sImportLineBuffer = "ERROR" Then
                Exit Do
            Else
                Select Case Mid(sImportLineBuffer, 1, 3)
                    Case "CRF"
                        bNewPayment = True
                        bNewBatch = False
                    Case "P20"
                        bNewPayment = True
                    ' The P80 line is left in the buffer and returned, so the caller sees the
                    ' end-of-batch record.
                    Case "P80"
                        bNewBatch = False
                        bNewPayment = False
                        bEndOfBatch = True
                        Exit Do
                    Case Else
                        '1 01 Invalid format
                        Call BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-006", "", "", "", 0)
                        Exit Do
                End Select
            End If

            ' When the stream is exhausted, the loop stops before any import, and the current line
            ' goes back to the caller.
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            ' bNewBatch is never True after the Select, so this direct read does not run; every
            ' line after the first comes from Payment.Import.
            If bNewBatch Then
                sImportLineBuffer = ReadRecords.ReadBankOfAmerica_UKRecord(oFile)
            End If

            If bNewPayment Then
                ' create new payment
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                ' add profile in payment:
                oPayment.VB_Profile = oProfile

                oPayment.ImportFormat = iImportFormat
                ' The batch's status code is copied onto each payment before Import reads its
                ' lines.
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bEndOfBatch = True
            End If
        Loop
        ReadBankOfAmerica_UK = sImportLineBuffer
    End Function
End Class
