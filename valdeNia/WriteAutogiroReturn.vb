Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module WriteAutogiroReturn
    ''' <summary>
    ''' The shared counters below are filled by the Wr_ functions, so these must be called in order:
    ''' file start, then for each batch a start, PayOne and PayTwo per invoice and a batch end, and
    ''' finally file end. The sLine, i and oBatch declared inside WriteAutogiroReturnFile are locals
    ''' that hide these fields.
    ''' </summary>
    Private sLine As String
    Private i As Double
    Private oBatch As Batch
    Private nBatchNoRecords As Double
    Private nBatchSumAmount As Double
    Private nBatchNoTransactions As Double
    Private dBatchLastDate As Date
    Private dBatchFirstDate As Date
    Private nFileNoRecords As Double
    Private nFileSumAmount As Double
    Private nFileNoTransactions As Double

    Public Function WriteAutogiroReturnFile(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, Optional ByRef sAdditionalID As String = "", Optional ByRef sClientNo As String = "") As Object
        Dim sLine As String
        Dim fs As Scripting.FileSystemObject
        Dim a As Scripting.TextStream
        Dim i As Double
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim bExportoBabel As Boolean
        Dim bExportBatch As Boolean
        Dim bFileStartWritten As Boolean
        Dim dProductionDate As Date
        Dim bExportedLine As Boolean
        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim sContractNo As String
        Dim bAccountFound As Boolean
        Dim nNoOfBatches As Double
        Dim nTransactionNo As Double
        Dim bNewFile As Boolean

        Dim sTempFileName As String
        Dim aTempFileName As Scripting.TextStream
        Dim sOldBBFile As Scripting.TextStream
        Dim nStartPos As Double
        Dim bIsTargetFile As Boolean
        Dim iNoLine As Short

        ' Totals are reset on every call, and an appended file reloads the file totals from its
        ' old trailer.
        nBatchSumAmount = 0
        nBatchNoRecords = 0
        nBatchNoTransactions = 0
        dBatchLastDate = Date.MinValue
        dBatchFirstDate = Date.MinValue
        nFileSumAmount = 0
        nFileNoRecords = 0
        nFileNoTransactions = 0

        fs = New Scripting.FileSystemObject

        Try

            bFileStartWritten = False
            bNewFile = False
            ' This start value lies below the cut-off in Wr_AutogiroReturnFileEnd, so if no batch
            ' has a later production date the trailer uses today.
            dProductionDate = DateSerial("1990", "01", "01")
            sContractNo = ""

            If fs.FileExists(sFilenameOut) Then
                ' An existing file already has its header, so no new one is written and the new
                ' batches follow the old ones.
                bFileStartWritten = True
                'We have to remove previous filetrailer before adding new lines
                'in this file
                bIsTargetFile = False

                'Find no of lines in the file
                nStartPos = 0

                a = fs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)
                ' The temporary file goes in the output folder, so sFilenameOut must contain a
                ' backslash. An existing file of that name is overwritten by the copy below.
                sTempFileName = Left(sFilenameOut, InStrRev(sFilenameOut, "\") - 1) & "\BBFile.tmp"
                Do While Not a.AtEndOfStream
                    nStartPos = nStartPos + 1

                    a.SkipLine()
                Loop
                a.Close()
                a = Nothing

                'Copy all data but the last line to a temporary file
                a = fs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)
                ' This stops with the second-to-last line next to be read, so the trailer is found
                ' whether or not the file ends with one extra line.
                Do While a.Line <> nStartPos - 1
                    a.SkipLine()
                Loop

                iNoLine = 1

                Do
                    sLine = a.ReadLine

                    If Len(sLine) > 8 Then
                        If Left$(sLine, 8) = "NY000089" Then
                            nStartPos = nStartPos - iNoLine
                            bIsTargetFile = True
                            Exit Do
                        End If
                    End If

                    iNoLine = iNoLine + -1
                Loop Until iNoLine < 0

                a.Close()
                a = Nothing

                ' This is raised inside the Try, so the caller receives it wrapped in
                ' Payment.PaymentException.
                If Not bIsTargetFile Then
                    Err.Raise(10456, "WriteAutogiroReturnFile", "The existing file is not a BBS-file")
                    Return False
                End If
                fs.CopyFile(sFilenameOut, sTempFileName, True)
                fs.DeleteFile(sFilenameOut, False)

                aTempFileName = fs.OpenTextFile(sTempFileName, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)
                sOldBBFile = fs.CreateTextFile(sFilenameOut, True, False)

                ' This copies every line before the trailer. The trailer is read next, and
                ' anything after it is dropped together with the temporary file.
                Do Until aTempFileName.Line > nStartPos - 1
                    sLine = aTempFileName.ReadLine
                    sOldBBFile.WriteLine(sLine)
                Loop

                sLine = aTempFileName.ReadLine

                ' Positions 9-16, 17-24 and 25-41 match the fields written by
                ' Wr_AutogiroReturnFileEnd, so the old file's totals carry on into the new
                ' trailer.
                nFileNoTransactions = Val(Mid(sLine, 9, 8))
                ' The old trailer counted itself, so one is taken off here and
                ' Wr_AutogiroReturnFileEnd adds it back. A count of 00000012 is carried as 11 and
                ' written again as 12 plus any new records.
                nFileNoRecords = Val(Mid(sLine, 17, 8)) - 1
                nFileSumAmount = Val(Mid(sLine, 25, 17))

                aTempFileName.Close()
                aTempFileName = Nothing
                sOldBBFile.Close()
                sOldBBFile = Nothing

                fs.DeleteFile(sTempFileName, False)

            End If


            ' The file is created if it does not exist; otherwise existing content stays and new
            ' lines follow it.
            a = fs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

            For Each oBabelFile In oBabelFiles
                bExportoBabel = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then
                            ' Only this batch selection requires PayCode 611 or 612. Inside a
                            ' chosen batch, every payment matching format and client is written,
                            ' whatever its PayCode.
                            If oPayment.PayCode = "611" Or oPayment.PayCode = "612" Then
                                If Not bMultiFiles Then
                                    bExportoBabel = True
                                Else
                                    ' In multi-file mode the client number must equal sClientNo,
                                    ' so an empty client number only matches an empty sClientNo.
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExportoBabel = True
                                            End If
                                        Else
                                            bExportoBabel = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If bExportoBabel Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportoBabel Then
                        Exit For
                    End If
                Next oBatch
                If bExportoBabel Then
                    'We have to loop through the payments once more, and get the totalamount for this batch.
                    If Not bFileStartWritten And Not bNewFile Then 'aven skriver bare FileStart én gang
                        bNewFile = True
                        sLine = Wr_AutogiroReturnFileStart(oBabelFile, sAdditionalID)
                        a.WriteLine(sLine)
                    End If
                    i = 0

                    For Each oBatch In oBabelFile.Batches
                        bExportBatch = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then
                                If oPayment.PayCode = "611" Or oPayment.PayCode = "612" Then
                                    If Not bMultiFiles Then
                                        bExportBatch = True
                                    Else
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bExportBatch = True
                                                End If
                                            Else
                                                bExportBatch = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            If bExportBatch Then
                                Exit For
                            End If
                        Next oPayment
                        If bExportBatch Then
                            sContractNo = ""
                            If bExportoBabel Then

                                'Find the Contractno.
                                '-------------------------------
                                bAccountFound = False
                                For Each oFileSetup In oBatch.VB_Profile.FileSetups
                                    For Each oClient In oFileSetup.Clients
                                        For Each oaccount In oClient.Accounts
                                            ' The first payment stands for the whole batch. The
                                            ' first account whose converted or plain number equals
                                            ' its I_Account and whose AvtaleGiroID is not empty
                                            ' wins. Each Exit For leaves only one loop, so the
                                            ' flag is checked at every level.
                                            If Trim(oaccount.ConvertedAccount) = oBatch.Payments.Item(1).I_Account Or oaccount.Account = oBatch.Payments.Item(1).I_Account Then
                                                sContractNo = oaccount.AvtaleGiroID
                                                If Len(sContractNo) > 0 Then
                                                    bAccountFound = True
                                                    Exit For
                                                End If
                                            End If
                                            If bAccountFound Then
                                                Exit For
                                            End If
                                        Next oaccount
                                        If bAccountFound Then
                                            Exit For
                                        End If
                                    Next oClient
                                    If bAccountFound Then
                                        Exit For
                                    End If
                                Next oFileSetup
                                If Not bAccountFound Then
                                    'Use the last 9 positions of REF_Own as ContractNo
                                    sContractNo = VB.Right(VB.Trim(oBatch.REF_Own), 9)
                                    If sContractNo = "" Then
                                        Err.Raise(35023, , LRS(35023, oBatch.Payments.Item(1).I_Account, "Avtale-ID") & vbCrLf & Replace(LRS(35004), "%1", "Autogiro") & vbCrLf & LRS(35005, sFilenameOut) & vbCrLf & vbCrLf & LRS(10017))
                                    End If
                                End If
                            End If

                            ' Transaction numbers restart at 1 in every batch and are shared by
                            ' the two records of each invoice.
                            nTransactionNo = 0
                            i = i + 1
                            sLine = Wr_AutogiroReturnBatchStart(oBatch, sContractNo)
                            'Added 26.07.2011 - Justed wrong code placement
                            a.WriteLine(sLine)
                            'End change 26.07.2011
                            nNoOfBatches = 0
                            For Each oPayment In oBatch.Payments
                                bExportedLine = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then
                                    If Not bMultiFiles Then
                                        bExportedLine = True
                                    Else
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bExportedLine = True
                                                End If
                                            Else
                                                bExportedLine = True
                                            End If
                                        End If
                                    End If
                                End If
                                If bExportedLine Then

                                    nNoOfBatches = nNoOfBatches + 1

                                    For Each oInvoice In oPayment.Invoices
                                        nTransactionNo = nTransactionNo + 1
                                        sLine = Wr_AutogiroReturnPayOne(oPayment, oInvoice, nTransactionNo)
                                        a.WriteLine(sLine)
                                        sLine = Wr_AutogiroReturnPayTwo(oPayment, nTransactionNo)
                                        a.WriteLine(sLine)
                                        ' This is set per invoice, so a payment without invoices
                                        ' writes nothing and stays unexported for a later run.
                                        oPayment.Exported = True
                                    Next

                                End If
                            Next oPayment

                            sLine = Wr_AutogiroReturnBatchEnd()

                            a.WriteLine(sLine)

                            ' The trailer date becomes the latest production date among the
                            ' written batches.
                            If StringToDate(oBatch.DATE_Production) > dProductionDate Then
                                dProductionDate = StringToDate(oBatch.DATE_Production)
                            End If

                        End If


                    Next oBatch

                End If

            Next oBabelFile

            ' An appended file carries a count above zero, so it always gets a trailer back, even
            ' when no new batch was written. A new file without a header is deleted again, since
            ' append mode created it empty.
            If nFileNoRecords > 0 Then
                sLine = Wr_AutogiroReturnFileEnd(dProductionDate)
                a.WriteLine(sLine)

                a.Close()
                a = Nothing

            Else

                a.Close()
                a = Nothing

                fs.DeleteFile(sFilenameOut, False)

            End If

        Catch ex As Exception
            ' oPayment is the last payment the loops reached and is Nothing if the error came
            ' before them.
            Throw New Payment.PaymentException("Function: WriteAutogiroReturnFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            If Not a Is Nothing Then
                a.Close()
                a = Nothing
            End If
            If Not fs Is Nothing Then
                fs = Nothing
            End If
        End Try
        Return True

    End Function
    Public Function Wr_AutogiroReturnFileStart(ByRef oBabelFile As BabelFile, ByRef sAdditionalID As String) As String

        Dim sLine As String
        Dim dProductionDate As Date
        '
        nFileSumAmount = 0
        ' The header record counts itself.
        nFileNoRecords = 1 '0
        nFileNoTransactions = 0

        ' First record type - Fast del av posten
        sLine = "NY000010"

        ' BBS Avtale-Id - Fast del av posten
        If Len(oBabelFile.IDENT_Receiver) = 0 Then
            sLine = sLine & "00008080"
        Else
            sLine = sLine & PadLeft(Mid(oBabelFile.IDENT_Receiver, 1, 8), 8, "0")
        End If

        ' Datafil identifikasjon
        ' = TTTTTTTT
        If oBabelFile.Special = "FIRST_SEC" Then
            ' Seven characters: the last digit of the seconds followed by yyMMdd.
            sLine = sLine & Right(Right(Format(Now, "ss"), 1) & Right(Format(Now, "yyyyMMdd"), 6), 7)
        ElseIf Len(oBabelFile.File_id) = 0 Then 'Lager denne her
            ' Seven characters from the clock: last digit of month, two-digit day, last digit of
            ' hour, two-digit minute and last digit of second. Month 12, day 5, 14:03:27 gives
            ' 2054037.
            sLine = sLine & Right(Str(Month(Now)), 1) & Right("0" & Trim(Str(Day(Now))), 2) & Right(CStr(Hour(Now)), 1) & Right("0" & Trim(Str(Minute(Now))), 2) & Right(CStr(Second(Now)), 1)
        ElseIf Len(oBabelFile.File_id) < 8 Then
            ' Shorter IDs keep their first 7 characters, zero-padded on the left, while IDs of 8
            ' or more keep their last 7.
            sLine = sLine & PadLeft(Mid(oBabelFile.File_id, 1, 7), 7, "0")
        Else
            sLine = sLine & Right(oBabelFile.File_id, 7)
        End If

        ' Tjenestekode/prioritet/versjonsnummer
        ' = TTTTNNNN according to BBS
        If oBabelFile.Special = "TORVILOR" Then
            sLine = sLine & PadLeft("1212", 8, "0")
        ElseIf sAdditionalID <> "" Then
            sLine = sLine & PadLeft(sAdditionalID, 8, "0")
        Else
            ' Without a special or an sAdditionalID, IDENT_Receiver fills this field as well.
            sLine = sLine & PadLeft(Mid(oBabelFile.IDENT_Receiver, 1, 8), 8, "0")
        End If

        ' PadLine is given "0" as fill, so the record reaches 80 characters with that character.
        sLine = PadLine(sLine, 80, "0")

        Wr_AutogiroReturnFileStart = sLine

    End Function
    Public Function Wr_AutogiroReturnPayOne(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef nTransactionNo As Double) As String

        Dim sLine As String
        Dim sDate As String

        '26.11.2021 It seems like we have to default settings for selection criterias
        'The receiving bank can only handle 78 on 611-selection and 77 on 612-selection

        nBatchSumAmount = nBatchSumAmount + oInvoice.MON_InvoiceAmount
        ' Both records of the pair are counted here, since Wr_AutogiroReturnPayTwo changes no
        ' counter.
        nBatchNoRecords = nBatchNoRecords + 2
        nBatchNoTransactions = nBatchNoTransactions + 1

        ' First record type - Fast del av posten
        sLine = "NY01" ' Identifies record as a detail record.
        sLine = sLine & "02" ' Registers the transaction type.
        sLine = sLine & "30" ' Registers record type. This section describes record type 30. - Fast del av posten

        sLine = sLine & PadLeft(Str(nTransactionNo), 7, "0") 'Transaksjons-nr innen transaksjonstype og filtype

        ' Date
        '------
        If oPayment.DATE_Payment <> "19900101" Then
            sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Payment), "ddmmyy")
        Else
            sLine = sLine & VB6.Format(Now, "ddmmyy")
            oPayment.DATE_Payment = DateToString(Now)
        End If

        ' Betalingsdato.
        ' Registrert 6 pos. alfanumerisk. Feltformat DDMMYY.
        ' Denne posisjonen benyttes ikke for nåværende.

        ' Bankens kontonummer.
        ' Registrert med maksimallengde 11 pos. numerisk.
        sLine = sLine & PadLeft(oPayment.E_Account, 11, "0")

        ' Transaksjonsbeløp
        ' Registrert med maksimallengde 17 pos. numerisk.
        ' Feltet justeres i henhold til retningslinjene for
        ' talloppstilling i AvtaleGiro/Telepay Arbeids-
        ' beskrivelse, vedlegg 1, med to desimaler.
        sLine = sLine & PadLeft(Str(oInvoice.MON_InvoiceAmount), 17, "0")

        ' Blankett 401 og 402:
        ' -------------------
        ' Transaksjonskode A.
        ' Registreres som blanke.

        ' Blankett 451 og 452:
        ' -------------------
        ' 2 Blanke.
        ' 25 pos. Mandat-ID (Avtale-ID - Betalers indremerke/delavtale/referanse ID)
        ' Hentet fra fast del av meldingen i post A, pos 33 - 57
        ' Kan være blank hvis det ikke er noe i BBS posten
        ' Dette indremerket er for at kunden skal kunne identifisere mandatet.
        If Trim(oInvoice.Unique_Id) <> "" Then
            sLine = sLine & PadLeft(oInvoice.Unique_Id, 25, " ")
        Else
            sLine = sLine & Space(25)
        End If

        sLine = PadLine(sLine, 80, "0")

        Wr_AutogiroReturnPayOne = sLine

        ' Wr_AutogiroReturnBatchStart sets the last date 1000 days before now and the first date
        ' 1000 days after, so any payment date inside that span replaces both.
        If StringToDate(oPayment.DATE_Payment) > dBatchLastDate Then dBatchLastDate = StringToDate(oPayment.DATE_Payment)
        If StringToDate(oPayment.DATE_Payment) < dBatchFirstDate Then dBatchFirstDate = StringToDate(oPayment.DATE_Payment)

    End Function
    Public Function Wr_AutogiroReturnPayTwo(ByRef oPayment As Payment, ByRef nTransactionNo As Double) As String

        Dim sLine As String
        Dim sDate As String
        'UPGRADE_NOTE: String was changed from fixed- to variable-length. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="B4B241CD-C6EA-4BFC-B2FA-5875994D92E8"'
        Dim sLastDue As String
        Dim sFristart As String

        'First record type - Fast del av posten
        sLine = "NY01" ' Identifies record as a detail record.
        sLine = sLine & "02" ' Registers the transaction type.
        sLine = sLine & "31" ' Registers record type. This section describes record type 31. - Fast del av posten

        'Transaksjonsnr. 7 Pos.
        sLine = sLine & PadLeft(Str(nTransactionNo), 7, "0")

        ' Kundens navn. Maks 20 pos.
        ' Avgrenset til 10 pos
        sLine = sLine & PadLeft(oPayment.E_Name, 10, " ")

        ' Only the first 25 characters of REF_Own are written.
        sLine = sLine & PadRight(Mid(oPayment.REF_Own, 1, 25), 25, " ")


        ' Kundeidentifikasjon i debetsystemet. (Avtale.nr. - Kundeidentifikasjon. 20 pos. alfanumeriske.)
        'UPGRADE_WARNING: Mid has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEC3D8445AC"'
        sLine = sLine & PadRight(Replace(Mid(oPayment.REF_Bank1, 1, 25), "*", "0"), 25, " ")

        ' Fyller resten av posten med blanke
        sLine = PadLine(sLine, 80, "0")

        Wr_AutogiroReturnPayTwo = sLine
    End Function
    Public Function Wr_AutogiroReturnFileEnd(ByRef dProductionDate As Date) As String
        Dim sLine As String

        ' Increases numberofrecords by 1 for sum record
        nFileNoRecords = nFileNoRecords + 1

        ' First record type - Fast del av posten
        sLine = "NY000089"

        ' Totalt antall transaksjoner (betalinger) (filen)
        ' Denne  er ikke spesifisert i avstemmingsrutinen nedenfor. Min antagelse er at den inneholder totalt antall transaksjoner i filstart - transaksjoner - filslutt.
        sLine = sLine & PadLeft(Str(nFileNoTransactions), 8, "0")

        ' Totalt antall poster, alle typer (filen)
        ' Sum av posttypene 15, 20, 30, 31, 40, 50, 60, 70 og 89 i filen
        ' Max 99999999
        sLine = sLine & PadLeft(Str(nFileNoRecords), 8, "0")

        ' Kredittbeløp i filen
        ' Dette feltet skal inneholde bankens totalbeløp av transaksjoner (betalinger)..
        sLine = sLine & PadLeft(Str(nFileSumAmount), 17, "0")

        'Dated for generering av fil
        'UPGRADE_WARNING: Couldn't resolve default property of object dProductionDate. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If dProductionDate > DateSerial("1999", "12", "01") Then
            sLine = sLine & VB6.Format(dProductionDate, "DDMMYY")
        Else
            sLine = sLine & VB6.Format(Now, "ddmmyy")
        End If

        ' Fyller resten av posten med blanke
        sLine = PadLine(sLine, 80, "0")

        Wr_AutogiroReturnFileEnd = sLine

    End Function
    Public Function Wr_AutogiroReturnBatchStart(ByRef oBatch As Batch, ByRef sContractNo As String) As String
        Dim sLine As String


        nBatchSumAmount = 0
        ' The start record counts itself.
        nBatchNoRecords = 1
        nBatchNoTransactions = 0

        dBatchLastDate = Date.FromOADate(Now.ToOADate() - 1000)
        dBatchFirstDate = Date.FromOADate(Now.ToOADate() + 1000)

        ' First record type - Fast del av posten
        sLine = "NY010020" ' All multiple debit batch records begin with the following start record. Postarter post og batchstarter post er fast del av meldingen.

        If sContractNo <> "" Then
            ' The contract number is padded to 9; without one, the batch REF_Own is used instead.
            sLine = sLine & PadLeft(sContractNo, 9, "0")
        Else 'OK
            sLine = sLine & PadLeft(oBatch.REF_Own, 9, "0")
        End If


        'Batchnr
        If oBatch.Batch_ID = "" Then
            ' This uses the same seven-character clock pattern as the file ID in
            ' Wr_AutogiroReturnFileStart.
            sLine = sLine & Right(Str(Month(Now)), 1) & Right("0" & Trim(Str(Day(Now))), 2) & Right(CStr(Hour(Now)), 1) & Right("0" & Trim(Str(Minute(Now))), 2) & Right(CStr(Second(Now)), 1)
        Else
            'UPGRADE_WARNING: Mid has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEC3D8445AC"'
            sLine = sLine & PadLeft(Mid(oBatch.Batch_ID, 1, 7), 7, "0")
        End If


        ' Transaksjonskonto for debetering av innbetalings- kort
        ' Ett felt som rommer hvert siffer i kontonummeret.
        'UPGRADE_WARNING: Mid has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEC3D8445AC"'
        sLine = sLine & PadLeft(Mid(oBatch.Payments.Item(1).I_Account, 1, 11), 11, "0")

        ' Fyller resten av posten med blanke
        sLine = PadLine(sLine, 80, "0")

        Wr_AutogiroReturnBatchStart = sLine

    End Function
    Public Function Wr_AutogiroReturnBatchEnd() As String
        Dim sLine As String

        ' Increases numberofrecords by 1 for sum record
        nBatchNoRecords = nBatchNoRecords + 1
        'increases  totals by current batch sums
        nFileSumAmount = nFileSumAmount + nBatchSumAmount
        ' Batch totals reach the file totals only here, so a batch without its end record is left
        ' out of the file trailer. Three invoices give 1 start + 6 detail + 1 end = 8 records and
        ' 3 transactions.
        nFileNoRecords = nFileNoRecords + nBatchNoRecords
        nFileNoTransactions = nFileNoTransactions + nBatchNoTransactions

        ' First record type - Fast del av posten
        sLine = "NY010088" 'Transaction end record.

        ' Antall transaksjoner i batchen (postene 20, 30, 31, 40, 50, 60)
        ' Max 99999999
        sLine = sLine & PadLeft(Str(nBatchNoTransactions), 8, "0")

        ' Antall poster i batchen. Inkluderer poststart, batchstart, postslutt og batchslutt.
        'maks 99999999
        sLine = sLine & PadLeft(Str(nBatchNoRecords), 8, "0")

        ' Belop for betalingsdebiteringene i batchen.
        sLine = sLine & PadLeft(Str(nBatchSumAmount), 17, "0")

        ' Laveste betalingsdato blant transasksjonspostene i batchen omformateres til ddmmyy.
        sLine = sLine & VB6.Format(dBatchFirstDate, "ddmmyy")

        ' Forste forfallsdato.
        sLine = sLine & VB6.Format(dBatchLastDate, "ddmmyy")

        ' Fyller resten av posten med blanke
        sLine = PadLine(sLine, 80, "0")

        Wr_AutogiroReturnBatchEnd = sLine

    End Function
End Module
