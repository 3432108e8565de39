' Appends fixed-width TOTALIN records to a text file for each payment in the given BabelFiles that
' has the requested format and is neither cancelled nor exported. In multi-file mode the payment
' must also match the account or client number and the own-reference suffix. WriteTotalInFile
' walks files, batches, payments and invoices, groups consecutive payments by account, currency
' and date, and calls one builder per record type. The builders share module-level counters, so
' calls must run in the order 00, 10, 20/25 with companions, 90, 99. Option Compare Text makes
' string comparisons here case-insensitive.
Option Compare Text

Imports valdeNia.BabelFiles
Imports valdeNia.Payment
Imports valdeNia.Invoice
Imports valdeNia.Freetext

''' <summary>
''' State here is shared by every record builder and outlives a single call; WriteTotalInFile resets
''' only nFileNoRecords itself, and the 00 and 10 builders reset the rest.
''' </summary>
Module WriteTotalIn
    ''' <summary>
    ''' Running count of every record written in the current call, including 00, 10, 90 and 99;
    ''' WriteTotalInFile uses it to decide when a 90 is due, and the 99 record prints it.
    ''' </summary>
    Dim nFileNoRecords As Double = 0
    ''' <summary>
    ''' Number of 20 and 25 records in the current group; reset by each 10 record and printed in the
    ''' 90 record.
    ''' </summary>
    Dim nBatchNoRecords As Double = 0
    Dim nFileNoAvdragsRecords As Double = 0
    Dim nFileNoExtraRefRecords As Double = 0
    Dim nNoOfInsattningsposter As Double = 0
    Dim sLine As String
    Dim oBatch As Batch
    ''' <summary>
    ''' Signed sum of invoice amounts in the current group, so a 25 deduction lowers it; e.g.
    ''' invoices of 1000 and -200 give a 90 record with count 2 and sum 800.
    ''' </summary>
    Dim nBatchSumAmount As Double
    Dim sPayNumber As String
    ''' <summary>
    ''' True once the file already existed or its 00 record has been written in this call; keeps a
    ''' second file start record out.
    ''' </summary>
    Dim bFileStartWritten As Boolean
    ''' <summary>
    ''' Special marker of the BabelFile being written; it decides how the freetexts of an invoice
    ''' are joined.
    ''' </summary>
    Dim sSpecial As String = ""

    ''' <summary>
    ''' Writes all eligible payments to sFilenameOut, marks them and their invoices exported and
    ''' returns True; any failure is rethrown as a PaymentException carrying the current payment and
    ''' file name. The same selection test runs three times: per BabelFile to see whether it
    ''' contributes at all, per batch to skip batches with nothing to write, and per payment to
    ''' choose what is written.
    ''' </summary>
    Function WriteTotalInFile(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, _
    ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String, ByVal sAdditionalID As String, ByVal sClientNo As String) As Boolean

        Dim oFs As New Scripting.FileSystemObject
        Dim oTStream As Scripting.TextStream = Nothing

        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment = Nothing
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim nBatchCounter As Double
        Dim nPaymentCounter As Double
        Dim sOldI_Account As String = ""
        Dim sOldClientNo As String = ""
        Dim sOldCurrency As String = ""
        Dim bNewPayment As Boolean = False

        Dim sOldDate As String = ""
        Dim nAmount As Double
        Dim sTxt As String
        Dim sBabelFileDate As String
        Dim nCounter As Double
        Dim sTmpCurrency As String = ""
        Dim sCompanyNo As String
        Dim bIncludeBabelFile As Boolean
        Dim sFreetext As String = ""
        Dim sTmp As String = ""
        Dim sText As String = ""
        Dim bKeepBatch As Boolean

        Try

            ' Reset here because an existing file gets no 00 record, so counting then starts at
            ' zero instead of the one set by the file start.
            nFileNoRecords = 0

            ' A dash sentinel, so the first selected payment always differs from it and opens a
            ' group.
            sOldI_Account = "--------------------"

            ' An existing file is appended to without a new 00 record; a missing one receives the
            ' start record once the first BabelFile with something to write is found.
            If Len(Dir(sFilenameOut)) > 0 Then
                bFileStartWritten = True
            Else
                bFileStartWritten = False
            End If
            ' Opens for appending, creating the file when missing, as ASCII text (TristateFalse).
            oTStream = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

            For Each oBabelFile In oBabelFiles

                bIncludeBabelFile = False

                sSpecial = oBabelFile.Special

                For Each oBatch In oBabelFile.Batches
                    ' Loop through all payments in batch

                    For Each oPayment In oBatch.Payments


                        ' Eligible means same output format, not cancelled and not exported; in
                        ' multi-file mode either the account or the client number must also match,
                        ' and the own-reference suffix must equal sOwnRef.
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            'Must check a lot here

                            If Not oPayment.Cancel And Not oPayment.Exported Then
                                If Not bMultiFiles Then
                                    'singelfilled selected! Don't care about account etc.
                                    bIncludeBabelFile = True
                                Else
                                    'Need to check accountno and clientno
                                    If oPayment.I_Account = sI_Account Or oPayment.VB_ClientNo = sClientNo Then
                                        ' Check OwnRef
                                        ' must check in REF_Own
                                        If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                            ' Keeps the text after the first "&?" marker; e.g.
                                            ' "ABC&?XY" has length 7 and the marker at 4, so Right
                                            ' keeps 7 - 4 - 1 = 2 characters, "XY".
                                            sTmp = Right$(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                        Else
                                            ' Without the marker the suffix counts as empty.
                                            sTmp = vbNullString
                                        End If
                                        If sTmp = sOwnRef Then
                                            bIncludeBabelFile = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' One eligible payment is enough to include the whole BabelFile, so the
                        ' scan stops at the first.
                        If bIncludeBabelFile Then
                            Exit For
                        End If
                    Next oPayment
                    If bIncludeBabelFile Then
                        Exit For
                    End If
                Next oBatch
                If bIncludeBabelFile Then
                    'Must check every payment - see if it is to be exported

                    If Not bFileStartWritten Then
                        ' Written only when a BabelFile has work, so a call that selects nothing
                        ' adds no 00 line to a new file.
                        sLine = WriteTotalInFileStart(sAdditionalID)
                        oTStream.WriteLine(sLine)
                        sPayNumber = "0"
                        bFileStartWritten = True
                    End If

                    nBatchCounter = 0
                    For Each oBatch In oBabelFile.Batches
                        ' Same test per batch, so batches without eligible payments open no group
                        ' and write nothing.
                        bKeepBatch = False
                        ' Loop through all payments in batch

                        For Each oPayment In oBatch.Payments

                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then

                                If Not oPayment.Cancel And Not oPayment.Exported Then

                                    If Not bMultiFiles Then
                                        'Singelfilled selected! Don't care about account etc.
                                        bKeepBatch = True
                                    Else
                                        'Need to check accountno and clientno
                                        If oPayment.I_Account = sI_Account Or oPayment.VB_ClientNo = sClientNo Then
                                            ' Check OwnRef
                                            ' must check in REF_Own
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                sTmp = Right$(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sTmp = vbNullString
                                            End If
                                            If sTmp = sOwnRef Then
                                                bKeepBatch = True
                                            End If
                                        End If
                                    End If
                                End If

                            End If
                            If bKeepBatch Then
                                Exit For
                            End If

                        Next oPayment
                        If bKeepBatch Then
                            nBatchCounter = nBatchCounter + 1

                            nPaymentCounter = 0
                            For Each oPayment In oBatch.Payments
                                ' bIncludeBabelFile is reused here as the per-payment flag and
                                ' cleared for each payment; payments of this format that are
                                ' cancelled or already exported are only marked exported.
                                bIncludeBabelFile = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    'Must check a lot here
                                    If Not oPayment.Cancel And Not oPayment.Exported Then

                                        If Not bMultiFiles Then
                                            bIncludeBabelFile = True
                                        Else
                                            'Need to check accountno and clientno
                                            If oPayment.I_Account = sI_Account Or oPayment.VB_ClientNo = sClientNo Then
                                                ' Check OwnRef
                                                ' must check in REF_Own
                                                If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                    sTmp = Right$(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sTmp = vbNullString
                                                End If
                                                If sTmp = sOwnRef Then
                                                    bIncludeBabelFile = True
                                                End If
                                            End If
                                        End If
                                    Else
                                        ' Cancelled or already exported
                                        oPayment.Exported = True
                                    End If
                                End If
                                If bIncludeBabelFile Then
                                    nPaymentCounter = nPaymentCounter + 1

                                    ' A new 10 group starts whenever transfer currency, receiving
                                    ' account or payment date differs from the last written
                                    ' payment; the old values persist across batches and
                                    ' BabelFiles in this call, so matching consecutive payments
                                    ' share one group.
                                    If sOldCurrency <> oPayment.MON_TransferCurrency Or sOldI_Account <> oPayment.I_Account Or oPayment.DATE_Payment <> sOldDate Then

                                        sOldCurrency = oPayment.MON_TransferCurrency
                                        sOldI_Account = oPayment.I_Account
                                        sOldDate = oPayment.DATE_Payment
                                        bNewPayment = False

                                        'New group
                                        If nFileNoRecords > 1 Then
                                            'Write end of previous group
                                            sLine = WriteTotalIn_EndPost()
                                            ' The > 1 test skips the first group of the call,
                                            ' which sees 1 after the 00 record of a new file or 0
                                            ' when appending; any earlier group has already added
                                            ' at least its 10, 20/25 and 40 records.
                                            oTStream.WriteLine(sLine)
                                        End If

                                        ' The account is trimmed, then right-padded with zeros to
                                        ' 36 characters; this call also resets the group count and
                                        ' sum.
                                        sLine = WriteTotalInStartPost(Trim$(oPayment.I_Account), oPayment.MON_TransferCurrency, oPayment.DATE_Payment)
                                        'Write new groupheader
                                        oTStream.WriteLine(sLine)

                                        bNewPayment = True
                                    End If

                                    'write Payment
                                    '-------------
                                    For Each oInvoice In oPayment.Invoices
                                        ' Rebuilt for each invoice from that invoice's own
                                        ' freetexts only.
                                        sFreetext = ""
                                        'First find the freetext
                                        If oInvoice.Exported = False Then
                                            ' An already exported invoice writes nothing here but
                                            ' is still marked exported below.
                                            For Each oFreeText In oInvoice.Freetexts
                                                ' For this special the lines are joined with commas,
                                                ' e.g. "A" and "B" give "A,B"; otherwise they are
                                                ' concatenated as "AB".
                                                If sSpecial = "SELRATRA_SE_INCOMING" Then
                                                    If EmptyString(sFreetext) Then
                                                        sFreetext = sFreetext & oFreeText.Text.Trim
                                                    Else
                                                        sFreetext = sFreetext & "," & oFreeText.Text.Trim
                                                    End If
                                                Else
                                                    sFreetext = sFreetext & oFreeText.Text.Trim
                                                End If
                                            Next oFreeText

                                            ' Removes the label texts LRS returns for these ids
                                            ' and the literal "KID:" from the joined text before
                                            ' it is cut into fields.
                                            sFreetext = Replace(sFreetext, LRS(60215), "")   'KID
                                            sFreetext = Replace(sFreetext, LRS(60214), "")   'OCR
                                            sFreetext = Replace(sFreetext, LRS(60060), "")   'Structured (betalings)reference
                                            sFreetext = Replace(sFreetext, "KID:", "")

                                            ' Zero and positive amounts give a 20 payment record,
                                            ' negative ones a 25 deduction record; both write the
                                            ' absolute amount, so the sign is carried by the
                                            ' record type while the group sum keeps it.
                                            If oInvoice.MON_InvoiceAmount >= 0 Then
                                                ' The first 35 characters serve as reference when
                                                ' the invoice has neither Unique_Id nor InvoiceNo.
                                                sLine = WriteTotalInBetalningspost(oPayment, oInvoice, Left(sFreetext, 35))
                                            Else
                                                sLine = WriteTotalInAvdragspost(oPayment, oInvoice)
                                            End If
                                            oTStream.WriteLine(sLine)


                                            'Write a textpost
                                            sLine = WriteTotalIn_FreetextPost(Left(sFreetext, 35), Mid(sFreetext, 36, 35))
                                            ' A 40 record follows every 20/25 record, even with
                                            ' empty freetext; it carries characters 1 to 35 and 36
                                            ' to 70, and anything past 70 is dropped.
                                            oTStream.WriteLine(sLine)

                                            ' Each 20 or 25 record is read back as a payment of its own, so its name and
                                            ' address records follow it.
                                            If Not EmptyString(oPayment.E_Name) Then
                                                sFreetext = oPayment.E_Name
                                                ' Cut to 35 characters, the width of the name field.
                                                If sFreetext.Length > 35 Then
                                                    sFreetext = sFreetext.Substring(0, 35)
                                                End If
                                                sLine = WriteTotalIn_NamnPost(sFreetext)
                                                oTStream.WriteLine(sLine)
                                            End If

                                            ' Address
                                            If Not EmptyString(oPayment.E_City) Then
                                                ' A 52 record with zip, city and country is chosen
                                                ' when a city exists; otherwise a 51 record with
                                                ' both address lines is written if either line is
                                                ' present, so at most one address record follows.
                                                sLine = WriteTotalIn_AddressPost2(oPayment.E_Zip, oPayment.E_City, oPayment.E_CountryCode)
                                                oTStream.WriteLine(sLine)
                                            ElseIf Not EmptyString(oPayment.E_Adr1) Or Not EmptyString(oPayment.E_Adr2) Then
                                                sLine = WriteTotalIn_AddressPost1(oPayment.E_Adr1, oPayment.E_Adr2)
                                                oTStream.WriteLine(sLine)
                                            End If

                                        End If

                                        ' Marked whether or not it was written in this pass, so
                                        ' later calls skip it.
                                        oInvoice.Exported = True
                                    Next oInvoice


                                    ' Payments of type "I" get one 70 record with charges,
                                    ' original amount and exchange rate after all their invoices.
                                    If oPayment.PayType = "I" Then
                                        sLine = WriteTotalIn_UtlandsPost(oPayment)
                                        oTStream.WriteLine(sLine)
                                    End If


                                    ' Set after all its records are written so later calls with
                                    ' the same objects pass it over.
                                    oPayment.Exported = True

                                End If
                            Next oPayment

                        End If
                    Next oBatch

                End If

            Next oBabelFile

            ' Closes the last open group and ends the file; with no records written in this call
            ' nothing is added. When appending, this call adds its own 90 and 99 after its
            ' records.
            If nFileNoRecords > 0 Then

                If nFileNoRecords > 0 Then
                    'Write end of previous group
                    sLine = WriteTotalIn_EndPost()
                    oTStream.WriteLine(sLine)
                End If

                sLine = WriteTotalInFileEnd()
                oTStream.WriteLine(sLine)

            End If    'End with file

        Catch ex As Exception

            ' The original exception is kept as inner exception; the payment passed is whichever
            ' the loops reached last.
            Throw New Payment.PaymentException("Function: WriteTotalInFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            ' Runs on success and failure alike, so the appended lines are flushed and the file is
            ' released even when the exception propagates.
            If Not oTStream Is Nothing Then
                oTStream.Close()
                oTStream = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Reached only when no exception occurred, since the Catch always rethrows.
        WriteTotalInFile = True

    End Function
    ''' <summary>
    ''' Builds the 00 file start record and restarts the file count at 1 with empty group counters.
    ''' Fields: type 2, id padded to 12, a 20-digit timestamp down to millionths of a second, "01",
    ''' "TL1", "TOTALIN" padded to 10, and 31 spaces, giving 80 characters.
    ''' </summary>
    Function WriteTotalInFileStart(ByVal sTotalInID As String) As String

        nFileNoRecords = 1
        nBatchSumAmount = 0
        nBatchNoRecords = 0

        '00-01 Lengde 2, Type
        WriteTotalInFileStart = "00"
        '02-13 length 12, Ditt navn - evt Zenmetro total in id
        WriteTotalInFileStart = WriteTotalInFileStart & PadRight(sTotalInID, 12, " ")
        'FilesendingsDato
        WriteTotalInFileStart = WriteTotalInFileStart & Format(Now, "yyyyMMddHHmmssffffff")
        'Versionsnr
        WriteTotalInFileStart = WriteTotalInFileStart & "01"
        'Recordtype (applikasjon) TL1
        WriteTotalInFileStart = WriteTotalInFileStart & "TL1"
        'Applikasjonstype - beskr verdi TOTALIN
        WriteTotalInFileStart = WriteTotalInFileStart & "TOTALIN   "
        'Filler
        WriteTotalInFileStart = WriteTotalInFileStart & Space(39 - 8)

        Return WriteTotalInFileStart

    End Function
    ''' <summary>
    ''' Builds the 10 group start record and opens a new group by clearing its count and sum.
    ''' Currency and date are appended unpadded; with a three-letter currency and an eight-character
    ''' date the line is 2 + 36 + 3 + 8 + 31 = 80 characters.
    ''' </summary>
    Function WriteTotalInStartPost(ByVal sAccount As String, ByVal sCurrency As String, ByVal sDate As String) As String

        nBatchSumAmount = 0
        nBatchNoRecords = 0
        nFileNoRecords = nFileNoRecords + 1
        '00-01 Lengde 2, Type
        WriteTotalInStartPost = "10"
        '02-37 length 36, Konto
        WriteTotalInStartPost = WriteTotalInStartPost & PadRight(sAccount, 36, "0")
        WriteTotalInStartPost = WriteTotalInStartPost & sCurrency
        WriteTotalInStartPost = WriteTotalInStartPost & sDate
        'Filler
        WriteTotalInStartPost = WriteTotalInStartPost & Space(39 - 8)

        Return WriteTotalInStartPost


    End Function
    ''' <summary>
    ''' Builds the 20 payment record and adds the signed invoice amount to the group sum and one to
    ''' the group and file counts. The reference is Unique_Id, else InvoiceNo, else sText1; the line
    ''' is 2 + 35 + 15 amount + 17 own reference + 8 + 3 = 80 characters.
    ''' </summary>
    Function WriteTotalInBetalningspost(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal sText1 As String) As String

        nNoOfInsattningsposter = nNoOfInsattningsposter + 1
        nBatchSumAmount = nBatchSumAmount + oInvoice.MON_InvoiceAmount
        nBatchNoRecords = nBatchNoRecords + 1
        nFileNoRecords = nFileNoRecords + 1

        '00-01 beskr. verdi - Kundens innbetaling  20
        WriteTotalInBetalningspost = "20"
        '02-36 Fakt.nr el bilagsnr F/bils
        If Not EmptyString(oInvoice.Unique_Id) Then
            WriteTotalInBetalningspost = WriteTotalInBetalningspost & PadRight(Trim$(oInvoice.Unique_Id), 35, " ")
        Else
            If Not EmptyString(oInvoice.InvoiceNo) Then
                WriteTotalInBetalningspost = WriteTotalInBetalningspost & PadRight(Trim$(oInvoice.InvoiceNo), 35, " ")
            Else
                WriteTotalInBetalningspost = WriteTotalInBetalningspost & PadRight(Trim$(sText1), 35, " ")
            End If
        End If
        '37-51 Length15 Beløp
        WriteTotalInBetalningspost = WriteTotalInBetalningspost & PadLeft(Str(Math.Abs(oInvoice.MON_InvoiceAmount)), 15, "0")
        '52-68 Egen referanse
        WriteTotalInBetalningspost = WriteTotalInBetalningspost & PadRight(oInvoice.REF_Own, 17, " ")
        '69-76 Length 8
        WriteTotalInBetalningspost = WriteTotalInBetalningspost & Space(8)
        'Filler
        WriteTotalInBetalningspost = WriteTotalInBetalningspost & Space(3)


    End Function
    ''' <summary>
    ''' Builds the 25 deduction record with the same counter updates as the 20 record; the reference
    ''' falls back only to InvoiceNo, and the tail is 1 + 8 + 2 spaces, again 80 characters in all.
    ''' </summary>
    Function WriteTotalInAvdragspost(ByVal oPayment As Payment, ByVal oInvoice As Invoice) As String
        nNoOfInsattningsposter = nNoOfInsattningsposter + 1
        nBatchSumAmount = nBatchSumAmount + oInvoice.MON_InvoiceAmount
        nBatchNoRecords = nBatchNoRecords + 1
        nFileNoRecords = nFileNoRecords + 1

        '00-01 beskr. verdi - Kontoavdrag  25
        WriteTotalInAvdragspost = "25"
        '02-36 Referanse
        If Not EmptyString(oInvoice.Unique_Id) Then
            WriteTotalInAvdragspost = WriteTotalInAvdragspost & PadRight(Trim$(oInvoice.Unique_Id), 35, " ")
        Else
            WriteTotalInAvdragspost = WriteTotalInAvdragspost & PadRight(Trim$(oInvoice.InvoiceNo), 35, " ")
        End If
        '37-51 Length15 Beløp
        WriteTotalInAvdragspost = WriteTotalInAvdragspost & PadLeft(Str(Math.Abs(oInvoice.MON_InvoiceAmount)), 15, "0")
        'Egen referanse
        WriteTotalInAvdragspost = WriteTotalInAvdragspost & PadRight(oInvoice.REF_Own, 17, " ")
        WriteTotalInAvdragspost = WriteTotalInAvdragspost & Space(1)
        'Length 8
        WriteTotalInAvdragspost = WriteTotalInAvdragspost & Space(8)
        'Filler
        WriteTotalInAvdragspost = WriteTotalInAvdragspost & Space(2)


    End Function

    ''' <summary>
    ''' Builds the 70 record; it counts only toward the file total, so the 90 count and sum ignore
    ''' it. The rate is split into an 8-digit integer part and 4 decimals: with a comma decimal
    ''' separator, 10.25 gives "00000010", the fraction "0,25" becomes "025", Mid from 2 yields
    ''' "25", padded to "2500"; a whole rate gives "0", Mid yields "", padded to "0000".
    ''' </summary>
    Function WriteTotalIn_UtlandsPost(ByVal oPayment As Payment) As String

        '00-01 beskr. verdi - Bankens beregnede gebyr  70
        WriteTotalIn_UtlandsPost = "70"
        nFileNoRecords = nFileNoRecords + 1
        '02-16 Gebyr
        WriteTotalIn_UtlandsPost = WriteTotalIn_UtlandsPost & PadLeft(Str(Math.Abs(oPayment.MON_ChargesAmount)), 15, "0")
        '17-19 Valutakode
        WriteTotalIn_UtlandsPost = WriteTotalIn_UtlandsPost & PadLeft(oPayment.MON_ChargesCurrency, 3, " ")
        'Filler
        WriteTotalIn_UtlandsPost = WriteTotalIn_UtlandsPost & Space(18)
        'Opprinnelig beløp
        WriteTotalIn_UtlandsPost = WriteTotalIn_UtlandsPost & PadLeft(Str(Math.Abs(oPayment.MON_OriginallyPaidAmount)), 15, "0")
        'Valutakode
        WriteTotalIn_UtlandsPost = WriteTotalIn_UtlandsPost & PadLeft(oPayment.MON_OriginallyPaidCurrency, 3, " ")
        'Kurs, heltall
        WriteTotalIn_UtlandsPost = WriteTotalIn_UtlandsPost & PadLeft(CStr(Int(oPayment.MON_LocalExchRate)), 8, "0")
        'Kurs, desimaler
        WriteTotalIn_UtlandsPost = WriteTotalIn_UtlandsPost & PadRight(Mid$(Replace(CStr(Math.Round(oPayment.MON_LocalExchRate - Int(oPayment.MON_LocalExchRate), 4)), ",", ""), 2), 4, "0")
        'Filler
        WriteTotalIn_UtlandsPost = WriteTotalIn_UtlandsPost & Space(12)

    End Function

    ''' <summary>
    ''' Builds the 40 text record of two 35-character fields plus 8 spaces, 80 characters.
    ''' </summary>
    Function WriteTotalIn_FreetextPost(ByVal sText1 As String, ByVal sText2 As String) As String

        nFileNoRecords = nFileNoRecords + 1
        '00-01 beskr. verdi - 40 Konspostens tekst - fri tekst
        WriteTotalIn_FreetextPost = "40"
        '02-36 Tekst
        WriteTotalIn_FreetextPost = WriteTotalIn_FreetextPost & PadRight(sText1, 35, " ")
        '37-71   Tekst
        WriteTotalIn_FreetextPost = WriteTotalIn_FreetextPost & PadRight(sText2, 35, " ")
        'Filler
        WriteTotalIn_FreetextPost = WriteTotalIn_FreetextPost & Space(8)

    End Function

    ''' <summary>
    ''' Builds the 50 name record: name padded to 35, then 43 spaces, 80 characters.
    ''' </summary>
    Function WriteTotalIn_NamnPost(ByVal sName As String) As String
        nFileNoRecords = nFileNoRecords + 1
        '00-01 beskr. verdi - Navnepost  50
        WriteTotalIn_NamnPost = "50"
        '02-36 Navn
        WriteTotalIn_NamnPost = WriteTotalIn_NamnPost & PadRight(sName, 35, " ")
        'Filler
        WriteTotalIn_NamnPost = WriteTotalIn_NamnPost & Space(35)
        'Filler
        WriteTotalIn_NamnPost = WriteTotalIn_NamnPost & Space(8)
    End Function
    ''' <summary>
    ''' Builds the 51 address record from two 35-character lines plus 8 spaces.
    ''' </summary>
    Function WriteTotalIn_AddressPost1(ByVal sAddress1 As String, ByVal sAddress2 As String) As String

        nFileNoRecords = nFileNoRecords + 1
        '00-01 beskr. verdi - Adressepost  51
        WriteTotalIn_AddressPost1 = "51"
        WriteTotalIn_AddressPost1 = WriteTotalIn_AddressPost1 & PadRight(sAddress1, 35, " ")
        WriteTotalIn_AddressPost1 = WriteTotalIn_AddressPost1 & PadRight(sAddress2, 35, " ")
        WriteTotalIn_AddressPost1 = WriteTotalIn_AddressPost1 & Space(8)

    End Function

    ''' <summary>
    ''' Builds the 52 address record: zip 9, city 35, country 2 and 32 spaces, 80 characters.
    ''' </summary>
    Function WriteTotalIn_AddressPost2(ByVal sZip As String, ByVal sCity As String, ByVal sCountryCode As String) As String

        nFileNoRecords = nFileNoRecords + 1
        '00-01 beskr. verdi - Adressepost  52
        WriteTotalIn_AddressPost2 = "52"
        WriteTotalIn_AddressPost2 = WriteTotalIn_AddressPost2 & PadRight(sZip, 9, " ")
        WriteTotalIn_AddressPost2 = WriteTotalIn_AddressPost2 & PadRight(sCity, 35, " ")
        WriteTotalIn_AddressPost2 = WriteTotalIn_AddressPost2 & PadRight(sCountryCode, 2, " ")
        WriteTotalIn_AddressPost2 = WriteTotalIn_AddressPost2 & Space(32)

    End Function


    ''' <summary>
    ''' Builds the 90 group end record with the group's record count and signed sum, today's date
    ''' rather than the payment date, and "001", padded to 80. It counts itself in the file total
    ''' and clears the sum; the group count is cleared by the next 10 record, so the end must be
    ''' built before the following start.
    ''' </summary>
    Function WriteTotalIn_EndPost() As String

        nFileNoRecords = nFileNoRecords + 1

        '00-01 beskr. verdi - Sluttpost  90
        WriteTotalIn_EndPost = "90"
        '02-09 length8 Antal innbetalingposter
        WriteTotalIn_EndPost = WriteTotalIn_EndPost & PadLeft(Str(nBatchNoRecords), 8, "0")
        'Beløpssum
        WriteTotalIn_EndPost = WriteTotalIn_EndPost & PadLeft(Str(nBatchSumAmount), 17, "0")
        'Dato
        WriteTotalIn_EndPost = WriteTotalIn_EndPost & Format(Date.Today, "yyyyMMdd") & "001"
        'Filler
        WriteTotalIn_EndPost = PadLine(WriteTotalIn_EndPost, 80, " ")
        nFileNoAvdragsRecords = 0
        nBatchSumAmount = 0

    End Function

    ''' <summary>
    ''' Builds the 99 file end record with the file record count including itself; e.g. a new file
    ''' with one group holding a 20 and a 40 record counts 00, 10, 20, 40, 90 and 99, so the count
    ''' written is 6.
    ''' </summary>
    Function WriteTotalInFileEnd() As String

        '00-01 beskr. verdi 99 Fileterminering
        WriteTotalInFileEnd = "99"
        nBatchNoRecords = nBatchNoRecords + 1
        nFileNoRecords = nFileNoRecords + 1
        WriteTotalInFileEnd = WriteTotalInFileEnd & PadLeft(Str(nFileNoRecords), 15, "0")

        'Filler
        WriteTotalInFileEnd = PadLine(WriteTotalInFileEnd, 80, " ")

    End Function

End Module
