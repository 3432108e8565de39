Option Compare Text
Option Strict Off
Option Explicit On

Imports vbLog.basDeclarations
Imports Microsoft.VisualBasic.FileIO
Imports Scripting
Imports System.Windows.Forms

Partial Public Class BabelFile

    ''' <summary>
    ''' Every record becomes its own batch, and the batch reads on from the shared file.
    ''' </summary>
    Private Function ReadQuaneRiaCustomerFile() As Boolean

        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim lCounter As Double
        Dim bCreateNewBatch As Boolean
        Dim bCreateNewPayment As Boolean
        Dim bCreateNewInvoice As Boolean
        Dim oClient As Client
        Dim oFreeText As Freetext
        Dim bFoundSpecialBatch As Boolean
        Dim iStatusCode As Integer
        Dim oaccount As Account
        Dim sPayCode, sEmptyRecord As String
        Dim sReference As String
        Dim sSpecial As String

        ' The record layout for Norea files are close to identical.
        ' First record (+ statementdetails)  is FileHeaderRecord
        ' Then follows BankTransactionRecord, ClientTransactionRecord(5), CorrespondentBankRecords(4),
        '  Remittance (6) ands optional FreeText Records (12)
        ' New BankTransactionRecord = New Batch ! !!

        lCounter = 0

        ' Each pass starts from a freshly read record, so the line returned by Import at the end
        ' of the previous pass is replaced.
        Do While oFile.AtEndOfStream = False

            ' Read a record 
            ' ------------------
            sImportLineBuffer = ReadQuaneRiaCustomerRecord(oFile, "?", True)

            ' If the last one was empty; read one more record
            If EmptyString(sImportLineBuffer) Then
                ' Only one retry is made. Two blank lines in a row leave the buffer empty, and it
                ' is passed to Import as is.
                sImportLineBuffer = ReadQuaneRiaCustomerRecord(oFile, "?", True)
            End If

            ' Always add new batch
            ' --------------------
            bCreateNewBatch = False  'for each new Batch/AccountNo
            sIDENT_Receiver = "QuaneRia"
            ' The production date is the run date, not a value from the file.
            dDATE_Production = Today
            bCreateNewBatch = False
            bFoundSpecialBatch = True

            If bFoundSpecialBatch Then
                ' Add new Batch
                ' --------------------
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bCreateNewPayment = True
            End If

        Loop

    End Function


    ''' <summary>
    ''' The first record is read up front, then one batch is created per pass until the stream ends.
    ''' </summary>
    Private Function Read_BrabeRoFactoring() As Boolean

        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim lCounter As Double
        Dim bCreateNewBatch As Boolean
        Dim bCreateNewPayment As Boolean
        Dim bCreateNewInvoice As Boolean
        Dim oClient As Client
        Dim oFreeText As Freetext
        Dim bFoundSpecialBatch As Boolean
        Dim iStatusCode As Integer
        Dim oaccount As Account
        Dim sPayCode, sEmptyRecord As String
        Dim sReference As String
        Dim sSpecial As String

        ' The record layout for Norea files are close to identical.
        ' First record (+ statementdetails)  is FileHeaderRecord
        ' Then follows BankTransactionRecord, ClientTransactionRecord(5), CorrespondentBankRecords(4),
        '  Remittance (6) ands optional FreeText Records (12)
        ' New BankTransactionRecord = New Batch ! !!

        lCounter = 0

        ' The first record is read before the loop. Every later line comes back through Import.
        sImportLineBuffer = ReadRecords.Read_SG_ZenvaLia_FactoringRecord(oFile, True)

        Do While True

            ' Always add new batch
            ' --------------------
            bCreateNewBatch = False  'for each new Batch/AccountNo
            sIDENT_Sender = "QuaneRia"
            ' oCargo.REF receives the sender on every pass, before the batch import.
            oCargo.REF = sIDENT_Sender
            sIDENT_Receiver = "QuaneRia"
            bCreateNewBatch = False
            bFoundSpecialBatch = True

            If bFoundSpecialBatch Then
                ' Add new Batch
                ' --------------------
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bCreateNewPayment = True
            End If

            ' The end test follows the import, so every file, even an empty one, yields at least
            ' one batch.
            If oFile.AtEndOfStream = True Then
                Exit Do
            End If

        Loop

        ' This runs after all batches are imported, so the file total covers every batch.
        AddInvoiceAmountOnBabelFile()

    End Function

    ''' <summary>
    ''' This follows the same pass structure as Read_BrabeRoFactoring, using its own record reader.
    ''' </summary>
    Private Function Read_0000127_MelnoVexFactoring() As Boolean

        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim lCounter As Double
        Dim bCreateNewBatch As Boolean
        Dim bCreateNewPayment As Boolean
        Dim bCreateNewInvoice As Boolean
        Dim oClient As Client
        Dim oFreeText As Freetext
        Dim bFoundSpecialBatch As Boolean
        Dim iStatusCode As Integer
        Dim oaccount As Account
        Dim sPayCode, sEmptyRecord As String
        Dim sReference As String
        Dim sSpecial As String

        ' The record layout for Norea files are close to identical.
        ' First record (+ statementdetails)  is FileHeaderRecord
        ' Then follows BankTransactionRecord, ClientTransactionRecord(5), CorrespondentBankRecords(4),
        '  Remittance (6) ands optional FreeText Records (12)
        ' New BankTransactionRecord = New Batch ! !!

        lCounter = 0

        sImportLineBuffer = Read_0000127_MelnoVexFactoringRecord(oFile, "?", True)

        Do While True
            ' Always add new batch
            ' --------------------
            bCreateNewBatch = False  'for each new Batch/AccountNo
            sIDENT_Sender = "QuaneRia"
            oCargo.REF = sIDENT_Sender
            sIDENT_Receiver = "QuaneRia"
            bCreateNewBatch = False
            bFoundSpecialBatch = True

            If bFoundSpecialBatch Then
                ' Add new Batch
                ' --------------------
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bCreateNewPayment = True
            End If

            If oFile.AtEndOfStream = True Then
                Exit Do
            End If

        Loop

        AddInvoiceAmountOnBabelFile()

    End Function

    ''' <summary>
    ''' This follows the same pass structure as Read_BrabeRoFactoring, using its own record reader.
    ''' </summary>
    Private Function Read_0004889_ValmevelCustomer() As Boolean

        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim lCounter As Double
        Dim bCreateNewBatch As Boolean
        Dim bCreateNewPayment As Boolean
        Dim bCreateNewInvoice As Boolean
        Dim oClient As Client
        Dim oFreeText As Freetext
        Dim bFoundSpecialBatch As Boolean
        Dim iStatusCode As Integer
        Dim oaccount As Account
        Dim sPayCode, sEmptyRecord As String
        Dim sReference As String
        Dim sSpecial As String

        ' The record layout for Norea files are close to identical.
        ' First record (+ statementdetails)  is FileHeaderRecord
        ' Then follows BankTransactionRecord, ClientTransactionRecord(5), CorrespondentBankRecords(4),
        '  Remittance (6) ands optional FreeText Records (12)
        ' New BankTransactionRecord = New Batch ! !!

        lCounter = 0

        sImportLineBuffer = Read_0004889_ValmevelCustomerRecord(oFile, "?", True)

        Do While True

            ' Always add new batch
            ' --------------------
            bCreateNewBatch = False  'for each new Batch/AccountNo
            sIDENT_Sender = "QuaneRia"
            oCargo.REF = sIDENT_Sender
            sIDENT_Receiver = "QuaneRia"
            bCreateNewBatch = False
            bFoundSpecialBatch = True

            If bFoundSpecialBatch Then
                ' Add new Batch
                ' --------------------
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bCreateNewPayment = True
            End If

            If oFile.AtEndOfStream = True Then
                Exit Do
            End If

        Loop

        AddInvoiceAmountOnBabelFile()

    End Function

    ''' <summary>
    ''' This follows the same pass structure as Read_BrabeRoFactoring, using its own record reader.
    ''' </summary>
    Private Function Read_0004193_PeldeRoCustomer() As Boolean

        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim lCounter As Double
        Dim bCreateNewBatch As Boolean
        Dim bCreateNewPayment As Boolean
        Dim bCreateNewInvoice As Boolean
        Dim oClient As Client
        Dim oFreeText As Freetext
        Dim bFoundSpecialBatch As Boolean
        Dim iStatusCode As Integer
        Dim oaccount As Account
        Dim sPayCode, sEmptyRecord As String
        Dim sReference As String
        Dim sSpecial As String

        ' The record layout for Norea files are close to identical.
        ' First record (+ statementdetails)  is FileHeaderRecord
        ' Then follows BankTransactionRecord, ClientTransactionRecord(5), CorrespondentBankRecords(4),
        '  Remittance (6) ands optional FreeText Records (12)
        ' New BankTransactionRecord = New Batch ! !!

        lCounter = 0

        sImportLineBuffer = Read_0004193_PeldeRoCustomerRecord(oFile, "?", True)

        Do While True

            ' Always add new batch
            ' --------------------
            bCreateNewBatch = False  'for each new Batch/AccountNo
            sIDENT_Sender = "QuaneRia"
            oCargo.REF = sIDENT_Sender
            sIDENT_Receiver = "QuaneRia"
            bCreateNewBatch = False
            bFoundSpecialBatch = True

            If bFoundSpecialBatch Then
                ' Add new Batch
                ' --------------------
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bCreateNewPayment = True
            End If

            If oFile.AtEndOfStream = True Then
                Exit Do
            End If

        Loop

        AddInvoiceAmountOnBabelFile()

    End Function

    Private Function Read_0000127_MelnoVexCustomer() As Boolean

        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim lCounter As Double
        Dim bCreateNewBatch As Boolean
        Dim bCreateNewPayment As Boolean
        Dim bCreateNewInvoice As Boolean
        Dim oClient As Client
        Dim oFreeText As Freetext
        Dim bFoundSpecialBatch As Boolean
        Dim iStatusCode As Integer
        Dim oaccount As Account
        Dim sPayCode, sEmptyRecord As String
        Dim sReference As String
        Dim sSpecial As String

        ' The record layout for Norea files are close to identical.
        ' First record (+ statementdetails)  is FileHeaderRecord
        ' Then follows BankTransactionRecord, ClientTransactionRecord(5), CorrespondentBankRecords(4),
        '  Remittance (6) ands optional FreeText Records (12)
        ' New BankTransactionRecord = New Batch ! !!

        lCounter = 0

        sImportLineBuffer = Read_0000127_MelnoVexCustomerRecord(oFile, "?", True)

        ' The loop runs while the stream has more lines or a read line is still waiting for import.
        Do While oFile.AtEndOfStream = False Or Not EmptyString(sImportLineBuffer)
            ' Always add new batch
            ' --------------------
            bCreateNewBatch = False  'for each new Batch/AccountNo
            sIDENT_Receiver = "QuaneRia"
            ' The production date is the run date, not a value from the file.
            dDATE_Production = Today
            bCreateNewBatch = False
            bFoundSpecialBatch = True

            If bFoundSpecialBatch Then
                ' Add new Batch
                ' --------------------
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bCreateNewPayment = True
            End If

        Loop

    End Function

    ''' <summary>
    ''' The record prefix decides whether the current line starts a batch, is skipped as a marker,
    ''' or ends the file.
    ''' </summary>
    Private Function Read_DnBNORUS_ACH_Incoming() As Boolean

        Dim oBatch As Batch
        Dim lCounter As Double
        Dim bCreateNewBatch As Boolean
        Dim bFoundSpecialBatch As Boolean
        Dim sEmptyRecord As String
        Dim sSaveImportBuffer As String
        Dim bCreateNewPayment As Boolean
        Dim bAddToReceivedAmount As Boolean
        Dim bAddToInvoicedAmount As Boolean

        ' Import all lines to object, but do not process
        ' The main routine will take care of finding how many batches, payments, invoices, and freetext
        ' 19.01.2020 - Moved to a separate function, so that we can read Telekurs
        '  file with DnBNOR UK properties, back to PelnoVik
        sImportLineBuffer = ReadRecords.Read_DnBNORUS_ACH_IncomingRecord(oFile, oCargo)

        ' The first record must start with AHDR, ":20:" or "100". Anything else is reported with
        ' the current line number.
        If Not (Left$(sImportLineBuffer, 4) = "AHDR" Or Left$(sImportLineBuffer, 4) = ":20:" Or Left$(sImportLineBuffer, 3) = "100") Then
            ' Unknown syntax
            BabelError.BabelImportError("DnBUS_ACH_Incoming", resource.FilenameImported(""), sImportLineBuffer, "10009", "", "", "", (oFile.Line()))
        End If

        ' Here we could find Filedate
        If Left$(sImportLineBuffer, 4) = ":20:" Then
            ' A ":20:" file gives no date here, so the run date is used.
            dDATE_Production = Today
        ElseIf Left$(sImportLineBuffer, 3) = "100" Then
            ' Six characters from position 24 get the prefix "20". This gives the eight characters
            ' that the AHDR branch reads directly at position 39.
            dDATE_Production = StringToDate("20" & Mid$(sImportLineBuffer, 24, 6))
        Else
            ' This branch covers AHDR and also any unrecognised first line already reported above.
            dDATE_Production = StringToDate(Mid$(sImportLineBuffer, 39, 8))
        End If
        sStatusCode = "02"

        ' Flags are not reset between passes, so a line that matches no prefix below reuses the
        ' previous pass's decision. After an AHDR, for example, an unrecognised line still gets
        ' its own batch.
        Do While oFile.AtEndOfStream = False

            ' 11.01.2020 Added logic to skip to next batch if we have read an e
            ' end of batch record (700-record)
            ' 07.02.2020 - The "7" records / batchheader, has vanished??? I keep both to obtain
            ' something, but as one "7" is in, It will be read as both an End and Start of a batch
            If Left$(sImportLineBuffer, 4) = ":20:" Then
                bFoundSpecialBatch = True
                bCreateNewBatch = False
            End If
            If Left$(sImportLineBuffer, 4) = "AHDR" Then
                If Left$(sImportLineBuffer, 7) = "AHDRACH" Then
                    ' The message number is 14 characters from position 39, suffixed with the
                    ' lockbox/ACH type, so the two kinds stay distinct.
                    sEDI_MessageNo = Mid$(sImportLineBuffer, 39, 14) & "ACH"
                End If
                If Left$(sImportLineBuffer, 7) = "AHDRLBX" Then
                    sEDI_MessageNo = Mid$(sImportLineBuffer, 39, 14) & "LBX"
                End If
                bFoundSpecialBatch = True
                bCreateNewBatch = False
            End If
            ' A "7" line sets both flags. It is skipped as the end of one batch, and the next
            ' record starts a new batch in the same pass.
            If Left$(sImportLineBuffer, 1) = "7" Then
                bFoundSpecialBatch = True
                bCreateNewBatch = True
            End If
            If Left$(sImportLineBuffer, 3) = "100" Then
                bFoundSpecialBatch = True
                bCreateNewBatch = False
            End If
            If Left$(sImportLineBuffer, 1) = "2" Then
                bFoundSpecialBatch = True
                bCreateNewBatch = False
            End If
            ' ATRL is skipped without a batch in this pass. The line read in its place is tested
            ' at the next loop top.
            If Left$(sImportLineBuffer, 4) = "ATRL" Then
                bFoundSpecialBatch = False
                bCreateNewBatch = True
            End If
            If Left$(sImportLineBuffer, 4) = "FHDR" Then
                bFoundSpecialBatch = True
                bCreateNewBatch = True
            End If
            If Left$(sImportLineBuffer, 1) = "8" Then
                bFoundSpecialBatch = False
                bCreateNewBatch = True
            End If
            ' Telekurs 013 - End of file
            If Left$(sImportLineBuffer, 3) = "900" Then
                bFoundSpecialBatch = False
                Exit Do
            End If

            ' Telekurs 013
            ' Kopierer fra 100-record og nedover
            If bCreateNewBatch Then
                ' The marker line is replaced here. The checks below repeat the FTRL, "8" and
                ' "900" tests on the new line, because the loop top will not see it before the
                ' batch import.
                sImportLineBuffer = ReadRecords.Read_DnBNORUS_ACH_IncomingRecord(oFile, oCargo)
            End If
            If Left$(sImportLineBuffer, 4) = "FTRL" Then
                Exit Do
            End If
            ' An "8" read straight after a skipped marker cancels the batch for this pass.
            If Left$(sImportLineBuffer, 1) = "8" Then
                bFoundSpecialBatch = False
                bCreateNewBatch = True
            End If
            If Left$(sImportLineBuffer, 3) = "900" Then
                Exit Do
            End If

            ' Batches are created only while bFoundSpecialBatch holds. bCreateNewBatch instead
            ' means the current line is a marker that is dropped, and the next record is read
            ' before any import.
            If bFoundSpecialBatch Then
                ' Create a new Batch, the first one is created from the Fill routine
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bCreateNewPayment = True
            End If

        Loop

        ' Both totals are summed from the imported batches, so these calls must stay after the
        ' loop.
        AddInvoiceAmountOnBabelFile()
        AddTransferredAmountOnBabelFile()

    End Function

    ''' <summary>
    ''' This follows the same pass structure as Read_BrabeRoFactoring, using its own record reader.
    ''' </summary>
    Private Function Read_0001327_PelleVexFactoring() As Boolean

        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim lCounter As Double
        Dim bCreateNewBatch As Boolean
        Dim bCreateNewPayment As Boolean
        Dim bCreateNewInvoice As Boolean
        Dim oClient As Client
        Dim oFreeText As Freetext
        Dim bFoundSpecialBatch As Boolean
        Dim iStatusCode As Integer
        Dim oaccount As Account
        Dim sPayCode, sEmptyRecord As String
        Dim sReference As String
        Dim sSpecial As String

        ' The record layout for Norea files are close to identical.
        ' First record (+ statementdetails)  is FileHeaderRecord
        ' Then follows BankTransactionRecord, ClientTransactionRecord(5), CorrespondentBankRecords(4),
        '  Remittance (6) ands optional FreeText Records (12)
        ' New BankTransactionRecord = New Batch ! !!

        lCounter = 0

        sImportLineBuffer = Read_0001327_PelleVexFakturaRecord(oFile, "0001327", True)

        Do While True
            ' Always add new batch
            ' --------------------
            bCreateNewBatch = False  'for each new Batch/AccountNo
            sIDENT_Sender = "QuaneRia"
            oCargo.REF = sIDENT_Sender
            sIDENT_Receiver = "QuaneRia"
            bCreateNewBatch = False
            bFoundSpecialBatch = True

            If bFoundSpecialBatch Then
                ' Add new Batch
                ' --------------------
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bCreateNewPayment = True
            End If

            If oFile.AtEndOfStream = True Then
                Exit Do
            End If

        Loop

        AddInvoiceAmountOnBabelFile()

    End Function

    ''' <summary>
    ''' SIGNON opens the file and "80" closes it. Every other line is reported as an import error.
    ''' </summary>
    Private Function ReadBankOfAmerica_UK() As Boolean

        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim lCounter As Double
        Dim bCreateNewBatch As Boolean
        Dim bCreateNewPayment As Boolean
        Dim bFoundSpecialBatch As Boolean
        Dim oTempNumberFormat As System.Globalization.NumberFormatInfo
        Dim sRecordIDCode As String
        Dim sReference As String

        ' UK
        sImportLineBuffer = ReadBankOfAmerica_UKRecord(oFile)

        '------------------------------------
        Do While oFile.AtEndOfStream = False

            If Left$(sImportLineBuffer, 6) = "SIGNON" Then
                ' FileHeaderRecord
                sStatusCode = "00"
                sIDENT_Sender = Trim$(Mid$(sImportLineBuffer, 10, 10))
                sReference = Mid$(sImportLineBuffer, 20, 8)
                ' Eight characters from position 20 are split 4/2/2 into year, month and day.
                ' Non-numeric text makes CInt throw.
                dDATE_Production = DateSerial(CInt(Left(sReference, 4)), CInt(Mid(sReference, 5, 2)), CInt(Right(sReference, 2)))
                sFile_ID = Mid$(sImportLineBuffer, 34, 8)

                ' The SIGNON line is consumed here, and the batch imports from the record after
                ' it.
                sImportLineBuffer = ReadBankOfAmerica_UKRecord(oFile)

                bCreateNewBatch = True
            ElseIf Left$(sImportLineBuffer, 2) = "80" Then
                ' FileTotalRecord
                nNo_Of_Records = CDbl(Val(Mid$(sImportLineBuffer, 4, 15)))
                nNo_Of_Transactions = CDbl(Val(Mid$(sImportLineBuffer, 19, 15)))
                nMON_InvoiceAmount = CDbl(Val(Mid$(sImportLineBuffer, 59, 18)))
                bAmountSetInvoice = True

                ' The transferred amount mirrors the invoice total only for status 02.
                If sStatusCode = "02" Then
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    bAmountSetTransferred = True
                End If
                ' Reading stops at the file total, so nothing after the "80" record is read.
                Exit Do
            Else
                ' bCreateNewBatch is not reset here. After an earlier SIGNON, the unrecognised
                ' line is still passed to a new batch.
                BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-005", "", "", "", 0)
            End If

            If bCreateNewBatch = True Then
                ' Add new Batch
                ' --------------------
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                ' The file status from SIGNON is passed to each batch before it imports.
                oBatch.StatusCode = sStatusCode
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bCreateNewPayment = True

            End If
        Loop

    End Function

    ''' <summary>
    ''' Header records 000, 010 and 011 are consumed here, and each 020 line starts a batch.
    ''' </summary>
    Private Function ReadValrobex_S2000_PAYMULFile() As Boolean

        Dim oBatch As Batch
        Dim bCreateNewBatch, bCreateNewPayment, bFirstBatch As Boolean
        Dim sErrorString As String

        ' sErrorString records the current stage and is prefixed to reported errors.
        sErrorString = "I starten av BabelFile / ReadValrobex_S2000_PAYMULFile()"

        sImportLineBuffer = ReadValrobex_S2000_PAYMULRecord(oFile)
        sErrorString = "Første linje importert, BabelFile / ReadValrobex_S2000_PAYMULFile()"

        Do While oFile.AtEndOfStream = False

            ' The format is forced on every pass and overrides the value set by the caller.
            iImportFormat = BabelFiles.FileType.Valrobex_S2000_PAYMUL

            ' Only bCreateNewBatch is reset each pass. bCreateNewPayment keeps its last value for
            ' any line that sets neither flag.
            bCreateNewBatch = False

            Select Case Mid$(sImportLineBuffer, 1, 3)

                Case "000"
                    ' FileHeaderRecord
                    ' ------------------
                    sErrorString = "Tolker 000-record, BabelFile / ReadValrobex_S2000_PAYMULFile()"
                    ' Check file status / testfile
                    If Mid$(sImportLineBuffer, 13, 8) = "00008080" Then 'Fra Banken
                        bFileFromBank = True
                        sStatusCode = "02"
                    Else
                        bFileFromBank = False
                        sStatusCode = "00"
                    End If
                    ' The sender is taken from positions 13–21 and the receiver from positions
                    ' 4–12.
                    sIDENT_Sender = Trim$(Mid$(sImportLineBuffer, 13, 9))
                    sIDENT_Receiver = Trim$(Mid$(sImportLineBuffer, 4, 9))
                    ' Always add new batch
                    bCreateNewBatch = True
                    bCreateNewPayment = False
                Case "010"
                    ' FileTotalRecord
                    ' ------------------
                    sErrorString = "Tolker 010-record, BabelFile / ReadValrobex_S2000_PAYMULFile()"
                    dDATE_Production = StringToDate(Mid$(sImportLineBuffer, 45, 8))
                    sEDI_MessageNo = Trim$(Mid$(sImportLineBuffer, 10, 10))
                    ' The message number is copied to oCargo before any batch is created.
                    oCargo.Temp = sEDI_MessageNo
                    bCreateNewBatch = True
                    bCreateNewPayment = False

                Case "011"
                    ' Debitkonto-rekke
                    sErrorString = "Leser 011-record, DENNE ER ENNÅ IKKE PROGRAMMERT. BabelFile / ReadValrobex_S2000_PAYMULFile()"
                    ' A 011 line is reported, then consumed like a header line, without a batch.
                    BabelError.BabelImportError(iImportFormat, FilenameIn, sErrorString & " " & sImportLineBuffer, "10010-005", "", "", "", (oFile.Line()))
                    bCreateNewBatch = True
                    bCreateNewPayment = False

                Case "020"
                    ' Betalingsrekke
                    sErrorString = "Leser 020-record. BabelFile / ReadValrobex_S2000_PAYMULFile()"
                    bCreateNewBatch = False
                    bCreateNewPayment = True

                Case Else
                    BabelError.BabelImportError(iImportFormat, FilenameIn, sErrorString & " " & sImportLineBuffer, "10010-005", "", "", "", (oFile.Line()))
            End Select

            ' In this reader, bCreateNewBatch means the header line is consumed and the next
            ' record is read. Batches are created under bCreateNewPayment, which is set only by a
            ' 020 line.
            If bCreateNewBatch Then
                sImportLineBuffer = ReadValrobex_S2000_PAYMULRecord(oFile)
            End If

            If bCreateNewPayment Then
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bFirstBatch = True
            End If

        Loop

    End Function

    ''' <summary>
    ''' Every line is expected to start with "PAYMENT;", and each pass hands its line to a new
    ''' batch.
    ''' </summary>
    Private Function ReadVelrizaIncoming() As Boolean
        Dim oBatch As Batch
        ' Read everything as is signons
        Dim lCounter As Double
        Dim bCreateNewBatch As Boolean
        Dim bFoundSpecialBatch As Boolean

        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        iImportFormat = BabelFiles.FileType.VelrizaIncoming
        bFileFromBank = False
        ' Every batch in this format gets status 02.
        sStatusCode = "02"

        Do While oFile.AtEndOfStream = False

            ' VelrizaIncoming is more or less unstrucutured file

            ' Test each and every line as file header
            If Left$(sImportLineBuffer, 8) = "PAYMENT;" Then
                ' FileHeaderRecord
                bCreateNewBatch = True
            Else
                ' Unknown syntax
                BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-005", "", "", "", (oFile.Line()))
            End If

            ' Add new Batch
            ' --------------------
            oBatch = oBatches.Add("")
            ' A batch is created on every pass, whether or not the line was a PAYMENT; header.
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bFoundSpecialBatch = True

        Loop

    End Function

    ''' <summary>
    ''' Batches are created until both the stream and the returned line are exhausted.
    ''' </summary>
    Private Function ReadQuaneRia_SaldoAq() As Boolean

        Dim oBatch As Batch
        Dim lCounter As Double
        Dim bCreateNewBatch As Boolean
        Dim bFoundSpecialBatch As Boolean
        Dim sEmptyRecord As String
        Dim sSaveImportBuffer As String
        Dim bCreateNewPayment As Boolean

        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        ' The record layout for Norea files are close to identical.
        ' First record (+ statementdetails)  is FileHeaderRecord
        ' Then follows BankTransactionRecord, ClientTransactionRecord(5), CorrespondentBankRecords(4),
        '  Remittance (6) ands optional FreeText Records (12)
        ' New BankTransactionRecord = New Batch ! !!

        Do While True
            ' Always add new batch
            ' --------------------
            bCreateNewBatch = False  'for each new Batch/AccountNo
            sIDENT_Sender = "QuaneRia"
            sIDENT_Receiver = "QuaneRia"
            bCreateNewBatch = False
            bFoundSpecialBatch = True

            If bFoundSpecialBatch Then
                ' Add new Batch
                ' --------------------
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                bCreateNewPayment = True
            End If

            ' The loop ends only when the stream is exhausted and the buffer is empty. A non-empty
            ' line still returned by Import at end of stream gets one more batch.
            If oFile.AtEndOfStream = True And EmptyString(sImportLineBuffer) Then
                Exit Do
            End If

        Loop

        AddInvoiceAmountOnBabelFile()

    End Function

End Class
