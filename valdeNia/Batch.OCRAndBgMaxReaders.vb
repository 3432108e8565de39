Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Public Class Batch
	

    ''' <summary>
    ''' Reads one Autogiro one-time mandate batch. It stops at an NY09, NY04, NY21 or NY01 header,
    ''' at an 89 record, at a second 20 record once this batch has content, or at end of stream. The
    ''' stopping line is left in the buffer.
    ''' </summary>
    Private Function ReadAutogiroEngangs() As String
        ' Add 1 payment with 1 invoice

        Dim oPayment As Payment
        Dim sSpecial As String
        Dim sAccountNo As String
        Dim bFirstPayment As Boolean
        Dim bNewBatch As Boolean
        Dim bFirstInvoice As Boolean

        bNewBatch = False

        Do While True
            bFirstPayment = False

            If Left(sImportLineBuffer, 4) = "NY09" Or Left(sImportLineBuffer, 4) = "NY04" Or Left(sImportLineBuffer, 4) = "NY21" Or Left(sImportLineBuffer, 4) = "NY01" Then
                Exit Do
            Else

                ' The record type is characters 7-8.
                sSpecial = Mid$(sImportLineBuffer, 7, 2)

                If sSpecial = "20" Then
                    ' Batch recognition
                    If bNewBatch Then Exit Do
                    ' A 20 record that arrives after a 30 or 88 in this call belongs to the next
                    ' batch, so the line above leaves it unread for the caller. Layout: REF_Own at
                    ' 9-17, Batch_ID at 18-24, account at 25-35.
                    sBatch_ID = Mid$(sImportLineBuffer, 18, 7)
                    sREF_Own = Mid$(sImportLineBuffer, 9, 9) ' 21-03-2006
                    sAccountNo = Mid$(sImportLineBuffer, 25, 11)
                    ' only performed once pr batch
                    sFormatType = "Autogiro Engangsfullmakt"

                    ' The 20 record carries no payment itself, so only the next record is read.
                    bFirstPayment = True
                    bFirstInvoice = False
                    '-------- end New Autogiro format
                ElseIf sSpecial = "30" Then
                    ' A 30 record is passed unchanged to Payment.Import.
                    bFirstPayment = False
                    bFirstInvoice = True

                ElseIf sSpecial = "88" Then 'Total post
                    ' Collected from different NY01 and NY02 records:
                    ' Sum of invoice amounts within each group of NY01/NY02
                    nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 25, 17))
                    ' Invoice and transferred amounts both come from positions 25-41 and are
                    ' marked as set. Val reads the digits, so "00000000000012345" gives 12345.
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    bAmountSetInvoice = True
                    bAmountSetTransferred = True
                    ' Transaction count is taken from positions 9-16 and record count from 17-24.
                    nNo_Of_Transactions = Val(Mid(sImportLineBuffer, 9, 8))
                    nNo_Of_Records = Val(Mid(sImportLineBuffer, 17, 8))
                    ' The production date is DDMMYY: day at 42-43, month at 44-45, year at 46-47.
                    ' DateSerial maps the two-digit year through the machine's century window.
                    ' CInt throws if any part is not numeric.
                    dDate_Production = DateSerial(CInt(Mid(sImportLineBuffer, 46, 2)), CInt(Mid(sImportLineBuffer, 44, 2)), CInt(Mid(sImportLineBuffer, 42, 2)))

                    ' After an 88 the next record is read, and a following 20 will end this batch.
                    bFirstPayment = True
                    bFirstInvoice = False
                    ' remember to set bNew Batch to False!
                    bNewBatch = True

                ElseIf sSpecial = "89" Then 'Total for "oppdragsgiver" grouped on each set of NY01/NY02
                    Exit Do
                Else
                    'UPGRADE_WARNING: Couldn't resolve default property of object iImportFormat. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    'UPGRADE_WARNING: Couldn't resolve default property of object oCargo.FilenameIn. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    'UPGRADE_WARNING: Couldn't resolve default property of object BabelImportError(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-010")
                End If

            End If

            ' added 25.03.2003
            If oFile.AtEndOfStream = True Then
                ' At end of stream the loop stops before the current line is acted on, so a 30
                ' record that is the last line yields no payment.
                Exit Do
            End If
            ' --------------------

            If bFirstPayment Then
                ' The next record is read only after a line handled entirely here. After a 30, the
                ' Import call supplies the next line instead.
                sImportLineBuffer = ReadRecords.ReadAutogiroRecord(oFile)
            End If

            If bFirstInvoice Then
                oPayment = oPayments.Add
                'Fill the payment-object
                oPayment.objFile = oFile
                'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.VB_Profile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oPayment.VB_Profile = oProfile
                'UPGRADE_WARNING: Couldn't resolve default property of object sAccountNo. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oPayment.I_Account = sAccountNo
                'UPGRADE_WARNING: Couldn't resolve default property of object iImportFormat. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oPayment.ImportFormat = iImportFormat
                'UPGRADE_WARNING: Couldn't resolve default property of object sStatusCode. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oPayment.StatusCode = sStatusCode

                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                ' From now on a 20 record ends this batch.
                bNewBatch = True

            End If
        Loop

        'Return last transactionline (the next header - not processed)
        'UPGRADE_WARNING: Couldn't resolve default property of object ReadAutogiroEngangs. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        ReadAutogiroEngangs = sImportLineBuffer


    End Function
    ''' <summary>
    ''' Reads one OCR batch. It stops at an NY01 or NY02 header, at an 89 record, at a second 20
    ''' record once the batch has content, or at end of stream. 70 records become payments directly
    ''' here, while 30 records go through Payment.Import.
    ''' </summary>
    Private Function ReadOCRFile() As String
        ' Add 1 payment pr OCR giro transaction
        Dim oPayment As Payment
        Dim sSpecial As String
        Dim sAccountNo As String
        Dim oInvoice As Invoice
        Dim bFirstPayment As Boolean
        Dim bNewBatch As Boolean
        Dim bFirstInvoice As Boolean

        bNewBatch = False


        Do While True
            bFirstPayment = False

            If Left$(sImportLineBuffer, 4) = "NY01" Or Left$(sImportLineBuffer, 4) = "NY02" Then
                Exit Do
            Else
                sSpecial = Mid$(sImportLineBuffer, 7, 2)
                If sSpecial = "20" Then
                    ' Batch recognition
                    If bNewBatch Then Exit Do
                    sBatch_ID = Mid$(sImportLineBuffer, 18, 7)
                    sREF_Own = Mid$(sImportLineBuffer, 9, 9) ' 21-03-2006
                    sAccountNo = Mid$(sImportLineBuffer, 25, 11)
                    ' With Special set to TORSATIA, this one account number from the file is
                    ' replaced by the cargo's account. Any other account is kept.
                    If oCargo.Special = "TORSATIA" Then ' Sum amount
                        If sAccountNo = "15038091058" Then
                            sAccountNo = oCargo.I_Account
                        End If
                    End If

                    '16.04.2007 - Amount is not set, due to Torsatia-rutine

                    nMON_InvoiceAmount = 0
                    ' The amount starts at 0. The batch total is set after the loop by
                    ' AddInvoiceAmountOnBatch, not from this record.
                    nMON_TransferredAmount = nMON_InvoiceAmount

                    ' find Formattype
                    If Mid$(sImportLineBuffer, 3, 2) = "09" Then ' Usikker her, men vi bruker foreløpig det du foreslo.
                        ' Characters 3-4 equal to "09" select OCR, and anything else selects
                        ' OCR_FBO. Only OCR takes its amount and production date from the 88
                        ' record.
                        sFormatType = "OCR"
                    Else
                        sFormatType = "OCR_FBO"
                    End If

                    ' In optional profile-setup:
                    ' - only combine payments from same account. I.e. one 20-record comes
                    ' - regognition of batch in profilesetup is done under first payment
                    bFirstPayment = True
                    bFirstInvoice = False

                    '-------- end OCR BankGirot -------------
                ElseIf sSpecial = "30" Then
                    bFirstPayment = False
                    bFirstInvoice = True

                ElseIf sSpecial = "70" Then
                    ' A 70 record is a complete single-line payment: one invoice, pay type D, and
                    ' a pay code from character 16. It is created before the end-of-stream check,
                    ' so a 70 record that is the last line is still kept.
                    oPayment = oPayments.Add
                    oPayment.I_Account = sAccountNo
                    'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.PayType. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    oPayment.PayType = "D"
                    'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.PayCode. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    oPayment.PayCode = bbSetPayCode(Mid(sImportLineBuffer, 16, 1), "D", "OCR_FBO")

                    ' A J at character 42 sets paper notification.
                    If Mid$(sImportLineBuffer, 42, 1) = "J" Then
                        'No printed note
                        'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.NOTI_NotificationType. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        oPayment.NOTI_NotificationType = "PAPER"
                    End If

                    oInvoice = oPayment.Invoices.Add
                    ' The invoice's Unique_Id is characters 17-41.
                    oInvoice.Unique_Id = CStr(Mid$(sImportLineBuffer, 17, 25))

                    ' Only when a profile is in use do these payments get an output file id from
                    ' CheckAccountNo and the profile itself.
                    If bProfileInUse Then
                        ' What is the FilenameOut_ID?
                        'UPGRADE_WARNING: Couldn't resolve default property of object CheckAccountNo(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        oPayment.VB_FilenameOut_ID = CheckAccountNo(sAccountNo, "", oProfile)
                        oPayment.VB_Profile = oProfile
                        oInvoice.VB_Profile = oProfile
                    End If
                    ' A 70 record is fully handled here, so the next record is read.
                    bFirstPayment = True
                    bFirstInvoice = False
                ElseIf sSpecial = "88" Then
                    ' For OCR_FBO the amounts and production date keep their earlier values. The
                    ' counts below are always taken, from 9-16 and 17-24.
                    If sFormatType = "OCR" Then
                        nMON_InvoiceAmount = Val(RemoveLeadingCharacters(Mid(sImportLineBuffer, 25, 17), "0"))
                        nMON_TransferredAmount = nMON_InvoiceAmount
                        bAmountSetInvoice = True
                        bAmountSetTransferred = True

                        ' The date layout is DDMMYY at 42-47, the same as the Autogiro 88 record.
                        dDate_Production = DateSerial(CInt(Mid(sImportLineBuffer, 46, 2)), CInt(Mid(sImportLineBuffer, 44, 2)), CInt(Mid(sImportLineBuffer, 42, 2)))

                    End If
                    nNo_Of_Transactions = Val(Mid(sImportLineBuffer, 9, 8))
                    nNo_Of_Records = Val(Mid(sImportLineBuffer, 17, 8))

                    bFirstPayment = True
                    bFirstInvoice = False
                    ' remember to set bNew Batch to False!
                    bNewBatch = True
                ElseIf sSpecial = "89" Then  ' Total for "oppdragsgiver" grouped on each set of NY01/NY02
                    Exit Do
                Else
                    'UPGRADE_WARNING: Couldn't resolve default property of object iImportFormat. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    'UPGRADE_WARNING: Couldn't resolve default property of object oCargo.FilenameIn. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    'UPGRADE_WARNING: Couldn't resolve default property of object BabelImportError(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-010")
                End If

            End If

            ' added 25.03.2003
            If oFile.AtEndOfStream = True Then
                Exit Do
            End If
            ' --------------------
            If bFirstPayment Then
                sImportLineBuffer = ReadRecords.ReadOCRRecord(oFile)
            End If

            If bFirstInvoice Then
                oPayment = oPayments.Add
                'Fill the payment-object
                oPayment.objFile = oFile
                'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.VB_Profile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oPayment.VB_Profile = oProfile
                'UPGRADE_WARNING: Couldn't resolve default property of object sAccountNo. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oPayment.I_Account = sAccountNo
                'UPGRADE_WARNING: Couldn't resolve default property of object iImportFormat. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oPayment.ImportFormat = iImportFormat
                'UPGRADE_WARNING: Couldn't resolve default property of object sStatusCode. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oPayment.StatusCode = sStatusCode

                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bNewBatch = True
            End If
        Loop

        ' added 24.04.2006
        ' add the amount of invoices - unless we use expected values.
        AddInvoiceAmountOnBatch()
        ' Copied after AddInvoiceAmountOnBatch, so the transferred amount equals whatever invoice
        ' total that call leaves.
        nMON_TransferredAmount = nMON_InvoiceAmount

        ReadOCRFile = sImportLineBuffer


    End Function
    ''' <summary>
    ''' Reads a reconciliation batch with the record type at characters 1-2. Each 26 or 27 record
    ''' becomes a payment through Import. A 29 record holds the total at 21-32 and ends the batch.
    ''' An 11 record also ends the batch once payments exist.
    ''' </summary>
    Private Function ReadAvprickning() As String

        Dim oPayment As Payment
        Dim sSpecial As String
        Dim sAccountNo As String
        Dim oInvoice As Invoice
        Dim bGetNewRecord As Boolean
        Dim bFirstPayment As Boolean
        Dim bNewBatch As Boolean

        bNewBatch = False

        ' set Formatname for avstemming
        sFormatType = "Avprickning"

        Do While True

            bGetNewRecord = False

            bFirstPayment = False

            sSpecial = Mid(sImportLineBuffer, 1, 2)
            If sSpecial = "11" Then
                ' AvtaleGiro OCR
                ' --------------
                ' Batch recognition
                If bNewBatch Then Exit Do
                bGetNewRecord = True

            ElseIf sSpecial = "26" OrElse sSpecial = "27" Then
                ' AvtaleGiro EDI
                ' --------------
                bGetNewRecord = False
                bFirstPayment = True
            ElseIf sSpecial = "29" Then
                ' Batch Total
                ' --------------
                nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 21, 12))
                nMON_TransferredAmount = nMON_InvoiceAmount
                bAmountSetInvoice = True
                bAmountSetTransferred = True
                bFirstPayment = False
                bNewBatch = True
                ' The 29 record is not consumed. It is returned to the caller as the last line.
                Exit Do
            Else
                'UPGRADE_WARNING: Couldn't resolve default property of object iImportFormat. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                'UPGRADE_WARNING: Couldn't resolve default property of object oCargo.FilenameIn. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                'UPGRADE_WARNING: Couldn't resolve default property of object BabelImportError(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-010")
            End If

            ' added 25.03.2003
            If oFile.AtEndOfStream = True Then
                Exit Do
            End If
            ' --------------------

            If bGetNewRecord Then
                'UPGRADE_WARNING: Couldn't resolve default property of object ReadLeverantorsbetalningarRecord(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                sImportLineBuffer = ReadRecords.ReadLeverantorsbetalningarRecord(oFile)
            End If

            If bFirstPayment Then
                oPayment = oPayments.Add
                'Fill the payment-object
                oPayment.objFile = oFile
                'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.VB_Profile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oPayment.VB_Profile = oProfile
                'UPGRADE_WARNING: Couldn't resolve default property of object sAccountNo. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oPayment.I_Account = sAccountNo
                'UPGRADE_WARNING: Couldn't resolve default property of object iImportFormat. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oPayment.ImportFormat = iImportFormat
                'UPGRADE_WARNING: Couldn't resolve default property of object sStatusCode. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oPayment.StatusCode = sStatusCode

                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                ' From now on an 11 record ends this batch.
                bNewBatch = True

            End If
        Loop

        ReadAvprickning = sImportLineBuffer

    End Function
    Private Function ReadBgMax() As String

        Dim oPayment As Payment
        Dim sSpecial As String
        Dim sAccountNo As String
        Dim oInvoice As Invoice
        Dim bFirstPayment As Boolean
        Dim bNewBatch As Boolean
        Dim bFirstInvoice As Boolean
        Dim sDate_Value As String
        Dim nNoOfTrans As Double
        Dim nTransCount As Double

        bNewBatch = False

        ' set Formatname for avstemming
        sFormatType = "BgMax"

        Do While True

            bFirstPayment = False

            bFirstInvoice = False

            sSpecial = Mid(sImportLineBuffer, 1, 2)
            If sSpecial = "15" Then
                ' Batch recognition
                ' --------------
                If bNewBatch Then
                    ' Pull of data from start of previous batch

                    sDate_Value = Mid(sImportLineBuffer, 38, 8)
                    ' This branch closes the batch just read. The date comes from positions 38-45
                    ' and REF_Bank from 46-50. REF_Own joins 40-45 with 47-50 and skips position
                    ' 46, so it is 10 characters long. nNoOfTrans comes from 51-68. A zero there
                    ' skips the amount check, and any other value must equal the summed invoice
                    ' amount or error 10031-212 is reported.
                    sREF_Bank = Mid(sImportLineBuffer, 46, 5)
                    ' Starts at position 40, 6 spaces + 4 chars
                    sREF_Own = Mid(sImportLineBuffer, 40, 6) & Mid(sImportLineBuffer, 47, 4)

                    ' set amount of payments in batch
                    nNoOfTrans = Val(Mid(sImportLineBuffer, 51, 18))
                    '20.03.2010 - moved from just 2 lines up to here below.
                    AddInvoiceAmountOnBatch()
                    ' Both batch totals are filled in here, ahead of the check below that compares
                    ' nNoOfTrans with nMON_InvoiceAmount. If that check ran first it would see
                    ' whatever nMON_InvoiceAmount held before.
                    AddTransferredAmountOnBatch()

                    'UPGRADE_WARNING: Couldn't resolve default property of object nMON_InvoiceAmount. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    If nNoOfTrans <> 0 Then
                        'UPGRADE_WARNING: Couldn't resolve default property of object nMON_InvoiceAmount. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        If nNoOfTrans <> nMON_InvoiceAmount Then
                            ' added 12.12.2008
                            'UPGRADE_WARNING: Couldn't resolve default property of object iImportFormat. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            'UPGRADE_WARNING: Couldn't resolve default property of object oCargo.FilenameIn. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            'UPGRADE_WARNING: Couldn't resolve default property of object BabelImportError(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10031-212", Trim(Str(nMON_InvoiceAmount)), Trim(Str(nNoOfTrans)), "Batch Amount")
                        End If
                    End If

                    ' set amounts not yet set for Payments in this batch:
                    ' Set dates for the batch

                    'UPGRADE_WARNING: Couldn't resolve default property of object oPayment. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    For Each oPayment In Me.Payments
                        ' Every payment in Me.Payments gets the 15 record's date as both payment
                        ' date and value date, plus REF_Own.
                        oPayment.DATE_Payment = sDate_Value
                        oPayment.DATE_Value = sDate_Value
                        oPayment.REF_Own = sREF_Own
                        ' nTransCount is local, so it starts at 0 on each call. It is compared
                        ' after the loop with positions 72-79, and a mismatch against a non-zero
                        ' value there reports error 10030-212.
                        nTransCount = nTransCount + 1
                        ' Currency and account are taken from oCargo only when the invoice amount
                        ' is 0 and the invoice currency is empty. Payments that have an amount
                        ' keep their own values.
                        If oPayment.MON_InvoiceAmount = 0 Then
                            ' fill in MON_code if missing
                            'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.MON_InvoiceCurrency. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                ' MON_InvoiceCurrency and MON_AccountCurrency are always 
                                ' set as thosame in this format !
                                'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.MON_TransferCurrency. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                oPayment.MON_TransferCurrency = oCargo.MONCurrency
                                'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.MON_InvoiceCurrency. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                oPayment.MON_InvoiceCurrency = oCargo.MONCurrency
                                'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.MON_AccountCurrency. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                oPayment.MON_AccountCurrency = oCargo.MONCurrency
                                'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.MON_OriginallyPaidCurrency. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                oPayment.MON_OriginallyPaidCurrency = oCargo.MONCurrency
                                'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.I_Account. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                oPayment.I_Account = oCargo.I_Account
                            End If
                        End If
                    Next oPayment
                    ' Compare transactions towards this batch.
                    If nTransCount <> Val(Mid(sImportLineBuffer, 72, 8)) Then
                        ' Compare transactions for each Batch.
                        '18.06.2009 - Change from using comparison of nNo.. to a check on = 0
                        If Val(Mid(sImportLineBuffer, 72, 8)) <> 0 Then
                            ' added 12.12.2008
                            'UPGRADE_WARNING: Couldn't resolve default property of object iImportFormat. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            'UPGRADE_WARNING: Couldn't resolve default property of object oCargo.FilenameIn. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            'UPGRADE_WARNING: Couldn't resolve default property of object BabelImportError(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10030-212", Trim(Str(nTransCount)), Mid(sImportLineBuffer, 72, 8), "")
                        Else
                            oCargo.MON_InvoiceAmount = oCargo.MON_InvoiceAmount + 1
                        End If
                    End If

                    ' The 15 record is not consumed. It stays in the buffer and is what the caller
                    ' gets back.
                    Exit Do

                End If

                ' Reached only for a 15 record that comes before any payment of this batch, which
                ' is reported as a format error.
                BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-212")

            ElseIf sSpecial = "20" OrElse sSpecial = "21" Then
                ' Post
                ' --------------
                bFirstPayment = False
                ' 20, 21 and 25 records each start a payment, and Import receives the record
                ' itself.
                bFirstInvoice = True


            ElseIf sSpecial = "25" Then
                ' Bankgiro innbetaling
                ' --------------
                bFirstPayment = False
                bFirstInvoice = True
            Else
                'UPGRADE_WARNING: Couldn't resolve default property of object iImportFormat. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                'UPGRADE_WARNING: Couldn't resolve default property of object oCargo.FilenameIn. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                'UPGRADE_WARNING: Couldn't resolve default property of object BabelImportError(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-212")
            End If

            ' added 25.03.2003
            If oFile.AtEndOfStream = True Then
                Exit Do ' End of Function is done before leaving the subroutine - AddInvoice.... (12.08.2009)
            End If
            ' --------------------

            If bFirstPayment Then
                sImportLineBuffer = ReadRecords.ReadLeverantorsbetalningarRecord(oFile)
            End If

            If bFirstInvoice Then
                oPayment = oPayments.Add
                'Fill the payment-object
                oPayment.objFile = oFile
                'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.VB_Profile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oPayment.VB_Profile = oProfile
                'UPGRADE_WARNING: Couldn't resolve default property of object sAccountNo. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oPayment.I_Account = sAccountNo
                'UPGRADE_WARNING: Couldn't resolve default property of object iImportFormat. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oPayment.ImportFormat = iImportFormat
                'UPGRADE_WARNING: Couldn't resolve default property of object sStatusCode. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oPayment.StatusCode = sStatusCode

                ' Import is given the stream through objFile, and its return value is the next
                ' line to classify.
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bNewBatch = True

            End If
        Loop

        ' Assigning the function name does not return here. The two total calls below still run on
        ' every exit path, including the end-of-stream exit where no 15 record closed the batch.
        ReadBgMax = sImportLineBuffer

        ' added 20.03.2010
        AddInvoiceAmountOnBatch()
        AddTransferredAmountOnBatch()

    End Function
    ''' <summary>
    ''' Reads one SEK2 batch with the record type at characters 3-5: 020 starts the batch, 030
    ''' starts a payment, 080 gives the totals and 090 ends the batch. A second 020 once the batch
    ''' has content is left for the caller.
    ''' </summary>
    Private Function ReadSEK2File() As String

        Dim oPayment As Payment
        Dim sSpecial As String
        Dim sAccountNo As String
        Dim bFirstPayment As Boolean
        Dim bNewBatch As Boolean
        Dim bFirstInvoice As Boolean

        bNewBatch = False

        Do While True
            bFirstPayment = False

            sSpecial = Mid$(sImportLineBuffer, 3, 3)

            If sSpecial = "020" Then
                ' Batch recognition
                If bNewBatch Then Exit Do
                ' REF_Own is at 42-51 and the account at 14-27.
                sREF_Own = Mid$(sImportLineBuffer, 42, 10)
                sAccountNo = Mid$(sImportLineBuffer, 14, 14)
                ' The production date is YYYYMMDD: year at 52-55, month at 56-57, day at 58-59.
                dDate_Production = DateSerial(CInt(Mid(sImportLineBuffer, 52, 4)), CInt(Mid(sImportLineBuffer, 56, 2)), CInt(Mid(sImportLineBuffer, 58, 2)))
                ' The enterprise number at 6-13 is later stored in each payment's I_Name.
                sI_EnterpriseNo = Mid$(sImportLineBuffer, 6, 8)
                ' only performed once pr batch
                sFormatType = "SEK2"

                ' Both flags are set, so the next record is read first and then handed to Import.
                ' The line after a 020 therefore becomes the first payment, whatever its type.
                bFirstPayment = True
                bFirstInvoice = True
                '-------- end New Autogiro format
            ElseIf sSpecial = "030" Then
                bFirstPayment = False
                bFirstInvoice = True


            ElseIf sSpecial = "080" Then
                'Total post for one "FastOppdragsGiver"
                nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 25, 15))
                ' The amount is at 25-39 and is used for both invoice and transferred totals.
                nMON_TransferredAmount = nMON_InvoiceAmount
                bAmountSetInvoice = True
                bAmountSetTransferred = True

                ' Only the record count, at 14-24, is set here. The transaction count is not taken
                ' from this record.
                nNo_Of_Records = Val(Mid(sImportLineBuffer, 14, 11))

                bFirstPayment = True
                bFirstInvoice = False
                ' remember to set bNew Batch to False!
                bNewBatch = True
            ElseIf sSpecial = "090" Then 'Total for "oppdragsgiver" 
                Exit Do
            Else
                'UPGRADE_WARNING: Couldn't resolve default property of object iImportFormat. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                'UPGRADE_WARNING: Couldn't resolve default property of object oCargo.FilenameIn. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                'UPGRADE_WARNING: Couldn't resolve default property of object BabelImportError(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-010")
            End If

            ' added 25.03.2003
            If oFile.AtEndOfStream = True Then
                Exit Do
            End If
            ' --------------------

            If bFirstPayment Then
                ' This read runs before the payment is created below, and a 020 relies on that
                ' order.
                sImportLineBuffer = ReadRecords.ReadSEK2Record(oFile)
            End If

            If bFirstInvoice Then
                oPayment = oPayments.Add
                'Fill the payment-object
                oPayment.objFile = oFile
                'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.VB_Profile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oPayment.VB_Profile = oProfile
                'UPGRADE_WARNING: Couldn't resolve default property of object sAccountNo. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oPayment.I_Account = sAccountNo
                ' I_Name holds the enterprise number from the 020 record, not a name.
                oPayment.I_Name = sI_EnterpriseNo
                'UPGRADE_WARNING: Couldn't resolve default property of object iImportFormat. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oPayment.ImportFormat = iImportFormat
                'UPGRADE_WARNING: Couldn't resolve default property of object sStatusCode. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oPayment.StatusCode = sStatusCode

                ' Import's return value is the next line to classify.
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bNewBatch = True

            End If

        Loop

        'Return last transactionbuffer (may be starting point for the next level of import)
        'UPGRADE_WARNING: Couldn't resolve default property of object ReadSEK2File. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        ReadSEK2File = sImportLineBuffer

    End Function
End Class
