' Reads several bank payment file formats into this BabelFile's collection of batches. Each reader
' fetches a first record with its own record reader and then loops over the buffered line in
' sImportLineBuffer. Header and total records set file-level values such as production date,
' payment date, sender, totals and record count. Header and batch records also add a Batch to
' oBatches, give it the shared file, profile, import format and status code, and let Batch.Import
' read on and return the next unread line. An unrecognised record code is reported through
' BabelImportError with code 10010-005.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.IO.StringReader
Imports Scripting
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class BabelFile

    '30.10.2020
    '14.04.2021

    Private Function ReadBOLSFile() As Boolean
        ' Reads fixed-width BOLS records keyed by their first two characters: 11 is the status
        ' line, 13 holds account information and 19 is the sum record. The loop only ends on a 19
        ' record.
        Dim oBatch As Batch
        Dim lastbatch As Boolean
        Dim lastpayment As Boolean
        Dim DATE_Payment As String

        ' The first record is read before the loop, so each pass classifies a line that is already
        ' in the buffer.
        sImportLineBuffer = ReadRecords.ReadBOLSRecord(oFile)
        Do While True
            ' Dates in the 11 record are DDMMYY and are reordered into 20YYMMDD, so "301020" at
            ' positions 21–26 becomes "20201030".
            If Mid(sImportLineBuffer, 1, 2) = "11" Then
                'Statusline
                '-----------------------------------
                dDATE_Production = StringToDate("20" & Right$(Mid(sImportLineBuffer, 21, 6), 2) & Mid(Mid(sImportLineBuffer, 21, 6), 3, 2) & Left(Mid(sImportLineBuffer, 21, 6), 2))

                ' The payment date at positions 30–35 is reordered the same way, and is skipped
                ' when it is blank or "000000", so oCargo keeps its earlier value.
                DATE_Payment = Mid(sImportLineBuffer, 30, 6)
                If Not (EmptyString(DATE_Payment) Or DATE_Payment = "000000") Then
                    oCargo.DATE_Payment = "20" & Right$(DATE_Payment, 2) & Mid(DATE_Payment, 3, 2) & Left(DATE_Payment, 2)
                End If

                ' The status line is not handed to a batch; lastpayment makes the loop read the
                ' next record right away.
                lastbatch = False
                lastpayment = True

            ElseIf Mid(sImportLineBuffer, 1, 2) = "13" Then
                'Account information
                lastbatch = True
                ' lastpayment stays False, so the 13 record remains in the buffer and is the first
                ' line that oBatch.Import consumes.
                lastpayment = False

            ElseIf Mid(sImportLineBuffer, 1, 2) = "19" Then
                'Sum post
                '26.08.2019
                '------------------------------------------------------
                nMON_InvoiceAmount = nMON_InvoiceAmount - TranslateSignedAmount(Mid(sImportLineBuffer, 9, 13))
                ' The debit amount at positions 9–21 was subtracted and the credit amount at
                ' positions 22–34 is added, so the net is added to whatever nMON_InvoiceAmount
                ' already held.
                nMON_InvoiceAmount = nMON_InvoiceAmount + TranslateSignedAmount(Mid(sImportLineBuffer, 22, 13))

                bAmountSetInvoice = True
                ' The transferred total mirrors the invoice total, and both flags mark the totals
                ' as set from the file.
                nMON_TransferredAmount = nMON_InvoiceAmount
                bAmountSetTransferred = True
                Exit Do

            Else
                'Wrong format in FileSetup
                BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-005")
            End If

            If lastpayment Then
                sImportLineBuffer = ReadRecords.ReadBOLSRecord(oFile)
            End If

            ' Import reads the batch's payment lines and returns the first line it did not use,
            ' which the next pass classifies: another 13 starts a new batch, and a 19 ends the
            ' file.
            If lastbatch Then
                'Add a new Batch-object to oBatches-collection
                '---------------------------------------------
                oBatch = oBatches.Add
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                'Import of Payments imports to oBatch.oPayment.
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                lastbatch = True
            End If
        Loop
    End Function

    ''' <summary>
    ''' Reads semicolon-delimited files in which field 1 is the record tag: BOLS starts a batch and
    ''' BOLSTOTAL closes the file.
    ''' </summary>
    Private Function ReadSGFINANS_BOLSFile() As Boolean
        Dim oBatch As Batch
        Dim lastbatch As Boolean
        Dim lastpayment As Boolean
        Dim sDate As String

        sImportLineBuffer = ReadRecords.ReadQUANERIA_BOLSRecord(oFile)
        Do While True
            If xDelim(sImportLineBuffer, ";", 1) = "BOLS" Then
                'Header rec
                lastbatch = True
                lastpayment = False

            ElseIf xDelim(sImportLineBuffer, ";", 1) = "BOLSTOTAL" Then
                'BOLSTOTAL
                nMON_InvoiceAmount = xDelim(sImportLineBuffer, ";", 2)
                ' Field 2 of BOLSTOTAL is a string that is converted implicitly into the invoice
                ' total, which Option Strict Off allows.
                bAmountSetInvoice = True
                nMON_TransferredAmount = nMON_InvoiceAmount
                bAmountSetTransferred = True
                ' Field 3 is the record count; Val gives 0 when the field does not start with a
                ' number.
                nNo_Of_Records = Val(xDelim(sImportLineBuffer, ";", 3))
                ' The production date is today's date, built through a YYYYMMDD string, because
                ' the total record carries no date.
                sDate = VB6.Format(Date.Today, "YYYYMMDD")
                dDATE_Production = DateSerial(CInt(Left$(sDate, 4)), CInt(Mid$(sDate, 5, 2)), CInt(Right$(sDate, 2)))
                Exit Do

            Else
                'Wrong format in FileSetup
                BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-005")
            End If

            If lastpayment Then
                sImportLineBuffer = ReadRecords.ReadQUANERIA_BOLSRecord(oFile)
            End If

            If lastbatch Then
                oBatch = oBatches.Add
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                lastbatch = True
            End If
        Loop
    End Function

    ''' <summary>
    ''' Reads semicolon-delimited client reporting files in which both OCR and OTHER records start a
    ''' batch and OCRTOTAL ends the file.
    ''' </summary>
    Private Function ReadSGClientReportingFile() As Boolean
        Dim oBatch As Batch
        Dim lastbatch As Boolean
        Dim lastpayment As Boolean
        Dim sDate As String

        sImportLineBuffer = ReadRecords.ReadSGClientReportingRecord(oFile)
        Do While True
            If xDelim(sImportLineBuffer, ";", 1) = "OCR" Then
                'Header rec
                lastbatch = True
                lastpayment = False

            ElseIf xDelim(sImportLineBuffer, ";", 1) = "OTHER" Then
                'OTHER
                lastbatch = True
                lastpayment = False

            ElseIf xDelim(sImportLineBuffer, ";", 1) = "OCRTOTAL" Then
                'OCRTOTAL
                nMON_InvoiceAmount = xDelim(sImportLineBuffer, ";", 2) * -1
                ' The file total in field 2 is negated and then twice oCargo.MON_InvoiceAmount is
                ' added, so a total of 100 with a cargo amount of 30 gives -100 + 60 = -40.
                nMON_InvoiceAmount = nMON_InvoiceAmount + oCargo.MON_InvoiceAmount * 2

                bAmountSetInvoice = True
                nMON_TransferredAmount = nMON_InvoiceAmount
                bAmountSetTransferred = True
                nNo_Of_Records = Val(xDelim(sImportLineBuffer, ";", 3))
                sDate = VB6.Format(Date.Today, "YYYYMMDD")
                dDATE_Production = DateSerial(CInt(Left$(sDate, 4)), CInt(Mid$(sDate, 5, 2)), CInt(Right$(sDate, 2)))
                ' The message number is the file name after the last backslash, so "C:\in\abc.txt"
                ' gives "abc.txt". The next line builds sFile_ID from MMDD plus the last digit of
                ' the hour, minute and second, so 30 October at 14:27:05 gives "1030475".
                sEDI_MessageNo = Mid(sFilenameIn, InStrRev(FilenameIn, "\") + 1)
                'Added the Right$(Format(Now,...),1) parts so the same file wasn't imported twice within one second
                sFile_ID = VB6.Format(Now(), "MMDD") & Right$(VB6.Format(Now(), "h"), 1) & Right$(VB6.Format(Now(), "n"), 1) & Right$(VB6.Format(Now(), "s"), 1)

                Exit Do 'Lets get out of here

            Else
                'Wrong format in FileSetup
                BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-005")
            End If

            If lastpayment Then
                sImportLineBuffer = ReadRecords.ReadSGClientReportingRecord(oFile)
            End If

            If lastbatch Then
                oBatch = oBatches.Add
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                lastbatch = True
            End If
        Loop
    End Function

    ''' <summary>
    ''' Reads LM Domestic Finland fixed-width records, with the record type at position 5: 0 is the
    ''' start record and 9 is the end record.
    ''' </summary>
    Private Function ReadLM_Domestic_Finland() As Boolean
        Dim oBatch As Batch
        Dim lastbatch As Boolean
        Dim lastpayment As Boolean

        '27.08.2019
        ' LM Domestic Finland
        '------------------------------------------------------
        oCargo.Special = UCase(sSpecial)

        ' The first record is read without the Special value. If the stream is already at its end
        ' after this read, the loop body never runs and no batch is created.
        sImportLineBuffer = ReadLM_Domestic_FinlandRecord(oFile, "")
        Do While Not oFile.AtEndOfStream
            Select Case Mid$(sImportLineBuffer, 5, 1)
                Case "0"
                    'Start Record
                    '------------
                    sStatusCode = "00"

                    ' The sender is taken from positions 21–29 and the production date from YYMMDD
                    ' at positions 30–35, so "201030" becomes 30 October 2020.
                    sIDENT_Sender = Mid$(sImportLineBuffer, 21, 9)
                    Dim strDate As String
                    strDate = "20" & Mid$(sImportLineBuffer, 30, 6)
                    dDATE_Production = DateSerial(CInt(Left$(strDate, 4)), CInt(Mid$(strDate, 5, 2)), CInt(Right$(strDate, 2)))
                    ' The receiver is the single character at position 40.
                    sIDENT_Receiver = Mid$(sImportLineBuffer, 40, 1)
                    strDate = "20" & Mid$(sImportLineBuffer, 30, 6)
                    ' Because strDate always starts with "20", the 19900101 fallback is used only
                    ' when nothing follows that prefix.
                    If Len(strDate) > 2 Then
                        oCargo.DATE_Payment = strDate
                    Else
                        oCargo.DATE_Payment = "19900101"
                    End If
                    ' The file ID is taken from positions 83–117 and the debit account from
                    ' positions 7–20.
                    sFile_ID = Mid$(sImportLineBuffer, 83, 35)
                    oCargo.I_Account = Mid$(sImportLineBuffer, 7, 14)

                    lastbatch = True
                Case "9"
                    ' After an end record with more data to come, the next record is read with the
                    ' upper-cased Special value, and a new batch is started from it.
                    If Not oFile.AtEndOfStream Then
                        '04.02.2019
                        '----------------------------------------------------------------
                        'Need to send the special for posting WITHIN the intro + ending record
                        sImportLineBuffer = ReadLM_Domestic_FinlandRecord(oFile, oCargo.Special)

                        lastbatch = True
                    Else
                        Exit Do
                    End If

                Case Else
                    BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-005")

            End Select

            If lastbatch Then
                oBatch = oBatches.Add
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                ' Once a batch has been imported, the loop ends as soon as the stream is
                ' exhausted.
                lastpayment = True
            End If
            If lastpayment = True And oFile.AtEndOfStream Then
                Exit Do
            End If
        Loop


    End Function

    ''' <summary>
    ''' Reads Periodiska Betalningar Finland records typed by their first character: 1 starts a
    ''' batch and 4 is a post record. The debit account comes from the file setup before any record
    ''' is read.
    ''' </summary>
    Private Function ReadPeriodiskaBetalningarFinland() As Boolean
        Dim oBatch As Batch
        Dim lastbatch As Boolean
        Dim lastpayment As Boolean

        '03.06.2019
        'Periodiska Betalningar, Finland
        '-------------------------------
        oCargo.I_Account = FindDebitAccountInSetup(oProfile, iFileSetup_ID, "ReadPeriodeiskaBetalingarFinland", True)
        sImportLineBuffer = ReadPeriodiskaBetalningarFinlandRecord(oFile)
        Do While Not oFile.AtEndOfStream
            Select Case Mid$(sImportLineBuffer, 1, 1)
                Case "1"
                'Start Record
                '------------
                sStatusCode = "00"
                'The sum nMON_InvoiceAmount isn't set yet, the amount is accumulated in Batch/Payment
                lastbatch = True

            Case "4"
                'Post Record
                If Not oFile.AtEndOfStream Then
                    ' After a post record with more data to come, the next record is read and
                    ' handed to a new batch.
                    sImportLineBuffer = ReadPeriodiskaBetalningarFinlandRecord(oFile)

                    lastbatch = True
                Else
                    Exit Do
                End If

            Case Else
                'Wrong format in Filesetup
                BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-005")

            End Select

            If lastbatch Then
                oBatch = oBatches.Add
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                ' lastpayment lets the loop end as soon as the stream is exhausted after a batch
                ' import.
                lastpayment = True
            End If
            If lastpayment = True And oFile.AtEndOfStream Then
                Exit Do
            End If
        Loop

    End Function
    ''' <summary>
    ''' Reads LUM International Finland records, with the record type at position 5: 0 is the start
    ''' record and 9 is the post record. The loop ends only when the stream is exhausted or a 9
    ''' record is met at end of stream.
    ''' </summary>
    Private Function ReadLUM_International_Finland() As Boolean
        Dim oBatch As Batch
        Dim lastbatch As Boolean
        Dim lastpayment As Boolean

        '2906.2022
        '-------------------------------
        sImportLineBuffer = ReadLUM_International_FinlandRecord(oFile)
        Do While Not oFile.AtEndOfStream
            Select Case Mid$(sImportLineBuffer, 5, 1)
                Case "0"
                'Start Record
                '------------
                sStatusCode = "00"
                ' The sender is taken from positions 8–23 and the production date from YYMMDD at
                ' positions 27–32, with "20" put in front.
                sIDENT_Sender = Mid$(sImportLineBuffer, 8, 16)
                Dim strDate As String
                strDate = "20" & Mid$(sImportLineBuffer, 27, 6)
                dDATE_Production = DateSerial(CInt(Left$(strDate, 4)), CInt(Mid$(strDate, 5, 2)), CInt(Right$(strDate, 2)))
                'The sum nMON_InvoiceAmount isn't set yet, the amount is accumulated in Batch/Payment
                strDate = Trim(Mid$(sImportLineBuffer, 51, 8))

                ' The payment date is the trimmed 8 characters from position 51, stored as read.
                ' 19900101 is used when the trimmed value has two characters or fewer.
                If Len(strDate) > 2 Then
                    oCargo.DATE_Payment = strDate
                Else
                    oCargo.DATE_Payment = "19900101"
                End If
                lastbatch = True

            Case "9"
                'Post Record
                If Not oFile.AtEndOfStream Then
                    sImportLineBuffer = ReadLUM_International_FinlandRecord(oFile)
                    lastbatch = True
                Else
                    Exit Do
                End If

            Case Else
                'Wrong format in Filesetup
                BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-005")
        End Select

            If lastbatch Then
                oBatch = oBatches.Add
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                ' Import consumes the batch's records and returns the next unread line for the
                ' Select Case on the next pass.
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                lastpayment = True
            End If
        Loop

    End Function

End Class
