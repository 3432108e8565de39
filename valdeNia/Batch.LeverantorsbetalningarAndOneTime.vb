' Reads supplier-payment files and several simpler line-based formats into the batch's oPayments
' collection, working through the shared line buffer sImportLineBuffer, the open stream oFile and
' the settings in oCargo. Each reader adds a Payment, copies the file, profile, import format and
' status onto it, and passes the current line to Payment.Import. The line Import returns replaces
' the buffer and drives what happens next: it is classified again, handed to another payment, or
' returned so the caller can start a new batch from it. Every reader finishes by calling
' AddInvoiceAmountOnBatch.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Batch


#Region "Declaration and properties"
    ' local variables to hold property values

#End Region
#Region "Import"

#Region "Start Import"

#Region "Read"

    ''' <summary>
    ''' Dispatches on the record type at the start of sImportLineBuffer: two characters for the
    ''' 1x-4x family, one character for the 0/2/9 family. A record 11 sets oCargo.PayType to D and a
    ''' record starting with 0 sets it to I, and most later branches accept a record only under the
    ''' matching PayType. Any unrecognised line logs error 10010-006 and ends the read. Header
    ''' records only read ahead. Invoice-level records are left unread and passed to a new Payment.
    ''' </summary>
    Private Function Readleverantorsbetalningar() As String

        ' New version 10.10.2005
        ' Only reads record 11 - 1st if 12 - 1st if 13 - 1st if 14 - 5 amounts
        ' Not documentated layout.

        Dim dProductionDate As Date
        Dim sAccountType As String
        Dim oPayment As Payment
        Dim bReadNextRecord As Boolean
        ' Set once a payment or a trailer amount has been taken, so that the next 11 or 0 header
        ' is treated as the start of another batch rather than consumed here.
        Dim bFirstInvoiceImported As Boolean = False
        Dim bCreateNewPayment As Boolean

        Do While True

            bReadNextRecord = False

            If Left(sImportLineBuffer, 2) = "11" Then

                sAccountType = "D"
                oCargo.PayType = "D"

                ' A second record 11 after invoices belongs to the next batch, so it stays in the
                ' buffer and is returned to the caller.
                If bFirstInvoiceImported = True Then
                    Exit Do
                End If

                sFormatType = "Leverantorsbetalningar"

                bReadNextRecord = True
                bCreateNewPayment = False

                ' A set batchstatus (record 11) = matched
                If Val(Mid(sImportLineBuffer, 47, 1)) > 0 Then
                    ' A nonzero digit at position 47 marks the batch as matched, giving status 02
                    ' and a payment date from positions 41-46. Otherwise the status is 00 and the
                    ' date comes from positions 13-18. Either six-digit value is prefixed with 20,
                    ' so YYMMDD becomes 20YYMMDD.
                    sStatusCode = "02"
                    oCargo.StatusCode = "02"
                    oCargo.DATE_Payment = "20" & Mid(sImportLineBuffer, 41, 6)
                Else
                    sStatusCode = "00"
                    oCargo.StatusCode = "00"
                    oCargo.DATE_Payment = "20" & Mid(sImportLineBuffer, 13, 6)

                End If
                ' For these two Special values the date in positions 13-18 replaces whichever date
                ' was chosen above. It is itself replaced by today when it lies in the past or
                ' more than 60 days ahead.
                If UCase(oCargo.Special) = "VALVAZO" Or UCase(oCargo.Special) = "TRIBE_DK" Then
                    Dim sDate As String
                    sDate = "20" & Mid(sImportLineBuffer, 13, 6)
                    If StringToDate(sDate) > Date.FromOADate(Date.Today.ToOADate + 60) Or StringToDate(sDate) < Date.Today Then

                        oCargo.DATE_Payment = DateToString(Date.Today())
                    Else
                        oCargo.DATE_Payment = sDate
                    End If
                End If


            ElseIf Left(sImportLineBuffer, 2) = "12" And oCargo.PayType = "D" Then
                ' 13-41: FreeText (Max 31 char)
                ' 42-51 = Bankref

                bReadNextRecord = True
                bCreateNewPayment = False

            ElseIf Left(sImportLineBuffer, 2) = "13" And oCargo.PayType = "D" Then

                ' Positions 3-79 give the bank reference. Except for two Special values, the same
                ' text also becomes the free text.
                sREF_Bank = Trim(Mid(sImportLineBuffer, 3, 77))

                If oCargo.Special <> "TELRIRO_LB" And oCargo.Special <> "RECOVER_ENTRE" Then
                    oCargo.FreeText = Trim(Mid(sImportLineBuffer, 3, 77))
                End If

                bReadNextRecord = True
                bCreateNewPayment = False

            ElseIf (Left(sImportLineBuffer, 2) = "14" Or Left(sImportLineBuffer, 2) = "54") And oCargo.PayType = "D" Then
                sAccountType = "D"
                ' If one record 14 then read until not record 14 or 54
                bCreateNewPayment = True
                bReadNextRecord = False

            ElseIf (Left(sImportLineBuffer, 2) = "15" Or Left(sImportLineBuffer, 2) = "16") And oCargo.PayType = "D" Then
                sAccountType = "D"
                ' If one record 14 then read until not record 15 or 16
                bCreateNewPayment = True
                bReadNextRecord = False

            ElseIf Left(sImportLineBuffer, 2) = "26" And oCargo.PayType = "D" Then
                ' Record 26 inneholder konteringsinfo
                sAccountType = "D"
                ' Read until not record 26
                bCreateNewPayment = True
                bReadNextRecord = False
            ElseIf Left(sImportLineBuffer, 2) = "29" And oCargo.PayType = "D" Then
                sAccountType = "D"
                ' Read until not record 29
                nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 21, 12))
                bAmountSetInvoice = True

                bReadNextRecord = True
                bCreateNewPayment = False
                bFirstInvoiceImported = True
            ElseIf Left(sImportLineBuffer, 2) = "40" And oCargo.PayType = "D" Then
                sAccountType = "D"
                ' Record 40, ev. tilh.nr
                bCreateNewPayment = True
                bReadNextRecord = False

            ElseIf Left(sImportLineBuffer, 2) = "49" And oCargo.PayType = "D" Then
                sAccountType = "D"
                ' Record 49, referanser
                bCreateNewPayment = True
                bReadNextRecord = False

            ElseIf Left(sImportLineBuffer, 1) = "0" Then
                ' Ny batch med ny status, aldri matchet
                '18.01.2023 - added Date_Payment to start with first Record 0

                sAccountType = "I"
                oCargo.PayType = "I"
                ' A second record 0 after invoices begins a new batch and is left in the buffer
                ' for the caller.
                If bFirstInvoiceImported = True Then
                    ' New batch start here
                    Exit Do
                End If

                ' Find length of recordcontent
                ' If 6, then we got a betalingsdato, if not, we we use info from Record 11
                If Len(Trim(Mid(sImportLineBuffer, 73, 6))) = 6 Then
                    ' When positions 73-78 hold six non-blank characters, they are read as a date.
                    ' For this Special value the order is month, day, year, using positions 73-74,
                    ' 75-76 and 77-78. Otherwise the order is year, month, day. CInt raises an
                    ' exception if any pair is not numeric.
                    If UCase(oCargo.Special) = "LORROTRA" Then
                        ' MMDDYY

                        dProductionDate = DateSerial(CInt("20" & Mid(sImportLineBuffer, 77, 2)), CInt(Mid(sImportLineBuffer, 73, 2)), CInt(Mid(sImportLineBuffer, 75, 2)))
                        oCargo.DATE_Payment = "20" & Mid(sImportLineBuffer, 77, 2) & Mid(sImportLineBuffer, 73, 2) & Mid(sImportLineBuffer, 75, 2)
                    Else
                        ' YYMMDD
                        dProductionDate = DateSerial(CInt("20" & Mid(sImportLineBuffer, 73, 2)), CInt(Mid(sImportLineBuffer, 75, 2)), CInt(Mid(sImportLineBuffer, 77, 2)))
                        oCargo.DATE_Payment = "20" & Mid(sImportLineBuffer, 73, 2) & Mid(sImportLineBuffer, 75, 2) & Mid(sImportLineBuffer, 77, 2)
                    End If

                End If

                sFormatType = "Leverantorsbetalningar"

                bReadNextRecord = True
                ' Record 0 both reads ahead and creates a payment, so the Payment starts from the
                ' line after the header.
                bCreateNewPayment = True

            ElseIf Left(sImportLineBuffer, 1) = "2" And oCargo.PayType = "I" Then
                ' Rest av de som er hhv. matched eller unmatched

                bReadNextRecord = False
                bCreateNewPayment = True
            ElseIf Left(sImportLineBuffer, 1) = "9" And oCargo.PayType = "I" Then
                ' Fult lagt inn på invoicelevel, men har også belopp på totalnivå
                sAccountType = "I"
                ' The amount in positions 64-78 is in hundredths: 000000000012345 becomes 123.45.
                nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 64, 15)) / 100
                bAmountSetInvoice = True

                bReadNextRecord = True
                bCreateNewPayment = False
                bFirstInvoiceImported = True
            Else
                BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-006", "", "", "", 0)
                Exit Do
            End If

            ' End of stream is tested before reading ahead or creating a payment, so the loop
            ' stops there without touching the buffer again.
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            If bReadNextRecord Then
                ' The next record is read with oCargo.Special passed along, which lets the record
                ' reader vary by that setting.
                sImportLineBuffer = ReadRecords.ReadLeverantorsbetalningarRecord(oFile, oCargo.Special)
            End If

            ' If this line is a beginning of a payment, add it to batch oPayments
            If bCreateNewPayment Then
                ' Start new payment
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.StatusCode = oCargo.StatusCode
                ' Check if bankaccount is specified in record 0, if we need this info
                If Not EmptyString(oCargo.I_Account) Then
                    ' An account from the cargo takes precedence. Otherwise sREF_Own is used, and
                    ' it is cleared when this function ends.
                    oPayment.I_Account = oCargo.I_Account
                Else
                    oPayment.I_Account = sREF_Own
                End If
                oPayment.PayType = sAccountType
                ' Only a header date from today onward overrides the payment date. When no record
                ' 0 date was read, dProductionDate keeps the Date default, which is earlier than
                ' Now, so nothing is set.
                If dProductionDate >= Now Then
                    oPayment.DATE_Payment = VB6.Format(dProductionDate, "YYYYMMDD")
                End If
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode

                'XNET - 07.04.2015 - Added next If
                If Left(sImportLineBuffer, 2) = "16" Or Left(sImportLineBuffer, 2) = "15" Then
                    ' For records 15 and 16, positions 3-12 fill the new payment's E_Account while
                    ' it is still empty.
                    If EmptyString(oPayment.E_Account) Then
                        oPayment.E_Account = Mid$(sImportLineBuffer, 3, 10)
                    End If
                End If

                ' Import consumes this payment's records and returns the first line it did not
                ' use, which the loop then classifies.
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFirstInvoiceImported = True
            End If

        Loop

        sREF_Own = ""
        nMON_InvoiceAmount = 0
        AddInvoiceAmountOnBatch()

        Readleverantorsbetalningar = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Asks once for an 11-digit debit account and gives it to every Payment as I_Account. Before
    ''' each payment it skips lines whose ninth semicolon field is blank. Clearing or cancelling the
    ''' prompt ends the read with no payments added. The result is set before
    ''' AddInvoiceAmountOnBatch runs, and bOK is then reused for that call's result.
    ''' </summary>
    Private Function ReadVB_InternalFile() As String

        Dim oPayment As Payment
        Dim bFirstInvoiceImported As Boolean
        Dim sInputBox As String
        Dim bOK As Boolean
        Dim sAccountNo As String
        Dim bGoOut As Boolean

        sFormatType = "VB_Internal"

        Do While True

            ' bOK stays True after a valid entry, so the prompt appears only on the first pass.
            If Not bOK Then
                Do
                    sInputBox = "50100006222"
                    sInputBox = InputBox("Legg inn konto for belastning", "Belastningskonto", sInputBox)
                    If sInputBox = "" Then
                        bGoOut = True
                        Exit Do
                    End If
                    ' Dots are removed before validating, so 1234.56.78901 is accepted as
                    ' 12345678901.
                    sInputBox = Replace(sInputBox, ".", "") ' to be sure
                    If Len(sInputBox) = 11 And IsNumeric(sInputBox) Then
                        sAccountNo = sInputBox
                        bOK = True
                        Exit Do
                    Else
                        MsgBox("Feil belastningskonto oppgitt: " & sInputBox & vbCrLf & "Prøv på nytt!", MsgBoxStyle.OkOnly, "Feil kontonummer")
                    End If
                Loop
            End If
            If bGoOut Then Exit Do

            ' Example of a simple readroutine
            ' Read to the last line and produces output

            ' Pass empty lines
            Dim bExit As Boolean = False
            ' Advances past lines for which xDelim yields only blanks in field 9 with ';' as
            ' separator. It stops at the first line with content or at end of stream.
            Do While Not oFile.AtEndOfStream And bExit = False
                If Len(Trim(xDelim(sImportLineBuffer, ";", 9, "", "", ""))) = 0 Then
                    sImportLineBuffer = ReadRecords.ReadExcelRecord(oFile)
                Else
                    bExit = True
                End If
            Loop


            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode

            oPayment.I_Account = sAccountNo

            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            bFirstInvoiceImported = True

            '20191126 - Added next If, to handle empty file
            If oFile.AtEndOfStream Then
                ' The loop ends only when the stream is exhausted and Import returned an empty
                ' line or ERROR. Otherwise the buffer goes to another payment.
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If

        Loop

        ReadVB_InternalFile = sImportLineBuffer

        bOK = AddInvoiceAmountOnBatch()

    End Function
    ''' <summary>
    ''' Discards the line already in the buffer and reads a fresh record before each payment,
    ''' stopping once the stream is exhausted. Profile use is switched on and the production date is
    ''' today.
    ''' </summary>
    Private Function ReadVelveraFile() As String

        Dim oPayment As Payment
        Dim bFirstInvoiceImported As Boolean
        Dim bOK As Boolean

        bProfileInUse = True

        sFormatType = "Velvera"

        ' Built from the formatted year, month and day of Now, so the time of day is dropped.
        dDATE_Production = DateSerial(CInt(VB6.Format(Now, "YYYY")), CInt(VB6.Format(Now, "MM")), CInt(VB6.Format(Now, "DD")))

        Do While Not oFile.AtEndOfStream

            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode

            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            bFirstInvoiceImported = True
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If

        Loop

        ReadVelveraFile = sImportLineBuffer

        bOK = AddInvoiceAmountOnBatch()

    End Function
    ''' <summary>
    ''' Before the first payment, prompts repeatedly until an 11-digit numeric debit account is
    ''' entered. An empty or cancelled entry is rejected here rather than ending the import. Every
    ''' payment gets that account and today's date. A line starting with three semicolons is the
    ''' closing record: the buffer becomes ERROR and the loop stops before any payment is made from
    ''' it.
    ''' </summary>
    Private Function norlelinReadOneTimeFormat() As String

        Dim oPayment As Payment
        Dim bFirstInvoiceImported As Boolean
        Dim bOK As Boolean
        Dim dDato As Date
        Dim sAccountNo As String

        sFormatType = "OneTimeFormat"

        ' Initiate value for paymentfield BreakField + oPayment.BatchIDused as BB_ID, but not unique for each batch
        sBatch_ID = Right$(Day(Now), 1) & PadLeft(CStr(Hour(Now)), 2, "0") & PadLeft(CStr(Minute(Now)), 2, "0") & PadLeft(CStr(Second(Now)), 2, "0")

        Do

            If Not bFirstInvoiceImported Then
                Do
                    sAccountNo = InputBox("Legg inn konto for belastning", "Belastningskonto", "99999999999")
                    If Len(sAccountNo) <> 11 Or Not IsNumeric(sAccountNo) Then
                        MsgBox("Feil belastningskonto oppgitt: " & sAccountNo & vbCrLf & "Prøv på nytt!", MsgBoxStyle.OkOnly, "Feil kontonummer")
                    Else
                        Exit Do
                    End If
                Loop
                dDato = DateSerial(Int(Year(Now)), Int(Month(Now)), Int(Day(Now)))

            Else
                ' After the first payment, this reader fetches the next line itself. On the first
                ' pass it uses the buffer it was given.
                If Not oFile.AtEndOfStream Then
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                End If

            End If

            If Left$(sImportLineBuffer, 3) = ";;;" Then
                'Avsluttende recordtype - hopp ut
                sImportLineBuffer = "ERROR"
                Exit Do
            End If

            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.I_Account = sAccountNo

            oPayment.DATE_Payment = VB6.Format(dDato, "YYYYMMDD")

            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode

            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            ' Add amount to totalamtbatch
            bFirstInvoiceImported = True
            norlelinReadOneTimeFormat = sImportLineBuffer
            If oFile.AtEndOfStream Then
                Exit Do
            End If

        Loop

        bOK = AddInvoiceAmountOnBatch()

        norlelinReadOneTimeFormat = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Passes to new payments only lines that begin with the exact ten-character text tested below,
    ''' skipping all others. Reaching end of stream while skipping jumps straight to NormalExit.
    ''' </summary>
    Private Function ReadOneTimeFormat() As String

        Dim oPayment As Payment
        Dim bFirstInvoiceImported As Boolean
        Dim bOK As Boolean

        sFormatType = "OneTimeFormat"

        ' Initiate value for paymentfield BreakField + oPayment.BatchIDused as BB_ID, but not unique for each batch
        sBatch_ID = Right$(Day(Now), 1) & PadLeft(CStr(Hour(Now)), 2, "0") & PadLeft(CStr(Minute(Now)), 2, "0") & PadLeft(CStr(Second(Now)), 2, "0")

        Do

            Do

                ' The line already in the buffer is tested before anything is read, so it is used
                ' if it matches.
                If Left$(sImportLineBuffer, 10) <> "03.04.2017" Then
                    If oFile.AtEndOfStream Then GoTo NormalExit
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                Else
                    Exit Do
                End If
            Loop

            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode

            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            ' Add amount to totalamtbatch
            bFirstInvoiceImported = True

            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                    ' 14.08.2007 - Changed next from Exit For
                    GoTo NormalExit
                End If
            End If

        Loop

' Both exit paths arrive here, so the batch total is computed however the loop ends.
NormalExit:
        bOK = AddInvoiceAmountOnBatch()

        ReadOneTimeFormat = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Hands the buffer to successive Payments until the stream is exhausted and Import returns an
    ''' empty line or ERROR. The function's result is the last line returned, assigned inside the
    ''' loop.
    ''' </summary>
    Private Function ReadZenmeTro_TBIW_Standard() As String

        Dim oPayment As Payment
        Dim bFirstInvoiceImported As Boolean
        Dim bOK As Boolean

        sFormatType = "ZenmeTro_TBIW_Standard"

        Do While True
            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode

            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            ' Add amount to totalamtbatch
            bFirstInvoiceImported = True

            ReadZenmeTro_TBIW_Standard = sImportLineBuffer


            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If

        Loop

        bOK = AddInvoiceAmountOnBatch()
    End Function
    ''' <summary>
    ''' Runs the same payment loop as the reader above under its own format type, with the result
    ''' likewise assigned inside the loop.
    ''' </summary>
    Private Function ReadDnBNOR_UK_TBI_Standard() As String

        Dim oPayment As Payment
        Dim bFirstInvoiceImported As Boolean
        Dim bOK As Boolean

        sFormatType = "DnBNOR_UK_TBI_Standard"

        Do While True
            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode

            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            ' Add amount to totalamtbatch
            bFirstInvoiceImported = True

            ReadDnBNOR_UK_TBI_Standard = sImportLineBuffer


            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If

        Loop

        bOK = AddInvoiceAmountOnBatch()
    End Function

#End Region


#End Region


#End Region

End Class
