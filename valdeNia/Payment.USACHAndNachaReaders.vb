' Reads ACH/NACHA-style fixed-width records and one comma-separated line into the current
' Payment's fields, creating its Invoice and free texts. Each reader starts with a record already
' in sImportLineBuffer and dispatches on that record's first character. It reads further records
' from oFile through ReadRecords, using oCargo for pay code, dates and options. It returns the
' buffer holding the first record it did not consume, so the caller continues from there. Option
' Compare Text makes every string comparison in this file case-insensitive, so a record type "a"
' matches Case "A".
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment
	
	''' <summary>
	''' Builds one ACH payment from a "6" entry record and its "7" addenda, splitting addenda text
	''' that contains "\BPR*" into one free text per "\"-delimited segment.
	''' </summary>
	Private Function Read_DnBNORUS_ACH_820() As String

        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim VBErrString As String
        Dim dTmpInvoiceAmount As Double
        Dim bEndFreeText As Boolean
        Dim sTmpText As String
        Dim startchar As String 'ESA version - use startchar (
        ' Segment delimiter used by the addenda splitting further down.
        startchar = "\" 'ESA version - use startchar (
        bEndFreeText = False
        sMON_LocalCurrency = "USD"
        sMON_InvoiceCurrency = "USD"
        sMON_TransferCurrency = "USD"
        sMON_AccountCurrency = "USD"

        Dim bFreeText As Boolean
        Dim bNewPayment As Boolean
        Dim bNewInvoice As Boolean
        Dim bCheckAccount As Boolean
        Dim bPositivePay As Boolean

        bFreeText = False
        bPositivePay = False
        sStatusCode = "02"

        Do While True
            bNewInvoice = False
            bNewPayment = False
            bCheckAccount = False

            ' A blank first character trims to "", which falls to Case Else and is reported as an
            ' import error.
            Select Case Trim(Mid(sImportLineBuffer, 1, 1))

                ' An "A" record ends the payment without reading ahead, so it stays in the buffer
                ' for the caller.
                Case "A"
                    '01.06.2012 - added case
                    Exit Do

                ' A "5" record is only skipped: the flag makes the bottom of the loop read the
                ' next record.
                Case "5"
                    bNewInvoice = True

                Case "6"
                    ' bFreeText is set once the first "6" has created the invoice, so a second "6"
                    ' ends this payment and is left in the buffer for the next one.
                    If bFreeText Then Exit Do   'Allow 2, 6 only one Payment

                    sVoucherType = Mid(sImportLineBuffer, 2, 2)

                    sE_Account = oCargo.E_Account
                    If oCargo.PayCode = "CTX" Then
                        sI_Name = RTrim(Mid(sImportLineBuffer, 59, 16))
                        sI_Account = Trim(Mid(sImportLineBuffer, 13, 17))         '31.01.2011 changed from 14
                        ' Keeps only the last 8 characters, e.g. "000123456789" becomes
                        ' "23456789".
                        If Len(sI_Account) > 8 Then
                            sI_Account = Right(sI_Account, 8)
                        End If
                        sREF_Own = Mid(sImportLineBuffer, 40, 15)
                        sREF_Bank2 = Trim(Mid(sImportLineBuffer, 4, 9))
                        eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.US_ABA
                        sREF_Bank1 = Mid(sImportLineBuffer, 80, 15)
                        ' Val reads the 10-character amount field at position 30, so "0000012345"
                        ' gives 12345; Val stops at the first non-numeric character.
                        nMON_InvoiceAmount = Val(Trim(Mid(sImportLineBuffer, 30, 10)))
                        nMON_TransferredAmount = nMON_InvoiceAmount
                        ' Both branches set the same read-ahead and new-payment flags; only
                        ' bPositivePay differs.
                        If Mid(sImportLineBuffer, 79, 1) = "1" Then    'positive pay flag
                            bPositivePay = True
                            bNewInvoice = True
                            bNewPayment = True
                        Else
                            bPositivePay = False
                            bNewInvoice = True
                            bNewPayment = True
                        End If
                    ElseIf oCargo.PayCode = "IAT" Then
                        ' IAT entries take a 35-character account from position 40 and read no
                        ' name. They leave the branch type unset and take 8 instead of 9
                        ' characters for sREF_Bank2.
                        sI_Account = Trim(Mid(sImportLineBuffer, 40, 35))
                        sREF_Own = ""
                        sREF_Bank2 = Trim(Mid(sImportLineBuffer, 4, 8))
                        sREF_Bank1 = Mid(sImportLineBuffer, 80, 15)
                        nMON_InvoiceAmount = Val(Trim(Mid(sImportLineBuffer, 30, 10))) ' 29.08.2012
                        nMON_TransferredAmount = nMON_InvoiceAmount
                        If Mid(sImportLineBuffer, 79, 1) = "1" Then     'positive pay flag
                            bPositivePay = True
                            bNewInvoice = True
                            bNewPayment = True
                        Else
                            bPositivePay = False
                            bNewInvoice = True
                            bNewPayment = True
                        End If
                    Else
                        sI_Name = RTrim(Mid(sImportLineBuffer, 55, 22))
                        sI_Account = Trim(Mid(sImportLineBuffer, 13, 17))         '31.01.2011 changed from 14 'and dropped the V
                        If Len(sI_Account) > 8 Then
                            sI_Account = Right(sI_Account, 8)
                        End If
                        sREF_Own = Trim(Mid(sImportLineBuffer, 40, 15))
                        eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.US_ABA
                        sREF_Bank1 = Mid(sImportLineBuffer, 80, 15)
                        sREF_Bank2 = Trim(Mid(sImportLineBuffer, 4, 9))
                        nMON_InvoiceAmount = Val(Trim(Mid(sImportLineBuffer, 30, 10)))
                        nMON_TransferredAmount = nMON_InvoiceAmount
                        If Mid(sImportLineBuffer, 79, 1) = "1" Then    'positive pay flag
                            bPositivePay = True
                            bNewInvoice = True
                            bNewPayment = True
                        Else
                            bPositivePay = False
                            bNewInvoice = True
                            bNewPayment = True
                        End If
                    End If
                    sDnBNORTBIPayType = "ACH"
                    'if this is a cancelled ACH-payment, than the amount will be zero.
                    '27 will be sent for a cancel ACH-payment, 37 may be sent for a ACH blocked payment, which will be the same
                    If Mid(sImportLineBuffer, 2, 2) = "27" Or Mid(sImportLineBuffer, 2, 2) = "37" Then
                        nMON_InvoiceAmount = 0
                        nMON_TransferredAmount = 0
                    End If

                    bCheckAccount = True
                Case "7"
                    If oCargo.PayCode = "CCD" Then
                        ' CCD keeps 80 characters from position 4, while other pay codes keep
                        ' everything from position 4 onward.
                        sTmpText = sTmpText & Mid(sImportLineBuffer, 4, 80)
                    Else
                        sTmpText = sTmpText & Mid(sImportLineBuffer, 4)
                    End If

                    'Find all connected freetext lines
                    Do While Left(sImportLineBuffer, 1) = "7"
                        ' Reads ahead until a non-"7" record arrives. That record remains in the
                        ' buffer and is dispatched on the next pass, because bNewInvoice stays
                        ' False here.
                        sImportLineBuffer = ReadRecords.Read_DnBNORUS_ACH_IncomingRecord(oFile, oCargo)
                        If Left(sImportLineBuffer, 1) = "7" Then
                            ' Cutting to 83 characters means Mid from position 4 adds at most 80
                            ' characters per continuation record.
                            sImportLineBuffer = Left(sImportLineBuffer, 83) 'Starts at pos 4
                            sTmpText = sTmpText & Mid(sImportLineBuffer, 4)
                        End If
                    Loop

                    'Find the start of the freetext
                    bEndFreeText = False
                    If InStr(sTmpText, "\BPR*", CompareMethod.Text) > 0 Then
                        ' Drops everything before the first "\BPR*" so segmenting starts at that
                        ' segment.
                        sTmpText = Mid(sTmpText, InStr(sTmpText, startchar & "BPR*", CompareMethod.Text)) 'Bases the segments on the first segment delimiter found
                        Do While True '13.07.2020 replaced "Do Until bEndFreeText" with "Do While True"
                            ' This relies on oInvoice having been created after an earlier "6"
                            ' record in the same call.
                            oFreeText = oInvoice.Freetexts.Add("")
                            ' Searching from position 5 skips the delimiter at position 1. For
                            ' "\BPR*C*100\TRN*1\SE*2", the first pass stores "\BPR*C*100" and
                            ' leaves "\TRN*1\SE*2". The second pass stores "\TRN*1" and leaves
                            ' "\SE*2", which ends the loop.
                            If InStr(5, sTmpText, startchar, CompareMethod.Text) > 1 Then
                                oFreeText.Text = Left(sTmpText, InStr(5, sTmpText, startchar, CompareMethod.Text) - 1)
                                sTmpText = Mid(sTmpText, InStr(5, sTmpText, startchar, CompareMethod.Text))
                            Else
                                Exit Do
                            End If
                            If Left(sTmpText, 3) = startchar & "SE" Then
                                Exit Do
                            End If
                        Loop
                    Else
                        'Do not export the address information (for now).
                        sTmpText = sTmpText
                    End If

                ' A batch control record ends the payment and stays in the buffer.
                Case "8" 'We will not read Batch containerrecords
                    bNewInvoice = False
                    bNewPayment = False
                    Exit Do
                Case Else
                    ' An unrecognised record type is reported with code 10010-025 and ends the
                    ' payment.
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-025", "", "", "", 0)
                    Exit Do
            End Select
            ' When the file is exhausted the loop ends here, before the account check, read-ahead
            ' and invoice creation below.
            If oFile.AtEndOfStream = True Then
                Exit Do
            End If

            If bCheckAccount Then
                If bProfileInUse Then
                    ' With a profile in use, CheckAccountNo chooses the output file id from the
                    ' account and own reference just parsed.
                    iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If
            End If
            If bNewInvoice = True Then
                sImportLineBuffer = ReadRecords.Read_DnBNORUS_ACH_IncomingRecord(oFile, oCargo)
            End If
            If bNewPayment Then
                ' Only the first entry creates an invoice. Its amounts are copied from the parsed
                ' amount, which is already 0 for codes 27 and 37.
                If oInvoices.Count = 0 Then
                    If sDnBNORTBIPayType = "ACH" Then
                        oInvoice = oInvoices.Add("")
                        oInvoice.MATCH_Original = True
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile
                        oInvoice.ImportFormat = iImportFormat
                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                        oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                        oInvoice.MON_DiscountAmount = dTmpInvoiceAmount
                    End If
                End If
                bFreeText = True
                'Continue again
            End If
        Loop

        bAmountSetInvoice = True
        ' Returns the record that stopped the loop so the caller can dispatch it.
        Read_DnBNORUS_ACH_820 = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Builds one NACHA payment from a "6" entry record. Depending on oCargo.Special, the "7"
    ''' addenda are either stored line by line as free texts or replaced by a single "." text.
    ''' </summary>
    Private Function Read_Nacha_US() As String

        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim sTmpText As String

        sMON_LocalCurrency = "USD"
        sMON_InvoiceCurrency = "USD"
        sMON_TransferCurrency = "USD"
        sMON_AccountCurrency = "USD"

        Dim bFreeText As Boolean
        Dim bNewPayment As Boolean
        Dim bNewInvoice As Boolean
        Dim bCheckAccount As Boolean
        Dim bPositivePay As Boolean

        bFreeText = False
        bPositivePay = False
        sStatusCode = "00"

        Do While True
            bNewInvoice = False
            bNewPayment = False
            bCheckAccount = False

            Select Case Trim(Mid(sImportLineBuffer, 1, 1))

                ' Unlike the 820 reader, a "5" batch header ends the payment here and is left in
                ' the buffer.
                Case "5"
                    Exit Do

                Case "6"
                    If bFreeText Then Exit Do   'Allow 2, 6 only one Payment

                    If oCargo.PayCode = "CTX" Then
                        ' Pay codes other than CTX, CCD and PPD leave sPayCode at its earlier
                        ' value.
                        sPayCode = "661"
                    ElseIf oCargo.PayCode = "CCD" Then
                        sPayCode = "662"
                    ElseIf oCargo.PayCode = "PPD" Then
                        sPayCode = "663"
                    End If
                    ' Here the entry's account and name fill the E_ fields, while the I_ account
                    ' comes from oCargo, the reverse of the 820 reader.
                    sI_Account = oCargo.I_Account

                    sE_AccountSuffix = Mid(sImportLineBuffer, 2, 2)
                    If oCargo.PayCode = "CTX" Then
                        sE_Name = RTrim(Mid(sImportLineBuffer, 59, 16))
                    Else
                        sE_Name = RTrim(Mid(sImportLineBuffer, 55, 22))
                    End If
                    ' No 8-character truncation is applied to this account, unlike the 820 reader.
                    sE_Account = Trim(Mid(sImportLineBuffer, 13, 17))         '31.01.2011 changed from 14

                    ' Payment and value dates both come from the batch date carried in oCargo.
                    dDate_Payment = StringToDate(oCargo.DATE_Payment)
                    dDATE_Value = dDate_Payment
                    sREF_Own = Trim(Mid(sImportLineBuffer, 40, 15))
                    sBANK_BranchNo = Trim(Mid(sImportLineBuffer, 4, 9))
                    ' The CAD options switch currency, branch type and country to Canadian values,
                    ' and the USD options set them to US values explicitly. Any other option keeps
                    ' the USD defaults and leaves the country code untouched.
                    If oCargo.Special = "GRIEGSTARCAD" Or oCargo.Special = "GALLIUMCAD" Then
                        eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
                        sMON_LocalCurrency = "CAD"
                        sMON_InvoiceCurrency = "CAD"
                        sMON_TransferCurrency = "CAD"
                        sMON_AccountCurrency = "CAD"
                        sBANK_CountryCode = "CA"
                    ElseIf oCargo.Special = "GRIEGSTARUSD" Or oCargo.Special = "GALLIUMUSD" Then
                        eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.US_ABA
                        sMON_LocalCurrency = "USD"
                        sMON_InvoiceCurrency = "USD"
                        sMON_TransferCurrency = "USD"
                        sMON_AccountCurrency = "USD"
                        sBANK_CountryCode = "US"
                    Else
                        eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.US_ABA
                    End If
                    sREF_Bank1 = Mid(sImportLineBuffer, 80, 15)
                    nMON_InvoiceAmount = Val(Trim(Mid(sImportLineBuffer, 30, 10)))
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    If Mid(sImportLineBuffer, 79, 1) = "1" Then    'positive pay flag
                        bPositivePay = True
                        bNewInvoice = True
                        bNewPayment = True
                    Else
                        bPositivePay = False
                        bNewInvoice = True
                        bNewPayment = True
                    End If
                    sDnBNORTBIPayType = "ACH"
                    'if this is a cancelled ACH-payment, than the amount will be zero.
                    '27 will be sent for a cancel ACH-payment, 37 may be sent for a ACH blocked payment, which will be the same
                    If Mid(sImportLineBuffer, 2, 2) = "27" Or Mid(sImportLineBuffer, 2, 2) = "37" Then
                        nMON_InvoiceAmount = 0
                        nMON_TransferredAmount = 0
                    End If

                    bCheckAccount = True
                Case "7"

                    ' For these options the addenda text is not kept. The invoice gets one "."
                    ' free text only while it has none, and only the next record is read. Any
                    ' further "7" records come back through the outer loop and add nothing.
                    If oCargo.Special = "NO_ADDENDUM" Or oCargo.Special = "GRIEGSTARCAD" Or oCargo.Special = "GRIEGSTARUSD" Or oCargo.Special = "GALLIUMUSD" Or oCargo.Special = "GALLIUMCAD" Then
                        If oInvoice.Freetexts.Count = 0 Then
                            oFreeText = oInvoice.Freetexts.Add("")
                            oFreeText.Text = "."
                        End If
                        sImportLineBuffer = ReadRecords.Read_NachaUS_Record(oFile)
                    Else '23.07.2012
                        ' Otherwise each addenda record becomes its own free text of up to 80
                        ' characters from position 4.
                        sTmpText = sTmpText & Mid(sImportLineBuffer, 4, 80)
                        oFreeText = oInvoice.Freetexts.Add("")
                        oFreeText.Text = Mid(sImportLineBuffer, 4, 80)

                        'Find all connected freetext lines
                        Do While Left(sImportLineBuffer, 1) = "7"
                            ' The first non-"7" record stays in the buffer and is dispatched on
                            ' the next pass.
                            sImportLineBuffer = ReadRecords.Read_NachaUS_Record(oFile)
                            If Left(sImportLineBuffer, 1) = "7" Then
                                sImportLineBuffer = Left(sImportLineBuffer, 83) 'Starts at pos 4
                                sTmpText = sTmpText & Mid(sImportLineBuffer, 4)

                                oFreeText = oInvoice.Freetexts.Add("")
                                oFreeText.Text = Mid(sImportLineBuffer, 4, 80)

                            End If
                        Loop
                    End If

                Case "8" 'We will not read Batch containerrecords
                    bNewInvoice = False
                    bNewPayment = False
                    Exit Do
                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-025", "", "", "", 0)
                    Exit Do
            End Select
            ' Same end-of-file exit as the 820 reader, taken before the account check and invoice
            ' creation.
            If oFile.AtEndOfStream = True Then
                Exit Do
            End If

            If bCheckAccount Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If
            End If
            If bNewInvoice = True Then
                sImportLineBuffer = ReadRecords.Read_NachaUS_Record(oFile)
            End If
            If bNewPayment Then
                ' Unlike the 820 reader, the invoice is created without checking the pay type.
                If oInvoices.Count = 0 Then
                    oInvoice = oInvoices.Add("")
                    oInvoice.MATCH_Original = True
                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                    oInvoice.ImportFormat = iImportFormat
                    oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                    oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                End If
                bFreeText = True
                'Continue again
            End If
        Loop

        bAmountSetInvoice = True
        Read_Nacha_US = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Parses one comma-separated line into a single GBP payment with one invoice and a fixed free
    ''' text, then reads the next line for the caller.
    ''' </summary>
    Private Function ReadVelrera_UK() As String
        Dim oInvoice As Invoice
        Dim VBErrString As String
        ' 05.06.2020
        Dim oFreeText As Freetext
        Dim sTxt As String

        Dim bFoundClient As Boolean
        Dim bReversal As Boolean
        Dim bFirstPayment As Boolean = False
        Dim bNewPayment As Boolean = True

        bCancel = False

        bReversal = False
        sFormatType = "Velrera_UK" 'Used by some special formats

        ' Trimming first keeps leading and trailing spaces out of the first and last fields.
        sImportLineBuffer = Trim(sImportLineBuffer)

        sI_Account = oCargo.I_Account

        ' Field 3 is the name. Field 2 serves both as the account and, below, as the own
        ' reference.
        sE_Name = xDelim(sImportLineBuffer, ",", 3, "", "", "")
        sE_Account = xDelim(sImportLineBuffer, ",", 2, "", "", "")

        ' The payment date is today's date; no date is taken from the line.
        dDate_Payment = DateSerial(Year(Date.Today), Month(Date.Today), Microsoft.VisualBasic.DateAndTime.Day(Date.Today))
        ' The decimal amount in field 5 is scaled by 100, e.g. "12.50" becomes 1250.
        nMON_InvoiceAmount = Val(xDelim(sImportLineBuffer, ",", 5, "", "", "")) * 100

        sREF_Own = xDelim(sImportLineBuffer, ",", 2, "", "", "")

        sPayType = "D"
        sPayCode = "150"

        eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
        ' Dashes are stripped from the sort code in field 1, so "12-34-56" becomes "123456".
        sBANK_BranchNo = Replace(xDelim(sImportLineBuffer, ",", 1, "", "", ""), "-", "")

        sMON_TransferCurrency = "GBP"
        sMON_InvoiceCurrency = "GBP"
        sMON_AccountCurrency = "GBP"

        nMON_AccountExchRate = 100
        nMON_LocalExchRate = 100

        '05.06.2022 - Added free text
        sTxt = "Velrera"

        ' The invoice takes the scaled amount and the same own reference as the payment.
        oInvoice = oInvoices.Add("")
        oInvoice.objFile = oFile
        oInvoice.VB_Profile = oProfile
        oInvoice.ImportFormat = iImportFormat
        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
        oInvoice.REF_Own = sREF_Own
        oFreeText = oInvoice.Freetexts.Add("")
        oFreeText.Text = sTxt

        If bNewPayment Then
            If bProfileInUse Then
                ' CheckAccountNo is passed I_Account here, not the sI_Account field assigned
                ' above.
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        ' At end of file the buffer becomes vbNullString, so the caller receives an empty record
        ' instead of a stale line.
        If Not oFile.AtEndOfStream Then
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        Else
            sImportLineBuffer = vbNullString
        End If

        ' Called only after the invoice and its amount have been added.
        AddInvoiceAmountOnPayment()

        ReadVelrera_UK = sImportLineBuffer


    End Function

End Class
