Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.IO
Imports System.Collections.Generic
Imports valdeNia.BabelFiles
Imports valdeNia.DataAccess
Imports valdeNia.Payment
Imports valdeNia.BabelFile
Partial Class BabelFile


    Public Function Import() As Short
        Dim lReturnValue As Short
        Dim retString As String
        Dim oBatch As Batch
        Dim bFileHasContent As Boolean
        Dim bOKToImport As Boolean
        Dim iNoOfBatches As Short
        Dim bContinueReading As Boolean = True

        Try
            ' These formats have no input file, so the length check, CanParseFile and
            ' OpenInputFile are all skipped.
            If Me.iImportFormat = valdeNia.BabelFiles.FileType.Database Or Me.iImportFormat = valdeNia.BabelFiles.FileType.Connect_WCF_Remit Or Me.iImportFormat = BabelFiles.FileType.Visma_Database Then
                bContinueReading = False
            End If

            'Local variables initialisation
            lReturnValue = 0
            bFileHasContent = True
            bOKToImport = True
            iNoOfBatches = 1

            If bContinueReading Then
                ' An empty file gives "NORECORDS" and a return of 0 without opening anything.
                ' FileLen throws for a missing file, which ends in the general catch.
                If FileLen(Me.FilenameIn) = 0 Then
                    bOKToImport = False
                    retString = "NORECORDS"
                    iNoOfBatches = 0
                    bFileHasContent = False
                End If
            End If

            If bFileHasContent Then
                oFs = New Scripting.FileSystemObject 'Instantiate file system object

                If bContinueReading Then
                    If CanParseFile() = False Then
                        ' Returning here still runs Finally, which releases oFile and oFs.
                        Return lReturnValue
                    End If
                End If

                If Me.iImportFormat = BabelFiles.FileType.Excel_XLS Or Me.iImportFormat = BabelFiles.FileType.Australia_Excel_XLS Or Me.iImportFormat = BabelFiles.FileType.BankAxess_DebitCard_XLS Or Me.iImportFormat = BabelFiles.FileType.Vipps_Excel Or Me.iImportFormat = valdeNia.BabelFiles.FileType.Excel_Incoming_DIV Or Me.iImportFormat = BabelFiles.FileType.LansaliaSingapore Or Me.iImportFormat = BabelFiles.FileType.CyroraExcel_XLS Or Me.iImportFormat = BabelFiles.FileType.Ralvador_Wages Or Me.iImportFormat = BabelFiles.FileType.DnBNOR_Connect_Test Or Me.iImportFormat = BabelFiles.FileType.LansaliaSingaporeG3 Or Me.iImportFormat = BabelFiles.FileType.Confide_Excel Or Me.iImportFormat = BabelFiles.FileType.Quatavia Or Me.iImportFormat = BabelFiles.FileType.Vipps_Nets Then
                    ' XokNET 29.09.2011 MUST do a check on File-Format here (LansaliaSingapore)
                    ' A LansaliaSingapore file could be either excel- or tabseparated. Check for that here:
                    If Me.iImportFormat = BabelFiles.FileType.LansaliaSingapore Or Me.ImportFormat = BabelFiles.FileType.LansaliaSingaporeG3 Then
                        If sSpecial = "TAB_SEPARATED" Then
                            bExcelFile = False
                        Else
                            bExcelFile = True
                        End If
                    Else
                        bExcelFile = True
                    End If
                Else
                    bExcelFile = False
                End If
                ' For the Pain, Camt and Auth formats below, OpenInputFile is not called, so oFile
                ' stays Nothing for them.
                If Me.iImportFormat = valdeNia.BabelFiles.FileType.Pain002 Or Me.iImportFormat = valdeNia.BabelFiles.FileType.Pain002_Rejected Then
                    bContinueReading = False
                End If
                If Me.iImportFormat = BabelFiles.FileType.Camt054 Or Me.iImportFormat = BabelFiles.FileType.Camt054_Incoming Or Me.iImportFormat = BabelFiles.FileType.Camt054_Outgoing Or Me.iImportFormat = BabelFiles.FileType.Camt054_Merged Then
                    bContinueReading = False
                End If
                If Me.iImportFormat = BabelFiles.FileType.Camt053 Or Me.iImportFormat = BabelFiles.FileType.Camt053_Incoming Or Me.iImportFormat = BabelFiles.FileType.Camt053_Outgoing Then
                    bContinueReading = False
                End If
                If Me.iImportFormat = BabelFiles.FileType.Auth001 Then
                    bContinueReading = False
                End If

                If bContinueReading Then
                    If OpenInputFile() = False Then
                        Return lReturnValue
                    End If
                End If

                ' This must run before FileSetup_ID remaps the ID, since after the next line the
                ' value may no longer be -1.
                If Me.iFileSetup_ID = -1 Then
                    Me.bProfileInUse = False
                End If
                Me.iFileSetup_ID = resource.FileSetup_ID(Me.iFileSetup_ID)
                If Me.bEDI_Format Then
                    If bLog And Not vb_Utils.RunTime() Then
                        oBabelLog.Heading = "PelnoVik Warning: Før translateEDIFile"
                        oBabelLog.AddLogEvent("OK", 4)
                    End If
                    'translateEDIFile takes care of IsProfileset and ProfileInUse
                    If Me.TranslateEDIFile() = False Then
                        lReturnValue = 0
                        Return lReturnValue
                    End If
                    If bLog And Not vb_Utils.RunTime() Then
                        oBabelLog.Heading = "PelnoVik Warning: Etter translateEDIFile"
                        oBabelLog.AddLogEvent("OK", 4)
                    End If
                End If

                Try
                    retString = Me.ReadFile()
                Finally

                ' The workbook is closed before Excel quits. The culture is restored only when an
                ' Excel instance existed.
                oXLWSheet = Nothing
                If Not oXLWBook Is Nothing Then
                    oXLWBook.Close()
                    oXLWBook = Nothing
                End If

                If Not appExcel Is Nothing Then
                    appExcel.Quit()
                    appExcel = Nothing

                    If oCargo.Special = "RENVATOR" Then
                        ' Sett culture to oldCi
                        System.Threading.Thread.CurrentThread.CurrentCulture = oldCI
                    Else
                        ' Sett culture back to original - just in case
                        System.Threading.Thread.CurrentThread.CurrentCulture = OldCulture
                    End If
                End If
                End Try

            End If

            '-------------------------------------------------------------------------
            'The next section will run no code if not an EDI file
            'If the file is an EDI file it will free some objects
            'that can't be free'ed in the routines where they were used
            If bEDI_Format Then
                If Not oEDIMappingDocument Is Nothing Then
                    oEDIMappingDocument = Nothing
                End If

                If Not oEDIMapping Is Nothing Then
                    oEDIMapping = Nothing
                End If

                If Not oXMLDoc Is Nothing Then
                    oXMLDoc = Nothing
                End If
            End If

            'Check if dates are set
            If bFileHasContent Then
                ' "19900101" marks a production date that was never set. It is replaced by today
                ' for the file, and by Now in the same string form for each batch.
                If vb_Utils.DateToString(dDATE_Production) = "19900101" Then
                    dDATE_Production = Today
                End If

                For Each oBatch In Me.Batches   ' Loop through all batches
                    If oBatch.DATE_Production = "19900101" Then
                        oBatch.DATE_Production = vb_Utils.DateToString(Now)
                    End If
                Next
            End If

            ' The result is -1 on "ERROR", 0 on "NORECORDS", and otherwise iNoOfBatches. That
            ' value is only ever 1 or 0 here and does not count the batches that were created.
            If retString = "ERROR" Then
                lReturnValue = -1
            ElseIf retString = "NORECORDS" Then
                lReturnValue = 0
            Else
                lReturnValue = iNoOfBatches
            End If

            'Added 21.04.2014 to reset userdefined accounts (@XYZ) to the chosen account used in file
            resource.CheckAccountNo("@XYZ", "", oProfile, False)

        Catch exp1 As PaymentException

            ' Chars 6 and 7 are taken as a five-character code, a separator and a space, so
            ' "12345: Bad record" keeps "Bad record". This catch must stay before the general one,
            ' or that one would take these exceptions.
            If bERR_UseErrorObject = False Then
                '14.03.2006 Added the next IF. Just want the user_defined message sERR_Message
                '           without the "xxyyy - " part
                If Mid(exp1.Message, 6, 1) = ":" Or Mid(exp1.Message, 6, 1) = "-" Then
                    sERR_Message = Mid(exp1.Message, 8)
                Else
                    sERR_Message = exp1.Message
                End If
                lReturnValue = 0
            Else
                Throw
            End If

        Catch exp As Exception

            ' The leading five-character code is saved as the error number when numeric, e.g.
            ' "10010: ..." gives 10010. The PaymentException branch does not set it.
            If IsNumeric(Left(exp.Message, 5)) Then
                lERR_Number = Val(Left(exp.Message, 5))
            End If
            If bERR_UseErrorObject = False Then
                If Mid(exp.Message, 6, 1) = ":" Or Mid(exp.Message, 6, 1) = "-" Then
                    sERR_Message = Mid(exp.Message, 8)
                Else
                    sERR_Message = exp.Message
                End If
                lReturnValue = 0
            Else
                Throw
            End If
        Finally
            'The next section will run no code if not an EDI file
            'If the file is an EDI file it will free some objects
            'that can't be free'ed in the routines where they were used

            If Me.bEDI_Format Then
                If Not oEDIMappingDocument Is Nothing Then
                    oEDIMappingDocument = Nothing
                End If
                If Not oEDIMapping Is Nothing Then
                    oEDIMapping = Nothing
                End If
            End If
            ' oFile is Nothing when no input file was opened, so Close is only called on a stream
            ' that was opened.
            If oFile Is Nothing Then
                'Do nothing
            Else
                oFile.Close()
                oFile = Nothing
            End If
            oFs = Nothing
        End Try

        Return lReturnValue

    End Function


    Private Function ReadTelepayFile() As Boolean
        Dim oBatch As Batch
        Dim bContinue As Boolean
        Dim bEOF As Boolean
        Dim bReturnValue As Boolean
        Dim bOK As Boolean

        ' The bank is only taken from the profile's file setup when it is still unknown and a
        ' profile is in use.
        If Me.eBank = BabelFiles.Bank.No_Bank_Specified Then
            'Have to find out what format we have!
            If Me.bProfileInUse Then
                Me.eBank = oProfile.FileSetups(Me.iFileSetup_ID).Bank_ID
            End If
        End If

        oCargo.Bank = eBank

        'The next statement reads the first record for this batch and sets the import line buffer pointer.
        If Me.oCargo.Special = "RALNOTIX" Then
            sImportLineBuffer = valdeNia.ReadRecords.ReadTelepayRalnotixRecord(oFile, False)
        Else
            sImportLineBuffer = valdeNia.ReadRecords.ReadTelepayRecord(oFile, False)
        End If

        bEOF = False  'End of file. Stops the outer (file) loop when it becomes true.

        Do

            bContinue = False 'Experimental
            ' The record type is in positions 41 to 48. A blank type also covers the empty buffer
            ' at the end of the file.
            Select Case Trim$(Mid$(sImportLineBuffer, 41, 8))  'Is it info, dd or transfer?
                Case "BETFOR00"  '--- Info record ---
                    ' An "I" at position 8 means the file is going to the bank. Any other value
                    ' counts as coming from the bank.
                    If Mid$(sImportLineBuffer, 8, 1) = "I" Then
                        bFileFromBank = False  'Comes from Telepay to bank
                    Else
                        bFileFromBank = True 'Comes from bank to Telepay
                    End If
                    'Save the status code
                    sStatusCode = Mid(sImportLineBuffer, 4, 2)

                    oBatch = oBatches.Add("")
                    oBatch.objFile = oFile
                    oBatch.VB_Profile = oProfile
                    oBatch.ImportFormat = iImportFormat
                    ' oBatch.Import consumes its own records and returns the first line it did not
                    ' use. bContinue stays False so that line is classified on the next pass
                    ' without a new read.
                    sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                    bContinue = False
                Case "BETFOR99"  '--- End of transfer record ---
                    bContinue = True 'Read the next record
                Case ""  '--- End of file record ---
                    'File is damaged, but OK if some batches are present
                    GoTo EndTransAndFile
                Case Else
                    ' An unknown record type is reported with code "10010-001", then totals are
                    ' taken from the batches read so far.
                    BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-001", "", "", "", 0)
                    GoTo EndTransAndFile
            End Select

            If bEOF Then
                GoTo EndTransAndFile
            End If

            If bContinue Then
                If Me.oCargo.Special = "RALNOTIX" Then
                    sImportLineBuffer = valdeNia.ReadRecords.ReadTelepayRalnotixRecord(oFile, False)
                Else
                    sImportLineBuffer = valdeNia.ReadRecords.ReadTelepayRecord(oFile, False)
                End If
            End If
            ' The end-of-stream flag is only tested at the top of the next pass, after the line
            ' just read has gone through the Select, so the last record is still handled once
            ' before the loop leaves.
            If oFile.AtEndOfStream = True Then
                bEOF = True
            End If
            'Loop until no more records are present
        Loop

EndTransAndFile:

        ' XNET 15.05.2013 - go here for Norwegian bank (STATUSCODE 00) or VISMA norway (STATUSCODE 01)
        If (sStatusCode = "00" And bFileFromBank = False) Or Me.StatusCode = "01" Then
            bOK = AddInvoiceAmountOnBabelFile()
        Else
            bOK = AddInvoiceAmountOnBabelFile()
            bOK = AddTransferredAmountOnBabelFile()
        End If

        Return bReturnValue

    End Function

    ''' <summary>
    ''' "LINE80" takes precedence over TelepayType "+". The same choice is repeated when reading
    ''' further records, so both reads use one reader.
    ''' </summary>
    Private Function ReadTelepay2File(Optional ByRef TelepayType As String = "") As Boolean
        Dim oBatch As Batch
        Dim bContinue As Boolean
        Dim bEOF As Boolean
        Dim bReturnValue As Boolean
        Dim bOK As Boolean

        If Me.eBank = BabelFiles.Bank.No_Bank_Specified Then
            'Have to find out what format we have!
            If Me.bProfileInUse Then
                Me.eBank = oProfile.FileSetups(Me.iFileSetup_ID).Bank_ID
            End If
        End If

        oCargo.Bank = eBank

        'The next statement reads the first record for this batch and sets the import line buffer pointer.
        If Me.oCargo.Special = "LINE80" Then
            'Revert to old way of reading the file
            sImportLineBuffer = valdeNia.ReadRecords.ReadTelepayRecord(oFile, True)
        ElseIf TelepayType = "+" Then
            ' XNET 24.03.2011 added
            sImportLineBuffer = valdeNia.ReadRecords.ReadTelepayPlusRecord(oFile)
        Else
            sImportLineBuffer = valdeNia.ReadRecords.ReadTelepayRecord(oFile, False)
        End If

        bEOF = False  'End of file. Stops the outer (file) loop when it becomes true.

        Do

            bContinue = False 'Experimental
            Select Case Trim$(Mid$(sImportLineBuffer, 41, 8))  'Is it info, dd or transfer?
                Case "BETFOR00"  '--- Info record ---
                    If Mid$(sImportLineBuffer, 8, 1) = "I" Then
                        bFileFromBank = False  'Comes from Telepay to bank
                    Else
                        bFileFromBank = True 'Comes from bank to Telepay
                    End If
                    sStatusCode = Mid(sImportLineBuffer, 4, 2)
                    ' A status "00" header with "R" at position 8 is changed to "01". Because "R"
                    ' is not "I", the file also counts as from the bank, and the totals below then
                    ' add only the invoice amount.
                    If sStatusCode = "00" Then
                        If Mid$(sImportLineBuffer, 8, 1) = "R" Then
                            ' XNET 24.03.2011 changed this check; they use R; get error in first batch if we don't stop that
                            '     and also if we don't change status
                            sStatusCode = "01"
                        End If
                    End If
                    oBatch = oBatches.Add("")
                    oBatch.objFile = oFile
                    oBatch.VB_Profile = oProfile
                    oBatch.ImportFormat = iImportFormat
                    sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                    bContinue = False
                Case "BETFOR99"  '--- End of transfer record ---
                    bContinue = True 'Read the next record
                Case ""  '--- End of file record ---
                    'File is damaged, but OK if some batches are present
                    GoTo EndTransAndFile
                Case Else
                    BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-001", "", "", "", 0)
                    GoTo EndTransAndFile
            End Select

            If bEOF Then
                GoTo EndTransAndFile
            End If

            If bContinue Then
                If Me.oCargo.Special = "LINE80" Then
                    sImportLineBuffer = valdeNia.ReadRecords.ReadTelepayRecord(oFile, True)
                Else
                    If TelepayType = "+" Then
                        ' XNET 24.03.2011 added
                        sImportLineBuffer = valdeNia.ReadRecords.ReadTelepayPlusRecord(oFile)

                    Else
                        sImportLineBuffer = valdeNia.ReadRecords.ReadTelepayRecord(oFile, False)
                    End If

                End If
            End If
            If oFile.AtEndOfStream = True Then
                bEOF = True
            End If
            'Loop until no more records are present
        Loop

EndTransAndFile:

        ' XNET 15.05.2013 - go here for Norwegian bank (STATUSCODE 00) or VISMA norway (STATUSCODE 01)
        If (sStatusCode = "00" And bFileFromBank = False) Or Me.StatusCode = "01" Then
            bOK = AddInvoiceAmountOnBabelFile()
        Else
            bOK = AddInvoiceAmountOnBabelFile()
            bOK = AddTransferredAmountOnBabelFile()
        End If

        Return bReturnValue

    End Function

    Private Function ReadDirremFile() As Boolean
        Dim oBatch As Batch
        Dim bContainsTransactions, bReturnValue As Boolean
        Dim bBatchImported As Boolean
        Dim oImportedLine As ImportedLine
        Dim nAppendNoOfTrans As Double
        Dim sTempImportLineBuffer As String

        nAppendNoOfTrans = 0

        ' 1st record
        sImportLineBuffer = valdeNia.ReadRecords.ReadDirremRecord(oFile)


        ' The loop stops as soon as the stream is exhausted, even if sImportLineBuffer holds a
        ' line read on the last pass.
        Do While oFile.AtEndOfStream = False

            ' The format is chosen again for each line, so the batch gets AutoGiro or Dirrem based
            ' on the line that is current when it is created.
            If Left(sImportLineBuffer, 4) = "NY01" Or Left(sImportLineBuffer, 4) = "NY02" Then
                iImportFormat = BabelFiles.FileType.AutoGiro
            Else
                iImportFormat = BabelFiles.FileType.Dirrem
            End If

            bContainsTransactions = False

            Select Case Mid(sImportLineBuffer, 7, 2)
                Case "10"
                    ' NO: .10 = Batchstart
                    If Mid$(sImportLineBuffer, 9, 8) = "00008080" Then
                        bFileFromBank = True
                        sStatusCode = "02"
                    Else
                        bFileFromBank = False
                        sStatusCode = "00"
                    End If
                    'Special for DNBMULTIKONTO
                    If sSpecial = "DNBMULTIKONTO" Then
                        bFileFromBank = False
                        sStatusCode = "00"
                    End If
                    ' The file ID is in positions 17 to 23, the sender in 9 to 16 and the receiver
                    ' in 24 to 31 of the batch start record.
                    sFile_ID = Mid(sImportLineBuffer, 17, 7)

                    ' Find sender from the upperlocation in file
                    sIDENT_Sender = Mid(sImportLineBuffer, 9, 8)
                    'Find receiver from the upperlocation in file
                    sIDENT_Receiver = Mid$(sImportLineBuffer, 24, 8)

                    ' Every line from the batch start up to the first NY04 is copied to
                    ' ImportedLines with qualifier 1. The batch start line itself is stored first.
                    Do While Mid(sImportLineBuffer, 1, 4) <> "NY04"
                        oImportedLine = oCargo.ImportedLines.Add("")
                        oImportedLine.Text = sImportLineBuffer
                        oImportedLine.Qualifier = 1
                        sImportLineBuffer = valdeNia.ReadRecords.ReadDirremRecord(oFile)
                        ' A NY000010 line is kept aside until the next line is read. It is stored
                        ' only when NY01 follows; otherwise the inner loop ends without storing
                        ' it.
                        If Mid(sImportLineBuffer, 1, 8) = "NY000010" Then
                            'Append this one before aborting
                            sTempImportLineBuffer = sImportLineBuffer
                            sImportLineBuffer = valdeNia.ReadRecords.ReadDirremRecord(oFile)
                            If Mid(sImportLineBuffer, 1, 4) <> "NY01" Then
                                bContainsTransactions = False
                                Exit Do
                            Else
                                oImportedLine = oCargo.ImportedLines.Add("")
                                oImportedLine.Text = sTempImportLineBuffer
                                oImportedLine.Qualifier = 1
                            End If
                        Else
                            ' Changed 28.01.2010
                            If Mid(sImportLineBuffer, 1, 4) <> "NY04" And Mid(sImportLineBuffer, 1, 4) <> "NY01" Then
                                nAppendNoOfTrans = nAppendNoOfTrans + 1
                            End If
                        End If

                        ' A NY000089 line that is the last in the stream is stored here, because
                        ' the outer loop would not see it again.
                        If Mid(sImportLineBuffer, 1, 8) = "NY000089" Then
                            If oFile.AtEndOfStream = True Then
                                oImportedLine = oCargo.ImportedLines.Add("")
                                oImportedLine.Text = sImportLineBuffer
                                oImportedLine.Qualifier = 1
                                Exit Do
                            End If
                        End If
                    Loop

                    ' Delete batch without any transactions
                    If Mid(sImportLineBuffer, 1, 4) <> "NY01" Then
                        If Mid(oCargo.ImportedLines.Item(oCargo.ImportedLines.Count).Text, 1, 8) = "NY000010" Then
                            oCargo.ImportedLines.Remove(oCargo.ImportedLines.Count)
                        End If

                    End If
                    bReturnValue = False
                Case "20"
                    ' NO: .20 = Batchslutt
                    bContainsTransactions = False
                    bReturnValue = True
                Case "89" ' sistepost per avregningsenhet

                    ' Totalbeløp (ikke teller!)
                    nMON_InvoiceAmount = nMON_InvoiceAmount + Val(Mid$(sImportLineBuffer, 25, 17))
                    bAmountSetInvoice = True
                    ' With status "02" the transferred total is set to the running invoice total,
                    ' so it is overwritten at each 89 record.
                    If sStatusCode = "02" Then
                        nMON_TransferredAmount = nMON_InvoiceAmount
                        bAmountSetTransferred = True
                    End If

                    ' Antal posteringer
                    nNo_Of_Transactions = nNo_Of_Transactions + Val(Mid(sImportLineBuffer, 9, 8))
                    ' Postanv
                    nNo_Of_Records = nNo_Of_Records + Val(Mid(sImportLineBuffer, 17, 8))

                    If CBool(oFile.AtEndOfStream) Then
                        Exit Do
                    End If
                    sImportLineBuffer = valdeNia.ReadRecords.ReadDirremRecord(oFile)
                    ' A line shorter than five characters is taken as the end of data and ends the
                    ' outer loop.
                    If Len(sImportLineBuffer) < 5 Then
                        Exit Do
                    End If

                    If Mid(sImportLineBuffer, 7, 2) = "10" Then
                        ' ny batch
                        bContainsTransactions = True
                    End If

                Case Else
                    BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-005", "", "", "", 0)
            End Select


            If bContainsTransactions Then
                sImportLineBuffer = valdeNia.ReadRecords.ReadDirremRecord(oFile)
            End If

            ' Only a "20" record sets bReturnValue, so a Batch is created per batch end and gets
            ' the current line. Import returns the next unconsumed line.
            If bReturnValue Then
                ' End of this batch, send it away
                ' ------------------------------
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bBatchImported = True
            End If

        Loop  'Loops until end of file record

    End Function
End Class
