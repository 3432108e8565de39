' Reads the batch-level records of several import formats into this Batch and creates its Payment
' objects. Every reader works on the shared line buffer sImportLineBuffer: it sets sFormatType,
' adds a Payment through oPayments.Add, hands the current line to Payment.Import, and takes back
' the first line Import did not use. From that line the reader decides whether to keep going or
' end the batch, and returns the line to its caller so the next batch can begin with it.
' Batch-level values such as date, account, REF code and PayCode are kept on oCargo between calls,
' and most readers finish by calling AddInvoiceAmountOnBatch.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Public Class Batch

    ''' <summary>
    ''' Reads one Bankgirot OCR batch, choosing what to do from the first two characters of each
    ''' record. Record 20 gives our account id from columns 9-18. Record 30 gives a six-character
    ''' date, stored with "20" in front. Record 40 starts a payment and record 50 ends the batch.
    ''' </summary>
    Private Function ReadOCR_Bankgirot() As String
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim bNewPayment As Boolean
        Dim sOurID_Payment As String
        Dim bJustAddedInvoicePayment As Boolean
        Dim bStartPayment As Boolean
        sFormatType = "OCR_Bankgirot"
        sStatusCode = "02"
        Do While True
            bNewPayment = False
            bStartPayment = False
            ' Example for a 30 record: if columns 19-24 hold "YYMMDD", DATE_Payment becomes
            ' "20YYMMDD".
            Select Case Mid$(sImportLineBuffer, 1, 2)
                Case "20"
                    ' A 20 record that comes after a payment has already been added is reported as
                    ' an import error, and the loop stops with that record still in the buffer.
                    If bJustAddedInvoicePayment Then
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-010", "", "", "", 0)
                        Exit Do
                    Else
                        sOurID_Payment = Mid$(sImportLineBuffer, 9, 10)
                        'We need first to read from the file
                        bNewPayment = True
                        bStartPayment = False
                    End If
                Case "30"
                    'Date -
                    oCargo.DATE_Payment = "20" & Mid$(sImportLineBuffer, 19, 6)
                    bNewPayment = True
                    bStartPayment = False

                Case "40"
                    'One record with dummy Payer account and Paymentdate
                    If bJustAddedInvoicePayment Then
                        'We have to start a new payment, but we also have to read the records
                        'up to then. Thereafter wee have added the payment and should try to
                        'add a new one.
                        bNewPayment = True
                        ' A 40 record that arrives right after a payment was added is read past
                        ' instead of starting a payment. Clearing the flag lets the next 40 record
                        ' start one.
                        bStartPayment = False
                        bJustAddedInvoicePayment = False
                    Else
                        bNewPayment = False
                        bStartPayment = True
                    End If
                Case "50"
                    'End Payment
                    Exit Do
                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-010", "", "", "", 0)
            End Select
            ' At end of stream the loop stops before any further read or payment, so the current
            ' buffer is what gets returned.
            If oFile.AtEndOfStream Then Exit Do
            ' Here bNewPayment only means "read the next line"; this is how 20 and 30 records are
            ' consumed.
            If bNewPayment Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If
            If bStartPayment Then
                ' The payment takes the account from the last 20 record. Import consumes the 40
                ' record and the lines after it, and returns the first line it did not use.
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.I_Account = VB.Trim(sOurID_Payment)
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bJustAddedInvoicePayment = True

            End If

        Loop
        ' Once the invoice amounts are totalled, the transferred amount is copied from the invoice
        ' amount, so the two are always equal for this format.
        AddInvoiceAmountOnBatch()
        bAmountSetInvoice = True
        nMON_TransferredAmount = nMON_InvoiceAmount
        bAmountSetTransferred = True
        ReadOCR_Bankgirot = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Reads one BEC batch. A header is either a line starting with "20" that is shorter than 28
    ''' characters, or a ":DATE" line. A header met after a payment has been added ends the batch
    ''' and stays in the buffer, so the next batch starts from it.
    ''' </summary>
    Private Function ReadBEC() As String
        Dim oPayment As Payment
        Dim bNewPayment As Boolean
        Dim bJustAddedInvoicePayment As Boolean
        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oAccount As Account
        bNewPayment = False
        Do While True
            If (Left$(sImportLineBuffer, 2) = "20" And VB.Len(sImportLineBuffer) < 28) Or _
                Left$(sImportLineBuffer, 5) = ":DATE" Then
                'Date - 20101005xxxxxxxxxxx - Our ID and date
                If bJustAddedInvoicePayment Then Exit Do
                If Left$(sImportLineBuffer, 2) = "20" And VB.Len(sImportLineBuffer) < 28 Then
                    ' Short form: the first 8 characters are the date, and the account is "5290"
                    ' followed by everything from column 15. For a 20-character line, columns
                    ' 15-20 add six characters after 5290.
                    oCargo.DATE_Payment = Left$(sImportLineBuffer, 8)
                    ' 30.06.10 changed code, some companies have BEC with no clientno
                    oCargo.I_Account = "5290" & Mid(sImportLineBuffer, 15)
                    '
                ElseIf Left$(sImportLineBuffer, 5) = ":DATE" Then
                    ' Tagged form: the date is the 8 characters after ":DATE", and the next record
                    ' is read at once. If that record is not ":ACCOUNT", the account keeps its old
                    ' value and the record is replaced by the read further down, because
                    ' bNewPayment is set.
                    oCargo.DATE_Payment = Mid$(sImportLineBuffer, 6, 8)
                    sImportLineBuffer = ReadRecords.ReadBECRecord(oFile)
                    If Left$(sImportLineBuffer, 8) = ":ACCOUNT" Then
                        oCargo.I_Account = VB.Trim(Mid$(sImportLineBuffer, 9, 14))
                    End If
                End If

                ' Change:20100916
                ' - Test if there are changes in i_account. If changed -> update client -> Export according to new client
                If Not VB_Profile Is Nothing Then
                    For Each oFileSetup In VB_Profile.FileSetups
                        For Each oClient In oFileSetup.Clients

                            ' On a match, SeqNoTotal is set to today's date as a number (e.g.
                            ' 20240131) and the profile, file setup and client are marked as
                            ' changed. Exit For leaves only the account loop, so every client
                            ' holding the same account number is marked.
                            For Each oAccount In oClient.Accounts
                                ' COMPARE ON BABEL-FILE
                                If oCargo.I_Account = oAccount.Account Then

                                    ' OK, we got a match
                                    oClient.SeqNoTotal = VB.Val(VB6.Format(VB.Now, "YYYYMMDD"))
                                    VB_Profile.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                                    oFileSetup.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                                    oClient.Status = valdeNia.Profile.CollectionStatus.SeqNoChange
                                    Exit For
                                End If
                            Next oAccount

                        Next oClient
                    Next oFileSetup
                End If
                ' END Change:20100916
                
                bNewPayment = True

            Else
                ' Any line that is not a header is treated as a payment line.
                bNewPayment = False
                sFormatType = "BEC"
            End If

            ' analyze - sImportLineBuffer empty or has content
            If bNewPayment Then
                'We need to read from the file
                sImportLineBuffer = ReadRecords.ReadBECRecord(oFile)
            End If

            ' "~26" ends the batch. It is cleared, so the caller gets an empty string.
            If sImportLineBuffer = "~26" Then
                sImportLineBuffer = ""
                Exit Do
            End If

            ' After a payment with PayCode 180, the batch ends here before a 351, 357 or 358 record,
            ' with that record left in the buffer. After PayCode 510 it ends only before a 356 or :UD356 record.
            If Not oPayment Is Nothing Then
                ' Don't create payments for KID or FI357 -lines
                If oPayment.PayCode = "180" And _
                        (Left$(sImportLineBuffer, 3) = "351" Or _
                        Left$(sImportLineBuffer, 3) = "357" Or _
                        Left$(sImportLineBuffer, 3) = "358") Then Exit Do
                '04.06.2013
                If oPayment.PayCode = "180" And _
                        (Left$(sImportLineBuffer, 6) = ":FI351" Or _
                        Left$(sImportLineBuffer, 6) = ":FI357" Or _
                        Left$(sImportLineBuffer, 6) = ":FI358") Then Exit Do
                '31.01.2007 - Added next two lines
                If oPayment.PayCode = "510" And Left$(sImportLineBuffer, 3) = "356" Then Exit Do
                '10.03.2010 - Added next two lines
                If oPayment.PayCode = "510" And Left$(sImportLineBuffer, 6) = ":UD356" Then Exit Do
            End If
            ' A payment is created only on passes that did not just read a header. Import returns
            ' the next unread line, which the PayCode checks above test on the following pass.
            If Not bNewPayment Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bJustAddedInvoicePayment = True
            End If
            bJustAddedInvoicePayment = True
            ' The loop ends only when the stream is exhausted and nothing is left in the buffer. A
            ' line still buffered at end of stream goes round once more.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then
                    Exit Do
                End If
            End If

        Loop

        ReadBEC = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads CODA lines into one batch for as long as their REF code stays the same. When the code
    ''' changes, the new code is stored on oCargo.REF and the line is left in the buffer, so the
    ''' next call starts a batch with it.
    ''' </summary>
    Private Function ReadCodaFile() As String
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bCheckOnlyOneInvoice As Boolean
        Dim bStartNok As Boolean
        Dim iCheck As Short
        Dim bNewDay As Boolean
        bCheckOnlyOneInvoice = False
        ' Changed 06.01.2005 due to sort on regno
        sFormatType = "CODA"

        Do While True

            'Find Text Indicator
            'CodaText may vary depending on the program that's made the Coda
            '10 may be too much

            'Changed 06.02.2018 - To be more correct if the REF-code is different than F, K or U, new description is included in the REF-code
            'For-loop indicates that maximum iCheck (10) characters will be included for the REF-code
            For iCheck = 10 To 0 Step -1
                ' Looks for an F, K or U between columns 10 and 20, starting at column 10, without
                ' regard to case because of Text comparison. A match at iCheck 3 means column 17.
                ' If there is no match, the loop finishes with iCheck at -1, so column 21 is used
                ' whatever it holds.
                If InStr("FKU", Mid$(sImportLineBuffer, 20 - iCheck, 1), CompareMethod.Text) > 0 Then
                    Exit For
                End If
            Next iCheck

            ' When no REF is stored yet, as at the start of the first batch, the current line's
            ' code is adopted.
            If oCargo.REF = "" Then oCargo.REF = Mid$(sImportLineBuffer, 20 - iCheck, 1)
            ' A different code ends the batch without creating a payment.
            If Mid$(sImportLineBuffer, 20 - iCheck, 1) <> oCargo.REF Then
                oCargo.REF = Mid$(sImportLineBuffer, 20 - iCheck, 1)
                Exit Do
            End If
            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            bNewDay = False
            bCheckOnlyOneInvoice = False

            ' The return value is set on every pass, so it holds the latest buffer. An exit at the
            ' REF check on the first pass leaves it unassigned.
            ReadCodaFile = sImportLineBuffer

            ' Stops only at end of stream with an empty buffer.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then
                    Exit Do
                End If
            End If

        Loop

        AddInvoiceAmountOnBatch()

    End Function
    ''' <summary>
    ''' Reads VALMELOR lines into one batch for as long as column 20 matches oCargo.PayCode. On a
    ''' change, the new code is stored and the line stays in the buffer for the next batch.
    ''' </summary>
    Private Function ReadVALMELOR() As String
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bCheckOnlyOneInvoice As Boolean
        Dim bStartNok As Boolean
        Dim iCheck As Short
        Dim bNewDay As Boolean
        bCheckOnlyOneInvoice = False
        ' Changed 06.01.2005 due to sort on regno
        sFormatType = "VALMELOR"

        Do While True
            ' The comparison runs only when a PayCode is already stored and the buffer is not
            ' empty. PayCode is written only when it changes, so while oCargo.PayCode is empty
            ' every line goes into one batch.
            If Len(oCargo.PayCode) > 0 And Len(sImportLineBuffer) > 0 Then
                If oCargo.PayCode <> Mid$(sImportLineBuffer, 20, 1) Then
                    oCargo.PayCode = Mid$(sImportLineBuffer, 20, 1)
                    Exit Do
                End If
            End If

            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            bNewDay = False
            bCheckOnlyOneInvoice = False

            ' Holds the latest buffer, which is the line that ends the batch or the empty string
            ' at end of file.
            ReadVALMELOR = sImportLineBuffer

            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then
                    Exit Do
                End If
            End If

        Loop

        AddInvoiceAmountOnBatch()

    End Function

    ''' <summary>
    ''' Reads a Hexagon file. It expects a fixed header: an "F01:" line with the account, a date
    ''' line, an optional "F03:" line, a line that is passed over, and an amount line. After that
    ''' come payment lines up to a "$DE" line.
    ''' </summary>
    Private Function ReadHexagon() As String
        'Added 04.09.2018. Only one payment fully matched
        Dim oPayment As Payment

        sFormatType = "Hexagon"

        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        If Left(sImportLineBuffer, 4) <> "F01:" Then
            BabelError.BabelImportError("ReadHexagon", resource.FilenameImported(""), sImportLineBuffer, "10011", "", "", "", 0)
            sImportLineBuffer = ""
        End If

        ' If the first line is not F01, the error is reported and the buffer cleared, so the
        ' account becomes empty and reading goes on.
        oCargo.I_Account = Mid(sImportLineBuffer, 5)

        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        ' The date is stored DDMMYY in columns 5-10 and reordered to YYYYMMDD. For example,
        ' "150624" becomes "20" & "24" & "06" & "15", giving "20240615".
        oCargo.DATE_Payment = "20" & Mid$(sImportLineBuffer, 9, 2) & _
                Mid$(sImportLineBuffer, 7, 2) & _
                Mid$(sImportLineBuffer, 5, 2)


        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        ' With F03, the line after it is the one passed over. Without F03, this third line is
        ' passed over. Either way, the read below gets the amount line.
        If Left(sImportLineBuffer, 4) = "F03:" Then
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        Else
            'Bar detail seems not to have F03
        End If

        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        ' Val reads the amount in whole units with "." as decimal point, and multiplying by 100
        ' gives minor units: "1234.50" becomes 123450. Invoice and transferred amounts start out
        ' equal.
        nMON_TransferredAmount = Val(sImportLineBuffer) * 100
        nMON_InvoiceAmount = nMON_TransferredAmount

        Do While True

            'Naa er vi kun uti OCR-linjer
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

            ' The "$DE" line ends the batch and is not imported.
            If Left(sImportLineBuffer, 3) = "$DE" Then
                'Endret fra betalingslinje
                Exit Do
            End If

            ' At end of stream the loop stops before the line just read is passed to Import.
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            ReadHexagon = sImportLineBuffer
        Loop

        AddInvoiceAmountOnBatch()

    End Function
    ''' <summary>
    ''' Creates payments from the buffer until the stream is at its end. Each Import starts from the
    ''' line the previous one returned.
    ''' </summary>
    Private Function ReadVelsavo() As String
        'Added 03.10.2018
        Dim oPayment As Payment

        sFormatType = "Velsavo"

        Do While True

            If oFile.AtEndOfStream Then
                Exit Do
            End If

            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            ReadVelsavo = sImportLineBuffer
        Loop

        AddInvoiceAmountOnBatch()

    End Function

    ''' <summary>
    ''' Asks the user once for a payment date in dd.mm.yyyy form, checks it, and stamps every
    ''' payment in the file with it. If the prompt is cancelled or left empty, the rest of the file
    ''' is skipped and the buffer is set to "ERROR".
    ''' </summary>
    Private Function ReadISS_LonnsTrekk() As String
        'Is more or less a generic function for banks with some manual input to find the right date and salary account
        'Added 05.11.2015
        'Changed 29.11.2019 to handle input of file-payment date

        Dim oPayment As Payment
        Dim bFirst As Boolean
        Dim dPaymentDate As Date

        Dim sPayDate, sMonth, sYear, sDay As String
        Dim sDummyAccount As String
        Dim bOK As Boolean
        sFormatType = "ISS_LonnsTrekk"

        Do While True
            ' bFirst is false only on the first pass, so the prompt appears once and all later
            ' payments reuse dPaymentDate.
            If Not bFirst Then
                bOK = False
                Do While Not bOK
                    bOK = True
                    ' The default text is today's date without leading zeros, e.g. 5.3.2024.
                    sPayDate = InputBox("Legg inn betalingsdato (dd.mm.yyyy)", "Utbetalingsdato", Trim(Str(VB.Day(Now))) & "." & Trim(Str(VB.Month(Now))) & "." & Trim(Str(VB.Year(Now))))
                    ' Cancel or an empty answer leaves the prompt loop with bOK False.
                    If sPayDate = "" Then
                        bOK = False
                        Exit Do
                    End If

                    ' The date must contain exactly two dots, counted by how much shorter the text
                    ' gets without them. For "1.6.2015" the day is "1", Mid gives "6.", the
                    ' trailing dot is dropped to give "6", and the year is "2015".
                    If Len(sPayDate) - Len(Replace(sPayDate, ".", "")) = 2 Then
                        sDay = Left(sPayDate, InStr(sPayDate, ".") - 1)
                        sMonth = Mid(sPayDate, InStr(sPayDate, ".") + 1, 2)
                        '2nd "." could have been removed, I.E. 01.06.2015
                        If Right(sMonth, 1) = "." Then sMonth = Left(sMonth, 1)

                        ' The year is always the last four characters, so "1.6.15" gives "6.15",
                        ' whose value 6.15 fails the range check below.
                        sYear = Right(sPayDate, 4)

                        ' Every check runs, so several messages can appear for one entry before
                        ' the prompt is shown again.
                        If Val(sYear) < 2001 Or Val(sYear) > 2099 Then
                            MsgBox("Feil i årstall - Prøv igjen!")
                            bOK = False
                        End If
                        If Val(sMonth) < 1 Or Val(sMonth) > 12 Then
                            MsgBox("Feil i måned - Prøv igjen!")
                            bOK = False
                        End If
                        If Val(sDay) < 1 Or Val(sDay) > 31 Then
                            MsgBox("Feil i dag - Prøv igjen!")
                            bOK = False
                        End If
                        If Val(sMonth) = 4 Or Val(sMonth) = 6 Or Val(sMonth) = 9 Or Val(sMonth) = 11 Then
                            If Val(sDay) > 30 Then
                                MsgBox("Feil i dag - Prøv igjen!")
                                bOK = False
                            End If
                        End If
                        ' February accepts up to 29 in leap years and up to 28 in other years.
                        If Val(sMonth) = 2 Then
                            ' Example: 29.2.2024 is accepted because 2024 Mod 4 is 0. 29.2.2023 is
                            ' rejected.
                            If Val(sDay) > 29 Or (Val(sDay) = 29 And Val(sYear) Mod 4 <> 0) Then
                                MsgBox("Feil i dag - Prøv igjen!")
                                bOK = False
                            End If
                        End If
                    Else
                        MsgBox("Feil i dato!" & vbCrLf & "Skal ha formen dd.mm.yyyy" & vbCrLf & "Husk punktum som skilletegn!")
                        bOK = False
                    End If
                Loop
                If sPayDate = "" Then
                    bOK = False
                Else
                    ' Int(CDbl(...)) turns the checked text parts into whole numbers for
                    ' DateSerial.
                    dPaymentDate = DateSerial(Int(CDbl(sYear)), Int(CDbl(sMonth)), Int(CDbl(sDay)))
                End If
            End If
            ' bOK is not reset after the first pass, so later passes create payments straight
            ' away.
            If bOK Then

                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.I_Account = sDummyAccount
                ' The date is written as YYYYMMDD, e.g. 20150601 for 1.6.2015.
                oPayment.DATE_Payment = VB6.Format(dPaymentDate, "YYYYMMDD")
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFirst = True        'Bare en lønnsbetaling i filen

                ReadISS_LonnsTrekk = sImportLineBuffer
                If oFile.AtEndOfStream Then
                    ' "ERROR" coming back from Import at end of stream also ends the batch.
                    If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                        Exit Do
                    End If
                End If
            Else
                ' Reads to the end of the file so that nothing is left for later reads, and marks
                ' the buffer "ERROR".
                Do While Not oFile.AtEndOfStream
                    oFile.SkipLine()
                Loop
                sImportLineBuffer = "ERROR"
                Exit Do
            End If

        Loop

        AddInvoiceAmountOnBatch()

    End Function


    ''' <summary>
    ''' Creates payments from the buffer, one Import after another, with no date prompt. It stops at
    ''' end of stream when the buffer is empty or "ERROR".
    ''' </summary>
    Private Function ReadSRI_Access() As String
        Dim oPayment As Payment
        Dim bFirst As Boolean
        sFormatType = "SRI_Access"

        Do While True

            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bFirst = True        'Bare en lønnsbetaling i filen

            ReadSRI_Access = sImportLineBuffer
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If
        Loop

        AddInvoiceAmountOnBatch()

    End Function

End Class
