' Turns one line of a Pelvenor Scotland import file into the current Payment, and Option Compare
' Text makes its string comparisons case-insensitive. Three line kinds are told apart: short
' comma-delimited "STE" charge lines, long comma-delimited "INP" lines, and fixed-width lines.
' Each branch fills the payment's fields. Then a single Invoice with one freetext note is added,
' and the debit account is checked when a profile is in use. The next record is read ahead and
' handed back to the caller. A separate helper maps a three-character prefix to a debit account.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles
Imports valdeNia.DataAccess
Imports valdeNia.Constants

Partial Public Class Payment


#Region "Local variables to hold property values"

    ' Used for reports

    ' Currency to be paid from - set by the "debetprofile"

    ' These informations are picked up by the bank-object
    ' if true then the profile with same name as sFilename has been foun

#End Region
#Region "Specific functions used to import one Payment from one given format"

    ''' <summary>
    ''' Consumes sImportLineBuffer and returns the read-ahead next line, or an empty string at end
    ''' of stream or when that line is shorter than 50 characters.
    ''' </summary>
    Private Function ReadPelvenor_Scotland() As String
        Dim bx As Invoice
        Dim oFreetext As Freetext
        Dim sDate As String
        Dim bReturnValue As Boolean
        Dim bFetchKeepBuffer As Boolean
        Dim bEndReading As Boolean
        ' Special Variable used when reading a variable number of lines
        ' to check if we should stop reading

        Dim sTempName As String = ""

        bEndReading = False
        bCancel = False
        bFetchKeepBuffer = False
        bReturnValue = True

        sFormatType = "Pelvenor_Scotland"

        ' Trimming comes before the length tests, so surrounding padding cannot push an STE line
        ' past 80 characters or an INP line over 100.
        sImportLineBuffer = Trim(sImportLineBuffer)

        If Len(sImportLineBuffer) < 80 And Left(sImportLineBuffer, 5) = """STE""" Then
            ' Charges info;
            sI_Account = Trim(xDelim(sImportLineBuffer, ",", 3, "", "", ""))

            eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
            ' Dashes are stripped from the sort code, so "12-34-56" becomes "123456".
            sBANK_BranchNo = Trim(Replace(xDelim(sImportLineBuffer, ",", 4, "", "", ""), "-", ""))
            sE_Account = Trim(xDelim(sImportLineBuffer, ",", 5, "", "", ""))
            ' Short account numbers are left-padded to eight characters, so "1234567" becomes
            ' "01234567".
            sE_Account = PadLeft(sE_Account, 8, "0")

            nMON_InvoiceAmount = CDbl(ConvertToAmount(xDelim(sImportLineBuffer, ",", 6, "", "", ""), "", ".", True, False))
            sE_Name = "Pelvenor"
            sBANK_SWIFTCode = "DNBAGB2LXXX"

            sDate = Trim(xDelim(sImportLineBuffer, ",", 7, """", "", ""))
            ' The date is read as day, three-letter month, then year: "05MAR24" gives day 05,
            ' month from "MAR" and year 24.
            dDate_Payment = DateSerial(Right(sDate, 2), MonthFrom3Letters(Mid(sDate, 3, 3)), Left(sDate, 2))

            sREF_Own = Trim(xDelim(sImportLineBuffer, ",", 8, """", "", ""))
            sTempName = sREF_Own

            sPayType = "D" ' Direkte Debet
            sPayCode = "403"
            bToOwnAccount = True

            ' Update the account information:
            sMON_TransferCurrency = "GBP"
            sMON_InvoiceCurrency = "GBP"
            sMON_AccountCurrency = "GBP"
            nMON_AccountExchRate = 100
            nMON_LocalExchRate = 100


            bReturnValue = True


        ElseIf Len(sImportLineBuffer) > 100 And Left(sImportLineBuffer, 5) = """INP""" Then

            ' INP fields are split with a double quote as text qualifier, so quoted values
            ' containing commas stay in one field.
            sI_Account = Trim(xDelim(sImportLineBuffer, ",", 4, """", "", ""))

            sE_Account = Trim(xDelim(sImportLineBuffer, ",", 6, """", "", ""))
            nMON_InvoiceAmount = CDbl(ConvertToAmount(xDelim(sImportLineBuffer, ",", 7, "", "", ""), "", ".", True, False))
            sE_Name = Trim(xDelim(sImportLineBuffer, ",", 8, """", "", ""))
            sE_Adr1 = Trim(xDelim(sImportLineBuffer, ",", 9, """", "", "")) & Trim(xDelim(sImportLineBuffer, ",", 10, """", "", ""))

            sBANK_Name = Trim(xDelim(sImportLineBuffer, ",", 12, """", "", ""))
            sBANK_Adr1 = Trim(xDelim(sImportLineBuffer, ",", 13, """", "", ""))

            sMON_TransferCurrency = Trim(xDelim(sImportLineBuffer, ",", 15, """", "", ""))
            ' Only transfer and invoice currency come from the line. Account currency and exchange
            ' rates are not set here, so they keep whatever the Payment already holds.
            sMON_InvoiceCurrency = sMON_TransferCurrency
            sREF_Own = Trim(xDelim(sImportLineBuffer, ",", 19, """", "", ""))
            sBANK_CountryCode = Trim(xDelim(sImportLineBuffer, ",", 20, """", "", ""))

            '21 = SC
            sDate = Trim(xDelim(sImportLineBuffer, ",", 22, """", "", ""))
            ' The INP date runs the other way from STE: the year comes from the first two
            ' characters and the day from the last two, so "24MAR05" gives year 24 and day 05.
            dDate_Payment = DateSerial(Left(sDate, 2), MonthFrom3Letters(Mid(sDate, 3, 3)), Right(sDate, 2))

            sBANK_SWIFTCode = Trim(xDelim(sImportLineBuffer, ",", 24, """", "", ""))
            sTempName = Trim(xDelim(sImportLineBuffer, ",", 33, """", "", ""))

            ' INP payments are routed by SWIFT code, and sBANK_BranchNo is left untouched in this
            ' branch.
            eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.SWIFT
            sPayType = "I"
            sPayCode = "150"
        Else
            ' Transaction (ST or M)-line

            sI_Account = Trim(Mid(sImportLineBuffer, 59, 8))
            ' Vi benytter alltid SortCode
            eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
            ' Fixed-width layout: sort code in columns 1-6, beneficiary account in 7-14, name in
            ' 15-44, debit account in 59-66 and amount in 68-82.
            sBANK_BranchNo = Trim(Mid(sImportLineBuffer, 1, 6))
            sE_Account = Trim(Mid(sImportLineBuffer, 7, 8))
            sE_Account = PadLeft(sE_Account, 8, "0")
            nMON_InvoiceAmount = CDbl(ConvertToAmount(Trim(Mid(sImportLineBuffer, 68, 15)), "", ".", True, False))
            sE_Name = Trim(Mid(sImportLineBuffer, 15, 30))
            ' The file carries no date, so today's date is used, with the time part dropped.
            dDate_Payment = DateSerial(Year(Now), Month(Now), Day(Now))
            ' The beneficiary name doubles as the own reference.
            sREF_Own = sE_Name
            sPayType = "M"
            sPayCode = "200"
            sTempName = "Pelvenor"

            ' Update the account information:
            sMON_TransferCurrency = "GBP"
            sMON_InvoiceCurrency = "GBP"
            sMON_AccountCurrency = "GBP"
            nMON_AccountExchRate = 100
            nMON_LocalExchRate = 100
        End If

        ' Create invoice object

        bx = oInvoices.Add("")
        ' The invoice shares the payment's file and profile objects.
        bx.objFile = oFile
        bx.VB_Profile = oProfile

        bx.ImportFormat = iImportFormat

        bx.MON_InvoiceAmount = nMON_InvoiceAmount
        bx.REF_Own = sREF_Own

        oFreetext = bx.Freetexts.Add("")
        ' The note text depends on the line kind: the own reference for STE, field 33 for INP, and
        ' "Pelvenor" for fixed-width lines.
        oFreetext.Text = sTempName

        If bReturnValue Then
            ' The account check runs only with an active profile, and its result sets
            ' iFilenameOut_ID.
            If bProfileInUse Then
                ' Check account nos.
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If ' If Me.bProfileInUse Then
        End If

        ' This read-ahead line becomes the caller's next input.
        If Not oFile.AtEndOfStream Then
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        Else
            sImportLineBuffer = vbNullString
        End If
        ' Anything under 50 characters is blanked, and so is a null buffer at end of stream, since
        ' its length is 0.
        If Len(sImportLineBuffer) < 50 Then
            sImportLineBuffer = ""
        End If
        ' This runs only after the single invoice has been added with its amount.
        AddInvoiceAmountOnPayment()
        ReadPelvenor_Scotland = sImportLineBuffer


    End Function
    ''' <summary>
    ''' The prefix is the first three characters and the account the last eight. Only prefixes 023,
    ''' 024 and 025 get a fixed string prepended; every other prefix returns the eight characters as
    ''' they are. For example "0231234567890" gives "373704" &amp; "34567890".
    ''' </summary>
    Private Function TelepayPlusExtractDebitAccount(ByVal sInString As String) As String
        Dim sPrefix As String
        Dim sE_Account As String
        sPrefix = Left(sInString, 3)
        sE_Account = Right(sInString, 8)
        Select Case sPrefix
            Case "021", "022" ' Kronor eller EUR
                TelepayPlusExtractDebitAccount = sE_Account
            Case "023" ' To sisters account
                TelepayPlusExtractDebitAccount = "373704" & sE_Account
            Case "024" ' To sisters account
                TelepayPlusExtractDebitAccount = "919" & sE_Account
            Case "025" ' To sisters account
                TelepayPlusExtractDebitAccount = "529090" & sE_Account
            Case "026"
                TelepayPlusExtractDebitAccount = sE_Account
            Case "027", "028", "029", "030"
                TelepayPlusExtractDebitAccount = sE_Account
            Case "031", "032", "033", "034", "035"
                TelepayPlusExtractDebitAccount = sE_Account
            Case "036"
                TelepayPlusExtractDebitAccount = sE_Account
            Case Else
                ' Telepay
                TelepayPlusExtractDebitAccount = sE_Account
        End Select

    End Function
#End Region

End Class
