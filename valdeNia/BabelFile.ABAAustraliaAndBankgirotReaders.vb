' Reads several bank and payroll import formats into BabelFile's batches. Each reader loads the
' first record, then loops over record-type codes at the file level. Headers and trailers set
' file-level fields such as sender, status code, dates, control counts and amounts. A detail group
' is handed to a new Batch through Batch.Import, which returns the line it stopped at, so
' sImportLineBuffer carries the read position between the file level and the batch level. Option
' Compare Text makes every `=` string test here case-insensitive, so "SALARIES" or "MH00" match in
' any letter case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Linq

Partial Public Class BabelFile

    ''' <summary>
    ''' Dispatches on the first character of each ABA record. "0" is a descriptive record: it sets
    ''' sender, reel name, date and pay code, reads one record ahead and opens a batch with it. "1"
    ''' opens a batch with the current line. "7" stores the control totals and stops.
    ''' </summary>
    Private Function ReadABA_Australia() As Boolean

        Dim oBatch As Batch
        Dim sOldClientNo As String
        Dim bNewBatchBecauseOfSpecial, bNewBabel, bNewBatch As Boolean
        ' The form is released after each use, so the Nothing check below builds a fresh one for
        ' any later "0" record.
        Dim frmTextToReceive As New frmTextToReeiver

        ' The first record is read before the loop. The loop then runs only while unread data
        ' remains after the current record.
        sImportLineBuffer = ReadRecords.ReadABA_AustraliaRecord(oFile)

        Do While Not oFile.AtEndOfStream

            iImportFormat = BabelFiles.FileType.ABA_Australia

            bNewBatch = False

            Select Case Left(sImportLineBuffer, 1)

                Case "0"
                    ' First record in each Bank/User group, 
                    ' begins with
                    ' 0 and holds information about Bank and
                    ' date as well as User name and number

                    bFileFromBank = False

                    sStatusCode = "00"

                    ' Descriptive-record columns: 57–62 hold the user number, kept as sender.
                    ' 63–74 hold the reel name. 75–80 hold the date as DDMMYY, which is rebuilt
                    ' below as 20YYMMDD for DATE_Payment.
                    sIDENT_Sender = Mid$(sImportLineBuffer, 57, 6)

                    ' Hold the 'Client' for later use
                    sOldClientNo = Mid$(sImportLineBuffer, 57, 6)

                    'Reel name
                    oCargo.FreeText = Trim$(Mid$(sImportLineBuffer, 63, 12))

                    ' Filedate
                    oCargo.DATE_Payment = "20" & Mid$(sImportLineBuffer, 79, 2) & Mid$(sImportLineBuffer, 77, 2) & Mid$(sImportLineBuffer, 75, 2)

                    ' For the PAYMENTDETAIL special, text typed by the user replaces the reel name
                    ' as FreeText. An empty answer leaves the loop at once, though the invoice
                    ' total is still summed afterwards.
                    If oCargo.Special = "PAYMENTDETAIL" Then
                        If frmTextToReceive Is Nothing Then
                            frmTextToReceive = New frmTextToReeiver
                        End If
                        frmTextToReceive.ShowDialog()
                        oCargo.FreeText = frmTextToReceive.DialogResultInForm
                        frmTextToReceive = Nothing
                        If oCargo.FreeText = vbNullString Then
                            Exit Do
                        End If
                    End If

                    ' A reel name starting with SALARIES selects PayCode 203 / type "S". Any other
                    ' name gives 150 / "D".
                    If Mid$(sImportLineBuffer, 63, 8) = "SALARIES" Then
                        oCargo.PayCode = 203
                        oCargo.PayType = "S"
                    Else
                        oCargo.PayCode = 150
                        oCargo.PayType = "D"
                    End If

                    ' Legg inn ny class ved neste post1
                    bNewBatch = True
                    ' With both flags set, the record after the descriptive record is read first,
                    ' and that line is what the new batch imports.
                    bNewBabel = True

                ' The current "1" line is passed to the batch unread-ahead. This is the path taken
                ' when a previous Batch.Import returns a new detail line.
                Case "1" ' New ClientNo

                    bNewBatch = False
                    bNewBabel = True

                Case "7" ' End of File

                    ' The trailer count comes from columns 75–80 and the amount from columns
                    ' 41–50. Val reads leading digits only.
                    nNo_Of_Transactions = Val(Mid$(sImportLineBuffer, 75, 6))
                    nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 41, 10))
                    Exit Do

                ' bNewBabel is not reset each pass. If the error call returns, the previous value
                ' decides whether a batch is created from this line.
                Case Else
                    BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-005", "", "", "", 0)

            End Select

            If bNewBatch Then
                sImportLineBuffer = ReadRecords.ReadABA_AustraliaRecord(oFile)
            End If

            If bNewBabel Then
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bNewBatchBecauseOfSpecial = True
            End If

        Loop

        ' Add Invoice amount
        Me.AddInvoiceAmountOnBabelFile()

    End Function
    ''' <summary>
    ''' "$$AAP" and "AHDR" lines are consumed at the file level. "ZTRL" ends reading. Any other line
    ''' starts a batch that imports from that line.
    ''' </summary>
    Private Function ReadSolrotixCanadaSalary() As Boolean

        Dim oBatch As Batch
        Dim bNewBatchBecauseOfSpecial, bNewBabel, bNewBatch As Boolean

        sImportLineBuffer = ReadRecords.ReadSolrotixCanadaSalaryRecord(oFile)

        Do While Not oFile.AtEndOfStream

            iImportFormat = BabelFiles.FileType.SolrotixCanadaSalary

            bNewBatch = False

            If Left$(sImportLineBuffer, 5) = "$$AAP" Then
                ' First record

                bNewBabel = False
                bNewBatch = True

            ElseIf Mid$(sImportLineBuffer, 7, 4) = "AHDR" Then
                bFileFromBank = False

                sStatusCode = "00"
                ' Header columns: 21–50 hold the sender and 62–64 hold the currency, which is
                ' stored on oCargo for the batches that follow.
                sIDENT_Sender = Mid$(sImportLineBuffer, 21, 30)
                oCargo.MONCurrency = Mid$(sImportLineBuffer, 62, 3)
                bNewBatch = True
                bNewBabel = False

            ElseIf Mid$(sImportLineBuffer, 7, 4) = "ZTRL" Then
                ' CONTROL TOTAL
                ' - number of transactions
                nNo_Of_Transactions = Val(Mid$(sImportLineBuffer, 28, 6))
                ' - amount

                nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 27, 14))
                ' Reading stops at the control record, so nothing after it is parsed.
                Exit Do

            Else
                bNewBatch = False
                bNewBabel = True

            End If

            If bNewBatch Then
                sImportLineBuffer = ReadRecords.ReadSolrotixCanadaSalaryRecord(oFile)
            End If

            If bNewBabel Then
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bNewBatchBecauseOfSpecial = True
            End If

        Loop

        Me.AddInvoiceAmountOnBabelFile()


    End Function
    ''' <summary>
    ''' There is no loop condition, so the AtEndOfStream checks inside the loop end it.
    ''' Two-character record types drive the dispatch. The "09" summary both sets totals and
    ''' post-processes the payments of the latest batch.
    ''' </summary>
    Private Function ReadAutogiro_Bankgirot(Optional ByRef bKeepKID As Boolean = True) As Boolean

        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim bNewBatchBecauseOfSpecial, bNewBabel, bNewBatch As Boolean
        Dim lPayCounter As Integer
        Dim nPaySum As Double
        Dim nNoOfInvoices As Double
        Dim nNoOfTransactions As Double

        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        Do

            bNewBatch = False

            Select Case Mid$(sImportLineBuffer, 1, 2)

                Case "01" ' First command
                    ' Either layout is accepted: "AUTOGIRO9900" in columns 11–22, or a line
                    ' starting "01AUTOGIRO". Anything else raises error 11020 with its LRS text.
                    If Mid$(sImportLineBuffer, 11, 12) <> "AUTOGIRO9900" And UCase(Mid$(sImportLineBuffer, 1, 10)) <> "01AUTOGIRO" Then
                        Err.Raise(11020, "ReadAutogiro_Bankgirot", LRS(11020, oCargo.FilenameIn, Nothing, Nothing))
                    End If
                    ' In the AUTOGIRO9900 layout the date is YYYYMMDD in columns 3–10 and the
                    ' sender is in 19–22. Otherwise the date sits in columns 25–32 and no sender
                    ' is set. CInt throws if these columns are not numeric.
                    If Mid$(sImportLineBuffer, 11, 12) = "AUTOGIRO9900" Then
                        dDATE_Production = DateSerial(CInt(Mid$(sImportLineBuffer, 3, 4)), CInt(Mid$(sImportLineBuffer, 7, 2)), CInt(Mid$(sImportLineBuffer, 9, 2)))
                        sIDENT_Sender = Mid$(sImportLineBuffer, 19, 4)
                    Else
                        dDATE_Production = DateSerial(CInt(Mid$(sImportLineBuffer, 25, 4)), CInt(Mid$(sImportLineBuffer, 29, 2)), CInt(Mid$(sImportLineBuffer, 31, 2)))
                        sIDENT_Sender = ""
                    End If
                    sIDENT_Receiver = Mid$(sImportLineBuffer, 63, 6)

                    ' Legg inn ny class ved neste post3
                    bNewBatch = False
                    bNewBabel = True

                ' A "15" record is only skipped. The next line is read, but no batch is created.
                Case "15" ' Start ny account

                    bNewBatch = True
                    bNewBabel = False

                ' "32" and "82" each open a batch that imports from the current line.
                Case "32", "82" ' New ClientNo

                    bNewBatch = False
                    bNewBabel = True

                Case "09" ' Summarypost, added totalamount to BabelFile

                    ' Add lineamount - fillerfields
                    nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 57, 12)) - Val(Mid$(sImportLineBuffer, 29, 12))
                    ' The file total is the value in columns 57–68 minus the value in 29–40. It is
                    ' used as both invoice and transferred amount, and the flags mark both as set.
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    bAmountSetInvoice = True
                    bAmountSetTransferred = True

                    ' The count adds the two 6-digit fields at columns 41 and 47. This local is
                    ' later used only in the RALNEBEX branch, where it is recomputed.
                    nNoOfTransactions = Val(Mid$(sImportLineBuffer, 41, 6)) + Val(Mid$(sImportLineBuffer, 47, 6))

                    '21.07.2005 - Kan fjerne Payment for RALNEBEX-filer

                    oBatch = Batches(Batches.Count)
                    ' Walking from the last payment to the first keeps Remove by index from
                    ' shifting payments not yet visited. Only the most recently added batch is
                    ' processed.
                    For lPayCounter = oBatch.Payments.Count To 1 Step -1

                        oPayment = oBatch.Payments(lPayCounter)
                        nNoOfInvoices = nNoOfInvoices + oPayment.Invoices.Count
                        nPaySum = nPaySum + oPayment.MON_InvoiceAmount

                        ' Payments with a non-empty REF_Bank2 are removed for RALNEBEX. Otherwise
                        ' they are kept with all amounts zeroed, and the original amount is saved
                        ' first because it is lost after zeroing.
                        If vb_Utils.EmptyString(oPayment.REF_Bank2) = False Then

                            If sSpecial = "RALNEBEX" Then

                                oBatch.Payments.Remove(lPayCounter)

                            Else
                                oPayment.MON_OriginallyPaidAmount = oPayment.MON_InvoiceAmount
                                oPayment.MON_InvoiceAmount = 0
                                oPayment.MON_TransferredAmount = 0

                                For Each oInvoice In oPayment.Invoices
                                    oInvoice.MON_InvoiceAmount = 0
                                    oInvoice.MON_TransferredAmount = 0
                                Next

                            End If
                        End If
                    Next lPayCounter
                    nNoOfInvoices = 0
                    nPaySum = 0

                    ' A batch left with no payments, for example when RALNEBEX removed all of
                    ' them, is dropped from the file.
                    If oBatch.Payments.Count = 0 Then
                        Batches.Remove(Batches.Count)
                    End If

                    ' After a summary record the reader either stops at end of stream or reads the
                    ' next record.
                    If oFile.AtEndOfStream Then
                        Exit Do
                    End If

                    bNewBatch = True
                    bNewBabel = False

                Case Else

                    BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-009", "", "", "", 0)

            End Select

            ' This check comes before batch creation, so a "32"/"82" record that is the file's
            ' last line is dispatched but opens no batch.
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            If bNewBatch Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If

            If bNewBabel Then
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                bNewBatchBecauseOfSpecial = True

                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            End If

        Loop

        ' For RALNEBEX the totals taken from the "09" record are discarded and rebuilt from the
        ' payments left after removal. The transaction count becomes the number of remaining
        ' payments.
        If sSpecial = "RALNEBEX" Then
            ' Set Batch- and Babelfile-amount = 0
            nNoOfTransactions = 0
            For Each oBatch In Me.Batches
                ' Each batch's invoice amount is cleared before AddInvoiceAmountOnBatch runs, and
                ' the result is copied to the transferred amount.
                oBatch.MON_InvoiceAmount = 0
                oBatch.AddInvoiceAmountOnBatch()
                oBatch.MON_TransferredAmount = oBatch.MON_InvoiceAmount

                ' Accumulate numer of payments
                nNoOfTransactions = nNoOfTransactions + oBatch.Payments.Count
            Next oBatch
            nNo_Of_Transactions = nNoOfTransactions
            ' The file totals are cleared before the two Add calls rebuild them from the batches.
            nMON_InvoiceAmount = 0
            nMON_TransferredAmount = 0
            Me.AddInvoiceAmountOnBabelFile()
            Me.AddTransferredAmountOnBabelFile()

        End If

    End Function
    ''' <summary>
    ''' Processes an IDoc-style flat file whose segment name is the trimmed first 10 characters.
    ''' bNewBatch defaults to True each pass, so unlisted segments are skipped by reading the next
    ''' line. bNewBabel is changed only by the two validated segments.
    ''' </summary>
    Private Function ReadSAP_PAYEXT_PEXR2002(Optional ByVal bKeepKID As Boolean = True) As Boolean

        Dim oBatch As Batch
        Dim bNewBatchBecauseOfSpecial, bNewBabel, bNewBatch As Boolean
        Dim sTmp As String

        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        Do

            bNewBatch = True

            sTmp = Trim(Mid$(sImportLineBuffer, 1, 10))

            Select Case sTmp

                Case "EDI_DC40" ' First command
                    ' The control record must carry "PEXR2002" at columns 40–47 and "PAYEXT" at
                    ' 100–105. Otherwise error 11021 is raised.
                    If Mid$(sImportLineBuffer, 40, 8) <> "PEXR2002" Or Mid$(sImportLineBuffer, 100, 6) <> "PAYEXT" Then
                        Err.Raise(11021, "ReadSAP_PAYEXT_PEXR2002", LRS(11021, oCargo.FilenameIn, Nothing, Nothing))
                    End If
                    ' The production date is YYYYMMDD in columns 379–386.
                    dDATE_Production = DateSerial(CInt(Mid$(sImportLineBuffer, 379, 4)), CInt(Mid$(sImportLineBuffer, 383, 2)), CInt(Mid$(sImportLineBuffer, 385, 2)))

                    ' Legg inn ny class ved neste post3
                    bNewBatch = True
                    bNewBabel = False

                Case "E2IDKU1" ' Startpost øverst, forretningspartner
                    ' The E2IDKU1 segment must contain "PEXEXTENDED PAYMENT ORDER" at columns
                    ' 64–88. It is then passed unread-ahead to a new batch.
                    If Mid$(sImportLineBuffer, 64, 25) <> "PEXEXTENDED PAYMENT ORDER" Then
                        Err.Raise(11021, "ReadSAP_PAYEXT_PEXR2002", LRS(11021, oCargo.FilenameIn, Nothing, Nothing))
                    End If

                    bNewBatch = False
                    bNewBabel = True

                Case "E2IDB02002", "E2IDPU1", "E2IDKU3002", "E2IDKU5", "E2IDPU5", "E2EDKA1003", "E2IDB02002"
                    ' Startpost for ny batch, betalingsoversikt

                Case Else
                    ' Lese forbi etc


            End Select

            ' End of stream is tested before the next read, so the line already in the buffer is
            ' the last one dispatched.
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            If bNewBatch Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If

            If bNewBabel Then
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                bNewBatchBecauseOfSpecial = True
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            End If

        Loop


    End Function
    ''' <summary>
    ''' Reads spreadsheet rows as ';'-joined lines. One optional header row and one possibly empty
    ''' row are skipped, then batches are created until Batch.Import returns "" or "ERROR".
    ''' </summary>
    Private Function ReadDnBNOR_Connect_Test() As Boolean

        Dim oBatch As Batch
        Dim bNewBatch As Boolean

        sImportLineBuffer = ReadRecords.ReadLineFromExcel(oXLWSheet, 42, 99999999)   ' Don't need a column-value in recognizing new ROW
        ' A row starting with "FromAccount" is a header. The row after it is also skipped when
        ' vb_Utils.xDelim gives an empty value for its position 4.
        If Left(sImportLineBuffer, 11) = "FromAccount" Then
            sImportLineBuffer = ReadRecords.ReadLineFromExcel(oXLWSheet, 42, 99999999)
            If vb_Utils.EmptyString(vb_Utils.xDelim(sImportLineBuffer, ";", 4, "", "", "")) Then
                sImportLineBuffer = ReadRecords.ReadLineFromExcel(oXLWSheet, 42, 99999999)
            End If
        End If
        bFileFromBank = False

        ' The message number comes from position 39 of the first data row, with '"' passed as the
        ' quote character.
        sEDI_MessageNo = vb_Utils.xDelim(sImportLineBuffer, ";", 39, Chr(34), "", "")

        Do

            bNewBatch = False

            bFileFromBank = False

            sStatusCode = "00"

            ' Legg hele posten inn på en batch
            oBatch = oBatches.Add("")
            oBatch.objXLSheet = oXLWSheet
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            ' Each batch consumes rows from the sheet, and the returned line feeds the next batch.
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bNewBatch = False

            ' Test if we reached more or less EOF
            If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

        Loop

        Me.AddInvoiceAmountOnBabelFile()

    End Function
    ''' <summary>
    ''' Each order starts with "MH00" and ends with "MT00". A header opens a batch on its own line.
    ''' A trailer adds its totals, and reading continues only when the next record is another
    ''' "MH00".
    ''' </summary>
    Private Function ReadGirodirekt_Plusgiro() As Boolean

        ' Giromat
        Dim oBatch As Batch
        Dim bNewBatch As Boolean


        bFileFromBank = False

        ' Batch er definert som 1 oppdrag (oppdragstypen gir hvilke poster
        ' vi kan ha under)
        sStatusCode = "00"

        sImportLineBuffer = ReadRecords.ReadGiroDirektRecord(oFile)

        Do

            bNewBatch = False

            Select Case Left$(sImportLineBuffer, 4)

                Case "MH00" ' Første post i et oppdrag
                    ' Header columns: 13–22 hold the sender, 35–44 the account (trimmed) and 45–47
                    ' the currency, all stored before the batch imports the order.
                    sIDENT_Sender = Mid$(sImportLineBuffer, 13, 10)
                    oCargo.I_Account = Trim$(Mid$(sImportLineBuffer, 35, 10))
                    oCargo.MONCurrency = Mid$(sImportLineBuffer, 45, 3)

                    oCargo.StatusCode = "00"
                    sStatusCode = oCargo.StatusCode

                    oBatch = oBatches.Add("")
                    oBatch.objFile = oFile
                    oBatch.VB_Profile = oProfile
                    oBatch.ImportFormat = iImportFormat
                    oBatch.StatusCode = sStatusCode
                    sImportLineBuffer = oBatch.Import(sImportLineBuffer)

                    bNewBatch = False

                Case "MT00" ' Totalpost for oppdraget
                    bAmountSetInvoice = True
                    bAmountSetTransferred = True
                    ' The transaction count is added to the running count, while the amount
                    ' replaces the earlier value. Reading goes on only when the next record starts
                    ' another order.
                    nNo_Of_Transactions = nNo_Of_Transactions + Val(Mid$(sImportLineBuffer, 30, 7))
                    nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 37, 15))
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    ' CStr(Val(...)) drops leading zeros, so a receiver field of "00001234"
                    ' becomes "1234". The file ID in columns 60–65 is treated the same way.
                    sIDENT_Receiver = CStr(Val(Mid$(sImportLineBuffer, 52, 8)))
                    sFile_ID = CStr(Val(Mid$(sImportLineBuffer, 60, 6)))

                    ' The record after a trailer is read here. Any type other than "MH00",
                    ' including an empty line at end of file, ends the loop.
                    sImportLineBuffer = ReadRecords.ReadGiroDirektRecord(oFile)
                    If Left$(sImportLineBuffer, 4) <> "MH00" Then
                        Exit Do
                    End If

            End Select

            If bNewBatch Then
                sImportLineBuffer = ReadRecords.ReadGiroDirektRecord(oFile)
            End If

            If oFile.AtEndOfStream Then
                Exit Do
            End If

        Loop
        ' Add Invoice amount
        Me.AddInvoiceAmountOnBabelFile()

    End Function
    ''' <summary>
    ''' Treats the file as bank-originated, with status "02". An optional "Gardavex" header line is
    ''' skipped, then batches are created until the returned line is empty, "ERROR", or contains
    ''' "TOTAL" in any letter case.
    ''' </summary>
    Private Function ReadGardavex_Ralvinex() As Boolean

        Dim oBatch As Batch
        Dim bNewBatch As Boolean

        ' There will only be 1 record at this level, header-record

        ' Gardavex-file !!

        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        ' A first line containing "Gardavex" in any case is skipped as a header.
        If InStr(1, sImportLineBuffer, "Gardavex", vbTextCompare) > 0 Then
            ' skip head
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        End If
        Do

            bFileFromBank = True

            sStatusCode = "02"

            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bNewBatch = False

            ' Test if we reached more or less EOF
            If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
            ' A line containing "TOTAL" ends reading and is not imported.
            If InStr(1, sImportLineBuffer, "TOTAL", vbTextCompare) > 0 Then
                Exit Do
            End If

        Loop

        ' Both the invoice and the transferred file totals are rebuilt from the imported batches.
        Me.AddInvoiceAmountOnBabelFile()

        Me.AddTransferredAmountOnBabelFile()

    End Function

End Class
