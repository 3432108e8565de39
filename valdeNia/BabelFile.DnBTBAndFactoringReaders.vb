' Imports several bank-statement and factoring text formats into this BabelFile's batch
' collection. Each reader puts a first record from the shared oFile into the shared
' sImportLineBuffer and decides from record prefixes when to start a Batch. It then hands that
' Batch the open file and the current line through Import, and carries on with the line Import
' returns, so the buffer always holds the next record not yet handled. Before Import, each batch
' gets the file, profile and import format, and three readers also set the status code. Every
' reader calls AddInvoiceAmountOnBabelFile after its loop ends normally. Option Compare Text makes
' every record-tag comparison case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO

Partial Public Class BabelFile

#Region "Local variables to hold property values"
    '(Property variables as fixed length strings
    '  must be declared in Class module, not in properties)
    '------------------------------------------------------------------------------
    ' Must be declared. May as Objecet
    ' but I'm afraid that an object will take more place than a direct type.  ???
    '------------------------------------------------------------------------------
    '
    ' Don't copy the whole file into one object
    ' - It will take anormous amount of storage
    '------------------------------------------------------------------------------
#End Region

#Region "NetsReglering"

    ''' <summary>
    ''' Reads a format whose statements are led by 940SWI01 and 940SWI02 records. bFirstRecord tells
    ''' the loop whether the buffer still holds a record to dispatch (False) or a fresh one must be
    ''' fetched through ReadRecords (True). Because bFirstRecord starts True, the header line read
    ''' first is only used for the production date and is then replaced.
    ''' </summary>
    Private Function ReadDnBTBUKIncoming() As Boolean
        Dim oBatch As valdeNia.Batch
        Dim lCount As Integer
        Dim bCreateBatch As Boolean
        Dim bCreatePayment As Boolean
        Dim sPreviousClient As String
        Dim bFirstRecord As Boolean
        Dim bBatchExists As Boolean
        Dim nCounter As Double
        Dim iLength As Short
        Dim sLine As String
        Dim sDateProduction As String
        Dim bFoundAFile As Boolean
        Dim nAmount As Double

        sImportLineBuffer = oFile.ReadLine

        If Left(sImportLineBuffer, 9) = "AH100TBUK" Then
            sDateProduction = Mid(sImportLineBuffer, 10, 4)
            ' Only month and day (positions 10 to 13) are in the header, so the year is assumed to
            ' be the current one. The four characters must be digits or CInt throws.
            dDATE_Production = DateSerial(Year(Now), CInt(Mid(sDateProduction, 1, 2)), CInt(Mid(sDateProduction, 3, 2)))
            ' Now.ToOADate + 1 is this moment tomorrow. A December month-day read in early January
            ' lands almost a year ahead, so it is moved back to the previous year.
            If dDATE_Production > Date.FromOADate(Now.ToOADate + 1) Then
                ' Production day cannot be later than next day. Year change problem.........
                dDATE_Production = DateSerial(Year(Now) - 1, CInt(Mid(sDateProduction, 1, 2)), CInt(Mid(sDateProduction, 3, 2)))
            End If
        End If

        bFirstRecord = True

        Do While True

            bFileFromBank = True
            sStatusCode = "02"

            ' code for reading - find end of file
            ' Same in all functions for importing:
            '-------------------------------------
            If bFirstRecord Then
                sImportLineBuffer = ReadRecords.ReadDnBTBUKIncomingRecord(oFile)
            End If

            If Left(sImportLineBuffer, 8) = "940SWI01" Then
                ' The currency (positions 117 to 119) is put on the shared oCargo before any batch
                ' for the statement is created.
                oCargo.MONCurrency = Mid(sImportLineBuffer, 117, 3)

            ElseIf Left(sImportLineBuffer, 8) = "940SWI02" Then
                ' Only 940SWI02 records whose trimmed positions 101 to 102 read C or RD start a
                ' batch. Any other 940SWI02 line is passed over by fetching the next record.
                If Trim(Mid(sImportLineBuffer, 101, 2)) = "C" Or Trim(Mid(sImportLineBuffer, 101, 2)) = "RD" Then
                    oBatch = oBatches.Add

                    oBatch.objFile = oFile
                    oBatch.VB_Profile = oProfile
                    oBatch.ImportFormat = iImportFormat
                    oBatch.StatusCode = sStatusCode
                    ' Import reads on from oFile itself and returns the first line it did not use,
                    ' or the text ERROR, which ends the loop below.
                    sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                    bCreateBatch = True
                    ' A returned 940SWI02 line is kept and dispatched on the next pass without
                    ' reading. Anything else makes the next pass fetch a new record.
                    If Left(sImportLineBuffer, 8) = "940SWI02" Then
                        bFirstRecord = False
                    Else
                        bFirstRecord = True

                    End If
                Else
                    bFirstRecord = True
                End If

            Else
                bFirstRecord = True
            End If

            If oFile.AtEndOfStream = True Then
                Exit Do
            End If
            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If


        Loop

        AddInvoiceAmountOnBabelFile()

    End Function
    ''' <summary>
    ''' Reads an account-statement format with two-character record types: 21 sets account and
    ''' currency, 23 opens a statement with its opening amount, 25 starts transactions handed to
    ''' Batch.Import, and 27 closes with a balance check. bCreateBatch means the next line must be
    ''' read here. bCreatePayment means the current line starts a batch.
    ''' </summary>
    Private Function ReadMiderel_Innbet_Ktoinf_utl() As Boolean
        Dim oBatch As valdeNia.Batch
        Dim lCount As Integer
        Dim bCreateBatch As Boolean
        Dim bCreatePayment As Boolean
        Dim sPreviousClient As String
        Dim bFirstRecord As Boolean
        Dim bBatchExists As Boolean
        Dim nCounter As Double
        Dim iLength As Short
        Dim sLine As String
        Dim sDateProduction As String
        Dim bFoundAFile As Boolean
        Dim nAmount As Double
        Dim nTempAmountOpening As Double = 0
        Dim nTempAmountClosing As Double
        Dim nTempAmountTotalFromTrans As Double
        Dim bFirstTime As Boolean

        sImportLineBuffer = oFile.ReadLine

        ' The first record must be type 21. Otherwise the error is reported through
        ' BabelImportError with code 10011.
        If Left(sImportLineBuffer, 2) <> "21" Then
            BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10011")
        End If

        bFirstRecord = True

        Do While True

            bFileFromBank = True
            sStatusCode = "02"

            Select Case Left(sImportLineBuffer, 2)

                Case "21"
                    ' The account comes from positions 3 to 37, trimmed, and the currency from 38
                    ' to 40.
                    oCargo.I_Account = Trim(Mid(sImportLineBuffer, 3, 35))
                    oCargo.MONCurrency = Mid(sImportLineBuffer, 38, 3)
                    bCreateBatch = True
                    bCreatePayment = False

                Case "23"
                    ' MON_InvoiceAmount is zeroed at each 23 record, and the check at the
                    ' following 27 compares the balance difference with whatever it holds by then.
                    oCargo.MON_InvoiceAmount = 0
                    oCargo.REF = Mid(sImportLineBuffer, 9, 10) 'Arkivreferanse, dekker i praksis 2-9 på linje 25, hvor 7-9 alltid er blanke jfr GMP
                    sLine = Mid(sImportLineBuffer, 19, 17)
                    ' The amount field is 17 characters from position 19. If it ends in a digit,
                    ' Val parses it directly. Otherwise the trailing character carries the sign
                    ' and TranslateSignedAmount decodes it.
                    If IsNumeric(Right$(sLine, 1)) Then
                        nTempAmountOpening = Val(sLine)
                    Else
                        nTempAmountOpening = bb_utils.TranslateSignedAmount(sLine, BabelFiles.Bank.No_Bank_Specified)
                    End If
                    bCreateBatch = True
                    bCreatePayment = False
                    ' A 27 record reached before any batch with payments is imported skips the
                    ' balance check, because bFirstTime only becomes True at 200.
                    bFirstTime = False

                Case "25"
                    bCreateBatch = False
                    bCreatePayment = True

                Case "27"
                    If bFirstTime Then
                        sLine = Mid(sImportLineBuffer, 14, 17)
                        If IsNumeric(Right$(sLine, 1)) Then
                            nTempAmountClosing = Val(sLine)
                        Else
                            nTempAmountClosing = bb_utils.TranslateSignedAmount(sLine, BabelFiles.Bank.No_Bank_Specified)
                        End If
                        ' Closing minus opening must equal the accumulated amount. For example, an
                        ' opening of 1000 and a closing of 1500 require exactly 500. The doubles
                        ' are compared exactly, and Err.Raise leaves the method before
                        ' AddInvoiceAmountOnBabelFile runs.
                        If nTempAmountClosing - nTempAmountOpening <> oCargo.MON_InvoiceAmount Then
                            Err.Raise(1, "ReadMiderel_Innbet_Ktoinf_utl", "The total sum of imported amounts, differs from the difference between the opening balance and the closing balance.")
                        End If
                    End If
                    bCreateBatch = True
                    bCreatePayment = False

                Case Else
                    ' An unknown record type is reported with code 10010-001 and stops the import.
                    BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-001")
                    Exit Do
            End Select

            ' Types 21, 23 and 27 are fully handled on their own line, so the next line is read
            ' here, unless the stream is already at its end.
            If bCreateBatch Then
                If oFile.AtEndOfStream Then
                    Exit Do
                End If
                sImportLineBuffer = oFile.ReadLine
            End If
            ' For a 25 record, the current line itself is passed to Import, which returns the line
            ' after the transactions, so no ReadLine is needed.
            If bCreatePayment Then

                oBatch = oBatches.Add

                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)

                ' A batch that received no payments is removed again by its index, and only a
                ' batch with payments arms the balance check.
                If oBatch.Payments.Count > 0 Then
                    bCreateBatch = True
                    bFirstTime = True
                Else
                    oBatches.Remove(oBatch.Index)
                    bCreateBatch = False
                End If
                bCreatePayment = False

                bFirstRecord = True


            End If

            ' Reaching the end of the stream still allows one more pass when the buffer holds a 27
            ' record, so the last closing balance gets checked. That pass then exits at 183.
            If oFile.AtEndOfStream = True And Left(sImportLineBuffer, 2) <> "27" Then
                Exit Do
            End If
            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If


        Loop
        AddInvoiceAmountOnBabelFile()
        Return True

    End Function
#End Region
    ''' <summary>
    ''' Reads a format where every 940SWI01 record starts a batch, with no type filter. Every pass
    ''' fetches a new record through ReadDnBTBWKRecord, because bFirstRecord is always set True.
    ''' </summary>
    Private Function ReadDnBTBWK() As Boolean
        Dim oBatch As valdeNia.Batch
        Dim lCount As Integer
        Dim bCreateBatch As Boolean
        Dim bCreatePayment As Boolean
        Dim sPreviousClient As String
        Dim bFirstRecord As Boolean
        Dim bBatchExists As Boolean
        Dim nCounter As Double
        Dim iLength As Short
        Dim sLine As String
        Dim sDateProduction As String
        Dim bFoundAFile As Boolean
        Dim nAmount As Double

        sImportLineBuffer = oFile.ReadLine

        If Left(sImportLineBuffer, 9) = "AH100TBWK" Then
            ' The production date is found as in the incoming reader: month and day from positions
            ' 10 to 13, rolled back a year when later than tomorrow.
            sDateProduction = Mid(sImportLineBuffer, 10, 4)
            dDATE_Production = DateSerial(Year(Now), CInt(Mid(sDateProduction, 1, 2)), CInt(Mid(sDateProduction, 3, 2)))
            If dDATE_Production > Date.FromOADate(Now.ToOADate + 1) Then
                ' Production day cannot be later than next day. Year change problem.........
                dDATE_Production = DateSerial(Year(Now) - 1, CInt(Mid(sDateProduction, 1, 2)), CInt(Mid(sDateProduction, 3, 2)))
            End If
        End If

        bFirstRecord = True

        Do While True

            bFileFromBank = True
            sStatusCode = "02"

            ' code for reading - find end of file
            ' Same in all functions for importing:
            '-------------------------------------
            If bFirstRecord Then
                sImportLineBuffer = ReadRecords.ReadDnBTBWKRecord(oFile)
            End If

            If Left(sImportLineBuffer, 8) = "940SWI01" Then
                oBatch = oBatches.Add

                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                ' The line Import returns is only tested for ERROR. The next pass reads a fresh
                ' record rather than dispatching it.
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bCreateBatch = True
                bFirstRecord = True
            Else
                bFirstRecord = True
            End If

            If oFile.AtEndOfStream = True Then
                Exit Do
            End If
            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

        Loop

        AddInvoiceAmountOnBabelFile()

        Return True

    End Function

    ''' <summary>
    ''' Reads a semicolon-delimited factoring file tagged by its first two characters. H; sets
    ''' sender, receiver and reference, F; hands the line to Batch.Import, and S; takes the totals
    ''' and ends the import. bCreateBatch is cleared on each pass so that a line is read only after
    ''' a header.
    ''' </summary>
    Private Function ReadZalneniaFactoring() As Boolean
        Dim oBatch As valdeNia.Batch
        Dim sReportLine, sTxt As String
        Dim lCount As Integer
        Dim bNewPayment As Boolean
        Dim dAmount As Double
        Dim bCreateBatch As Boolean
        Dim bCreatePayment As Boolean
        Dim dAmountInvoice As Double

        dAmountInvoice = 0

        sImportLineBuffer = ReadRecords.ReadZalneniaFactoringRecord(oFile)

        Do While True
            bCreateBatch = False

            Select Case Mid(sImportLineBuffer, 1, 2)

                Case "H;"
                    ' File-header - Her kommer filnavn og produksjonsdato
                    sIDENT_Sender = "Zalnenia"
                    ' The cargo reference is set to the sender identifier just assigned.
                    oCargo.REF = sIDENT_Sender
                    sIDENT_Receiver = "QuaneRia"
                    bCreateBatch = True
                    bCreatePayment = False

                Case "F;"
                    ' File-trailer
                    bCreateBatch = False
                    bCreatePayment = True

                Case "S;"
                    ' oppsummering i slutten av filen

                    nNo_Of_Transactions = Val(xDelim(sImportLineBuffer, ";", 3))
                    ' The transaction count comes from the third field and the record count from
                    ' the second, as numbered for xDelim. Val gives 0 for text that is not
                    ' numeric.
                    nNo_Of_Records = Val(xDelim(sImportLineBuffer, ";", 2))

                    Exit Do
                Case Else
                    ' Unknown tags are reported with code 10010-005, and the loop carries on.
                    BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-005")

            End Select
            ' The end-of-stream test comes before any read or import, so nothing is read past the
            ' last line.
            If oFile.AtEndOfStream Then
                Exit Do
            End If
            If bCreateBatch Then
                sImportLineBuffer = ReadRecords.ReadZalneniaFactoringRecord(oFile)
            End If
            If bCreatePayment Then
                oBatch = oBatches.Add

                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                ' Import continues from the F; line and returns the next line to dispatch by its
                ' tag.
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bCreateBatch = True
            End If

        Loop
        AddInvoiceAmountOnBabelFile()


    End Function
    ''' <summary>
    ''' Reads the customer variant of the semicolon format. The header carries the production date,
    ''' 98 is the tag handed to Batch.Import, and the loop runs only while the stream has lines
    ''' left.
    ''' </summary>
    Private Function ReadZalneniaFactoringCustomerFile() As Boolean
        Dim oBatch As valdeNia.Batch
        Dim sReportLine, sTxt As String
        Dim lCount As Integer
        Dim bNewPayment As Boolean
        Dim dAmount As Double
        Dim bCreateBatch As Boolean
        Dim bCreatePayment As Boolean
        Dim dAmountInvoice As Double

        dAmountInvoice = 0

        sImportLineBuffer = ReadRecords.ReadZalneniaCustomerRecord(oFile)

        Do While Not oFile.AtEndOfStream
            bCreateBatch = False

            Select Case Mid(sImportLineBuffer, 1, 2)

                Case "H;"
                    ' File-header - Her kommer filnavn og produksjonsdato
                    sIDENT_Receiver = "QuaneRia"
                    ' Hyphens are removed from the third field before StringToDate turns it into
                    ' the production date.
                    dDATE_Production = StringToDate(Replace(xDelim(sImportLineBuffer, ";", 3), "-", ""))
                    bCreateBatch = True
                    bCreatePayment = False

                Case "98"
                    ' File-trailer
                    bCreateBatch = False
                    bCreatePayment = True

                Case "S;"
                    ' oppsummering i slutten av filen
                    nNo_Of_Transactions = nNo_Of_Transactions + xDelim(sImportLineBuffer, ";", 2)
                    nNo_Of_Records = nNo_Of_Records + xDelim(sImportLineBuffer, ";", 2)
                    Exit Do

                Case Else
                    BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-005")

            End Select
            If bCreateBatch Then
                sImportLineBuffer = ReadRecords.ReadZalneniaCustomerRecord(oFile)
            End If
            If bCreatePayment Then
                oBatch = oBatches.Add

                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                ' As in the reader above, Import returns the next line, whose tag is examined on
                ' the following pass.
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bCreateBatch = True
            End If

        Loop
        AddInvoiceAmountOnBabelFile()

    End Function
    ''' <summary>
    ''' The first record comes from a format-specific ReadRecords call, and the receiver identifier
    ''' is set to a fixed value. After that, every pass creates a batch and lets Import consume
    ''' lines until the stream ends. The same shape is used by the three readers that follow.
    ''' </summary>
    Private Function ReadSG_0000778_TalviRaFactoringCustomerFile() As Boolean
        Dim oBatch As valdeNia.Batch
        Dim sReportLine, sTxt As String
        Dim lCount As Integer
        Dim bNewPayment As Boolean
        Dim dAmount As Double
        Dim bCreateBatch As Boolean
        Dim bCreatePayment As Boolean
        Dim dAmountInvoice As Double

        dAmountInvoice = 0

        sImportLineBuffer = ReadRecords.Read_0000778_TalviRaRecord(oFile, "0000778/0000032", True)
        sIDENT_Receiver = "QuaneRia"   'Mapper 0000032 til 0000778

        Do While Not oFile.AtEndOfStream
            bCreateBatch = False
            bCreateBatch = False

            ' bCreatePayment is set True unconditionally, so each pass creates a batch. The loop
            ' ends only once Import has left oFile at its end.
            bCreatePayment = True
            If bCreatePayment Then
                oBatch = oBatches.Add

                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bCreateBatch = True
            End If

        Loop
        AddInvoiceAmountOnBabelFile()
    End Function
    ''' <summary>
    ''' Has the same shape as the reader above, with its own record reader and identifier argument
    ''' for the first line.
    ''' </summary>
    Private Function Read_0001471_DalrorelFactoring() As Boolean
        Dim oBatch As valdeNia.Batch
        Dim sTxt As String
        Dim lCount As Integer
        Dim bNewPayment As Boolean
        Dim dAmount As Double
        Dim bCreateBatch As Boolean
        Dim bCreatePayment As Boolean
        Dim dAmountInvoice As Double

        dAmountInvoice = 0

        sImportLineBuffer = ReadRecords.Read_0001471_DalrorelFactoringRecord(oFile, "0001471", True)
        sIDENT_Receiver = "QuaneRia"

        Do While Not oFile.AtEndOfStream
            bCreateBatch = False
            bCreateBatch = False

            bCreatePayment = True
            If bCreatePayment Then
                oBatch = oBatches.Add

                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bCreateBatch = True
            End If

        Loop
        AddInvoiceAmountOnBabelFile()

    End Function
    ''' <summary>
    ''' Has the same single-batch-per-pass loop as the reader above, fed by the customer record
    ''' reader.
    ''' </summary>
    Private Function Read_0001471_DalrorelCustomer() As Boolean
        Dim oBatch As valdeNia.Batch
        Dim sTxt As String
        Dim lCount As Integer
        Dim bNewPayment As Boolean
        Dim dAmount As Double
        Dim bCreateBatch As Boolean
        Dim bCreatePayment As Boolean
        Dim dAmountInvoice As Double

        dAmountInvoice = 0

        sImportLineBuffer = ReadRecords.Read_0001471_DalrorelCustomerRecord(oFile, "0001471", True)
        sIDENT_Receiver = "QuaneRia"

        Do While Not oFile.AtEndOfStream
            bCreateBatch = False
            bCreateBatch = False

            bCreatePayment = True
            If bCreatePayment Then
                oBatch = oBatches.Add

                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bCreateBatch = True
            End If

        Loop
        AddInvoiceAmountOnBabelFile()

    End Function

    ''' <summary>
    ''' Has the same loop again. Its first-record reader takes only the file and the True flag.
    ''' </summary>
    Private Function Read_SG_ZenvaLia_Factoring() As Boolean
        Dim oBatch As valdeNia.Batch
        Dim sTxt As String
        Dim lCount As Integer
        Dim bNewPayment As Boolean
        Dim dAmount As Double
        Dim bCreateBatch As Boolean
        Dim bCreatePayment As Boolean
        Dim dAmountInvoice As Double

        dAmountInvoice = 0

        sImportLineBuffer = ReadRecords.Read_SG_ZenvaLia_FactoringRecord(oFile, True)
        sIDENT_Receiver = "QuaneRia"

        Do While Not oFile.AtEndOfStream
            bCreateBatch = False
            bCreateBatch = False

            bCreatePayment = True
            If bCreatePayment Then
                oBatch = oBatches.Add

                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bCreateBatch = True
            End If

        Loop
        AddInvoiceAmountOnBabelFile()
    End Function
    ''' <summary>
    ''' Reads a fixed-width factoring file, one batch per pass until the stream ends, with the same
    ''' sender and receiver identifier and the cargo reference set to it.
    ''' </summary>
    Private Function ReadQuaneRiaFactoring() As Boolean
        Dim oBatch As valdeNia.Batch
        Dim sTxt As String
        Dim lCount As Integer
        Dim bNewPayment As Boolean
        Dim dAmount As Double
        Dim bCreateBatch As Boolean
        Dim bCreatePayment As Boolean
        Dim dAmountInvoice As Double

        dAmountInvoice = 0

        sImportLineBuffer = ReadRecords.ReadQuaneRiaFactoringRecord(oFile, "?", True)
        ' The first read has already advanced oFile, so the file is closed and reopened through
        ' FileSystemObject at its first line. The record is then read again with a width of 128,
        ' and that width is stored in oCargo.LastPayment_ID.
        If Len(sImportLineBuffer) > 128 Then
            'Fix for filestructures with more than one row per invoice
            oFile.Close()
            Dim objFSO As New Scripting.FileSystemObjectClass
            ' The file name goes through getlongpath before it is opened for reading.
            oFile = objFSO.OpenTextFile(vb_Utils.getlongpath(FilenameIn), Scripting.IOMode.ForReading)
            sImportLineBuffer = ReadRecords.ReadQuaneRiaFactoringRecord(oFile, "?", True, 128)
            oCargo.LastPayment_ID = 128
        End If
        Do While Not oFile.AtEndOfStream
            bCreateBatch = False

            ' The identifiers and reference are assigned again on every pass, always with the same
            ' values.
            sIDENT_Sender = "QuaneRia"
            oCargo.REF = sIDENT_Sender
            sIDENT_Receiver = "QuaneRia"
            bCreateBatch = False
            bCreatePayment = True

            If bCreatePayment Then
                oBatch = oBatches.Add

                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bCreateBatch = True
            End If

        Loop
        AddInvoiceAmountOnBabelFile()
    End Function


End Class
