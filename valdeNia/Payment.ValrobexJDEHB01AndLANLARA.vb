' Turns one ERP ledger record from the current import line into the payment fields of this partial
' Payment class, in one of three layouts: fixed-position HB01 records, semicolon-separated S12
' records and semicolon-separated LANLARA records. Each function expects the caller to have
' already placed the record in the shared sImportLineBuffer. It adds one Invoice to oInvoices and
' fills class-level fields such as sE_Account, dDate_Payment, nMON_InvoiceAmount, sI_Client and
' the sREF_ fields. It then reads the next record from oFile and returns it, so the caller always
' gets the following line, already read. Option Compare Text makes every = test and InStr here
' case-insensitive, so for example a debit flag "d" counts the same as "D".
Option Compare Text
Option Strict Off
Option Explicit On
Imports valdeNia.BabelFiles
Imports valdeNia.DATA
Partial Public Class Payment

    ''' <summary>
    ''' Reads one fixed-position HB01 record. The Do loop body always runs exactly once, so each
    ''' call adds exactly one invoice and advances the file by exactly one record.
    ''' </summary>
    Private Function ReadValrobexJDE_HB01() As String
        Dim oInvoice As Invoice
        Dim sTmpImportLineBuffer As String
        Dim bReturnValue As Boolean
        Dim bExitFor As Boolean
        Dim bEOF As Boolean
        Dim bReadLine As Boolean
        Dim bCheckCondition As Boolean

        sTmpImportLineBuffer = ""
        bEOF = False
        bReadLine = True

        Do ' Read next line

            bReturnValue = False
            bExitFor = False
            bCheckCondition = False

            '- Create a new Invoice-object to hold data for this payment
            oInvoice = oInvoices.Add("")
            ' The new invoice is tied to the same file and profile as the payment, so later
            ' processing can reach both from the invoice.
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile

            sPayType = "GL_HB01"


            '***** ERP-Account *****
            '2 Unique_ERPID
            sUnique_ERPID = Microsoft.VisualBasic.Left(sImportLineBuffer, 2)

            '            StatusCode

            '2 FeltNr
            '3 Ledger
            '5 Type
            '8 Currency
            '5 Doc
            '2 Doccode
            '2 Company

            sStatusText = Mid$(sImportLineBuffer, 3, 4)
            ' The client is the two characters at positions 29-30. The record type at positions
            ' 1-2 (sUnique_ERPID) decides the column layout used further down.
            sI_Client = Mid$(sImportLineBuffer, 29, 2)


            '***** PaymentSpecifications *****
            dDate_Payment = vb_Utils.StringToDate("20" & Mid$(sImportLineBuffer, 39, 2) & Mid$(sImportLineBuffer, 36, 2) & Mid$(sImportLineBuffer, 33, 2))
            ' Only for record type "12", a payment date on the last day of its month is moved back
            ' one day. For example 31 March becomes 30 March, while 30 March stays unchanged.
            If sUnique_ERPID = "12" Then
                If dDate_Payment = vb_Utils.vb_LastDayOfMonth(dDate_Payment) Then
                    dDate_Payment = DateAdd(Microsoft.VisualBasic.DateInterval.Day, -1, dDate_Payment)
                End If
            End If
            ' The value date uses the same day/month/year layout as the payment date, in positions
            ' 41-48.
            dDATE_Value = vb_Utils.StringToDate("20" & Mid$(sImportLineBuffer, 47, 2) & Mid$(sImportLineBuffer, 44, 2) & Mid$(sImportLineBuffer, 41, 2))

            '***** InvoiceSpecifications *****

            '2 Type
            '2 RegDate
            '5 Our doc
            '2 Doccode
            '2 Company
            '2 AccountDebetCredit
            '1 AccountConto mot.konto
            '2 Ledger
            '2 Type

            '***** DetailInformation *****

            oInvoice.InvoiceNo = Mid$(sImportLineBuffer, 49, 10)        ' Deres doc
            ' The invoice number is in positions 49-58, and the account is in 60-67. Position 59
            ' between them is the debit/credit flag tested below. The account is copied to both
            ' the external and the internal account.
            sE_Account = Mid$(sImportLineBuffer, 60, 8)
            sI_Account = sE_Account

            '***** DetailAmounts *****

            If sUnique_ERPID = "12" Or sUnique_ERPID = "20" Or sUnique_ERPID = "21" Or sUnique_ERPID = "24" Or sUnique_ERPID = "32" Or sUnique_ERPID = "74" Or sUnique_ERPID = "77" Then
                ' For these seven record types the amount field is 13 wide (68-80) instead of 11
                ' (68-78). This two-character shift also moves the account prefix from 79 to 81.
                ' Val reads leading digits with "." as the decimal point and gives 0 for a
                ' non-numeric field.
                nMON_InvoiceAmount = Val(Trim(Mid$(sImportLineBuffer, 68, 13)))
            Else
                nMON_InvoiceAmount = Val(Trim(Mid$(sImportLineBuffer, 68, 11)))
            End If
            ' Any flag other than "D", including a blank, is treated as credit and negated. For
            ' example 125.50 with flag "K" becomes -125.50.
            If Not Mid$(sImportLineBuffer, 59, 1) = "D" Then
                '- Change sign for CREDIT amounts
                nMON_InvoiceAmount = nMON_InvoiceAmount * -1
            End If
            nMON_TransferredAmount = nMON_InvoiceAmount
            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount

            '***** AccountInfo *****

            If sUnique_ERPID = "12" Or sUnique_ERPID = "20" Or sUnique_ERPID = "21" Or sUnique_ERPID = "24" Or sUnique_ERPID = "32" Or sUnique_ERPID = "74" Or sUnique_ERPID = "77" Then
                '- the HB-files has narrowed down the "On account"
                sE_AccountPrefix = Mid$(sImportLineBuffer, 81, 8)     ' Konto
            Else
                '- the HB-files has narrowed down the "On account"
                sE_AccountPrefix = Mid$(sImportLineBuffer, 79, 8)     ' Konto
            End If
            '  Own_Ref
            '** Couldn't find Own_Ref, so sCustomerNo
            '  sCustomerNo  'Core customerno.
            If sUnique_ERPID = "20" Or sUnique_ERPID = "24" Or sUnique_ERPID = "32" Then
                ' The own reference is 10 wide at 89 for types 20/24/32, 8 wide at 89 for
                ' 12/21/74/77, and 10 wide at 87 otherwise. In each case it ends at position 96 or
                ' 98, right before the KID field.
                sREF_Own = Mid$(sImportLineBuffer, 89, 10) '**
            ElseIf sUnique_ERPID = "12" Or sUnique_ERPID = "21" Or sUnique_ERPID = "74" Or sUnique_ERPID = "77" Then
                sREF_Own = Mid$(sImportLineBuffer, 89, 8) '**
            Else
                sREF_Own = Mid$(sImportLineBuffer, 87, 10) '**
            End If

            '***** NotificationSpecifications *****
            If sUnique_ERPID = "20" Or sUnique_ERPID = "24" Or sUnique_ERPID = "32" Then
                ' The KID field ends at position 146 in every layout except "22": 99-146, or
                ' 97-146 for other types. For "22" it is 97-141, which is why that type's currency
                ' starts at 142 instead of 147.
                sREF_EndToEnd = Mid$(sImportLineBuffer, 99, 48)     ' Kid
            Else
                If sUnique_ERPID = "22" Then
                    sREF_EndToEnd = Mid$(sImportLineBuffer, 97, 45)     ' Kid
                Else
                    sREF_EndToEnd = Mid$(sImportLineBuffer, 97, 50)     ' Kid
                End If
            End If
            If sUnique_ERPID = "22" Then
                sMON_InvoiceCurrency = Mid$(sImportLineBuffer, 142, 3)    '**
            Else
                sMON_InvoiceCurrency = Mid$(sImportLineBuffer, 147, 3)    '**
            End If
            ' A blank currency field falls back to NOK.
            If EmptyString(sMON_InvoiceCurrency) Then
                sMON_InvoiceCurrency = "NOK"      '**
            End If
            ' The notification ident starts right after the three-character currency (147+3, or 142+3 for "22").
            If sUnique_ERPID = "22" Then
                sNOTI_NotificationIdent = Mid$(sImportLineBuffer, 145, 25)
            Else
                sNOTI_NotificationIdent = Mid$(sImportLineBuffer, 150, 25)
            End If

            '***** Balancing *****
            'StartOfBalance     'BalanceIN
            'MON_StartBalanceIN
            'MON_AccountBalanceOUT
            'NewPostalAccount
            'NewAccountType
            'NewAccountCurrency
            'TransactioncodeCodes
            'StoppCodes
            'Message
            'filler

            bReturnValue = True
            ' All three flags are set unconditionally, so the account check and the read of the
            ' next record always run.
            bExitFor = True
            bCheckCondition = True

            If bCheckCondition Then 'Condition
                If bProfileInUse Then
                    ' CheckAccountNo runs only when a profile is active, and its result chooses
                    ' the output file through iFilenameOut_ID.
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                    'Check if this is a return-record.
                    'Changes I_Account and sREF_Own, if it's a return-record
                End If
            End If

            If bExitFor Then 'Exit for
                ' For the P2000 specials the next line is read with the generic reader; otherwise
                ' the HB01-specific record reader is used.
                If oCargo.Special = "P2000" Or oCargo.Special = "P2000_NY" Then
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                Else
                    sImportLineBuffer = ReadRecords.Read_ValrobexJDE_HB01_Record(oFile)
                End If
            End If
            ' Leaves the loop after a single pass; the line just read is returned to the caller as
            ' the next record.
            Exit Do

        Loop

        'PAYMENTSPECIAL

        ReadValrobexJDE_HB01 = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads one S12 record where fields are separated by semicolons and picked by position with
    ''' xDelim. The pay type and the signing rules follow the HB01 reader, and an extra remapping
    ''' step applies to client "19".
    ''' </summary>
    Private Function ReadValrobexJDE_CSV_S12() As String
        Dim oInvoice As Invoice
        Dim sDate As String
        Dim sTmpImportLineBuffer As String
        Dim bReturnValue As Boolean
        Dim bExitFor As Boolean
        Dim bEOF As Boolean
        Dim bReadLine As Boolean
        Dim bCheckCondition As Boolean

        sTmpImportLineBuffer = ""
        bEOF = False
        bReadLine = True

        Do ' Read next line

            bReturnValue = False
            bExitFor = False
            bCheckCondition = False

            '- Create a new Invoice-object to hold data for this payment
            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile

            sPayType = "GL_HB01"


            '***** ERP-Account *****
            '2 Unique_ERPID
            sUnique_ERPID = Microsoft.VisualBasic.Left(xDelim(sImportLineBuffer, ";", 1, "", "", ""), 2)

            '            StatusCode

            '2 FeltNr
            '3 Ledger
            '5 Type
            '8 Currency
            '5 Doc
            '2 Doccode
            '2 Company

            sStatusText = Mid$(xDelim(sImportLineBuffer, ";", 1, "", "", ""), 3)
            sI_Client = xDelim(sImportLineBuffer, ";", 9, "", "", "")

            '***** PaymentSpecifications *****
            sDate = xDelim(sImportLineBuffer, ";", 12, "", "", "")
            ' Field 12 is taken as day, month and year: characters 1-2 are the day, 4-5 the month
            ' and the last two the year. For example "05.03.14" gives "20140305".
            dDate_Payment = vb_Utils.StringToDate("20" & Microsoft.VisualBasic.Right(sDate, 2) & Mid$(sDate, 4, 2) & Mid$(sDate, 1, 2))

            '***** InvoiceSpecifications *****

            '2 Type
            '2 RegDate
            '5 Our doc
            '2 Doccode
            '2 Company
            '2 AccountDebetCredit
            '1 AccountConto mot.konto
            '2 Ledger
            '2 Type

            '***** DetailInformation *****

            sE_Account = xDelim(sImportLineBuffer, ";", 15, "", "", "")
            sI_Account = sE_Account


            '***** DetailAmounts *****

            nMON_InvoiceAmount = Val(Trim(xDelim(sImportLineBuffer, ";", 21, "", "", "")))

            ' Only an exact "-" in field 20 makes the amount negative; anything else leaves it as
            ' read.
            If xDelim(sImportLineBuffer, ";", 20, "", "", "") = "-" Then
                '- Change sign for CREDIT amounts
                nMON_InvoiceAmount = nMON_InvoiceAmount * -1
            End If
            nMON_TransferredAmount = nMON_InvoiceAmount
            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount

            ' The currency is taken as given, with no NOK fallback as in the HB01 reader.
            sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ";", 22, "", "", "")
            sNOTI_NotificationIdent = xDelim(sImportLineBuffer, ";", 29, "", "", "")

            '***** AccountInfo *****

            '  Own_Ref
            '** Couldn't find Own_Ref, so sCustomerNo
            '  sCustomerNo  'Core customerno.

            '***** NotificationSpecifications *****
            sREF_EndToEnd = xDelim(sImportLineBuffer, ";", 30, "", "", "") ' Kid

            '***** Balancing *****
            'StartOfBalance     'BalanceIN
            'MON_StartBalanceIN
            'MON_AccountBalanceOUT
            'NewPostalAccount
            'NewAccountType
            'NewAccountCurrency
            'TransactioncodeCodes
            'StoppCodes
            'Message
            'filler

            '17.02.2016
            sDate = xDelim(sImportLineBuffer, ";", 36, "", "", "")
            ' The value date comes from field 36 and is parsed the same way as the payment date.
            dDATE_Value = vb_Utils.StringToDate("20" & Microsoft.VisualBasic.Right(sDate, 2) & Mid$(sDate, 4, 2) & Mid$(sDate, 1, 2))

            bReturnValue = True
            bExitFor = True
            bCheckCondition = True

            If bCheckCondition Then 'Condition
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                    'Check if this is a return-record.
                    'Changes I_Account and sREF_Own, if it's a return-record
                End If
            End If

            If bExitFor Then 'Exit for
                ' The next record is always read with the generic reader here.
                sImportLineBuffer = ReadGenericRecord(oFile, False)
            End If
            Exit Do
        Loop

        'PAYMENTSPECIAL
        '** Covers transfers for the period 01.04.2012->01.05.2013
        ' Put Vizma client no in I_Client
        If sI_Client = "19" Then
            sREF_Bank1 = sREF_EndToEnd
            sREF_EndToEnd = ""
            sI_Client = "25116"
            If sMON_InvoiceCurrency <> "SEK" Then
                sPayType = "I"
            Else
                sPayType = "D"
            End If

            ' The account is expected to contain "+", and sExtraD1 gets the text before the first
            ' one. With no "+", InStr returns 0 and Left$ is given length -1, which raises an
            ' ArgumentException.
            sExtraD1 = Left$(sE_Account, InStr(sE_Account, "+", CompareMethod.Text) - 1)

            ' Accounts starting "19+" are reshaped by length. For example "19+12345" (8) becomes
            ' "12345000", "19+1234+5678" (12) becomes "12345678", and "19+1234567" (10) becomes
            ' "1234567". Other lengths are kept unchanged.
            If Left$(sE_Account, 3) = "19+" Then
                If Len(sE_Account) = 8 Then
                    sE_Account = Mid$(sE_Account, 4) & "000"
                ElseIf Len(sE_Account) = 12 Then
                    sE_Account = Replace(Mid$(sE_Account, 4), "+", "")
                ElseIf Len(sE_Account) = 10 Then
                    sE_Account = Mid$(sE_Account, 4)
                End If
            Else
                ' For other accounts, length 14 keeps the five characters from position 10 and
                ' adds "000", and length 16 keeps the seven characters from position 10.
                If Len(sE_Account) = 14 Then
                    sE_Account = Mid$(sE_Account, 10) & "000"
                ElseIf Len(sE_Account) = 16 Then
                    sE_Account = Mid$(sE_Account, 10)
                End If
            End If

            ' The ledger prefix is looked up from the reshaped account before mapping, so it
            ' depends on the unmapped number; swapping these two lines would change the prefix.
            sE_AccountPrefix = HB01_H1_AccountsLedger(sE_Account)
            ' 13.09.2012
            ' Changed bmgt Account to Ocean account
            sE_Account = HB01_H1_AccountsMapping(sE_Account)
        End If

        ReadValrobexJDE_CSV_S12 = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Reads one LANLARA record in one of several semicolon layouts chosen by iImportFormat, then
    ''' sets merge criteria and a bank reference text. Any exception is rethrown as a
    ''' PaymentException that carries the current line and file name.
    ''' </summary>
    Private Function ReadValrobexJDE_LANLARA() As String
        Dim oInvoice As Invoice
        Dim sYear As String = ""
        Dim sMonth As String = ""
        Dim sDay As String = ""
        Dim sDate As String = ""
        Dim bReturnValue As Boolean
        Dim bExitFor As Boolean
        Dim bEOF As Boolean
        Dim bReadLine As Boolean
        Dim bCheckCondition As Boolean

        Try

            bEOF = False
            bReadLine = True

            Do ' Read next line

                bReturnValue = False
                bExitFor = False
                bCheckCondition = False

                '- Create a new Invoice-object to hold data for this payment
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile

                sPayType = "D"

                '***** ERP-Account *****
                '2 Type = posteringstype
                '2 Company = posteringsfirma
                '5 Doc = bilagsnummer
                '2 Doccode = doctype

                If iImportFormat = valdeNia.BabelFiles.FileType.ValrobexJDE_LANLARA_VIZMA_CSV Then
                    '01.09.2014
                    sE_Account = xDelim(sImportLineBuffer, ";", 2, "", "", "")         '11 “ADRESSELINJE 1” Job nr

                    ' The job number is also kept as the account suffix, because the format-1837
                    ' bank reference text uses it later.
                    sE_AccountSuffix = sE_Account    ' 11 “ADRESSELINJE 1” Job nr

                    ' "DAGDA" in field 4 is remembered in sExtraD3, which later sends account
                    ' 20000 to the fixed account 1834100 instead of through the mapping.
                    If xDelim(sImportLineBuffer, ";", 4, "", "", "") = "DAGDA" Then
                        sExtraD3 = "DAGDA"
                    End If

                End If

                ' A "9" in field 3 marks the line as already exported, unless the exception
                ' condition below holds.
                If xDelim(sImportLineBuffer, ";", 3, "", "", "") = "9" Then
                    '16.04.2012
                    '   - Added to be able to perform different stuff for LANLARA AS and DAGDA
                    If iImportFormat = valdeNia.BabelFiles.FileType.ValrobexJDE_LANLARA_VIZMA_CSV And sDate = "99620" Then
                        'Postering er aggregert og skal IKKE merkes som fakturert
                    Else
                        'Postering er aggregert og merkes som fakturert
                        bExported = True
                    End If
                End If

                '01.09.2014 - Done above
                If iImportFormat <> valdeNia.BabelFiles.FileType.ValrobexJDE_LANLARA_VIZMA_CSV Then
                    ' Formats other than VIZMA take the account from field 4, because the VIZMA
                    ' layout has already set it from field 2.
                    sE_Account = xDelim(sImportLineBuffer, ";", 4, "", "", "") 'Bilagsnummer from "Null"44400250
                End If

                If iImportFormat = valdeNia.BabelFiles.FileType.TIA_HR_AutoPay_VIZMA_CSV Then

                    ' The amount is read from field 6 or 16, depending on the format; only the
                    ' VIZMA layout passes "." as well as "," to ConvertToAmount.
                    nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ";", 6, "", "", ""), "", ",", True, False)
                    'Amount = 55,00 Rest = tom sesje = tom

                ElseIf iImportFormat = valdeNia.BabelFiles.FileType.ValrobexJDE_LANLARA_VIZMA_CSV Then

                    nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ";", 16, "", "", ""), ".", ",", True, False)
                    'Amount = -076,44 Rest = 1X tom sesje = tom

                Else

                    nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ";", 6, "", "", ""), "", ",", True, False)
                    'Amount = 4875,57 Rest = 2X tom sesje = 1 eller 2

                End If

                If iImportFormat <> valdeNia.BabelFiles.FileType.ValrobexJDE_LANLARA_VIZMA_CSV Then

                    ' Year and month come from fields 9 and 8, and the day is the last day of that
                    ' month. For example year 2014 and month "2" give "02" and day "28", which
                    ' makes "20140228". A non-numeric year or month makes CInt throw, and the
                    ' error is rethrown as a PaymentException.
                    sYear = xDelim(sImportLineBuffer, ";", 9, "", "", "")
                    sMonth = vb_Utils.PadLeft(xDelim(sImportLineBuffer, ";", 8, "", "", ""), 2, "0")

                    'Put this into number of days in month
                    sDay = vb_Utils.PadLeft(CStr(System.DateTime.DaysInMonth(CInt(sYear), CInt(sMonth))), 2, "0")

                End If

                If iImportFormat = valdeNia.BabelFiles.FileType.TIA_HR_AutoPay_VIZMA_CSV Then

                    ' TIA HR overrides that last-day value with the day given in field 7.
                    sDay = vb_Utils.PadLeft(xDelim(sImportLineBuffer, ";", 7, "", "", ""), 2, "0")

                End If

                If iImportFormat = valdeNia.BabelFiles.FileType.ValrobexJDE_LANLARA_VIZMA_CSV Then

                    ' VIZMA takes year and month from the start of field 14 and always uses day
                    ' 01. For example "201409…" gives "20140901".
                    sYear = Left(xDelim(sImportLineBuffer, ";", 14, "", "", ""), 4)
                    sMonth = Mid(xDelim(sImportLineBuffer, ";", 14, "", "", ""), 5, 2)
                    '02.09.2014 - Changed from sDay to sMonth
                    sDay = "01"

                End If

                dDate_Payment = vb_Utils.StringToDate(sYear & sMonth & sDay)

                sI_Account = xDelim(sImportLineBuffer, ";", 11, "", "", "")  '11 “ADRESSELINJE 1” Job nr
                ' An empty job number is replaced with the fixed value "123456789".
                If EmptyString(sI_Account) Then
                    sI_Account = "123456789"
                End If

                nMON_TransferredAmount = nMON_InvoiceAmount
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                ' Unlike the other two readers, this one also sets the invoice's transferred
                ' amount. The currency is always DKK.
                oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                sMON_InvoiceCurrency = "DKK"

                '***** AccountInfo *****

                '  Own_Ref
                '** Couldn't find Own_Ref, so sCustomerNo
                '  sCustomerNo  'Core customerno.

                bReturnValue = True
                bExitFor = True
                bCheckCondition = True

                If bCheckCondition Then 'Condition
                    If bProfileInUse Then
                        iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                        'Check if this is a return-record.
                        'Changes I_Account and sREF_Own, if it's a return-record
                    End If
                End If

                If bExitFor Then 'Exit for
                    sImportLineBuffer = ReadGenericRecord(oFile, False)
                End If
                Exit Do
            Loop

            'PAYMENTSPECIAL
            If iImportFormat = valdeNia.BabelFiles.FileType.ValrobexJDE_LANLARA_VIZMA_CSV Then
                ' Both format branches set the same client number, 24721.
                sI_Client = "24721"
            Else
                sI_Client = "24721"
            End If

            sE_AccountPrefix = ""
            ' As in the S12 reader, the ledger prefix is taken from the account before the mapping
            ' applied at the end of this function.
            sE_AccountPrefix = HB01_H1_AccountsLedger(sE_Account)
            ' Because of ToUpper, any casing of "NEXT" in the job number picks cost centre
            ' 40-14273.
            If sI_Account.ToUpper() = "NEXT" Then
                sExtraD1 = "40-14273"
            Else
                sExtraD1 = "40-14271"
            End If
            'LANLARA AS 40-14271
            'NEXT LANLARA AS 40-14273

            '** FIRE-456
            If iImportFormat = 1835 Or iImportFormat = 1837 Then
                ' For formats 1835 and 1837, the cost centre comes from the account lookup instead
                ' of the NEXT test.
                sExtraD1 = HB01_H1_CostCenter(sE_Account)
            End If

            ' Lines with the same account and cost centre merge into one. Formats 1835 and 1837
            ' also add the first ten characters of the payment date, so only lines from the same
            ' date merge.
            sMergeCriteria = sE_Account & sExtraD1 '46608030 + 40-14271
            If iImportFormat = 1835 Or iImportFormat = 1837 Then
                sMergeCriteria = Left$(DateToString(dDate_Payment), 10) & sE_Account & sExtraD1
            End If
            bMergeThis = True

            ' The bank reference text depends on the format number. Mid$ on dDate_Payment converts
            ' the date to a string implicitly, so its first five characters follow the current
            ' culture's date format.
            If iImportFormat = 1833 Then
                sREF_Bank1 = "Lanlara "
                ' The file name is uppercased before the test, so "navision" in any casing selects
                ' the Navision text.
                If InStr(oCargo.FilenameIn.ToUpper, "NAVISION") > 0 Then
                    sREF_Bank1 = sREF_Bank1 & "Navision-"
                Else
                    sREF_Bank1 = sREF_Bank1 & "NEXTG_efter-"
                End If
                sREF_Bank1 = sREF_Bank1 & Mid$(dDate_Payment, 1, 5) & " - kto " & sE_Account
            ElseIf iImportFormat = 1834 Then
                sREF_Bank1 = "NICE "
                ' Uses the first three characters of the uppercased input file name, without its
                ' directory.
                sREF_Bank1 = sREF_Bank1 & Left$(System.IO.Path.GetFileName(oCargo.FilenameIn.ToUpper), 3)
                sREF_Bank1 = sREF_Bank1 & "-"
                sREF_Bank1 = sREF_Bank1 & Mid$(dDate_Payment, 1, 5) & " - kto " & sE_Account

            ElseIf iImportFormat = 1835 Then   '- FIRE-456
                sREF_Bank1 = "TIA "
                sREF_Bank1 = sREF_Bank1 & ""
                sREF_Bank1 = sREF_Bank1 & "-"
                sREF_Bank1 = sREF_Bank1 & Mid$(dDate_Payment, 1, 5) & " - kto " & sE_Account
            ElseIf iImportFormat = 1837 Then
                ' Format 1837 builds its text from the job-number suffix instead of the date and
                ' account.
                sREF_Bank1 = "ElneNex - kto "
                If sDate = "77001" Then
                    sREF_Bank1 = sREF_Bank1 & sE_AccountSuffix & " Bank " & sI_Account
                Else
                    sREF_Bank1 = sREF_Bank1 & sE_AccountSuffix
                End If
            End If


            ' 13.09.2012
            ' Changed bmgt Account to Ocean account
            If iImportFormat = valdeNia.BabelFiles.FileType.ValrobexJDE_LANLARA_VIZMA_CSV And sE_Account = "20000" Then
                If sExtraD3 = "DAGDA" Then
                    sE_Account = "1834100"
                Else
                    sE_Account = HB01_H1_AccountsMapping(sE_Account)
                End If
            Else
                sE_Account = HB01_H1_AccountsMapping(sE_Account)
            End If

            ' Returns the next line, which was already read inside the loop.
            ReadValrobexJDE_LANLARA = sImportLineBuffer

        Catch ex As System.Exception
            ' The original exception is kept as the inner exception, together with the line being
            ' parsed and the imported file name.
            Throw New PaymentException(ex.Message, ex, Me, sImportLineBuffer, FilenameImported(""))
        End Try

    End Function


End Class
