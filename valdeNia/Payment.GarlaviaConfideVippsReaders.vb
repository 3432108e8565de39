' Three Payment import readers each parse the current line in sImportLineBuffer into one or more
' invoices on this payment, then read ahead and return the next line so the caller can continue.
' The fixed-width reader handles a single 72-character record. The spreadsheet reader loops over
' rows until the stream ends, finding its columns through a semicolon-separated position list in
' oCargo.E_Name. The third reader takes one summary row, then skips ahead to the next row that has
' both an amount and a reference. All three fill shared Payment fields and call CheckAccountNo to
' set iFilenameOut_ID when bProfileInUse is set.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Linq
Imports System.IO
Imports valdeNia.BabelFiles
Partial Public Class Payment

    ''' <summary>
    ''' Parses one BACS record that the caller has already placed in sImportLineBuffer into at most
    ''' one invoice, then advances the buffer.
    ''' </summary>
    Private Function ReadGarlavia_BACS() As String

        Dim bExitSub As Boolean
        Dim oNotification As vbNotification
        Dim bFoundREF_Own As Boolean
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim sClientREF As String
        Dim oFreetext As Freetext
        Dim bPaymentExists As Boolean
        Dim nNoOfTransactions As Double
        Dim oBabelFile As BabelFile
        Dim bcstreamValue As MemoryStream
        Dim sLastPartOfFilename As String
        Dim oLocalProfile As Profile
        Dim oLocalProfiles As Profiles
        Dim sConvertedREF_Own As String
        Dim bOwnRefIsVismaKID As Boolean
        Dim bx As Boolean

        bExitSub = False
        bFoundREF_Own = False
        bPaymentExists = False
        sFormatType = "Garlavia_BACS"
        bCancel = False
        nNoOfTransactions = 0
        bx = True

        ' Only a line of exactly 72 characters is parsed. For any other length none of these
        ' fields are reassigned, and no invoice is created.
        If Len(sImportLineBuffer) = 72 Then

            sI_Account = oCargo.I_Account
            eBANK_BranchType = BabelFiles.BankBranchType.SortCode
            ' Fixed columns: 1-6 sort code, 7-14 account, 15-32 name, 33-44 amount, 65-72 payment
            ' date.
            sBANK_BranchNo = Trim$(Mid$(sImportLineBuffer, 1, 6))
            sE_Account = Trim$(Mid$(sImportLineBuffer, 7, 8))
            ' Short account numbers are zero-filled to eight digits, so "123456" becomes
            ' "00123456".
            sE_Account = PadLeft((sE_Account), 8, "0")
            sE_Name = Trim$(Mid$(sImportLineBuffer, 15, 18))
            nMON_InvoiceAmount = ConvertToAmount(Trim$(Mid(sImportLineBuffer, 33, 12)), "", ".", True, False)
            ' The date is read as DDMMYYYY, so "05032021" gives DateSerial(2021, 3, 5).
            ' Non-numeric text here makes CInt throw, which aborts the record.
            dDate_Payment = DateSerial(CInt(Right(Mid(sImportLineBuffer, 65, 8), 4)), CInt(Mid(Mid(sImportLineBuffer, 65, 8), 3, 2)), CInt(Left(Mid(sImportLineBuffer, 65, 8), 2)))
            ' The payer name also becomes the own reference, so CheckAccountNo below receives the
            ' name.
            sREF_Own = sE_Name
            sPayType = "S"
            sPayCode = "203"

            'Fixed values for Garlavia Finance 
            sMON_TransferCurrency = "GBP"
            sMON_InvoiceCurrency = "GBP"
            sMON_AccountCurrency = "GBP"
            nMON_AccountExchRate = 100
            nMON_LocalExchRate = 100

            'Create a new Invoice object
            oInvoice = oInvoices.Add("")               'Create a new invoice object
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.ImportFormat = iImportFormat

            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
            oInvoice.REF_Own = sREF_Own
            oFreetext = oInvoice.Freetexts.Add("")
            oFreetext.Text = "Garlavia Payroll"

        End If

        ' bx is set True above and never changed, so this check depends only on bProfileInUse. It
        ' runs even when the line was not 72 characters long.
        If bx = True Then
            If bProfileInUse = True Then
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If


        ' At end of stream the buffer is set to vbNullString, which tells the caller there are no
        ' more records.
        If Not oFile.AtEndOfStream = True Then
            sImportLineBuffer = ReadGenericRecord(oFile, False)
        Else
            'No more Import-lines
            sImportLineBuffer = vbNullString
        End If


        'Add the total invoiceamount, and add it on the payment
        AddInvoiceAmountOnPayment()

        ' The return value is the next unparsed line, not the line parsed here.
        ReadGarlavia_BACS = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads spreadsheet rows into one invoice each until the file is exhausted. Column numbers and
    ''' the date layout come from oCargo.E_Name rather than from fixed positions.
    ''' </summary>
    Private Function ReadConfide_Excel() As String

        Dim bSavePayment As Boolean
        Dim oInvoice As Invoice
        Dim sInvoiceNo As String
        Dim sExtractedAmount As String
        Dim sClientNo As String
        Dim oFreetext As Freetext
        Dim sDate_PaymentExpected As String
        Dim sCustomerNo As String
        Dim sExtractedDate As String
        Dim sExtractedPart As String
        Dim sFormattedDate As String
        Dim sClientNo2 As String
        Dim eDateFormat As DateFormat
        Dim nDatePosition1, nDatePosition2, nDatePosition3 As Integer
        Dim nDateCompLen1, nDateCompLen2, nDateCompLen3 As Integer
        Dim sDatePart1, sDatePart2, sDatePart3, Sep As String
        Dim nSeparator As Integer
        Dim sArr() As String
        Dim nNumberOfDelimiters As Integer

        'New code 14.10.2019;
        'The Input file must have a delimiter. This delimiter can be a ; or a ,
        'I will count the numbers of possible delimiters. The delimiter with most occurences will be the one used
        'Some input can not be treated as comma-separated values. Therefore, count the delimiters, and use the one with most delimiters
        Dim sDelimiter As String = ";"
        ' Counts occurrences by length difference: for "a;b;c" the length is 5, and 3 once the
        ' semicolons are removed, so the count is 2.
        nNumberOfDelimiters = sImportLineBuffer.Length - sImportLineBuffer.Replace(sDelimiter, "").Length

        ' More than four semicolons keeps ";". Otherwise "," is used only if there are more than
        ' three commas, and ";" is the fallback.
        If nNumberOfDelimiters > 4 Then
            'Okay, use ";"

        Else
            sDelimiter = ","
            nNumberOfDelimiters = sImportLineBuffer.Length - sImportLineBuffer.Replace(sDelimiter, "").Length
            If nNumberOfDelimiters > 3 Then
                'Okay, use ","
            Else
                'Use default ";"
                sDelimiter = ";"
            End If

        End If
        '////////////////////////////////////////////////////////////////////////////
        'In these files the user may insert some columns in the import-file before saving as csv
        'This may cause unwanted columns to be inserted before the desired columns.
        'Woops!
        'To avoid future, and present, problems, the code must find where the different columns are located
        'First find the desired column-number in the import-file

        Dim nInvoiceNoPosition As Integer
        ' Each position is a 1-based column number, and 0 means the column is absent (every use
        ' checks > 0). An empty entry makes CInt throw before any row is read.
        Dim nAmountPosition As Integer
        Dim nDatePosition As Integer
        Dim nTextPosition As Integer
        Dim nMyField2Position As Integer
        Dim nCustomerNoPosition As Integer
        Dim nFromOriginalPositionPosition As Integer '25.05.2022
        Dim nMyField3Position As Integer
        Dim nUnique_IdPosition As Integer
        Dim sTmp As String

        'Invoice No
        nInvoiceNoPosition = CInt(xDelim(oCargo.E_Name, ";", 1, "", "", ""))
        'Amount, to populate MON_InvoiceAmount
        nAmountPosition = CInt(xDelim(oCargo.E_Name, ";", 2, "", "", ""))
        'Date, to populate MyField
        nDatePosition = CInt(xDelim(oCargo.E_Name, ";", 3, "", "", ""))
        'Text
        nTextPosition = CInt(xDelim(oCargo.E_Name, ";", 4, "", "", ""))
        'MyField2
        nMyField2Position = CInt(xDelim(oCargo.E_Name, ";", 5, "", "", ""))
        'Customer No
        nCustomerNoPosition = CInt(xDelim(oCargo.E_Name, ";", 6, "", "", ""))
        'From original Position, added to the text //25.05.2022
        nFromOriginalPositionPosition = CInt(xDelim(oCargo.E_Name, ";", 7, "", "", ""))
        'MyField3
        nMyField3Position = CInt(xDelim(oCargo.E_Name, ";", 8, "", "", ""))
        'Unique_Id, added to the text
        nUnique_IdPosition = CInt(xDelim(oCargo.E_Name, ";", 9, "", "", ""))
        'Dateformat of the date column
        sTmp = xDelim(oCargo.E_Name, ";", 10, "", "", "")

        ' Only the first separator found counts: "/", then ".", then "-". nSeparator is 1 when a
        ' separator is present, which shifts each later date part one character to the right.
        If InStr(sTmp, "/") > 0 Then
            Sep = "/"
            nSeparator = 1

        ElseIf InStr(sTmp, ".") > 0 Then
            Sep = "."
            nSeparator = 1

        ElseIf InStr(sTmp, "-") > 0 Then
            Sep = "-"
            nSeparator = 1

        Else
            Sep = ""
            nSeparator = 0

        End If

        ' With the separator removed, the pattern selects where year, month and day start. For
        ' "DD.MM.YYYY" the pattern is "DDMMYYYY": year at 5+1+1 = 7 (length 4), month at 3+1 = 4,
        ' day at 1. An unlisted pattern leaves every start at 0, and Mid rejects a zero start
        ' whenever a date column is configured.
        Select Case Replace(sTmp, Sep, "")

            Case "YYYYMMDD"
                nDatePosition1 = 1
                nDateCompLen1 = 4
                nDatePosition2 = 5 + nSeparator
                nDateCompLen2 = 2
                nDatePosition3 = 7 + nSeparator + nSeparator
                nDateCompLen3 = 2

            Case "YYYYDDMM"
                nDatePosition1 = 1
                nDateCompLen1 = 4
                nDatePosition2 = 7 + nSeparator + nSeparator
                nDateCompLen2 = 2
                nDatePosition3 = 5 + nSeparator
                nDateCompLen3 = 2

            Case "DDMMYYYY"
                nDatePosition1 = 5 + nSeparator + nSeparator
                nDateCompLen1 = 4
                nDatePosition2 = 3 + nSeparator
                nDateCompLen2 = 2
                nDatePosition3 = 1
                nDateCompLen3 = 2

            Case "MMDDYYYY"
                nDatePosition1 = 5 + nSeparator + nSeparator
                nDateCompLen1 = 4
                nDatePosition2 = 1
                nDateCompLen2 = 2
                nDatePosition3 = 3 + nSeparator
                nDateCompLen3 = 2

            Case "YYMMDD"
                nDatePosition1 = 1
                nDateCompLen1 = 2
                nDatePosition2 = 3 + nSeparator
                nDateCompLen2 = 2
                nDatePosition3 = 5 + nSeparator + nSeparator
                nDateCompLen3 = 2

            Case "YYDDMM"
                nDatePosition1 = 1
                nDateCompLen1 = 2
                nDatePosition2 = 5 + nSeparator + nSeparator
                nDateCompLen2 = 2
                nDatePosition3 = 3 + nSeparator
                nDateCompLen3 = 2

            Case "DDMMYY"
                nDatePosition1 = 5 + nSeparator + nSeparator
                nDateCompLen1 = 2
                nDatePosition2 = 3 + nSeparator
                nDateCompLen2 = 2
                nDatePosition3 = 1
                nDateCompLen3 = 2

            Case "MMDDYY"
                nDatePosition1 = 5 + nSeparator + nSeparator
                nDateCompLen1 = 2
                nDatePosition2 = 1
                nDateCompLen2 = 2
                nDatePosition3 = 3 + nSeparator
                nDateCompLen3 = 2

        End Select

        sPayType = "D"
        sPayCode = "150"

        'Loop until EOF
        Do While True
            ' Per-row state is reset so that text from the previous row cannot carry over.
            bSavePayment = False  'Set saveInvoice to False by default
            sInvoiceNo = ""
            sDate_PaymentExpected = ""
            sExtractedDate = ""
            sExtractedPart = ""
            sClientNo = ""

            'Create a new Invoice object
            oInvoice = oInvoices.Add("")               'Create a new invoice object
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.ImportFormat = iImportFormat


            If nInvoiceNoPosition > 0 Then
                oInvoice.InvoiceNo = xDelim(sImportLineBuffer, ";", nInvoiceNoPosition, "", "", "")
                sInvoiceNo = oInvoice.InvoiceNo
            Else
                'For some reason, there is no InvoiceNo

            End If

            If nAmountPosition > 0 Then
                oInvoice.MON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ";", nAmountPosition, "", "", ""), " .", ",", True, False)
                ' sInvoiceNo becomes the display text "<invoice> - <amount>" for the first
                ' free-text line. It is never written back to oInvoice.InvoiceNo.
                sInvoiceNo = sInvoiceNo & " - " & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, ".", ",")
            Else
                ' A missing amount column aborts the whole import, with the offending line in the
                ' message.
                Throw New Exception("Klarer ikke å finne beløp på linjen: " & vbCrLf & sImportLineBuffer)
            End If

            If nDatePosition > 0 Then
                sExtractedPart = xDelim(sImportLineBuffer, ";", nDatePosition, "", "", "")
                ' Two builds run in parallel: sExtractedDate as YYYYMMDD for validation, and
                ' sFormattedDate as DD.MM.YYYY for storage. Two-digit years get a "20" prefix.
                If nDateCompLen1 = 4 Then
                    sExtractedDate = Mid(sExtractedPart, nDatePosition1, nDateCompLen1)
                    sFormattedDate = sExtractedDate
                Else
                    sExtractedDate = "20" & Mid(sExtractedPart, nDatePosition1, nDateCompLen1)
                    sFormattedDate = sExtractedDate
                End If
                sExtractedDate = sExtractedDate & Mid(sExtractedPart, nDatePosition2, nDateCompLen2)
                sFormattedDate = Mid(sExtractedPart, nDatePosition2, nDateCompLen2) & "." & sFormattedDate
                sExtractedDate = sExtractedDate & Mid(sExtractedPart, nDatePosition3, nDateCompLen3)
                ' Trace for "05.03.21" with DD.MM.YY: year "21" becomes "2021", month is "03", day
                ' is "05". This gives "20210305" for the check and "05.03.2021" for MyField.
                sFormattedDate = Mid(sExtractedPart, nDatePosition3, nDateCompLen3) & "." & sFormattedDate
                ' An invalid date leaves MyField unset instead of failing the row.
                If StringContainsValidDate(sExtractedDate) Then
                    oInvoice.MyField = sFormattedDate
                End If
            End If

            ' Despite its name, sDate_PaymentExpected collects the second free-text line: the text
            ' column, then the original-position column, then Unique_Id, joined with " - ".
            If nTextPosition > 0 Then
                sExtractedPart = xDelim(sImportLineBuffer, ";", nTextPosition, "", "", "")
                If EmptyString(sExtractedPart) = False Then
                    sDate_PaymentExpected = sExtractedPart
                End If
            End If

            If nMyField2Position > 0 Then
                oInvoice.MyField2 = xDelim(sImportLineBuffer, ";", nMyField2Position, "", "", "")
            End If

            If nCustomerNoPosition > 0 Then
                oInvoice.CustomerNo = xDelim(sImportLineBuffer, ";", nCustomerNoPosition, "", "", "")
            End If

            '25.05.2022
            If nFromOriginalPositionPosition > 0 Then
                sExtractedPart = xDelim(sImportLineBuffer, ";", nFromOriginalPositionPosition, "", "", "")
                If EmptyString(sExtractedPart) = False Then
                    If EmptyString(sDate_PaymentExpected) = True Then
                        sDate_PaymentExpected = sExtractedPart
                    Else
                        sDate_PaymentExpected = sDate_PaymentExpected & " - " & sExtractedPart
                    End If
                End If
            End If

            If nMyField3Position > 0 Then
                oInvoice.MyField3 = xDelim(sImportLineBuffer, ";", nMyField3Position, "", "", "")
            End If

            '22.06.2021
            If nUnique_IdPosition > 0 Then
                oInvoice.Unique_Id = xDelim(sImportLineBuffer, ";", nUnique_IdPosition, "", "", "")
                ' The check-digit rewrite only happens on rows whose first field is exactly
                ' "Transaction Information". The rewritten id is also the one appended to the
                ' text.
                If xDelim(sImportLineBuffer, ";", 1, "", "", "") = "Transaction Information" Then
                    If EmptyString(oInvoice.Unique_Id) = False Then
                        'Replace the last digit with a new control digit (modulus 11)
                        oInvoice.Unique_Id = oInvoice.Unique_Id.Substring(0, oInvoice.Unique_Id.Length - 1) & AddCDV11digit(oInvoice.Unique_Id.Substring(0, oInvoice.Unique_Id.Length - 1))
                    End If
                End If
                If EmptyString(oInvoice.Unique_Id) = False Then
                    If EmptyString(sDate_PaymentExpected) = True Then
                        sDate_PaymentExpected = oInvoice.Unique_Id
                    Else
                        sDate_PaymentExpected = sDate_PaymentExpected & " - " & oInvoice.Unique_Id
                    End If
                End If
            End If

            oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount

            'Add the textline if not empty
            If EmptyString(sInvoiceNo) = False Then
                oFreetext = oInvoice.Freetexts.Add("")
                oFreetext.Text = sInvoiceNo
            End If
            If EmptyString(sDate_PaymentExpected) = False Then
                oFreetext = oInvoice.Freetexts.Add("")
                oFreetext.Text = sDate_PaymentExpected
            End If
            ' A row is rejected only when both InvoiceNo and Unique_Id are empty. The invoice has
            ' already been added to oInvoices when this exception is thrown.
            If EmptyString(oInvoice.InvoiceNo) = True Then
                '20.03.2022
                If EmptyString(oInvoice.Unique_Id) = True Then
                    Throw New Exception("Klarer ikke å finne referansenummer på linjen: " & vbCrLf & sImportLineBuffer)

                End If
            End If

            bSavePayment = True

            If bSavePayment = True Then
                If bProfileInUse = True Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            ' The next row comes from the worksheet oXLWSheet, while the end test below uses
            ' oFile.
            sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 50, 99999999)

            ' The loop ends only when oFile is at end of stream and the row just read is empty. A
            ' blank row before that point is still processed as an invoice.
            If oFile.AtEndOfStream = True Then
                If sImportLineBuffer = "" Then
                    Exit Do
                End If
            End If

        Loop

        'Add the total invoiceamount, and add it on the payment
        AddInvoiceAmountOnPayment()
        ' The payment's transferred amount is copied from the invoice total after
        ' AddInvoiceAmountOnPayment has computed it.
        nMON_TransferredAmount = nMON_InvoiceAmount

        ReadConfide_Excel = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Builds a single invoice from the current row, then reads forward to the next row that
    ''' carries both an amount (field 6) and a reference (field 11).
    ''' </summary>
    Private Function ReadVipps_Nets() As String

        Dim oInvoice As Invoice
        Dim sDelimiter As String = ";"
        Dim sExtractedDate As String
        Dim bSavePayment As Boolean
        Dim oFreetext As Freetext
        Dim nCount As Integer = 0


        nCount = 0
        sDelimiter = ";"
        sPayType = "D"
        sPayCode = "150"
        bSavePayment = False

        sExtractedDate = xDelim(sImportLineBuffer, sDelimiter, 2, "", "", "")
        ' Field 2 is taken as DD?MM?YYYY with any one-character separators. For example,
        ' "05.03.2021" is rearranged to "20210305" before StringToDate.
        dDate_Payment = StringToDate(Right(sExtractedDate, 4) & Mid(sExtractedDate, 4, 2) & Left(sExtractedDate, 2))
        sE_Name = "Vipps"
        sI_Account = "Vipps"

        'Create a new Invoice object
        oInvoice = oInvoices.Add("")               'Create a new invoice object
        oInvoice.objFile = oFile
        oInvoice.VB_Profile = oProfile
        oInvoice.ImportFormat = iImportFormat

        ' Field 11 is the transaction reference. It is stored as the invoice number and repeated
        ' in the free text.
        oInvoice.InvoiceNo = xDelim(sImportLineBuffer, sDelimiter, 11, "", "", "")
        oInvoice.MON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ";", 6, "", "", ""), " .", ",", True, False)
        oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
        ' Payment-level amounts are set directly here from this one invoice, since this reader
        ' does not call AddInvoiceAmountOnPayment.
        nMON_InvoiceAmount = oInvoice.MON_InvoiceAmount
        nMON_TransferredAmount = nMON_InvoiceAmount
        sMON_InvoiceCurrency = "NOK"
        sMON_TransferCurrency = "NOK"
        oFreetext = oInvoice.Freetexts.Add("")
        oFreetext.Text = "Transaksjonsreferanse " & oInvoice.InvoiceNo

        bSavePayment = True

        If bSavePayment = True Then
            If bProfileInUse = True Then
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 20, 99999999)

        ' Rows lacking field 6 or field 11 are skipped. The loop stops after 21 further reads, so
        ' the returned line may still lack them when the limit is reached.
        Do Until xDelim(sImportLineBuffer, ";", 6, "", "", "") <> "" And xDelim(sImportLineBuffer, ";", 11, "", "", "") <> ""

            nCount = nCount + 1
            sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 20, 99999999)
            If nCount > 20 Then
                Exit Do
            End If

        Loop

        ' Returns the row found by the skip loop, which becomes the current line for the next
        ' call.
        ReadVipps_Nets = sImportLineBuffer


    End Function

End Class
