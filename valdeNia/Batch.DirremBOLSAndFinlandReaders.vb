' Reads one batch at a time from several bank file layouts, some fixed-position and some
' semicolon-delimited, with one reader function per layout. Every reader works on the shared
' sImportLineBuffer, which holds the line being examined. Header and totals records set batch
' fields such as sBatch_ID, nMON_InvoiceAmount and the record counts. Each payment record creates
' a Payment in oPayments, and that Payment's Import returns the next line to examine. Before
' calling, the caller must have loaded the batch's first line into sImportLineBuffer and set
' oFile, oProfile and oCargo. Each reader returns the line that stopped it, and under Option
' Compare Text every string match here ignores case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting

Partial Public Class Batch

    ''' <summary>
    ''' Dispatches on the two-character record type at positions 7–8: 20 is the header, 30 starts a
    ''' payment, 88 carries totals and 89 ends the batch. bFirstOne is set once a payment or totals
    ''' record has been seen, so a later 20 header stops the loop and stays in sImportLineBuffer for
    ''' the next batch.
    ''' </summary>
    Private Function ReadDirremFile() As String
        Dim oPayment As Payment
        Dim sDirrem As String
        Dim bFirstOne As Boolean
        Dim bReadLine As Boolean
        Dim bNewPayment As Boolean

        bFirstOne = False

        Do While True
            bReadLine = False

            ' A line beginning NY01 or NY02 stops the batch before any position-based parsing and
            ' is handed back to the caller unchanged.
            If Left$(sImportLineBuffer, 4) = "NY01" Or Left$(sImportLineBuffer, 4) = "NY02" Then
                Exit Do
            End If
            ' A buffer holding the literal ERROR ends the loop at once and is returned as-is.
            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
            Select Case Mid$(sImportLineBuffer, 7, 2)
                Case "20"
                    If bFirstOne Then
                        Exit Do
                    End If
                    ' Header positions: own reference 9–17, batch ID 18–24 and an 11-character
                    ' account at 25–35.
                    sBatch_ID = Mid$(sImportLineBuffer, 18, 7)
                    sREF_Own = Mid$(sImportLineBuffer, 9, 9)
                    sDirrem = Mid$(sImportLineBuffer, 25, 11)
                    ' With the GALRIVEL_DIRREM special setting, the header account is replaced by
                    ' a fixed 11-digit value, which every Payment of this batch then receives.
                    If oCargo.Special = "GALRIVEL_DIRREM" Then sDirrem = "12345678901"
                    sFormatType = "DIRREM"
                    bReadLine = True
                    bNewPayment = False

                Case "30"
                    bReadLine = False
                    ' Nothing is read here, because the type 30 line must stay in the buffer for
                    ' Payment.Import to parse as its first line.
                    bNewPayment = True

                Case "88" ' Total amount
                    ' Val takes leading digits only, so a zero-padded field such as
                    ' 00000000000012345 gives 12345. The transaction count is at 9–16 and the
                    ' record count at 17–24.
                    nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 25, 17))
                    bAmountSetInvoice = True
                    ' Transferred
                    If sStatusCode = "02" Then
                        ' Only status 02 marks the total as transferred; for any other status,
                        ' nMON_TransferredAmount and its flag keep whatever they held.
                        nMON_TransferredAmount = nMON_InvoiceAmount
                        bAmountSetTransferred = True
                    End If
                    nNo_Of_Transactions = Val(Mid$(sImportLineBuffer, 9, 8))
                    nNo_Of_Records = Val(Mid$(sImportLineBuffer, 17, 8))
                    bReadLine = True
                    bNewPayment = False
                    ' From here on, a further type 20 line starts a new batch instead of
                    ' overwriting this one.
                    bFirstOne = True
                Case "89"
                    Exit Do
                Case Else
                    ' Reports an unrecognised record type with code 10010-006, the input file name
                    ' and the offending line, then ends the loop.
                    Call BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-006", "", "", "", 0)
                    Exit Do
            End Select
            ' This test comes before the next read and before any Payment import, so once oFile is
            ' exhausted the current buffer is returned as it stands.
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            If bReadLine Then
                ' Only header and totals lines are consumed here; the buffer moves past payment
                ' lines through Payment.Import.
                sImportLineBuffer = ReadRecords.ReadDirremRecord(oFile)
            End If

            If bNewPayment Then
                ' The Payment gets the open file, profile, header account, format and status
                ' before Import runs, and Import's return value becomes the buffer checked on the
                ' next pass.
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.I_Account = sDirrem
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFirstOne = True
            End If

        Loop

        ReadDirremFile = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Runs the same loop as the Dirrem reader, but the type is the first two characters: 13
    ''' header, 15 payment, 17 totals and 19 end. The header supplies only a four-character batch ID
    ''' at 9–12, and no account is passed to the payments.
    ''' </summary>
    Private Function ReadBOLSFile() As String
        Dim oPayment As Payment
        Dim sBelopp As String
        Dim bFirstOne As Boolean
        Dim bReadLine As Boolean
        Dim bNewPayment As Boolean
        Dim nAmount As Double

        bFirstOne = False

        Do While True
            bReadLine = False

            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
            Select Case Mid$(sImportLineBuffer, 1, 2)
                Case "13"
                    If bFirstOne Then
                        Exit Do
                    End If
                    sBatch_ID = Mid$(sImportLineBuffer, 9, 4)
                    sFormatType = "BOLS"
                    bReadLine = True
                    bNewPayment = False

                Case "15"
                    bReadLine = False
                    bNewPayment = True

                Case "17" ' Total amount
                    sBelopp = Mid$(sImportLineBuffer, 9, 13)
                    ' The totals record holds two signed 13-character amounts, at 9–21 and 22–34,
                    ' and the batch total is the second minus the first. For example, if they
                    ' translate to 100 and 250, nMON_InvoiceAmount becomes -100 + 250 = 150.
                    nAmount = bb_utils.TranslateSignedAmount(sBelopp, BabelFiles.Bank.No_Bank_Specified, BabelFiles.FileType.Unknown)
                    nMON_InvoiceAmount = -nAmount
                    sBelopp = Mid$(sImportLineBuffer, 22, 13)
                    nAmount = bb_utils.TranslateSignedAmount(sBelopp, BabelFiles.Bank.No_Bank_Specified, BabelFiles.FileType.Unknown)
                    nMON_InvoiceAmount = nMON_InvoiceAmount + nAmount
                    bAmountSetInvoice = True
                    ' The Dirrem reader sets a transferred amount only for status 02, but here it
                    ' always equals the total, whatever sStatusCode holds.
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    bAmountSetTransferred = True

                    bReadLine = True
                    bNewPayment = False
                    bFirstOne = True
                Case "19"
                    Exit Do
                Case Else
                    Call BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-006", "", "", "", 0)
                    Exit Do
            End Select
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            If bReadLine Then
                sImportLineBuffer = ReadRecords.ReadBOLSRecord(oFile)
            End If

            If bNewPayment Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFirstOne = True
            End If

        Loop

        ReadBOLSFile = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Handles a semicolon-delimited layout whose first field names the message type. Each BOLS
    ''' line starts a Payment, while BOLSTOTAL or an unknown type ends the loop. bReadLine stays
    ''' False on every branch, so the buffer moves forward only through Payment.Import.
    ''' </summary>
    Private Function ReadQUANERIA_BOLSFile() As String
        Dim oPayment As Payment
        Dim bFirstOne As Boolean
        Dim bReadLine As Boolean
        Dim bNewPayment As Boolean

        bFirstOne = False


        Do While True
            bReadLine = False

            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

            Select Case vb_Utils.xDelim(sImportLineBuffer, ";", 1, "", "", "") ' Messagetype
                Case "BOLS"
                    bReadLine = False
                    bNewPayment = True
                Case "BOLSTOTAL"
                    'Not in use
                    Exit Do

                Case Else
                    Call BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-006", "", "", "", 0)
                    Exit Do
            End Select
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            If bReadLine Then
                sImportLineBuffer = ReadRecords.ReadQUANERIA_BOLSRecord(oFile)
            End If

            If bNewPayment Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFirstOne = True
            End If

        Loop

        ReadQUANERIA_BOLSFile = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Uses the same delimited loop as the QUANERIA BOLS reader: OCR and OTHER lines both start a
    ''' Payment by the same path, and OCRTOTAL ends the batch with that line left in the buffer.
    ''' </summary>
    Private Function ReadSGClientReportingFile() As String
        Dim oPayment As Payment
        Dim bFirstOne As Boolean
        Dim bReadLine As Boolean
        Dim bNewPayment As Boolean

        bFirstOne = False

        Do While True
            bReadLine = False
            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

            Select Case vb_Utils.xDelim(sImportLineBuffer, ";", 1, "", "", "") ' Messagetype
                Case "OCR"
                    bReadLine = False
                    bNewPayment = True
                Case "OTHER"
                    bReadLine = False
                    bNewPayment = True
                Case "OCRTOTAL"
                    'Not in use
                    Exit Do

                Case Else
                    Call BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-006", "", "", "", 0)
                    Exit Do
            End Select
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            If bReadLine Then
                sImportLineBuffer = ReadRecords.ReadSGClientReportingRecord(oFile)
            End If

            If bNewPayment Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFirstOne = True
            End If

        Loop

        ReadSGClientReportingFile = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Dispatches on the single character at position 5: 0 is a heading with the production date, 1
    ''' starts a Payment and 9 is the closing totals row. The totals row ends the batch at once
    ''' rather than being read past, and AddInvoiceAmountOnBatch runs after the loop.
    ''' </summary>
    Private Function ReadLM_Domestic_Finland() As String

        Dim oPayment As Payment
        Dim sDate As String
        Dim bFirstOne As Boolean
        Dim bReadLine As Boolean
        Dim bNewPayment As Boolean

        bFirstOne = False

        Do While True
            bReadLine = False
            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

            Select Case Mid$(sImportLineBuffer, 5, 1)
                Case "0" ' Heading
                    ' The six characters at 30–35 are a two-digit year, month and day, and the 20
                    ' prefix puts the year in 2000–2099. DateSerial builds the date from the
                    ' four-, two- and two-character pieces, and CInt raises if any piece is not
                    ' numeric.
                    sDate = "20" & Mid$(sImportLineBuffer, 30, 6)
                    dDATE_Production = DateSerial(CInt(Left$(sDate, 4)), CInt(Mid$(sDate, 5, 2)), CInt(Right$(sDate, 2)))
                    bReadLine = True

                Case "1"
                    'First record row
                    bNewPayment = True

                Case "9" 'Last record row
                    ' The amount at 42–54 is read with Val, and the same six characters at 36–41
                    ' fill both the transaction count and the record count.
                    nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 42, 13)) ' Check
                    bAmountSetInvoice = True
                    nNo_Of_Transactions = Val(Mid$(sImportLineBuffer, 36, 6))
                    nNo_Of_Records = Val(Mid$(sImportLineBuffer, 36, 6))
                    bReadLine = False
                    bNewPayment = False
                    bFirstOne = True
                    Exit Do

                ' Mid$ returns an empty string when the line is shorter than five characters, so a
                ' blank or short line also ends the batch.
                Case ""
                    bReadLine = True
                    Exit Do

                Case Else
                    Call BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-006", "", "", "", 0)
                    Exit Do
            End Select
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            If bReadLine Then
                ' Only the heading advances the buffer here; the record reader also receives
                ' oCargo.Special.
                sImportLineBuffer = ReadRecords.ReadLM_Domestic_FinlandRecord(oFile, oCargo.Special)
            End If

            If bNewPayment Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFirstOne = True
            End If

            ' The stream is checked again after Import has read further through oFile, so once a
            ' Payment exists the loop stops as soon as the file is exhausted.
            If bFirstOne And oFile.AtEndOfStream Then
                Exit Do
            End If

        Loop

        ' Runs once the loop ends, when every payment of the batch has been added to oPayments.
        AddInvoiceAmountOnBatch()

        ReadLM_Domestic_Finland = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Has the same structure as the domestic Finland reader but with other positions: the heading
    ''' date is at 27–32, the totals amount at 37–51 and the counts start at 27. It has no branch
    ''' for a blank line and makes only one end-of-stream check per pass.
    ''' </summary>
    Private Function ReadLUM_International_Finland() As String

        Dim oPayment As Payment
        Dim sDate As String
        Dim bFirstOne As Boolean
        Dim bReadLine As Boolean
        Dim bNewPayment As Boolean

        bFirstOne = False

        Do While True
            bReadLine = False
            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

            Select Case Mid$(sImportLineBuffer, 5, 1)
                Case "0" ' Heading
                    ' As in the domestic reader, the two-digit year is prefixed with 20 and split
                    ' into year, month and day for DateSerial.
                    sDate = "20" & Mid$(sImportLineBuffer, 27, 6)
                    dDATE_Production = DateSerial(CInt(Left$(sDate, 4)), CInt(Mid$(sDate, 5, 2)), CInt(Right$(sDate, 2)))
                    bReadLine = True

                Case "1"
                    'First record row
                    bNewPayment = True

                Case "9" 'Last record row
                    ' The amount comes from 37–51, the transaction count from 27–32 and the record
                    ' count from 27–31, all read with Val.
                    nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 37, 15)) ' Check
                    bAmountSetInvoice = True
                    nNo_Of_Transactions = Val(Mid$(sImportLineBuffer, 27, 6))
                    nNo_Of_Records = Val(Mid$(sImportLineBuffer, 27, 5))
                    bReadLine = False
                    bNewPayment = False
                    bFirstOne = True
                    Exit Do

                Case Else
                    Call BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-006", "", "", "", 0)
                    Exit Do
            End Select
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            If bReadLine Then
                sImportLineBuffer = ReadRecords.ReadLUM_International_FinlandRecord(oFile)
            End If

            If bNewPayment Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFirstOne = True
            End If

        Loop

        ReadLUM_International_Finland = sImportLineBuffer

    End Function

    ''' <summary>
    ''' The record type is the first character: each 1 starts a Payment and 4 is the closing row. No
    ''' header record sets batch fields, so they are filled only from the closing row, and the
    ''' buffer moves only through Payment.Import.
    ''' </summary>
    Private Function ReadPeriodiskaBetalningarFinland() As String

        Dim oPayment As Payment
        Dim sDate As String
        Dim bFirstOne As Boolean
        Dim bReadLine As Boolean
        Dim bNewPayment As Boolean

        bFirstOne = False

        Do While True
            bReadLine = False
            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

            Select Case Mid$(sImportLineBuffer, 1, 1)
                Case "1" ' First record
                    bReadLine = False
                    bNewPayment = True

                Case "4" 'Last record row
                    bReadLine = False
                    bNewPayment = False
                    bFirstOne = True
                    ' The total amount comes from 35–45 and the transaction count from 65–70; this
                    ' layout supplies no record count.
                    nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 35, 11)) ' Check
                    bAmountSetInvoice = True
                    nNo_Of_Transactions = Val(Mid$(sImportLineBuffer, 65, 6))
                    Exit Do

                Case Else
                    Call BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-006", "", "", "", 0)
                    Exit Do
            End Select
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            If bNewPayment Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFirstOne = True
            End If

            If bFirstOne And oFile.AtEndOfStream Then
                Exit Do
            End If

        Loop

        ' As in the domestic Finland reader, this runs after the loop ends.
        AddInvoiceAmountOnBatch()

        ReadPeriodiskaBetalningarFinland = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Uses the Dirrem reader's record types (20 header, 30 payment, 88 totals, 89 end), but also
    ''' takes the production date from the totals record and always treats the total as transferred.
    ''' Lines beginning NY09, NY04 or NY21 end the batch, and no ERROR check is made.
    ''' </summary>
    Private Function ReadAutogiroFile() As String
        Dim oPayment As Payment
        Dim sAutogiro As String
        Dim bFirstOne As Boolean
        Dim bReadLine As Boolean
        Dim bNewPayment As Boolean

        bFirstOne = False

        Do While True
            bReadLine = False

            If Left$(sImportLineBuffer, 4) = "NY09" Or Left$(sImportLineBuffer, 4) = "NY04" Or Left$(sImportLineBuffer, 4) = "NY21" Then Exit Do
            Select Case Mid$(sImportLineBuffer, 7, 2)
                Case "20"
                    If bFirstOne Then
                        Exit Do
                    End If
                    sBatch_ID = Mid$(sImportLineBuffer, 18, 7)
                    sREF_Own = Mid$(sImportLineBuffer, 9, 9)
                    ' The 11 characters at 25–35 become I_Account on every Payment created until
                    ' the next header.
                    sAutogiro = Mid$(sImportLineBuffer, 25, 11)

                    sFormatType = "Autogiro"
                    bReadLine = True
                    bNewPayment = False

                Case "30"
                    bReadLine = False
                    bNewPayment = True

                Case "88" ' Total amount
                    nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 25, 17))
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    bAmountSetInvoice = True
                    bAmountSetTransferred = True
                    nNo_Of_Transactions = Val(Mid$(sImportLineBuffer, 9, 8))
                    nNo_Of_Records = Val(Mid$(sImportLineBuffer, 17, 8))
                    ' The six characters at 42–47 are day, month and year, two digits each, and
                    ' they reach DateSerial in year, month, day order, so the year argument is the
                    ' two-digit value.
                    dDATE_Production = DateSerial(CInt(Mid$(sImportLineBuffer, 46, 2)), CInt(Mid$(sImportLineBuffer, 44, 2)), CInt(Mid$(sImportLineBuffer, 42, 2)))
                    bReadLine = True
                    bNewPayment = False
                    bFirstOne = True
                Case "89"
                    Exit Do
                ' BabelImportError raises, so an unknown record ends the import here as well.
                Case Else
                    ' Unknown record types are reported with code 10010-010, whereas the other
                    ' readers use 10010-006.
                    Call BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-010", "", "", "", 0)
            End Select
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            If bReadLine Then
                sImportLineBuffer = ReadRecords.ReadAutogiroRecord(oFile)
            End If

            If bNewPayment Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.I_Account = sAutogiro
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFirstOne = True
            End If

        Loop

        ReadAutogiroFile = sImportLineBuffer

    End Function
End Class
