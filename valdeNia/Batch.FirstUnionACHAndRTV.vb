' Reads batches of payment records into the Batch's oPayments collection for a fixed-width ACH
' layout, an RTV layout and three formats that pass every line to Payment.Import. Each reader
' starts from the line already held in the shared sImportLineBuffer. It adds Payment objects
' linked to the open oFile, oProfile and iImportFormat, and lets each Payment consume its own
' lines. It returns the buffer holding the first line that was not used, so the caller can
' continue from it. Loops stop on record type codes, on the string "ERROR" from Import, or at end
' of stream with an empty buffer. Option Compare Text makes every string comparison here
' case-insensitive, including the record-code and field checks.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Batch
    ' private variables
    'Specialed. will be merged with one of the above, and punt the 'MT600' in clause 61
    ' Not very used:
    ' Used for UnionACH:
    ' XNET 16.09.2011 - new variable to hold value
    ' 07.10.2016
    ' Used for Complex Outpayments

#Region "PUBLIC INPORT TRANSACTIONS"

    ' Prepared/ or not tested since 29.06.2015
    '-------------- Start (Temp solution): Implementation of non-generic cases for UnionACH -----------------
    '----------------------------
    Private Function ReadFirst_Union_ACH() As String
        Dim oPayment As Payment
        Dim bInPayment As Boolean
        Dim bVBErrorAdded As Boolean
        Dim bVoucherAdded As Boolean = False
        Dim sTxt As String = ""
        Dim dDate As Date
        ' Sums the amount field of each '6' entry so it can be checked against the control
        ' record's total.
        Dim nTotalAmount As Double = 0
        Dim bUariginateInThisBatch As Boolean
        Dim sBuff As String
        ' Counts entry lines for the control record's count check, starting at 0 as VB initialises
        ' Integer locals.
        Dim i As Integer
        Dim sTemp As String
        ' Numbers the '5' headers seen in this call, so the Nth header and its control record must
        ' both carry batch number N in columns 88-94.
        Dim lNoOfRecords As Integer = 0
        Dim lBatchRecordCount As Integer

        ' Each pass dispatches on the record type in column 1. bInPayment asks for a raw read of
        ' the next line, while bUariginateInThisBatch hands the current line to a new Payment
        ' whose Import returns the next unread line.
        Do While True

            bInPayment = False
            bUariginateInThisBatch = False

            Select Case Trim$(Mid(sImportLineBuffer, 1, 1))

                ' A '1' file header reached after a payment has been added ends the loop and stays
                ' in the buffer for the caller.
                Case "1"
                    ' Batch header
                    If bVoucherAdded Then
                        Exit Do
                    Else
                        ' XNET 16.09.2011
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-025")
                    End If

                Case "5"
                    ' Columns 2-4 must hold "200"; any other value reports import error 10042-025.
                    sBuff = Mid(sImportLineBuffer, 2, 3)
                    If sBuff <> "200" Then
                        ' XNET 16.09.2011
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10042-025")
                    End If

                    sI_Branch = Mid$(sImportLineBuffer, 5, 16)
                    sTxt = Mid$(sImportLineBuffer, 21, 20)
                    ' The trimmed company identification from columns 41-50 must start with 1, 3
                    ' or 9, and it is kept for the control record comparison.
                    sI_EnterpriseNo = Trim(Mid$(sImportLineBuffer, 41, 10))
                    If Left$(sI_EnterpriseNo, 1) <> "1" Then
                        If Left$(sI_EnterpriseNo, 1) <> "3" Then
                            If Left$(sI_EnterpriseNo, 1) <> "9" Then
                                ' XNET 16.09.2011
                                BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10041-025", Mid(sImportLineBuffer, 14, 10), "Company Identification")
                            End If
                        End If
                    End If

                    ' Only "PPD" or "CCD" in columns 51-53 pass, and because of Option Compare
                    ' Text "ppd" also passes.
                    sTemp = Mid$(sImportLineBuffer, 51, 3)
                    If sTemp <> "PPD" Then
                        If sTemp <> "CCD" Then
                            ' XNET 16.09.2011
                            BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10043-025", "'PPD'", "'CCD'")

                        End If
                    End If
                    ' The statement text becomes columns 54-63, then columns 64-69, then the text
                    ' from columns 21-40, joined by single spaces.
                    sTxt = Trim(Mid$(sImportLineBuffer, 54, 10)) & " " & Trim(Mid(sImportLineBuffer, 64, 6)) & " " & sTxt
                    ' Columns 70-75 are read as a six-digit year, month and day, with "20"
                    ' prefixed to the two-digit year; CInt throws on non-digit text.
                    dDate = DateSerial(CInt("20" & Mid(sImportLineBuffer, 70, 2)), CInt(Mid(sImportLineBuffer, 72, 2)), CInt(Mid(sImportLineBuffer, 74, 2)))
                    lNoOfRecords = lNoOfRecords + 1
                    ' For example, the second header in this call must read "0000002" here, and a
                    ' mismatch reports 10044-025.
                    If Val(Mid(sImportLineBuffer, 88, 7)) <> lNoOfRecords Then
                        ' XNET 16.09.2011
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10044-025", Mid(sImportLineBuffer, 88, 7), Trim(Str(lNoOfRecords)))
                    End If
                    bInPayment = True

                Case "6"
                    ' Detailed entry
                    If Mid$(sImportLineBuffer, 79, 1) = "1" Then
                        ' An entry with "1" in column 79 counts as two lines, so two plain entries
                        ' and one flagged entry give i = 4.
                        i = i + 2 ' One line more to gather offsetrecord infoI
                    Else
                        i = i + 1
                    End If
                    ' Val returns 0 for a blank or non-numeric field, so such an entry adds
                    ' nothing to the total.
                    nTotalAmount = nTotalAmount + Val(Mid$(sImportLineBuffer, 4, 8))
                    bUariginateInThisBatch = True
                    ' No raw read follows for an entry, because the Payment created below imports
                    ' starting from this line.
                    bInPayment = False

                Case "7"
                    ' Addendarecord, not for use

                Case "8"
                    ' Batch control
                    If sStatusCode = "00" Or StatusCode = "01" Then
                        ' 01-code gir transaction amount = 0
                        bVBErrorAdded = AddInvoiceAmountOnBatch()
                    Else
                        ' PAYMUL-addition:
                        bVBErrorAdded = AddInvoiceAmountOnBatch()
                        ' Outside status codes 00 and 01 the transferred amount is added as well,
                        ' and bVBErrorAdded keeps only the last result.
                        bVBErrorAdded = AddTransferredAmountOnBatch()
                    End If

                    ' Columns 5-10 must equal i, so with i = 4 the field must read "000004".
                    lBatchRecordCount = CInt(Val(Mid(sImportLineBuffer, 5, 6)))
                    If lBatchRecordCount <> i Then
                        ' XNET 16.09.2011
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "11006-025", Trim(Str(i)), Trim(Str(lBatchRecordCount)))
                    End If

                    ' nNo_Of_Records takes the count written in the file, not the counted value.
                    nNo_Of_Records = lBatchRecordCount
                    sTemp = Mid(sImportLineBuffer, 11, 10)
                    ' The running total is trimmed, zero-padded and cut to its rightmost 10
                    ' characters, so a sum of 12345 must appear as "0000012345" in columns 11-20.
                    If sTemp <> Right(PadLeft(Trim(Str(nTotalAmount)), 10, "0"), 10) Then
                        ' XNET 16.09.2011
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "11007-025", Right(PadLeft(Trim(Str(nTotalAmount)), 10, "0"), 10), sTemp)
                    End If

                    sVersion = sTemp
                    ' 12.08.2010 - Kontroller mot innskrevet beløp
                    Dim Amount1, Amount2 As Double
                    ' Columns 33-44 minus columns 21-32 must equal nMON_InvoiceAmount as it stands
                    ' after the calls above; for example, 0 and 150000 require 150000.
                    Amount1 = Val(Mid(sImportLineBuffer, 21, 12)) ' Expect this to b 0
                    Amount2 = Val(Mid(sImportLineBuffer, 33, 12)) ' Sum of offsetrecs
                    If Amount2 - Amount1 <> nMON_InvoiceAmount Then
                        ' XNET 16.09.2011
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10048-025", Trim(Str(Amount2)), Trim(Str(Amount2 - Amount1)))
                    End If
                    ' The company identification in columns 45-54 must match the trimmed value
                    ' kept from the '5' header.
                    If sI_EnterpriseNo <> Trim(Mid(sImportLineBuffer, 45, 10)) Then
                        ' XNET 16.09.2011
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "11008-025", sI_EnterpriseNo, Trim(Mid(sImportLineBuffer, 45, 10)))
                    End If

                    If Val(Mid$(sImportLineBuffer, 88, 7)) <> lNoOfRecords Then
                        ' XNET 16.09.2011
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10044-025", Trim(Str(lNoOfRecords)), Mid(sImportLineBuffer, 88, 7))
                    End If
                    ' After the control record the next raw line is read, and clearing
                    ' bUariginateInThisBatch stops a Payment from being created out of it.
                    bInPayment = True
                    bUariginateInThisBatch = False

                ' The '9' file control record stays in the buffer and is returned to the caller.
                Case "9"
                    Exit Do

                ' Any other record type reports 10010-025 and ends the loop with that line still
                ' buffered.
                Case Else
                    ' XNET 16.09.2011
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-025")
                    Exit Do

            End Select

            ' The loop stops as soon as the reader reports end of stream, before the next read or
            ' import in this pass.
            If oFile.AtEndOfStream = True Then
                Exit Do
            End If

            If bInPayment Then
                sImportLineBuffer = ReadRecords.ReadFirst_Union_ACHRecord(oFile)
            End If

            If bUariginateInThisBatch Then
                ' Each entry becomes a Payment that shares the batch text and date, and its Import
                ' returns the line the next pass dispatches on.
                oPayment = oPayments.Add
                ' Assign references
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                ' XNET 16.09.2011
                oPayment.ImportFormat = iImportFormat
                oPayment.Text_E_Statement = sTxt
                oPayment.DATE_Payment = DateToString(dDate)
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)

                ' Setting bVoucherAdded lets a later '1' header end the batch instead of reporting
                ' 10010-025.
                bVoucherAdded = True
            End If
        Loop

        ReadFirst_Union_ACH = sImportLineBuffer

    End Function
    '-------------- End (Temp solution): Implementation of non-generic cases for UnionACH -----------------

    Private Function ReadCaltetia() As String
        Dim oPayment As Payment
        Dim bVoucherAdded As Boolean = False
        Dim sAccount As String
        sFormatType = "Caltetia"

        Do While True

            ' The account prompt runs only before the first payment of this call, and the chosen
            ' account is reused for every later payment.
            If bVoucherAdded = False Then
                Do While True
                    sAccount = "70320597585"
                    ' InputBox returns an empty string on cancel, which fails the check below and
                    ' prompts again.
                    sAccount = InputBox("Legg inn konto for belastning", "Belastningskonto", sAccount)

                    ' Only an 11-character value that IsNumeric accepts leaves the prompt loop.
                    If Len(sAccount) = 11 And IsNumeric(sAccount) Then
                        Exit Do
                    End If
                    MsgBox("Feil belastningskonto oppgitt: " & sAccount & vbCrLf & "Prøv på nytt!", MsgBoxStyle.OkOnly, "Feil kontonummer")
                Loop
            End If

            ' Each pass adds one Payment that carries the chosen account and the batch status
            ' code, and Import returns the next unread line.
            oPayment = oPayments.Add()
            ' Assign references
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.I_Account = sAccount
            'NHRD
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode

            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bVoucherAdded = True

            ReadCaltetia = sImportLineBuffer

            ' "ERROR" from Import stops the loop at once and is returned unchanged.
            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

            ' At end of stream only an empty buffer stops the loop, because a non-empty buffer
            ' still holds a line that one more pass will import.
            If oFile.AtEndOfStream = True Then
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If

        Loop

        ' Batch totals are added only after every payment has been imported.
        AddInvoiceAmountOnBatch()
    End Function
    ''' <summary>
    ''' Same loop as ReadCaltetia, without the account prompt or status code.
    ''' </summary>
    Private Function ReadTelvoDor() As String
        Dim oPayment As Payment
        Dim bVoucherAdded As Boolean = False
        sFormatType = "TelvoDor"

        Do While True

            oPayment = oPayments.Add()
            ' Assign references
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat

            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bVoucherAdded = True

            ' The return value is refreshed each pass, so the caller gets the last buffer,
            ' including "ERROR".
            ReadTelvoDor = sImportLineBuffer

            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

            If oFile.AtEndOfStream = True Then
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If

        Loop

        ' Add Total Amountrecords
        AddInvoiceAmountOnBatch()

    End Function
    ''' <summary>
    ''' Same loop as ReadTelvoDor; only sFormatType differs.
    ''' </summary>
    Private Function ReadevreRia() As String
        Dim oPayment As Payment
        Dim bVoucherAdded As Boolean = False
        sFormatType = "evreRia"

        Do While True

            oPayment = oPayments.Add()
            ' Assign references
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat

            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bVoucherAdded = True

            ' As in ReadTelvoDor, the last buffer returned by Import is what the caller receives.
            ReadevreRia = sImportLineBuffer

            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

            If oFile.AtEndOfStream = True Then
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If

        Loop

        ' Add Total Amountrecords
        AddInvoiceAmountOnBatch()

    End Function
    ''' <summary>
    ''' Reads an RTV file in which a '0' sender record supplies the payment date and each '1' header
    ''' starts one Payment that imports its own lines. An '8' record is accepted once a payment
    ''' exists, and a '9' record ends the loop.
    ''' </summary>
    Private Function ReadRTVFile() As String
        Dim oPayment As Payment
        Dim sDate As String
        Dim bVoucherAdded As Boolean = False
        Dim bReadNextRecord As Boolean = False
        ' Tells a later header whether sDate holds a date taken from a sender record.
        Dim bDateStored As Boolean = False

        sFormatType = "RTV"

        Do While True

            Select Case Left(sImportLineBuffer, 1)
                Case "0"
                    ' Sender
                    If bVoucherAdded = False Then
                        ' The 8-character date in columns 3-10 is kept as text and copied
                        ' unchanged to each later payment.
                        sDate = Mid(sImportLineBuffer, 3, 8)
                        bDateStored = True
                        bVoucherAdded = False
                        bReadNextRecord = True
                    Else
                        Err.Raise(27004, "ReadRTVFile", "Uventet record i fil." & vbCrLf & "Linje lest:     " & sImportLineBuffer & vbCrLf & vbCrLf & "Pelnovik avbrytes!")
                    End If
                Case "1"
                    ' Header
                    If bVoucherAdded = False Then
                        ' Each header creates one Payment carrying the batch status code and, when
                        ' one was stored, the sender date, set before Import runs.
                        oPayment = oPayments.Add()
                        ' Assign references
                        oPayment.objFile = oFile
                        oPayment.VB_Profile = oProfile
                        oPayment.ImportFormat = iImportFormat
                        oPayment.StatusCode = sStatusCode

                        If bDateStored Then

                            ' We may not find a 9-record, and this gives an error in final
                            ' We stores the date > and hope that it will be stored, and then
                            ' added to the payment in next loop. We have to ensure that we only
                            ' have one header/9-record
                            oPayment.DATE_Payment = sDate
                        End If
                        sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                        bVoucherAdded = True
                        bReadNextRecord = True
                    Else
                        Err.Raise(27004, "ReadRTVFile", "Uventet record i fil." & vbCrLf & "Linje lest:     " & sImportLineBuffer & vbCrLf & vbCrLf & "Pelnovik avbrytes!")
                    End If
                Case "2"
                    ' A '2' record handled at this level raises error 27004.
                    Err.Raise(27004, "ReadRTVFile", "Uventet record i fil." & vbCrLf & "Linje lest:     " & sImportLineBuffer & vbCrLf & vbCrLf & "Pelnovik avbrytes!")
                Case "8"
                    ' Footer, not really in use due to double entries in RTV. The batch is new
                    ' for each read, so it holds a payment once a "1" header has been read.
                    If oPayments.Count > 0 Then
                        ' An '8' record is accepted only when oPayments already holds a payment;
                        ' otherwise it raises error 27004.
                        bReadNextRecord = True
                    Else
                        Err.Raise(27004, "ReadRTVFile", "Uventet record i fil." & vbCrLf & "Linje lest:     " & sImportLineBuffer & vbCrLf & vbCrLf & "Pelnovik avbrytes!")
                    End If
                Case "9"
                    ' Footer, not really in use due to double entries in RTV
                    If bVoucherAdded Then
                        Err.Raise(27004, "ReadRTVFile", "Uventet record i fil." & vbCrLf & "Linje lest:     " & sImportLineBuffer & vbCrLf & vbCrLf & "Pelnovik avbrytes!")
                    Else
                        ' A '9' record ends the loop and stays in the buffer for the caller.
                        Exit Do
                    End If
            End Select

            ReadRTVFile = sImportLineBuffer
            ' "ERROR" stops the loop, and the return value already holds it.
            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

            ' bReadNextRecord is never reset, so once a 0, 1 or 8 record has been handled every
            ' later pass reads a fresh line, and each such read also clears bVoucherAdded.
            If bReadNextRecord Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                bVoucherAdded = False
            End If

            ' At end of stream the loop stops only on an empty or "ERROR" buffer.
            If oFile.AtEndOfStream = True Then
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If

        Loop

        ' Returns the line that stopped the loop, after which batch totals are added.
        ReadRTVFile = sImportLineBuffer

        ' Add Total Amountrecords
        AddInvoiceAmountOnBatch()

    End Function

#End Region 'PUBLIC INPORT TRANSACTIONS

End Class
