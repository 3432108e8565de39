' Builds 80-character fixed-width OCR records and writes them through Scripting.FileSystemObject
' to a text file. The records are a file header, then per batch a header, either two records (30
' and 31) per invoice or one FBO record per payment, and a batch trailer, then a file trailer. The
' record writers share module-level counters: each transaction writer adds to the batch totals,
' Wr_OCRBatchEnd folds those into the file totals, and Wr_OCRFileEnd prints them. Calls must
' therefore run in this order: file start (or totals restored from an old trailer), batch start,
' transactions, batch end, file end. WriteOCRFile and WriteGalratorOCRFile keep this order, and
' both can append to an existing file after taking off its trailer.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility

Module WriteOCR

    Dim sLine As String
    Dim i As Double
    Dim oBatch As Batch
    ''' <summary>
    ''' Running totals of the open batch. Wr_OCRBatchStart sets them, with records starting at 1 for
    ''' the batch header. Wr_OCRPayOne and Wr_FBO add to them, and Wr_OCRBatchEnd adds its own
    ''' record and copies them into the file totals.
    ''' </summary>
    Dim nBatchNoRecords, nBatchSumAmount, nBatchNoTransactions As Double
    ''' <summary>
    ''' Earliest and latest DATE_Payment seen by Wr_OCRPayOne in the open batch, printed by the
    ''' batch trailer. Wr_OCRBatchStart seeds them out of range (last = today minus 1000 days, first
    ''' = today plus 1000 days), so the first payment replaces both.
    ''' </summary>
    Dim dBatchLastDate, dBatchFirstDate As Date

    ''' <summary>
    ''' File totals for the trailer. Wr_OCRFileStart starts records at 1 for the header,
    ''' Wr_OCRBatchEnd adds each batch, and Wr_OCRFileEnd adds the trailer itself. When appending,
    ''' the callers load them from the old trailer instead.
    ''' </summary>
    Dim nFileNoRecords, nFileSumAmount, nFileNoTransactions As Double
    ''' <summary>
    ''' Batch-number counter used by Wr_OCRBatchStart when the batch's own ID is not kept. Nothing
    ''' in this module resets it, so numbers keep rising across calls.
    ''' </summary>
    Private fx As Integer

    ''' <summary>
    ''' Builds the file header record and restarts the file totals, so it must be the first record
    ''' writer called for a new file. The fields follow one another: record code, an 8-character
    ''' sender, a 7-character file ID, an 8-character receiver or unit, then zeros up to 80
    ''' characters.
    ''' </summary>
    Public Function Wr_OCRFileStart(ByRef oBabelFile As BabelFile, ByRef sAdditionalID As String, ByRef bFalseOCR As Boolean, ByRef bOCRTransactions As Boolean, Optional ByRef sSpecial As String = "", Optional sClientNo As String = "") As String

        Dim sLine As String
        Dim sDivUnit As String

        '**** START - - Sectioning of the OCR-file header *****

        ' File header integrity code +
        ' Bank giro code + Custumer giro code(bilagsnummer) +
        ' Transfer date (ddmmmyy) ==> NY000010(9)00008080(82735532)


        nFileSumAmount = 0
        ' The header is the first record of the file, and the trailer's record count includes it.
        nFileNoRecords = 1
        nFileNoTransactions = 0


        sLine = "NY000010"

        ' With bFalseOCR, the sender field is a fixed value picked by bOCRTransactions.
        ' WriteGalratorOCRFile always passes True for both.
        If bFalseOCR Then
            If bOCRTransactions Then
                sLine = sLine & "00008080"
            Else
                sLine = sLine & "82735532"
            End If
        Else
            ' An empty IDENT_Sender, or DRANEVIO_VIPPS, gives the fixed filler value.
            If Len(oBabelFile.IDENT_Sender) = 0 Or sSpecial = "DRANEVIO_VIPPS" Then
                sLine = sLine & "00008080"
            Else
                ' Mid keeps at most the first 8 characters of IDENT_Sender after RemoveCharacters
                ' with the letter list, and PadLeft fills the rest with leading zeros.
                sLine = sLine & PadLeft(Mid(RemoveCharacters(oBabelFile.IDENT_Sender, "ABCDEFGHIJKLMNOPQRSTUVWXYZ", False), 1, 8), 8, "0")
            End If
        End If

        'This is working very fine as a File ID, if it gets unique
        If sSpecial = "FIRST_SEC" Then
            ' For this sSpecial value the file ID comes from the clock: the six digits yyMMdd plus
            ' the last digit of the current second, 7 characters in all. Two files written on the
            ' same day whose seconds end in the same digit get the same ID.
            sLine = sLine & Right(Right(Format(Now(), "yyyyMMdd"), 6) & Right(Format(Now(), "ss"), 1), 7)
        ElseIf sSpecial = "CYBETEC" Or sSpecial = "NORLALIX" Or sSpecial = "MIDERO ENERGI" Or sSpecial = "DALLELIN KRAFT" Or sSpecial = "SFE" Or sSpecial = "CALLEVO" Or sSpecial = "CYRATIX" Or sSpecial = "VALROBEX_GAUDA" Then
            ' These sSpecial values also take a clock-based ID: the last 3 characters of the
            ' month-and-day stamp followed by the "NnSs" time stamp, keeping the rightmost 7
            ' characters.
            sLine = sLine & Right(Right(VB6.Format(Now(), "mmdd"), 3) & VB6.Format(Now(), "NnSs"), 7)
        Else
            ' The length test is on the raw File_id. Under 8 characters, the cleaned value is cut
            ' to its first 7 and zero-padded on the left. From 8 characters on, its last 7 are
            ' used, so a value left as "1234567890" gives "4567890".
            If Len(oBabelFile.File_id) < 8 Then
                sLine = sLine & PadLeft(Mid(RemoveCharacters(oBabelFile.File_id, "ABCDEFGHIJKLMNOPQRSTUVWXYZ", False), 1, 7), 7, "0")
            Else
                sLine = sLine & Right(RemoveCharacters(oBabelFile.File_id, "ABCDEFGHIJKLMNOPQRSTUVWXYZ", False), 7)
            End If
        End If

        ' The last 8 characters are filled by the first rule that applies. For these two sSpecial
        ' values it is the client's ContractNo from FindKundeenhetsIDCyratix, and for one other it
        ' is a fixed number. Otherwise it is sAdditionalID when not blank, else IDENT_Receiver
        ' handled like the sender. Every choice is left-padded with zeros to 8.
        If sSpecial = "CYRATIX" Or sSpecial = "CYRATIX_REGNR" Then
            sDivUnit = CStr(FindKundeenhetsIDCyratix(oBabelFile, sClientNo))
            sLine = sLine & PadLeft(sDivUnit, 8, "0")
        ElseIf sSpecial = "RENVARIA" Then
            sLine = sLine & PadLeft("00118125", 8, "0")
        Else
            If sAdditionalID.Trim <> vbNullString Then
                sLine = sLine & PadLeft(sAdditionalID, 8, "0")
            Else
                sLine = sLine & PadLeft(Mid(RemoveCharacters(oBabelFile.IDENT_Receiver, "ABCDEFGHIJKLMNOPQRSTUVWXYZ", False), 1, 8), 8, "0")
            End If
        End If

        'All other numbers are 0
        sLine = PadLine(sLine, 80, "0")

        Wr_OCRFileStart = sLine

    End Function
    ''' <summary>
    ''' Builds record 30 of a transaction (date, reference, amount and KID). It is the only writer
    ''' that counts the transaction: it adds the amount, two records (30 plus the 31 from
    ''' Wr_OCRPayTwo) and one transaction to the batch totals, and widens the batch's first/last
    ''' payment dates. Each call must be paired with one Wr_OCRPayTwo call, or the record count will
    ''' not match the lines written.
    ''' </summary>
    Private Function Wr_OCRPayOne(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef nTransactionNo As Double, ByRef sGroupNumber As String, ByRef bFalseOCR As Boolean, ByRef bOCRTransactions As Boolean, ByRef sSpecial As String, Optional ByRef bUseMatch_ID As Boolean = False, Optional ByRef bUsePaymentAmount As Boolean = False, Optional ByRef sNoMatchAccount As String = "") As String

        Dim sLine, sDueDate As String

        ' The same flag picks the amount printed in the amount field below, so the batch sum
        ' follows the same source.
        If bUsePaymentAmount Then
            nBatchSumAmount = nBatchSumAmount + oPayment.MON_TransferredAmount
        Else
            nBatchSumAmount = nBatchSumAmount + oInvoice.MON_TransferredAmount
        End If
        nBatchNoRecords = nBatchNoRecords + 2
        nBatchNoTransactions = nBatchNoTransactions + 1

        ' Both comparisons convert DATE_Payment with StringToDate. With the seeds from
        ' Wr_OCRBatchStart, the first transaction of a batch sets both dates.
        If StringToDate(oPayment.DATE_Payment) > dBatchLastDate Then dBatchLastDate = StringToDate(oPayment.DATE_Payment)
        If StringToDate(oPayment.DATE_Payment) < dBatchFirstDate Then dBatchFirstDate = StringToDate(oPayment.DATE_Payment)

        sLine = "NY09"

        ' After NY09 comes the pay code. Some sSpecial values get fixed codes; one of them writes
        ' 12 when the payer name is "Kortbetaling" and 10 otherwise. All other calls map PayCode
        ' through bbGetPayCode for the OCR format.
        If sSpecial = "DELTA" And Not bOCRTransactions Then
            sLine = sLine & "88"
        ElseIf sSpecial = "NORLALIX" Then
            sLine = sLine & "10"
        ElseIf sSpecial = "SERGELNORGE" Then
            If oPayment.E_Name.Trim = "Kortbetaling" Then
                sLine = sLine & "12"
            Else
                sLine = sLine & "10"
            End If
        Else
            sLine = sLine & bbGetPayCode(Trim(oPayment.PayCode), "OCR", "", False, "", False)
        End If

        ' Record type 30, the amount record. Wr_OCRPayTwo writes the matching 31 with the same
        ' transaction number.
        sLine = sLine & "30"

        ' Transaction number, zero-padded to 7. Both callers restart it at 1 in each batch.
        sLine = sLine & PadLeft(Str(nTransactionNo), 7, "0")

        ' For these sSpecial values, a payment with SpecialMark takes its date from the invoice's
        ' MyField when that is exactly 10 characters. Characters 1-2, 4-5 and 9-10 are read, so a
        ' value shaped dd.mm.yyyy gives ddmmyy. Other lengths or an empty MyField fall back to
        ' DATE_Value, and payments without SpecialMark use DATE_Payment.
        If sSpecial = "OBTAFEN_PORTEFOLJE" Or sSpecial = "IXDEDOR" Or sSpecial = "RALRAREN_NORGE" Then
            'Added 18.08.2010 - for specialmark - else MyField will not be split to DueDate
            If oPayment.SpecialMark Then
                If Not EmptyString(oInvoice.MyField) Then 'Use value in invoice MyField
                    If oInvoice.MyField.Length = 10 Then
                        sDueDate = oInvoice.MyField
                        sLine = sLine & oInvoice.MyField.Substring(0, 2) & oInvoice.MyField.Substring(3, 2) & oInvoice.MyField.Substring(8, 2)
                    Else
                        sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Value), "DDMMYY")
                    End If
                Else
                    sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Value), "DDMMYY")
                End If
            Else
                sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Payment), "DDMMYY")
            End If
        Else
            ' Otherwise DATE_Payment is printed only when it is later than today minus 1000 days.
            ' An older date, such as an unset default, is replaced by today's date.
            If StringToDate(oPayment.DATE_Payment) > System.DateTime.FromOADate(Now.ToOADate - 1000) Then
                sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Payment), "ddmmyy")
            Else
                sLine = sLine & VB6.Format(Now(), "ddmmyy")
            End If
        End If

        ' The 10-character field after the date is sGroupNumber when the caller built one.
        ' Otherwise it is the last 10 characters of the trimmed REF_Own, zero-padded on the left.
        If Len(sGroupNumber) > 0 Then
            sLine = sLine & PadLeft(sGroupNumber, 10, "0")
        Else
            sLine = sLine & PadLeft(Right(Trim(oPayment.REF_Own), 10), 10, "0")
        End If

        'Added 13.05.2013
        If sSpecial = "ALRETIX" Then
            ' For this sSpecial value the sign position is always 0, and the invoice amount is
            ' padded to 17 without Math.Abs.
            sLine = sLine & "0"
            sLine = sLine & PadLeft(Str(oInvoice.MON_TransferredAmount), 17, "0")
        Else
            ' Amount field, 18 characters. With bUsePaymentAmount it is the payment amount
            ' zero-padded to 18. Otherwise it is a sign character ("-" for a negative invoice
            ' amount, else "0") followed by the absolute invoice amount in 17 characters.
            If bUsePaymentAmount Then
                sLine = sLine & PadLeft(Str(oPayment.MON_TransferredAmount), 18, "0")
            Else
                If oInvoice.MON_TransferredAmount < 0 Then 'if negative
                    sLine = sLine & "-"
                Else
                    sLine = sLine & "0"
                End If
                sLine = sLine & PadLeft(Str(Math.Abs(oInvoice.MON_TransferredAmount)), 17, "0")
            End If
        End If


        ' The 25-character KID field, right-aligned with spaces. The special rules apply only with
        ' bFalseOCR and without bOCRTransactions, that is, non-OCR payments written as OCR. Every
        ' other call takes MATCH_ID when bUseMatch_ID is set, else Unique_Id.
        If bFalseOCR And Not bOCRTransactions Then
            If InStr(oInvoice.MATCH_ID, "&", CompareMethod.Text) > 0 Then
                ' The MATCH_ID is padded first and each "&" is then turned into a space, so the
                ' padded width is kept.
                sLine = sLine & Replace(PadLeft(Trim(oInvoice.MATCH_ID), 25, " "), "&", " ")
            ElseIf sSpecial = "DELTA" And Len(Trim(oInvoice.MATCH_ID)) > 19 Then
                ' For one sSpecial value, a MATCH_ID longer than 19 characters is replaced by a
                ' fixed KID.
                sLine = sLine & PadLeft("500999999999001", 25, " ")
            ElseIf sSpecial = "GARDAVEX_FAS" Then
                ' Unmatched payments get sNoMatchAccount in the KID field. WriteOCRFile does not
                ' pass this argument, so there it is the empty default.
                If oPayment.MATCH_Matched <> BabelFiles.MatchStatus.Matched Then
                    sLine = sLine & PadLeft(Trim(sNoMatchAccount), 25, " ")
                Else
                    sLine = sLine & PadLeft(Trim(oInvoice.MATCH_ID), 25, " ")
                End If
            ElseIf sSpecial = "CYBETEC" Or sSpecial = "SELBETRA_VIPPS" Then
                'Added 260510
                sLine = sLine & PadLeft(oInvoice.Unique_Id, 25, " ")
            Else
                sLine = sLine & PadLeft(Trim(oInvoice.MATCH_ID), 25, " ")
            End If
        Else
            If bUseMatch_ID Then
                sLine = sLine & PadLeft(Trim(oInvoice.MATCH_ID), 25, " ")
            Else
                sLine = sLine & PadLeft(oInvoice.Unique_Id, 25, " ")
            End If
        End If

        ' All other numbers are 0
        sLine = PadLine(sLine, 80, "0")

        Wr_OCRPayOne = sLine

    End Function
    ''' <summary>
    ''' Builds record 31 of the same transaction: bank references, date and payer account. It
    ''' changes no totals, since Wr_OCRPayOne already counted both records, and it must be called
    ''' with the same nTransactionNo right after that call.
    ''' </summary>
    Private Function Wr_OCRPayTwo(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef nTransactionNo As Double, ByRef bFalseOCR As Boolean, ByRef bOCRTransactions As Boolean, ByRef sSpecial As String) As String

        Dim sLine, sREFBank2, sKID As String
        Dim i As Integer

        sLine = "NY09"

        If sSpecial = "DELTA" And Not bOCRTransactions Then
            sLine = sLine & "88"
        ElseIf sSpecial = "NORLALIX" Then
            sLine = sLine & "10"
        Else
            sLine = sLine & bbGetPayCode(Trim(oPayment.PayCode), "OCR", "", False, "", False)
        End If

        sLine = sLine & "31"

        sLine = sLine & PadLeft(Str(nTransactionNo), 7, "0")

        ' 10-character reference field: Unique_PaymentID for one sSpecial value, otherwise
        ' REF_Bank2, zero-padded on the left.
        If sSpecial = "GARDAVEX_FAS" Then
            sLine = sLine & PadLeft(oPayment.Unique_PaymentID, 10, "0")
        Else
            sLine = sLine & PadLeft(oPayment.REF_Bank2, 10, "0")
        End If


        ' The next 9 characters hold REF_Bank1. With bFalseOCR a non-numeric value is cleaned:
        ' each non-digit is replaced by "0" before zero-padding, so "12A4" becomes "1204". Numeric
        ' values, and every call without bFalseOCR, just take the first 9 characters.
        If bFalseOCR Then
            If IsNumeric(oPayment.REF_Bank1) Then
                sLine = sLine & PadLeft(Mid(oPayment.REF_Bank1, 1, 9), 9, "0")
            Else
                sKID = Trim(oPayment.REF_Bank1)
                ' Each replacement keeps the string's length, so i keeps pointing at the same
                ' character as the loop moves on.
                For i = 1 To Len(sKID) Step 1
                    If Not IsNumeric(Mid(sKID, i, 1)) Then
                        If i <> Len(sKID) Then
                            sKID = Left(sKID, i - 1) & "0" & Mid(sKID, i + 1)
                        Else
                            sKID = Left(sKID, i - 1) & "0"
                        End If
                    End If
                Next i
                sLine = sLine & PadLeft(sKID, 9, "0")
            End If
        Else
            sLine = sLine & PadLeft(Mid(oPayment.REF_Bank1, 1, 9), 9, "0")
        End If

        ' Seven characters from ExtraD5, zero-padded on the left.
        sLine = sLine & PadLeft(Mid(oPayment.ExtraD5, 1, 7), 7, "0")

        ' Date field, six digits ddmmyy, where "19900101" marks an unset date. For this sSpecial
        ' value DATE_Payment is used, or DATE_Value when the payment date is unset, or six zeros
        ' when both are unset.
        If sSpecial = "GARDAVEX_AF" Then
            If oPayment.DATE_Payment = "19900101" Then
                If oPayment.DATE_Value = "19900101" Then
                    sLine = sLine & New String("0", 6)
                Else
                    sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Value), "DDMMYY")
                End If
            Else
                sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Payment), "DDMMYY")
            End If
        ElseIf sSpecial = "OBTAFEN_PORTEFOLJE" Or sSpecial = "IXDEDOR" Or sSpecial = "RALRAREN_NORGE" Then
            'Added 18.08.2010 - for specialmark - else MyField will not be split to DueDate
            If oPayment.SpecialMark Then
                ' This is the same MyField rule as in Wr_OCRPayOne, so records 30 and 31 carry the
                ' same date for these sSpecial values.
                If Not EmptyString(oInvoice.MyField) Then 'Use value in invoice MyField
                    If oInvoice.MyField.Length = 10 Then
                        sREFBank2 = oInvoice.MyField
                        sLine = sLine & oInvoice.MyField.Substring(0, 2) & oInvoice.MyField.Substring(3, 2) & oInvoice.MyField.Substring(8, 2)
                    Else
                        sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Value), "DDMMYY")
                    End If
                Else
                    sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Value), "DDMMYY")
                End If
            Else
                sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Payment), "DDMMYY")
            End If
        ElseIf sSpecial = "SERGELNORGE" Then
            ' This sSpecial value prefers DATE_Initiated, then DATE_Value, then DATE_Payment, and
            ' writes zeros only when all three are unset.
            If oPayment.DATE_Initiated = "19900101" Then
                If oPayment.DATE_Value = "19900101" Then
                    If oPayment.DATE_Payment = "19900101" Then
                        sLine = sLine & New String("0", 6)
                    Else
                        sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Payment), "DDMMYY")
                    End If
                Else
                    sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Value), "DDMMYY") 'VerdiDato

                End If
            Else
                sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Initiated), "DDMMYY")
            End If
        Else
            ' All other calls print DATE_Value, or six zeros when it is unset.
            If oPayment.DATE_Value = "19900101" Then
                sLine = sLine & New String("0", 6)
            Else
                sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Value), "DDMMYY")
            End If
        End If

        ' The payer account E_Account follows: its first 11 characters, zero-padded. With
        ' bFalseOCR and two sSpecial values, an empty or all-zero account is replaced by a fixed
        ' account number.
        If bFalseOCR Then
            'Changed 11.08.2009 - from 1813 21 00416 to 1813 21 00426 - OBTAFEN PORTEFOLJE
            If sSpecial = "OBTAFEN_PORTEFOLJE" Or sSpecial = "IXDEDOR" Then
                If EmptyString(oPayment.E_Account) Then
                    sLine = sLine & "18132100426"
                ElseIf oPayment.E_Account = "00000000000" Then
                    sLine = sLine & "18132100426"
                Else
                    sLine = sLine & PadLeft(Mid(oPayment.E_Account, 1, 11), 11, "0")
                End If
            Else
                sLine = sLine & PadLeft(Mid(oPayment.E_Account, 1, 11), 11, "0")
            End If
        Else
            sLine = sLine & PadLeft(Mid(oPayment.E_Account, 1, 11), 11, "0")
        End If

        'Added 090517
        If sSpecial = "TORREZA" Then
            ' Only for TORREZA, the payer name, padded to 22, follows the account.
            sLine = sLine & PadRight(oPayment.E_Name, 22, " ")
        End If

        ' All other numbers are 0
        sLine = PadLine(sLine, 80, "0")

        Wr_OCRPayTwo = sLine

    End Function
    ''' <summary>
    ''' Builds one FBO record for a payment and counts it as one record and one transaction of the
    ''' open batch. It leaves the amount total untouched, and Wr_OCRBatchEnd writes zeros in the
    ''' amount field for FBO batches. The KID is taken from the first invoice, so the payment needs
    ''' at least one invoice.
    ''' </summary>
    Private Function Wr_FBO(ByRef oPayment As Payment, ByRef nFBOTransactionNo As Double) As String

        Dim sLine As String

        nBatchNoRecords = nBatchNoRecords + 1
        nBatchNoTransactions = nBatchNoTransactions + 1

        sLine = "NY219470"

        sLine = sLine & PadLeft(Str(nFBOTransactionNo), 7, "0")

        ' bbGetPayCode maps PayCode through the FBO table rather than the OCR one.
        sLine = sLine & bbGetPayCode(Trim(oPayment.PayCode), "OCR_FBO", "", False, "", False)

        ' Changed 19 characters to 25 characters 20030619
        sLine = sLine & PadLeft(oPayment.Invoices(1).Unique_Id, 25, " ")

        ' The closing flag is "J" when the notification type is "PAPER", else "N".
        If oPayment.NOTI_NotificationType = "PAPER" Then
            sLine = sLine & "J"
        Else
            sLine = sLine & "N"
        End If

        ' All other numbers are 0
        sLine = PadLine(sLine, 80, "0")

        Wr_FBO = sLine

    End Function
    ''' <summary>
    ''' Builds the file trailer from the file totals. It first adds its own record, so the printed
    ''' count covers the header, all batches and the trailer. It must be the last record written.
    ''' </summary>
    Private Function Wr_OCRFileEnd(ByRef dProductionDate As Date) As String

        Dim sLine As String

        ' File TRAILER
        '----------
        ' First 2 are same as header record ==> NY
        ' Next 6 are file record code ==> 000089
        ' 
        ' Total number of transactions/masterposts in the file:
        ' Pos. 9 - 16
        '
        ' Number of records in the file incl. Filehead- & Filetrailer
        ' Pos. 17 - 24
        '
        ' The accumulated 'transfer amount for the file
        ' Pos 25 - 41
        '
        ' Production date for file
        ' Pos 42 - 47
        '
        ' all other positions = 0

        nFileNoRecords = nFileNoRecords + 1

        'Default file_end
        sLine = "NY000089"

        ' Example: a new file with one batch of two invoices counts 1 (header) + 1 + 4 + 1 (batch)
        ' + 1 (trailer) = 8 records and 2 transactions.
        sLine = sLine & PadLeft(Str(nFileNoTransactions), 8, "0")

        sLine = sLine & PadLeft(Str(nFileNoRecords), 8, "0")

        sLine = sLine & PadLeft(Str(nFileSumAmount), 17, "0")

        ' Added 28.08.2018
        If dProductionDate > DateSerial("1999", "12", "01") Then
            ' Callers pass the latest batch production date, which starts from an early default. A
            ' date not after the cutoff, such as that default, is replaced by today's date.
            sLine = sLine & VB6.Format(dProductionDate, "DDMMYY")
        Else
            sLine = sLine & VB6.Format(Now(), "ddmmyy")
        End If

        ' All other numbers are 0
        sLine = PadLine(sLine, 80, "0")

        Wr_OCRFileEnd = sLine

    End Function
    ''' <summary>
    ''' Builds the batch header and restarts all batch totals and dates. Each batch must begin with
    ''' this call and end with Wr_OCRBatchEnd before the next batch starts, because the totals are
    ''' module-level and would otherwise run on into the next batch.
    ''' </summary>
    Public Function Wr_OCRBatchStart(ByRef oBatch As Batch, ByRef bKeepOppdragsNr As Boolean, ByRef sContractNo As String, ByRef bFBO As Boolean, ByRef sInAccount As String, ByRef sSpecial As String) As String

        Dim sLine As String
        Dim bSwapP1 As Boolean = False

        If sSpecial = "PostAgainstObservationAccount" Then bSwapP1 = True

        ' Opprettet 01.02.02
        '----------
        ' Pos. 1-2 NY
        ' Pos. 3-8 is the record type, NY090020 for OCR and NY212420 for FBO
        ' Pos. 9-17 is the Avtale-ID (contract number)
        ' Pos. 18-24 is the batchnumber
        ' Pos. 25-35 is the clientaccount (11 charachters - to the left has 0-pad)
        ' Pos. 36-80 is empty (0-filled)


        nBatchSumAmount = 0
        ' The header counts as the first record of the batch.
        nBatchNoRecords = 1
        nBatchNoTransactions = 0
        dBatchLastDate = System.DateTime.FromOADate(Now.ToOADate - 1000)
        dBatchFirstDate = System.DateTime.FromOADate(Now.ToOADate + 1000)

        If bFBO Then
            sLine = "NY212420"
        Else
            sLine = "NY090020"
        End If
        ' The Avtale-ID is sContractNo when given, else the first 9 characters of the batch's
        ' REF_Own. Both callers clear sContractNo when REF_Own is exactly 9 characters, so that
        ' REF_Own is used.
        If Len(sContractNo) > 0 Then
            sLine = sLine & PadLeft(sContractNo, 9, "0")
        Else
            sLine = sLine & PadLeft(Mid$(oBatch.REF_Own, 1, 9), 9, "0")
        End If

        ' Batch number: the first 7 characters of Batch_ID when kept, else the next value of fx,
        ' so the third batch numbered by the counter gets number 3.
        If bKeepOppdragsNr Then
            sLine = sLine & PadLeft(Mid$(oBatch.Batch_ID, 1, 7), 7, "0")
        Else
            fx = fx + 1
            sLine = sLine & PadLeft(Str(fx), 7, "0")
        End If

        'Added 29.05.2014
        If Not EmptyString(sInAccount) Then
            ' The client account is sInAccount when that is not empty. Otherwise it is the
            ' I_Account of the batch's first payment, so the batch needs at least one payment.
            sLine = sLine & PadLeft(Mid$(sInAccount, 1, 11), 11, "0")
        Else
            If sSpecial = "RENSALIA" Then
                ' For RENSALIA the account is padded with spaces instead of zeros.
                sLine = sLine & PadLeft(Mid$(oBatch.Payments(1).I_Account, 1, 11), 11, " ")
            Else
                sLine = sLine & PadLeft(Mid$(oBatch.Payments(1).I_Account, 1, 11), 11, "0")
            End If
        End If
        sLine = PadLine(sLine, 80, "0")

        Wr_OCRBatchStart = sLine

    End Function
    ''' <summary>
    ''' Builds the batch trailer and folds the batch totals into the file totals. Call it exactly
    ''' once per batch, after the last transaction, because the batch counters are reset only by the
    ''' next Wr_OCRBatchStart.
    ''' </summary>
    Public Function Wr_OCRBatchEnd(ByRef oBatch As Batch, ByRef bFBO As Boolean) As String

        Dim sLine As String

        ' BATCH TRAILER
        '----------
        ' Avregningsrecord: NY090088 (NY212488 for FBO)
        ' 
        ' Total number of transactions in the batch
        ' Pos. 9 - 16
        '
        ' Number of records in the batch incl. Batchhead- & Batchtrailer
        ' Pos. 17 - 24
        '
        ' The accumulated 'transfer amount for the batch
        ' Pos 25 - 41
        '
        ' Production date, first and last payment date
        ' Pos 42 - 59
        '
        ' all other positions = 0

        '----------------
        ' The batch totals are summed up here to a file total

        nBatchNoRecords = nBatchNoRecords + 1
        nFileSumAmount = nFileSumAmount + nBatchSumAmount
        nFileNoRecords = nFileNoRecords + nBatchNoRecords
        nFileNoTransactions = nFileNoTransactions + nBatchNoTransactions

        'Default file_end
        If bFBO Then
            sLine = "NY212488"
        Else
            sLine = "NY090088"
        End If

        ' Example: a batch of three OCR transactions prints 3 transactions and 8 records (header,
        ' 3 × 2, trailer).
        sLine = sLine & PadLeft(Str(nBatchNoTransactions), 8, "0")

        sLine = sLine & PadLeft(Str(nBatchNoRecords), 8, "0")

        ' FBO trailers carry zeros for the amount and for all three dates (17 + 3 × 6 characters),
        ' since Wr_FBO adds no amounts.
        If bFBO Then
            '21 24 88 = Totalrecord
            sLine = sLine & "00000000000000000"
            sLine = sLine & "000000"
            sLine = sLine & "000000"
            sLine = sLine & "000000"
        Else

            sLine = sLine & PadLeft(Str(nBatchSumAmount), 17, "0")

            ' if no date set, 19900101 is used
            If oBatch.DATE_Production <> "19900101" Then
                sLine = sLine & VB6.Format(StringToDate(oBatch.DATE_Production), "DDMMYY")
            Else
                sLine = sLine & VB6.Format(Now(), "ddmmyy")
            End If
            'Added 22.04.2019
            sLine = sLine & VB6.Format(dBatchFirstDate, "ddmmyy")
            ' The first and last payment dates come from Wr_OCRPayOne. A batch with no record 30
            ' still prints the seeds set by Wr_OCRBatchStart.
            sLine = sLine & VB6.Format(dBatchLastDate, "ddmmyy")
        End If

        ' All other numbers are 0
        sLine = PadLine(sLine, 80, "0")

        Wr_OCRBatchEnd = sLine

    End Function

    ''' <summary>
    ''' Writes every unexported payment whose VB_FilenameOut_ID equals iFormat_ID as an OCR file,
    ''' one transaction (records 30 and 31) per invoice, in one OCR batch per Batch; with
    ''' bMultiFiles only payments of sClientNo. An existing file is continued after its trailer is
    ''' removed. With bFalseOCR only payments whose IsOCR equals bOCRTransactions are written, the
    ''' Avtale-ID comes from the profile account and non-OCR payments give only their final
    ''' invoices. OCR_FBO batches follow as FBO records. bUseMatch_ID writes MATCH_ID as the KID.
    ''' Returns False only when the existing file is not an OCR file.
    ''' </summary>
    Public Function WriteOCRFile(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sAdditionalID As String, ByRef sClientNo As String, ByRef bFalseOCR As Boolean, ByRef bOCRTransactions As Boolean, ByRef sSpecial As String, Optional ByRef bUseMatch_ID As Boolean = False) As Boolean

        Dim oFs As Scripting.FileSystemObject
        Dim oTsOut As Scripting.TextStream
        Dim oTsOutNew, oTsOutTemp As Scripting.TextStream
        Dim sLine As String
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim nTransactionNo As Double
        Dim nFBOTransactionNo As Double
        Dim bFileHeaderWritten As Boolean = False
        Dim bFileStartWritten As Boolean = False
        Dim bBatchWritten As Boolean
        Dim bAnyFBO As Boolean = False
        Dim sContractNo As String
        Dim sGroupNumber As String
        Dim dProductionDate As Date
        Dim i As Short

        Try
            oFs = New Scripting.FileSystemObject
            ' Totals start at zero and stay zero for a new file until Wr_OCRFileStart writes the
            ' header. The end of this method uses that to tell whether anything was written.
            nBatchSumAmount = 0
            nBatchNoRecords = 0
            nBatchNoTransactions = 0
            nFileSumAmount = 0
            nFileNoRecords = 0
            nFileNoTransactions = 0
            ' The default production date lies before the cutoff in Wr_OCRFileEnd, so a file with
            ' no OCR batch gets today's date in its trailer.
            dProductionDate = DateSerial(1990, 1, 1)

            If oFs.FileExists(sFilenameOut) Then
                ' The trailer is taken off and its totals carried on, as in WriteGalratorOCRFile.
                bFileStartWritten = True
                Dim bAppend As Boolean = False
                Dim nFileLength As Double = 0
                ' The scratch copy sits in the folder of the output file, taken up to its last
                ' backslash, so sFilenameOut must contain one.
                Dim sTempFilename As String = Left(sFilenameOut, InStrRev(sFilenameOut, "\") - 1) & "\BBFile.tmp"
                oTsOut = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForReading, False)
                ' The first pass only counts the lines of the existing file.
                Do While Not oTsOut.AtEndOfStream
                    nFileLength = nFileLength + 1
                    oTsOut.SkipLine()
                Loop
                oTsOut.Close()
                oTsOut = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForReading, False)
                ' TextStream.Line is the 1-based number of the next line to read, so the loop
                ' stops with line N-1 next, where N is the line count.
                Do While oTsOut.Line < nFileLength - 1
                    oTsOut.SkipLine()
                Loop
                For i = 1 To 0 Step -1
                    If oTsOut.AtEndOfStream Then Exit For
                    sLine = oTsOut.ReadLine
                    If Left(sLine, 8) = "NY000089" Then
                        nFileLength = nFileLength - i
                        bAppend = True
                        Exit For
                    End If
                Next i
                oTsOut.Close()
                oTsOut = Nothing
                If Not bAppend Then
                    MsgBox("The existing file," & sFilenameOut & ", is not an OCR-file")
                    Return False
                End If
                ' The file is rebuilt through the temporary copy. Lines before the trailer are
                ' copied back, the trailer is read for its totals, and anything after it is
                ' dropped.
                oFs.CopyFile(sFilenameOut, sTempFilename, True)
                oFs.DeleteFile(sFilenameOut, False)
                oTsOutTemp = oFs.OpenTextFile(sTempFilename, Scripting.IOMode.ForReading, False)
                oTsOutNew = oFs.CreateTextFile(sFilenameOut, True, False)
                Do While oTsOutTemp.Line <= nFileLength - 1
                    oTsOutNew.WriteLine(oTsOutTemp.ReadLine())
                Loop
                sLine = oTsOutTemp.ReadLine()
                ' The old trailer's totals become the starting file totals. One record is taken
                ' off because Wr_OCRFileEnd will count the new trailer again. Wr_OCRFileStart is
                ' never called for an existing file, so these totals are not reset.
                nFileNoTransactions = Val(Mid(sLine, 9, 8))
                nFileNoRecords = Val(Mid(sLine, 17, 8)) - 1
                nFileSumAmount = Val(Mid(sLine, 25, 17))
                oTsOutTemp.Close()
                oTsOutNew.Close()
                oFs.DeleteFile(sTempFilename, False)
            End If

            ' Opened for appending and created when missing, so all records below follow the old
            ' content.
            oTsOut = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    ' FBO batches are only noted here; they are written after every OCR batch.
                    If oBatch.FormatType = "OCR_FBO" Then
                        bAnyFBO = True
                    Else
                        bBatchWritten = False
                        ' Transaction numbers restart at 1 in each batch. The batch header is
                        ' written at the first selected payment, so a batch with none gets neither
                        ' header nor trailer.
                        nTransactionNo = 0
                        For Each oPayment In oBatch.Payments
                            If OCRPaymentIsToBeExported(oPayment, iFormat_ID, bMultiFiles, sClientNo, bFalseOCR, bOCRTransactions) Then
                                If Not bBatchWritten Then
                                    ' The file header is written at most once, and never when
                                    ' appending to an existing file.
                                    If Not bFileStartWritten And Not bFileHeaderWritten Then
                                        oTsOut.WriteLine(Wr_OCRFileStart(oBabelFile, sAdditionalID, bFalseOCR, bOCRTransactions, sSpecial, sClientNo))
                                        bFileHeaderWritten = True
                                    End If
                                    sContractNo = ""
                                    sGroupNumber = ""
                                    If bFalseOCR Then
                                        ' The Avtale-ID is the first profile account of this
                                        ' I_Account that has a ContractNo.
                                        For Each oFileSetup In oBatch.VB_Profile.FileSetups
                                            For Each oClient In oFileSetup.Clients
                                                For Each oaccount In oClient.Accounts
                                                    If oaccount.Account = oPayment.I_Account And Len(oaccount.ContractNo) > 0 Then
                                                        sContractNo = oaccount.ContractNo
                                                        Exit For
                                                    End If
                                                Next oaccount
                                                If Len(sContractNo) > 0 Then Exit For
                                            Next oClient
                                            If Len(sContractNo) > 0 Then Exit For
                                        Next oFileSetup
                                        If Len(sContractNo) = 0 Then
                                            Err.Raise(35023, , LRS(35023, oPayment.I_Account, "Avtale-ID") & vbCrLf & LRS(35004, "OCR") & vbCrLf & LRS(35005, sFilenameOut) & vbCrLf & vbCrLf & LRS(10017))
                                        End If
                                        ' Group number for record 30: "99", the two-digit day of
                                        ' the batch's production date, "9", and the batch Index
                                        ' padded to 5. For example, day 07 and Index 3 give
                                        ' 9907900003.
                                        sGroupNumber = "99" & VB6.Format(StringToDate(oBatch.DATE_Production), "DD") & "9" & PadLeft(Trim(Str(oBatch.Index)), 5, "0")
                                        ' A 9-character REF_Own is used as the Avtale-ID instead.
                                        If Len(oBatch.REF_Own) = 9 Then
                                            sContractNo = ""
                                        End If
                                    End If
                                    ' With bFalseOCR the batch number comes from fx, otherwise
                                    ' from Batch_ID.
                                    oTsOut.WriteLine(Wr_OCRBatchStart(oBatch, Not bFalseOCR, sContractNo, False, "", sSpecial))
                                    bBatchWritten = True
                                End If
                                For Each oInvoice In oPayment.Invoices
                                    ' With bFalseOCR and without bOCRTransactions, only final
                                    ' invoices (MATCH_Final) are written. In every other case each
                                    ' invoice gives one transaction.
                                    If Not (bFalseOCR And Not bOCRTransactions And Not oInvoice.MATCH_Final) Then
                                        nTransactionNo = nTransactionNo + 1
                                        oTsOut.WriteLine(Wr_OCRPayOne(oPayment, oInvoice, nTransactionNo, sGroupNumber, bFalseOCR, bOCRTransactions, sSpecial, bUseMatch_ID))
                                        oTsOut.WriteLine(Wr_OCRPayTwo(oPayment, oInvoice, nTransactionNo, bFalseOCR, bOCRTransactions, sSpecial))
                                    End If
                                Next oInvoice
                                ' The payment is marked exported even if all its invoices were
                                ' skipped, so it is not picked up again.
                                oPayment.Exported = True
                            End If
                        Next oPayment
                        If bBatchWritten Then
                            oTsOut.WriteLine(Wr_OCRBatchEnd(oBatch, False))
                            ' The latest production date among the written batches goes into the
                            ' file trailer.
                            If StringToDate(oBatch.DATE_Production) > dProductionDate Then dProductionDate = StringToDate(oBatch.DATE_Production)
                        End If
                    End If
                Next oBatch
            Next oBabelFile

            ' Second pass for FBO batches: only payments of sI_Account that are not yet exported,
            ' with VB_FilenameOut_ID and bMultiFiles not checked. The FBO batch header takes
            ' REF_Own for the Avtale-ID and keeps Batch_ID as the batch number.
            If bAnyFBO Then
                ' FBO batches take the payments of sI_Account.
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        If oBatch.FormatType = "OCR_FBO" Then
                            bBatchWritten = False
                            nFBOTransactionNo = 0
                            For Each oPayment In oBatch.Payments
                                If oPayment.I_Account = sI_Account And Not oPayment.Exported Then
                                    If Not bFileStartWritten And Not bFileHeaderWritten Then
                                        oTsOut.WriteLine(Wr_OCRFileStart(oBabelFile, sAdditionalID, bFalseOCR, bOCRTransactions, sSpecial, sClientNo))
                                        bFileHeaderWritten = True
                                    End If
                                    If Not bBatchWritten Then
                                        oTsOut.WriteLine(Wr_OCRBatchStart(oBatch, True, "", True, "", sSpecial))
                                        bBatchWritten = True
                                    End If
                                    nFBOTransactionNo = nFBOTransactionNo + 1
                                    oTsOut.WriteLine(Wr_FBO(oPayment, nFBOTransactionNo))
                                    oPayment.Exported = True
                                End If
                            Next oPayment
                            If bBatchWritten Then
                                oTsOut.WriteLine(Wr_OCRBatchEnd(oBatch, True))
                            End If
                        End If
                    Next oBatch
                Next oBabelFile
            End If

            ' A new file with nothing in it is removed again.
            If nFileNoRecords > 0 Then
                ' An appended file already holds its old totals here, so it always gets a new
                ' trailer. A new file has a non-zero count only once a header was written.
                oTsOut.WriteLine(Wr_OCRFileEnd(dProductionDate))
                oTsOut.Close()
                oTsOut = Nothing
            Else
                oTsOut.Close()
                oTsOut = Nothing
                oFs.DeleteFile(sFilenameOut)
            End If

        Catch ex As Exception
            ' Any error closes the stream and is rethrown as PaymentException, carrying the
            ' payment being processed and the file name.
            If Not oTsOut Is Nothing Then
                oTsOut.Close()
                oTsOut = Nothing
            End If
            Throw New Payment.PaymentException("Function: WriteOCRFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)
        End Try

        Return True

    End Function
    ''' <summary>
    ''' The selection of WriteOCRFile: routed to iFormat_ID, not exported, of sClientNo with
    ''' bMultiFiles, and with bFalseOCR an OCR payment exactly when bOCRTransactions is set.
    ''' </summary>
    Private Function OCRPaymentIsToBeExported(ByVal oPayment As Payment, ByVal iFormat_ID As Short, ByVal bMultiFiles As Boolean, ByVal sClientNo As String, ByVal bFalseOCR As Boolean, ByVal bOCRTransactions As Boolean) As Boolean
        ' Rejects payments routed to another format or already exported, then, with bMultiFiles,
        ' those of another client.
        If oPayment.VB_FilenameOut_ID <> iFormat_ID Or oPayment.Exported Then
            Return False
        End If
        If bMultiFiles And oPayment.VB_ClientNo <> sClientNo Then
            Return False
        End If
        ' Without bFalseOCR every remaining payment passes. With it, the pay code must be OCR
        ' exactly when bOCRTransactions is set, so one call writes only OCR or only non-OCR
        ' payments.
        Return Not bFalseOCR Or (IsOCR(oPayment.PayCode) = bOCRTransactions)
    End Function

    ''' <summary>
    ''' Writes selected payments of all BabelFiles as an OCR file, appending to an existing one
    ''' after taking off its trailer. For each BabelFile a scan first decides whether it has any
    ''' qualifying non-FBO payment. Each batch with one then gets a header, two records per final
    ''' invoice (autogiro return records for autogiro pay codes) and a trailer. FBO batches are
    ''' written afterwards, into a separate "FBO_" file when the output file setup asks for it. A
    ''' batch with no Avtale-ID in the profile raises error 35023. Returns False only when the
    ''' existing file is not an OCR file.
    ''' </summary>
    Function WriteGalratorOCRFile(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sAdditionalID As String, ByRef sClientNo As String, ByRef sSpecial As String)
        'If the file already exists, the filetrailer is removed and the new payments are appended

        Dim oFs As Scripting.FileSystemObject
        Dim oTsOut As Scripting.TextStream
        Dim oTsOutNew, oTsOutTemp As Scripting.TextStream
        Dim sLine As String

        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim nCount, nAmountSum As Double
        Dim i As Short
        Dim bExported As Boolean
        Dim bBatchExported As Boolean
        Dim bPaymentExported As Boolean
        Dim bFileStartWritten As Boolean
        Dim bFileHeaderWritten As Boolean
        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim nTransAmount As Double
        Dim sContractNo As String = ""
        Dim bNewFile As Boolean
        Dim bExportoBabel As Boolean
        Dim dOCRProductionDate As Date
        Dim bContainsPaymentWithDivUnit As Boolean ' added 09.06.2016
        Dim bBatchStartWritten As Boolean
        Dim nFBOTransactionNo As Double
        Dim sBatchFormat As String
        Dim sBatchAccount As String
        Dim sUnique_InvoiceID As String
        Dim eBank As BabelFiles.Bank
        Dim sOutFilenameFBO As String = ""

        Try
            oFs = New Scripting.FileSystemObject
            ' Counters start at zero, so a run that writes no header leaves nFileNoRecords at
            ' zero, and the file is deleted at the end.
            nBatchSumAmount = 0
            nBatchNoRecords = 0
            nBatchNoTransactions = 0
            dBatchLastDate = Date.MinValue
            dBatchFirstDate = Date.MinValue
            nFileNoRecords = 0
            nFileNoTransactions = 0


            bNewFile = True 'True if we are to include at least one payment in a new file
            bFileStartWritten = False
            bFileHeaderWritten = False
            dOCRProductionDate = DateSerial("1990", "01", "01")
            Dim sCaCle_Company_No As String = "" 'Added 10.01.2019

            bContainsPaymentWithDivUnit = False

            If sSpecial = "GALRATOR" Then
                bExportoBabel = True
            Else
                bExportoBabel = False
            End If

            If oFs.FileExists(sFilenameOut) Then
                ' File exists. We must delete the FileTrailer so the file can be appended
                bFileStartWritten = True 'We are including in an existing file and already have file start
                Dim bAppend As Boolean = False
                Dim nFileLength As Double = 0
                oTsOut = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForReading, False)
                Dim sTempFilename As String = Left(sFilenameOut, InStrRev(sFilenameOut, "\") - 1) & "\BBFile.tmp"
                Do While oTsOut.AtEndOfStream <> True
                    nFileLength = nFileLength + 1
                    oTsOut.SkipLine()
                Loop
                oTsOut.Close()
                oTsOut = Nothing
                'Open the outputfile again
                oTsOut = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForReading, False)
                Do While oTsOut.Line < nFileLength - 1
                    oTsOut.SkipLine()
                Loop
                ' This is the same trailer search as in WriteOCRFile, except that a line of 8
                ' characters or fewer is never taken as the trailer.
                For i = 1 To 0 Step -1
                    If oTsOut.AtEndOfStream Then Exit For
                    sLine = oTsOut.ReadLine
                    If Len(sLine) > 8 Then
                        If Left(sLine, 8) = "NY000089" Then
                            nFileLength = nFileLength - i
                            bAppend = True
                            Exit For
                        End If
                    End If
                Next i
                oTsOut.Close()
                oTsOut = Nothing

                If Not bAppend Then
                    MsgBox("The existing file," & sFilenameOut & ", is not an OCR-file")
                    Return False
                End If

                oFs.CopyFile(sFilenameOut, sTempFilename, True)
                oFs.DeleteFile(sFilenameOut, False)
                oTsOutTemp = oFs.OpenTextFile(sTempFilename, Scripting.IOMode.ForReading, False)
                oTsOutNew = oFs.CreateTextFile(sFilenameOut, True, False)
                Do While oTsOutTemp.Line <= nFileLength - 1
                    sLine = oTsOutTemp.ReadLine()
                    oTsOutNew.WriteLine((sLine))
                Loop
                'Must find the current number of transactions
                sLine = oTsOutTemp.ReadLine()
                ' The old totals are restored, minus the trailer's own record, which Wr_OCRFileEnd
                ' counts again.
                nFileNoTransactions = Val(Mid(sLine, 9, 8))
                nFileNoRecords = Val(Mid(sLine, 17, 8)) - 1
                nFileSumAmount = Val(Mid(sLine, 25, 17))
                oTsOutTemp.Close()
                oTsOutTemp = Nothing
                oTsOutNew.Close()
                oTsOutNew = Nothing
                oFs.DeleteFile(sTempFilename, False)
            End If

            oTsOut = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            'Loop through all payments, both FBO and BBS
            For Each oBabelFile In oBabelFiles
                ' This first pass only decides whether the BabelFile has any qualifying non-FBO
                ' payment. Within a batch it stops at the first qualifying payment, or at the
                ' first payment of an FBO batch, which only sets bContainsPaymentWithDivUnit.
                bExported = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oBatch.FormatType <> "OCR_FBO" Then
                            'Check if this payment is to be included in the file. OCR_FBO payments
                            ' are exported later (See below FBO)
                            If oPayment.VB_FilenameOut_ID = iFormat_ID And oPayment.Exported = False Then
                                If Not bMultiFiles Then
                                    bExported = True
                                Else
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExported = True
                                            End If
                                        Else
                                            bExported = True
                                        End If
                                    End If

                                End If
                            End If
                        Else
                            bContainsPaymentWithDivUnit = True
                            Exit For
                        End If

                        If bExported Then
                            Exit For
                        End If

                    Next oPayment
                    If bExported Then
                        Exit For
                    End If
                Next oBatch
                'bExported = True if we have at least 1 payment to export in that file

                If bExported Then
                    ' The header uses the first BabelFile that has a qualifying payment and is
                    ' written once; it is not written when appending.
                    If Not bFileStartWritten And Not bFileHeaderWritten Then
                        bFileHeaderWritten = True
                        sLine = Wr_OCRFileStart(oBabelFile, sAdditionalID, True, True, sSpecial, "")

                        oTsOut.WriteLine((sLine))
                    End If

                    nCount = 0
                    For Each oBatch In oBabelFile.Batches
                        ' The per-batch scan stops at the first qualifying payment, so oPayment
                        ' then holds that payment. With bMultiFiles and a non-empty VB_ClientNo,
                        ' sBatchAccount takes that payment's I_Account, which later becomes the
                        ' account in the batch header.
                        bBatchExported = False
                        'Find out if this Batch contains new payments
                        For Each oPayment In oBatch.Payments
                            If oBatch.FormatType <> "OCR_FBO" Then
                                If oPayment.VB_FilenameOut_ID = iFormat_ID And oPayment.Exported = False Then
                                    If Not bMultiFiles Then
                                        bBatchExported = True
                                    Else
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                bNewFile = False
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    sBatchAccount = oPayment.I_Account
                                                    bBatchExported = True
                                                End If
                                            Else
                                                bBatchExported = True
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                bContainsPaymentWithDivUnit = True
                                Exit For
                            End If

                            If bBatchExported Then
                                Exit For
                            End If
                        Next oPayment

                        If bBatchExported Then
                            ' If we have payments - then export header and all payments in that batch
                            '--- BatchHeader
                            'Find the profile-setting for this client
                            '-----------------------------
                            bNewFile = False
                            sContractNo = ""
                            Dim bContractFound As Boolean = False
                            ' Looks up the Avtale-ID for the I_Account of the batch's first
                            ' payment across all file setups, clients and accounts, stopping at
                            ' the first non-empty ContractNo. An account matches directly, or
                            ' through a non-empty ConvertedAccount (for one sSpecial value only
                            ' when the client also matches the payment's VB_ClientNo). Failing
                            ' both, it matches when the payment's VB_ClientNo equals the client
                            ' number and the account string.
                            For Each oFileSetup In oBatch.VB_Profile.FileSetups
                                For Each oClient In oFileSetup.Clients
                                    For Each oaccount In oClient.Accounts
                                        If oaccount.Account = oBatch.Payments(1).I_Account Then
                                            sContractNo = oaccount.ContractNo
                                            If Len(sContractNo) > 0 Then
                                                bContractFound = True
                                                Exit For
                                            End If
                                        Else
                                            If Not EmptyString(oaccount.ConvertedAccount) And Trim(oaccount.ConvertedAccount) = oBatch.Payments(1).I_Account Then
                                                If sSpecial = "SGCLIENTREPORTING" Then
                                                    'Check if the client of the payment equals Client-number
                                                    '---------------------------------------------
                                                    If oBatch.Payments(1).VB_ClientNo = oClient.ClientNo Then
                                                        sContractNo = oaccount.ContractNo
                                                        If Len(sContractNo) > 0 Then
                                                            bContractFound = True
                                                            Exit For
                                                        End If
                                                    End If
                                                Else
                                                    sContractNo = oaccount.ContractNo
                                                    If Len(sContractNo) > 0 Then
                                                        bContractFound = True
                                                        Exit For
                                                    End If
                                                End If
                                            Else
                                                'No ConvertedAccount match - use the client number
                                                If Not EmptyString(oBatch.Payments(1).VB_ClientNo) Then
                                                    If oBatch.Payments(1).VB_ClientNo = oClient.ClientNo And oClient.ClientNo = oaccount.Account Then
                                                        sContractNo = oaccount.ContractNo
                                                        If Len(sContractNo) > 0 Then
                                                            bContractFound = True
                                                            Exit For
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next oaccount
                                    If bContractFound Then Exit For
                                Next oClient
                                If bContractFound Then Exit For
                            Next oFileSetup
                            'Changed 05.10.2017 - BETTER CHECK - May miss setup of account-contractnumber for FBO....
                            If Not bContractFound Then
                                ' A batch for which no ContractNo was found stops the whole export
                                ' with error 35023.
                                Err.Raise(35023, , LRS(35023, oBatch.Payments(1).I_Account, "Avtale-ID", Nothing) & vbCrLf & LRS(35004, "OCR", Nothing, Nothing) & vbCrLf & LRS(35005, sFilenameOut, Nothing, Nothing) & vbCrLf & vbCrLf & LRS(10017, Nothing, Nothing, Nothing))
                            End If

                            '13.05.2013 - check that the paycode is an OCR paycode
                            If IsOCR(oBatch.Payments(1).PayCode) Then
                                'Setting of K-id
                                If Len(oBatch.REF_Bank) = 11 Then
                                    ' For an OCR pay code and an 11-character REF_Bank, the bank
                                    ' comes from the batch's Cargo, else from the file's
                                    ' BankByCode, else none is set.
                                    If Not oBatch.Cargo Is Nothing Then
                                        eBank = oBatch.Cargo.Bank
                                    ElseIf oBabelFile.BankByCode <> 0 Then
                                        eBank = oBabelFile.BankByCode
                                    Else
                                        eBank = BabelFiles.Bank.No_Bank_Specified
                                    End If
                                    ' sCaCle_Company_No becomes the 10-character group number in
                                    ' record 30. For each listed bank, a REF_Bank starting with
                                    ' that bank's 3-digit prefix gives its last 10 characters, so
                                    ' "05012345678" gives "5012345678". Otherwise it is a 2-digit
                                    ' prefix, the production day, "9" and the batch Index padded
                                    ' to 5, so day 14 and Index 2 give 5014900002 in the default
                                    ' case.
                                    Select Case eBank

                                        Case BabelFiles.Bank.ZenmeTro
                                            If Left(oBatch.REF_Bank, 3) = "050" Then
                                                sCaCle_Company_No = Right(oBatch.REF_Bank, 10)
                                            Else
                                                sCaCle_Company_No = "50" & VB6.Format(StringToDate(oBatch.DATE_Production), "DD") & "9" & PadLeft(Trim(Str(oBatch.Index)), 5, "0")
                                                '   Avtalenr = 50 + aktuell dato (dd) + 9 + Indeks 00001-nn
                                            End If

                                        Case BabelFiles.Bank.Miderel_NO
                                            If Left(oBatch.REF_Bank, 3) = "013" Then
                                                sCaCle_Company_No = Right(oBatch.REF_Bank, 10)
                                            Else
                                                sCaCle_Company_No = "13" & VB6.Format(StringToDate(oBatch.DATE_Production), "DD") & "9" & PadLeft(Trim(Str(oBatch.Index)), 5, "0")
                                            End If
                                        Case BabelFiles.Bank.Fellesdata
                                            If Left(oBatch.REF_Bank, 3) = "012" Then
                                                sCaCle_Company_No = Right(oBatch.REF_Bank, 10)
                                            Else
                                                sCaCle_Company_No = "12" & VB6.Format(StringToDate(oBatch.DATE_Production), "DD") & "9" & PadLeft(Trim(Str(oBatch.Index)), 5, "0")
                                            End If

                                        Case BabelFiles.Bank.Danske_Bank_NO, BabelFiles.Bank.Fokus_Bank
                                            If Left(oBatch.REF_Bank, 3) = "019" Then
                                                sCaCle_Company_No = Right(oBatch.REF_Bank, 10)
                                            Else
                                                sCaCle_Company_No = "19" & VB6.Format(StringToDate(oBatch.DATE_Production), "DD") & "9" & PadLeft(Trim(Str(oBatch.Index)), 5, "0")
                                            End If

                                        Case Else

                                            sCaCle_Company_No = "50" & VB6.Format(StringToDate(oBatch.DATE_Production), "DD") & "9" & PadLeft(Trim(Str(oBatch.Index)), 5, "0")
                                            '   Avtalenr = 50 + aktuell dato (dd) + 9 + Indeks 00001-nn
                                    End Select
                                Else
                                    sCaCle_Company_No = "50" & VB6.Format(StringToDate(oBatch.DATE_Production), "DD") & "9" & PadLeft(Trim(Str(oBatch.Index)), 5, "0")
                                End If
                            Else
                                sCaCle_Company_No = "50" & VB6.Format(StringToDate(oBatch.DATE_Production), "DD") & "9" & PadLeft(Trim(Str(oBatch.Index)), 5, "0")
                            End If


                            ' A 9-character REF_Own replaces the Avtale-ID found above, because
                            ' Wr_OCRBatchStart then falls back to REF_Own. The lookup must still
                            ' have succeeded.
                            If Len(oBatch.REF_Own) = 9 Then
                                sContractNo = ""
                            End If

                            ' nTransAmount numbers the transactions of this batch from 1. oPayment
                            ' still holds the first qualifying payment from the scan, so its pay
                            ' code decides between an autogiro and an OCR header for the whole
                            ' batch.
                            nTransAmount = 0
                            nCount = nCount + 1

                            '-----------------------------------------------------------------
                            'Batchheader for Avtalegiro or ordinary OCR (Forskuddsbetaling)
                            If IsAutogiro(oPayment.PayCode) Then
                                sBatchFormat = "AUTOGIRO"
                                sLine = Wr_AutogiroReturnBatchStart(oBatch, sContractNo)
                                ' For autogiro batches the batch counters are restarted here, with
                                ' the header as record 1, matching what Wr_OCRBatchStart does for
                                ' OCR batches.
                                nBatchSumAmount = 0
                                nBatchNoRecords = 1
                                nBatchNoTransactions = 0
                            Else
                                sBatchFormat = "OCR"
                                ' bNewFile was set False just above, so OCR batch headers here
                                ' always take their batch number from fx. When sBatchAccount is
                                ' set, it replaces the first payment's account.
                                sLine = Wr_OCRBatchStart(oBatch, bNewFile, sContractNo, False, sBatchAccount, sSpecial)
                            End If
                            oTsOut.WriteLine((sLine))
                            '--- end of BatchHeader

                            nAmountSum = 0
                            For Each oPayment In oBatch.Payments
                                bPaymentExported = False
                                ' Uses the same selection as the scan. In addition, payments of
                                ' the import format checked here are taken only when the file's
                                ' Cargo.Special is "AUTOGIRO" or the pay code is autogiro.
                                If oPayment.VB_FilenameOut_ID = iFormat_ID And oPayment.Exported = False Then
                                    'Added 01.07.2020 - Rensalia PayCode 03
                                    If oPayment.ImportFormat <> BabelFiles.FileType.Rensalia Or oBabelFile.Cargo.Special = "AUTOGIRO" Or IsAutogiro(oPayment.PayCode) Then
                                        If Not bMultiFiles Then
                                            bPaymentExported = True
                                        Else
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                If Len(oPayment.VB_ClientNo) > 0 Then
                                                    bPaymentExported = True
                                                Else
                                                    bPaymentExported = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                If bPaymentExported Then
                                    nAmountSum = nAmountSum + 1
                                    For Each oInvoice In oPayment.Invoices
                                        ' Only final invoices are written, each as one transaction
                                        ' numbered by nTransAmount.
                                        If oInvoice.MATCH_Final Then
                                            ' bExportoBabel is True only for GALRATOR; in that
                                            ' case invoices already marked Exported are skipped.
                                            If bExportoBabel And oInvoice.Exported Then
                                                bExportoBabel = True
                                            Else
                                                nTransAmount = nTransAmount + 1
                                                ' Autogiro pay codes get autogiro return records
                                                ' unless the file's Cargo.Special is "AUTOGIRO", in
                                                ' which case they are written as OCR. The batch
                                                ' counters are kept here by hand, adding the invoice
                                                ' amount and two records per transaction.
                                                If IsAutogiro(oPayment.PayCode) And oBabelFile.Cargo.Special <> "AUTOGIRO" Then
                                                    '---- PayOne
                                                    sLine = Wr_AutogiroReturnPayOne(oPayment, oInvoice, nTransAmount)
                                                    nBatchSumAmount = nBatchSumAmount + oInvoice.MON_InvoiceAmount
                                                    nBatchNoRecords = nBatchNoRecords + 2
                                                    nBatchNoTransactions = nBatchNoTransactions + 1
                                                    oTsOut.WriteLine((sLine))
                                                    '---- PayTwo
                                                    sLine = Wr_AutogiroReturnPayTwo(oPayment, nTransAmount)
                                                    oTsOut.WriteLine((sLine))
                                                    '---- End of PayTwo
                                                Else
                                                    ' Wr_OCRPayOne is called with bFalseOCR and
                                                    ' bUseMatch_ID both False, so its KID field is
                                                    ' Unique_Id. Unique_Id is therefore swapped for
                                                    ' MATCH_ID followed by AddCDV10digit's result for
                                                    ' this one call, and restored right after.
                                                    sUnique_InvoiceID = oInvoice.Unique_Id 'Store original
                                                    oInvoice.Unique_Id = oInvoice.MATCH_ID & AddCDV10digit(oInvoice.MATCH_ID) 'Store our own
                                                    '---- PayOne
                                                    sLine = Wr_OCRPayOne(oPayment, oInvoice, nTransAmount, sCaCle_Company_No, False, True, sSpecial, False, False, "")
                                                    oTsOut.WriteLine((sLine))
                                                    ' Record 31 is built with bFalseOCR True, so a
                                                    ' non-numeric REF_Bank1 is cleaned to digits. It
                                                    ' also gets the BabelFile's own Special rather than
                                                    ' sSpecial.
                                                    oInvoice.Unique_Id = sUnique_InvoiceID 'Restore original

                                                    '---- PayTwo
                                                    sLine = Wr_OCRPayTwo(oPayment, oInvoice, nTransAmount, True, True, oBabelFile.Special)
                                                    oTsOut.WriteLine((sLine))
                                                    '---- End of PayTwo
                                                End If
                                                ' Set for each written invoice, so a payment with no
                                                ' written invoice stays unexported.
                                                oPayment.Exported = True
                                            End If
                                        End If
                                    Next oInvoice
                                End If
                            Next oPayment
                            ' Wr_OCRBatchEnd is not used for autogiro batches, so their batch
                            ' totals are added to the file totals here.
                            If sBatchFormat = "AUTOGIRO" Then
                                sLine = Wr_AutogiroReturnBatchEnd()
                                nFileSumAmount = nFileSumAmount + nBatchSumAmount
                                nFileNoRecords = nFileNoRecords + nBatchNoRecords
                                nFileNoTransactions = nFileNoTransactions + nBatchNoTransactions
                            Else
                                'End of OCR-batch
                                sLine = Wr_OCRBatchEnd(oBatch, False)
                            End If
                            oTsOut.WriteLine((sLine))
                            'Save the latest production date. This date will be used for the FileTrailer
                            If StringToDate(oBatch.DATE_Production) > dOCRProductionDate Then dOCRProductionDate = StringToDate(oBatch.DATE_Production)
                        End If
                    Next oBatch
                End If
            Next oBabelFile

            'bContainsPaymentWithDivUnit added 09.06.2016
            If bContainsPaymentWithDivUnit Then
                ' FBO batches were seen. When the profile is in use, the output setup of the first
                ' BabelFile's file setup decides whether FBO goes to a separate file.
                If oBabelFiles(1).VB_ProfileInUse Then
                    For Each oFileSetup In oBabelFiles.VB_Profile.FileSetups
                        If oFileSetup.FileSetup_ID = oBabelFiles(1).VB_FileSetupID Then
                            Exit For
                        End If
                    Next

                    If Not oFileSetup Is Nothing Then
                        ' FileSetupOut is used as the key into FileSetups to reach the output
                        ' setup.
                        oFileSetup = oBabelFiles.VB_Profile.FileSetups(oFileSetup.FileSetupOut)
                        ' With SplitOCRandFBO the OCR file is finished now, either with a trailer
                        ' or deleted when empty, and all totals restart for the new FBO file.
                        If oFileSetup.SplitOCRandFBO Then
                            'FileTrailer for OCR
                            If nFileNoRecords > 0 Then
                                sLine = Wr_OCRFileEnd(dOCRProductionDate)
                                oTsOut.WriteLine((sLine))
                                oTsOut.Close()
                                oTsOut = Nothing
                            Else
                                oTsOut.Close()
                                oTsOut = Nothing
                                oFs.DeleteFile((sFilenameOut), False)
                            End If

                            'Start new file for FBO
                            nBatchSumAmount = 0
                            nBatchNoRecords = 0
                            nBatchNoTransactions = 0
                            nFileSumAmount = 0
                            nFileNoRecords = 0
                            nFileNoTransactions = 0
                            ' The FBO file sits in the same folder with "FBO_" put before the file
                            ' name, so "folder\ocr.txt" becomes "folder\FBO_ocr.txt". It is opened
                            ' for writing, which replaces any existing content, and
                            ' bFileHeaderWritten is cleared so it gets its own header.
                            Dim nDelimiterLastBackslash As Int16 = InStrRev(sFilenameOut, "\") + 1
                            sOutFilenameFBO = Left(sFilenameOut, nDelimiterLastBackslash - 1) & "FBO_" & Mid(sFilenameOut, nDelimiterLastBackslash)
                            oTsOut = oFs.OpenTextFile(sOutFilenameFBO, Scripting.IOMode.ForWriting, True)
                            bFileHeaderWritten = False
                        End If
                    End If
                End If

                ' FBO - Export all rest
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        bBatchStartWritten = False
                        nFBOTransactionNo = 0
                        If oBatch.FormatType = "OCR_FBO" Then
                            For Each oPayment In oBatch.Payments
                                bPaymentExported = False
                                ' Without bMultiFiles every payment of an FBO batch is written;
                                ' with it, only those of sI_Account. Exported is not checked here.
                                If Not bMultiFiles Then
                                    bPaymentExported = True
                                Else
                                    If sI_Account = oPayment.I_Account Then
                                        bPaymentExported = True
                                    Else
                                        bPaymentExported = False
                                    End If
                                End If
                                If bPaymentExported Then
                                    ' A header is written whenever none has been written to the
                                    ' current stream in this call. That is always the case for a
                                    ' split FBO file; otherwise it happens only if no OCR header
                                    ' came first.
                                    If Not bFileHeaderWritten Then
                                        sLine = Wr_OCRFileStart(oBabelFile, sAdditionalID, True, True, sSpecial, "")
                                        oTsOut.WriteLine((sLine))
                                        bFileHeaderWritten = True
                                    End If

                                    If Not bBatchStartWritten Then
                                        ' FBO batch headers get bNewFile, which is False once an
                                        ' OCR batch was written, so their batch numbers come from
                                        ' fx. They also get the last sContractNo and sBatchAccount
                                        ' left over from the OCR part.
                                        sLine = Wr_OCRBatchStart(oBatch, bNewFile, sContractNo, True, sBatchAccount, sSpecial)
                                        oTsOut.WriteLine((sLine))
                                        bBatchStartWritten = True
                                    End If
                                    nFBOTransactionNo = nFBOTransactionNo + 1
                                    sLine = Wr_FBO(oPayment, nFBOTransactionNo)
                                    oTsOut.WriteLine((sLine))
                                    oPayment.Exported = True
                                End If
                            Next oPayment
                            If bBatchStartWritten Then
                                sLine = Wr_OCRBatchEnd(oBatch, True)
                                oTsOut.WriteLine((sLine))
                            End If
                        End If
                    Next oBatch
                Next oBabelFile
                ' end of FBO
            End If

            ' After a split nFileNoRecords belongs to the FBO file; otherwise it belongs to the
            ' single file. With no records, the stream's file is deleted instead of getting a
            ' trailer.
            If nFileNoRecords > 0 Then

                ' Added 28.08.2018
                sLine = Wr_OCRFileEnd(dOCRProductionDate)

                oTsOut.WriteLine((sLine))
                oTsOut.Close()
                oTsOut = Nothing
            Else
                oTsOut.Close()
                oTsOut = Nothing
                ' The file deleted is the FBO file when one was opened, else sFilenameOut.
                oFs.DeleteFile(If(EmptyString(sOutFilenameFBO), sFilenameOut, sOutFilenameFBO), False)
            End If

        Catch ex As Exception
            If Not oTsOut Is Nothing Then
                oTsOut.Close()
                oTsOut = Nothing
            End If

            Throw New Payment.PaymentException("Function: WriteGalratorOCRFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)
        Finally
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try
        ' The function declares no return type, so this Boolean is returned as an Object.
        WriteGalratorOCRFile = True
    End Function


    ''' <summary>
    ''' Returns the first non-empty ContractNo among the accounts of clients whose trimmed ClientNo
    ''' equals sClientNo, searching the profile of the BabelFile's first batch; the BabelFile
    ''' therefore needs at least one batch. With no match it returns an empty string, since Trim of
    ''' Nothing gives one.
    ''' </summary>
    Private Function FindKundeenhetsIDCyratix(ByVal oBabelFile As BabelFile, ByVal sClientNo As String)
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim sKundeenhetsID As String = Nothing

        For Each oFilesetup In oBabelFile.Batches.Item(1).VB_Profile.FileSetups
            For Each oClient In oFilesetup.Clients
                If oClient.ClientNo.Trim = sClientNo.Trim Then
                    For Each oaccount In oClient.Accounts
                        sKundeenhetsID = oaccount.ContractNo
                        If Len(sKundeenhetsID) > 0 Then
                            Exit For
                        End If
                    Next oaccount
                    If Len(sKundeenhetsID) > 0 Then
                        Exit For
                    End If
                End If
            Next oClient
            If Len(sKundeenhetsID) > 0 Then
                Exit For
            End If
        Next oFilesetup
        Return Trim(sKundeenhetsID)

    End Function


End Module
