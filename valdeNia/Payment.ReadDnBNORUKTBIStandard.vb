Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports valdeNia.BabelFiles
Imports System.Linq

Partial Public Class Payment
	' local variable(s) to hold property value(s)

    'dnBNOR UK TBI:
    'New local variables to hold new elements in Payment

    ''' <summary>
    ''' Reads one payment line and its invoice, and returns the import buffer for the next reader.
    ''' That buffer is "" once the file is exhausted.
    ''' </summary>
    Private Function ReadDnBNOR_UK_TBI_Standard() As String

        ' Standard PelnoVik excel format

        Dim i As Integer
        Dim sDelim As String
        Dim sTmp As String
        Dim bOK As Boolean
        Dim poInvoice As Invoice
        Dim bNewPayment As Boolean
        Dim bNewBatch As Boolean
        Dim bWriteInvoice As Boolean
        Dim sValueDate As String
        Dim dValueDate As Date
        Dim sSymbol As String

        sDelim = ","
        ' 10.02.2017 - Be sure that we take the right delimiter! Works for Norwegian(;), Swedish(,) and english(,)
        If Len(sImportLineBuffer) - Len(sImportLineBuffer.Replace(";", "")) > 8 Then
            sDelim = ";"
        End If
        ' Skip lines until field 1 is B, S, C or I. At end of stream the buffer becomes "" and
        ' reading stops.
        Do While True
            sSymbol = UCase(xDelim(sImportLineBuffer, sDelim, 1, Chr(34), "", ""))
            If sSymbol = "B" Or sSymbol = "S" Or sSymbol = "C" Or sSymbol = "I" Then
                Exit Do
            Else
                If Not oFile.AtEndOfStream Then
                    sImportLineBuffer = ReadExcelRecord(oFile)
                Else
                    sImportLineBuffer = ""
                    Exit Do
                End If
            End If
        Loop

        'problem is to separate header from payments
        'in this sample every payment must be on the same line
        'and every line must have all fields
        '1 - In this format a line is both a "header", and a payment

        bNewBatch = False 'Always new batch
        bCancel = False

        ' Each line is one payment with one invoice. The first pass reads the payment and sets
        ' bNewBatch, and the next pass leaves the loop through the Else branch.
        Do While True

            bNewPayment = False
            If Not bNewBatch Then

                'Is it a new payment?
                'Depends on the structure in the paymentfile,
                '   In this structure does not the batch-header
                '   contains any control-break-field.
                'Therefore must either:
                '   - the peymenty fields indicate a new payment,
                '       or
                '   - it must be the first record.

                sSymbol = UCase(xDelim(sImportLineBuffer, sDelim, 1, Chr(34), "", ""))
                Select Case sSymbol

                    Case "B"
                        sPayType = "M"
                        sPayCode = "200"
                        eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                    Case "S"
                        sPayType = "S"
                        sPayCode = "203"
                        eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                    Case "C"
                        sPayType = "D"
                        sPayCode = "150"
                        eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                        bPriority = True
                    Case Else
                        ' Must assume SWIFT!
                        sPayType = "I"
                        sPayCode = "150"
                        eBANK_BranchType = BabelFiles.BankBranchType.SWIFT
                End Select

                sE_Name = xDelim(sImportLineBuffer, sDelim, 2, Chr(34), "", "")

                ' Kan ikke sende mer enn 18 tegn i NAVNET til extrabrukerfeltene
                If sPayType = "M" Or sPayType = "S" Or sPayType = "C" Then
                    ' Names for M and S payments are cut to 18 characters before REF_Own may be
                    ' taken from them.
                    sE_Name = Left(sE_Name, 18)
                End If

                sBANK_BranchNo = xDelim(sImportLineBuffer, sDelim, 3, Chr(34), "", "")
                sBANK_BranchNo = Trim(sBANK_BranchNo)
                If sPayType <> "I" Then
                    If Len(sBANK_BranchNo) < 6 Then
                        ' Sort codes shorter than 6 digits get leading zeros, so "40123" becomes
                        ' "040123". Longer values are left as they are.
                        sBANK_BranchNo = Right("000000" & sBANK_BranchNo, 6)
                    End If
                End If

                sE_Account = xDelim(sImportLineBuffer, sDelim, 4, Chr(34), "", "")
                sE_Account = Trim(sE_Account)
                sE_Account = sE_Account.Replace(" ", "")
                If sPayType <> "I" Then
                    If Len(sE_Account) < 8 Then
                        ' Account numbers shorter than 8 digits get leading zeros after spaces are
                        ' removed, so "12 3456" becomes "00123456".
                        sE_Account = Right("00000000" & sE_Account, 8)
                    End If
                End If

                ' 07 I_Account
                sI_Account = xDelim(sImportLineBuffer, sDelim, 7, Chr(34), "", "")

                ' 08 REF_Own
                sREF_Own = xDelim(sImportLineBuffer, sDelim, 8, Chr(34), "", "")
                If EmptyString(sREF_Own) Then
                    ' A blank own reference falls back to the first 16 characters of the already
                    ' shortened name.
                    sREF_Own = Left(sE_Name, 16)
                End If

                ' 09 Date_Payment
                ' 09 UK version; Date expected in format YYYYMMDD (8 chars)
                ' SPECIAL; Another kind of file with one char more
                ' due to record-identifier (Char(1)) in first position!
                If oCargo.Special = "OLD_STANDARD" Then
                    ' This offset shifts every field from 9 onward, so with OLD_STANDARD the
                    ' payment date is read from field 10 instead of 9.
                    i = 1 'Pointer after Record-ID (Norwegian files)
                Else
                    i = 0 'No Record-ID, begins with Date_Payment (UK files)
                End If
                ' Only an 8-character value is parsed as YYYYMMDD, so "20240315" gives 15 March
                ' 2024. Any other length falls back to today, and 8 non-numeric characters make
                ' Int fail.
                If Len(xDelim(sImportLineBuffer, sDelim, 9 + i, Chr(34), "", "")) = 8 Then
                    dDate_Payment = DateSerial(Int(Left(xDelim(sImportLineBuffer, sDelim, 9 + i, Chr(34), "", ""), 4)), Int(Mid(xDelim(sImportLineBuffer, sDelim, 9 + i, Chr(34), "", ""), 5, 2)), Int(Right(xDelim(sImportLineBuffer, sDelim, 9 + i, Chr(34), "", ""), 2)))
                Else
                    dDate_Payment = DateSerial(Year(Date.Today), Month(Date.Today), Day(Date.Today))
                End If

                'XokNET - 16.08.2011 - Set Payment.Date according to sPayType
                If sPayType = "M" Or sPayType = "S" Then
                    'sPayType M and S has same rules
                    'Payment date can not be before today (system)
                    'Payment date is always equal to value date, for UK payments
                    If dDate_Payment < GetBankDay(Date.Today, "GB", 2) Then
                        dValueDate = GetBankDay(Date.Today, "GB", 2)
                    Else
                        dValueDate = GetBankDay(dDate_Payment, "GB", 0)
                    End If
                    ' Fix valuedate to banday = payment date
                    dDate_Payment = DateSerial(Year(dValueDate), Month(dValueDate), Day(dValueDate))

                End If

                ' 10 Currency
                If sPayType = "I" Then
                    sMON_InvoiceCurrency = xDelim(sImportLineBuffer, sDelim, 10 + i, Chr(34), "", "")
                Else
                    ' Non-international payments are always GBP, whatever the file holds. Transfer
                    ' and account currency below copy this value.
                    sMON_InvoiceCurrency = "GBP"
                End If

                sMON_TransferCurrency = sMON_InvoiceCurrency
                sMON_AccountCurrency = sMON_InvoiceCurrency

                'BANK elements new 11 Domestic payments. If L it is Low value (stated charges for domestic payments)
                If sPayType = "I" Then
                    ' Only "1" sets priority. Any other value, including blank, clears it.
                    If xDelim(sImportLineBuffer, sDelim, 11 + i, Chr(34), "", "") = "1" Then
                        bPriority = True
                    Else
                        bPriority = False
                    End If
                    ' "0" or a blank field means no cheque. Any other value sends a cheque to the
                    ' receiver.
                    If xDelim(sImportLineBuffer, sDelim, 12 + i, Chr(34), "", "") = "0" Or Trim(xDelim(sImportLineBuffer, sDelim, 12 + i, Chr(34), "", "")) = "" Then
                        eCheque = BabelFiles.ChequeType.noCheque
                    Else
                        eCheque = BabelFiles.ChequeType.SendToReceiver
                    End If
                    'Ifneeded we may read more about cheque address!
                    sE_Adr1 = xDelim(sImportLineBuffer, sDelim, 13 + i, Chr(34), "", "")
                    sE_Adr2 = xDelim(sImportLineBuffer, sDelim, 14 + i, Chr(34), "", "")
                    sE_Adr3 = xDelim(sImportLineBuffer, sDelim, 15 + i, Chr(34), "", "")
                    ' COBELFRET files put the country code in field 16. Raising i moves every
                    ' later field, charges through ERA date, one column right.
                    If oCargo.Special = "COBELFRET" Then
                        sE_CountryCode = xDelim(sImportLineBuffer, sDelim, 16 + i, Chr(34), "", "")
                        i = i + 1
                    End If
                    ' Domestic charges default to the payer when the field is blank. Abroad
                    ' charges need an explicit "1".
                    If xDelim(sImportLineBuffer, sDelim, 16 + i, Chr(34), "", "") = "1" Or Trim(xDelim(sImportLineBuffer, sDelim, 16 + i, Chr(34), "", "")) = "" Then
                        bMON_ChargeMeDomestic = True
                    Else
                        bMON_ChargeMeDomestic = False
                    End If
                    If xDelim(sImportLineBuffer, sDelim, 17 + i, Chr(34), "", "") = "1" Then
                        bMON_ChargeMeAbroad = True
                    Else
                        bMON_ChargeMeAbroad = False
                    End If
                    ' Field 18 overrides the SWIFT type set from the record symbol. A blank value
                    ' still means SWIFT.
                    Select Case xDelim(sImportLineBuffer, sDelim, 18 + i, Chr(34), "", "")
                        Case ""
                            eBANK_BranchType = BabelFiles.BankBranchType.SWIFT
                        Case "SW"
                            eBANK_BranchType = BabelFiles.BankBranchType.SWIFT
                        Case "FW"
                            eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                            sBANK_CountryCode = "US"
                        Case "SC"
                            eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                            sBANK_CountryCode = "GB"
                        Case "BL"
                            eBANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl
                            sBANK_CountryCode = "DE"
                        Case "CH"
                            eBANK_BranchType = BabelFiles.BankBranchType.Chips
                            sBANK_CountryCode = "US"
                        Case "ZA"
                            eBANK_BranchType = BabelFiles.BankBranchType.ZASortCode
                            sBANK_CountryCode = "ZA"
                        Case Else
                            'Not stated may be OK for national payments
                            eBANK_BranchType = BabelFiles.BankBranchType.NoBranchType
                    End Select
                    If eBANK_BranchType = BabelFiles.BankBranchType.SWIFT Then
                        ' SWIFTCode, fill in BankCountryCode
                        sBANK_SWIFTCode = xDelim(sImportLineBuffer, sDelim, 19 + i, Chr(34), "", "")
                        ' Characters 5 and 6 of a BIC are the country code, so a BIC whose 5th and
                        ' 6th characters are "GB" gives "GB".
                        sBANK_CountryCode = Mid(sBANK_SWIFTCode, 5, 2)
                    Else
                        ' Field 19 fills the branch number only when field 3 was empty. A value
                        ' from field 3 is kept.
                        If EmptyString(sBANK_BranchNo) Then
                            sBANK_BranchNo = xDelim(sImportLineBuffer, sDelim, 19 + i, Chr(34), "", "")
                        End If
                    End If
                    sBANK_Name = xDelim(sImportLineBuffer, sDelim, 20 + i, Chr(34), "", "")
                    sBANK_Adr1 = xDelim(sImportLineBuffer, sDelim, 21 + i, Chr(34), "", "")
                    sBANK_Adr2 = xDelim(sImportLineBuffer, sDelim, 22 + i, Chr(34), "", "")
                    sBANK_Adr3 = xDelim(sImportLineBuffer, sDelim, 23 + i, Chr(34), "", "")
                    Select Case xDelim(sImportLineBuffer, sDelim, 24 + i, Chr(34), "", "")
                        Case ""
                            eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.SWIFT
                        Case "SW"
                            eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.SWIFT
                        Case "FW"
                            eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.Fedwire
                        Case "SC"
                            eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.SortCode
                        Case "BL"
                            eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.Bankleitzahl
                        Case "CH"
                            eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.Chips
                        Case "ZA"
                            eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.ZASortCode
                        Case Else
                            'Not stated may be OK for national payments
                            eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.NoBranchType
                    End Select
                    sBANK_SWIFTCodeCorrBank = Trim(xDelim(sImportLineBuffer, sDelim, 25 + i, Chr(34), "", ""))
                    sBANK_NameAddressCorrBank1 = xDelim(sImportLineBuffer, sDelim, 26 + i, Chr(34), "", "")
                    sBANK_NameAddressCorrBank2 = xDelim(sImportLineBuffer, sDelim, 27 + i, Chr(34), "", "")
                    sBANK_NameAddressCorrBank3 = xDelim(sImportLineBuffer, sDelim, 28 + i, Chr(34), "", "")
                    sBANK_NameAddressCorrBank4 = xDelim(sImportLineBuffer, sDelim, 29 + i, Chr(34), "", "")
                    ' Val reads only a dot as the decimal sign, so "8,25" becomes "8.25" and gives
                    ' 8.25. Text that is not numeric gives 0.
                    nERA_ExchRateAgreed = CDbl(Val(Replace(xDelim(sImportLineBuffer, sDelim, 30 + i, Chr(34), "", ""), ",", ".")))
                    sERA_DealMadeWith = xDelim(sImportLineBuffer, sDelim, 31 + i, Chr(34), "", "")
                    'ERA_Date
                    ' 32 UK version; Date expected in format YYYYMMDD (8 chars)
                    If Len(xDelim(sImportLineBuffer, sDelim, 32 + i, Chr(34), "", "")) = 8 Then
                        ' ERA date is set only from an 8-character YYYYMMDD value. Otherwise it
                        ' keeps whatever value it held before.
                        dERA_Date = DateSerial(Int(Left(xDelim(sImportLineBuffer, sDelim, 32 + i, Chr(34), "", ""), 4)), Int(Mid(xDelim(sImportLineBuffer, sDelim, 32 + i, Chr(34), "", ""), 5, 2)), Int(Right(xDelim(sImportLineBuffer, sDelim, 32 + i, Chr(34), "", ""), 2)))
                    End If
                    sFRW_ForwardContractNo = xDelim(sImportLineBuffer, sDelim, 33 + i, Chr(34), "", "")
                End If

                sFormatType = "ZenmeTro_UK_TBI_Standard"
                bNewPayment = True

                'Do we have to read more records before we write an invoice
                If bCancel Then
                    Do Until oFile.AtEndOfStream
                        oFile.SkipLine() 'bypass linefeed
                    Loop
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If
            Else
                Exit Do
            End If

            'Remove the payment fields
            If bProfileInUse Then ' added 06.11.2006 - to handle changes in iReportNo
                ' With a profile in use, the output file id is chosen from the debit account.
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
            If bNewPayment Then

                'Add the FindProfile function.
                'Maybe the account no. will determine the profile to use when seraching for format.
                'Then we have to read afterpayments before index no. is given.
                'We then have to read the name and address in another format and save it in
                '   one of the strings for use in CheckExport (search in profile)
                'The import function may be split in two functions for this
                '   FindProfile and Import
                'The name- addr- or acctno-variables may then be read in the FindProfile function

                'Load new invoice
                poInvoice = oInvoices.Add("")
                poInvoice.objFile = oFile
                poInvoice.VB_Profile = oProfile
                poInvoice.ImportFormat = iImportFormat

                'Import Invoice record
                sImportLineBuffer = poInvoice.Import(sImportLineBuffer)
                ' The invoice gets the payment reference when its own is empty.
                If EmptyString(poInvoice.REF_Own) Then
                    poInvoice.REF_Own = sREF_Own
                End If

                'Invoice record written, no more payments in this line
                bNewBatch = True
            End If
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = vbNullString Then
                    Exit Do
                End If
            End If
        Loop

        ' Payment amount is built from the invoices added above, so it must run after the loop.
        AddInvoiceAmountOnPayment()
        ReadDnBNOR_UK_TBI_Standard = sImportLineBuffer

    End Function

End Class
