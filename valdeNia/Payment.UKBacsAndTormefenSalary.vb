' Turns one line of a payment import file into the current payment's fields, plus one invoice and
' one free-text entry. It handles two comma-separated UK layouts and one fixed-width Singapore
' salary layout. Each reader parses the line already held in the shared sImportLineBuffer, then
' reads the next record from oFile into that same buffer, rolls the invoice amounts into the
' payment through AddInvoiceAmountOnPayment and returns the new line. The caller must therefore
' load the first line before the first call and pass on what each call returns. Option Compare
' Text makes prefix tests such as the "EOF1" check case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.DataAccess
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Payment

    ''' <summary>
    ''' Handles two comma layouts told apart by their comma count: seven fields for a domestic
    ''' sort-code payment, otherwise the nine-field international layout with SWIFT code and
    ''' currency.
    ''' </summary>
    Private Function Read_LormemexAutomotive_BACS() As String

        'This is a GIRO file with one line per payment, each payment with transfer account and amount
        Dim sMON_InvoiceAmount As String
        Dim oInvoice As valdeNia.Invoice
        Dim oFreeText As valdeNia.Freetext
        Dim bCorrectFormat As Boolean
        Dim bFromBank As Boolean = False
        Dim bLastWasMatchingType As Boolean

        ' bFromBank is fixed False here, so bCorrectFormat always becomes True and the parse below
        ' always runs; bCancel is reset for this payment.
        bFromBank = False
        bCancel = False
        bLastWasMatchingType = False

        If Not bFromBank Then
            bCorrectFormat = True
        End If

        If bCorrectFormat = True Then

            sFormatType = "LormemexAutomotive_BACS"

            ' The comma count is the length lost by removing the commas.
            ' "123456,12345678,SMITH,87654321,10.50,240115,REF1" loses 6 characters and takes the
            ' domestic branch; any other count, including extra commas inside a field, falls to
            ' the international branch.
            If Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ",", "")) = 6 Then
                'Sort code, account, name, own account, amount, date, reference
                sPayType = "D"
                sPayCode = "150"
                ' The beneficiary name is cut to 18 characters and the own reference (field 7) to
                ' 16 below, while the invoice's own reference keeps the full field.
                sE_Name = Left(xDelim(sImportLineBuffer, ",", 3, "", "", ""), 18)
                sE_Account = xDelim(sImportLineBuffer, ",", 2, "", "", "")
                sI_Account = xDelim(sImportLineBuffer, ",", 4, "", "", "")
                eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                sBANK_BranchNo = xDelim(sImportLineBuffer, ",", 1, "", "", "")

                sREF_Own = Left(xDelim(sImportLineBuffer, ",", 7, "", "", ""), 16)

                sMON_TransferCurrency = "GBP"
                sMON_InvoiceCurrency = "GBP"
                sMON_AccountCurrency = "GBP"
                nMON_AccountExchRate = 100
                nMON_LocalExchRate = 100

                sMON_InvoiceAmount = xDelim(sImportLineBuffer, ",", 5, "", "", "")
                ' A six-character date is YYMMDD and gets "20" prefixed for StringToDate;
                ' otherwise it is read as YYDDD. For "24045" the code adds 45 days to 20240101,
                ' giving 15 February, and the OLE-date step subtracts one day, giving 14 February,
                ' the 45th day of the year.
                If Len(xDelim(sImportLineBuffer, ",", 6, "", "", "")) = 6 Then
                    dDate_Payment = StringToDate("20" & xDelim(sImportLineBuffer, ",", 6, "", "", ""))
                Else
                    'Date given as year and day number (YYDDD)
                    dDate_Payment = System.Date.FromOADate(DateAdd(DateInterval.Day, Val(Mid(xDelim(sImportLineBuffer, ",", 6, "", "", ""), 3, 3)), StringToDate("20" & Mid(xDelim(sImportLineBuffer, ",", 6, "", "", ""), 1, 2) & "0101")).ToOADate - 1)

                End If

                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                ' Val reads the leading numeric part with a dot as decimal separator, so "10.50"
                ' gives 10.5 and an empty field gives 0.
                oInvoice.MON_InvoiceAmount = Val(sMON_InvoiceAmount)
                oInvoice.REF_Own = xDelim(sImportLineBuffer, ",", 7, "", "", "")

                'Add creditinforefereance as freetext
                oFreeText = oInvoice.Freetexts.Add("")
                ' The free text repeats the reference cut to 16 characters, matching sREF_Own.
                oFreeText.Text = Left(xDelim(sImportLineBuffer, ",", 7, "", "", ""), 16)


            Else
                'Amount, account, SWIFT, name, address, own account, currency, date, reference

                sPayType = "I"
                sPayCode = "150"
                sE_Name = xDelim(sImportLineBuffer, ",", 4, "", "", "")
                sE_Adr1 = xDelim(sImportLineBuffer, ",", 5, "", "", "")
                sE_Account = xDelim(sImportLineBuffer, ",", 2, "", "", "")
                sBANK_SWIFTCode = xDelim(sImportLineBuffer, ",", 3, "", "", "")
                ' The branch type is only set when a SWIFT code is present; otherwise
                ' eBANK_BranchType keeps whatever value it already had.
                If Not EmptyString(sBANK_SWIFTCode) Then
                    eBANK_BranchType = BabelFiles.BankBranchType.SWIFT
                End If
                sI_Account = xDelim(sImportLineBuffer, ",", 6, "", "", "")

                sREF_Own = xDelim(sImportLineBuffer, ",", 9, "", "", "")

                'Set Currency0 and currency1
                sMON_TransferCurrency = xDelim(sImportLineBuffer, ",", 7, "", "", "")
                sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ",", 7, "", "", "")
                ' Transfer and invoice currency come from field 7 while the account currency stays
                ' GBP.
                sMON_AccountCurrency = "GBP"
                nMON_AccountExchRate = 100
                nMON_LocalExchRate = 100

                sMON_InvoiceAmount = xDelim(sImportLineBuffer, ",", 1, "", "", "")
                ' Same YYMMDD or YYDDD date handling as the domestic branch, reading field 8
                ' instead of field 6.
                If Len(xDelim(sImportLineBuffer, ",", 8, "", "", "")) = 6 Then
                    dDate_Payment = StringToDate("20" & xDelim(sImportLineBuffer, ",", 8, "", "", ""))
                Else
                    'Date given as year and day number (YYDDD)
                    dDate_Payment = System.Date.FromOADate(DateAdd(DateInterval.Day, Val(Mid(xDelim(sImportLineBuffer, ",", 8, "", "", ""), 3, 3)), StringToDate("20" & Mid(xDelim(sImportLineBuffer, ",", 8, "", "", ""), 1, 2) & "0101")).ToOADate - 1)

                End If

                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.MON_InvoiceAmount = Val(sMON_InvoiceAmount)
                oInvoice.REF_Own = xDelim(sImportLineBuffer, ",", 9, "", "", "")

                'Add creditinforefereance as freetext
                oFreeText = oInvoice.Freetexts.Add("")
                oFreeText.Text = xDelim(sImportLineBuffer, ",", 9, "", "", "")

            End If

        End If

        If bCorrectFormat Then
            If bProfileInUse Then
                ' With a profile in use, the debit account and sREF_Own are passed to
                ' CheckAccountNo and its result is kept as iFilenameOut_ID.
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        'Read next line from inputfile
        If Not oFile.AtEndOfStream Then
            'Read one line from the inputfile
            sImportLineBuffer = ReadGenericRecord(oFile, False)
            ' An EOF1 trailer record is turned into an empty buffer, so it is returned exactly as
            ' the end of the stream is.
            If Left(sImportLineBuffer, 4) = "EOF1" Then
                sImportLineBuffer = ""

            End If
        Else
            'End of file
            sImportLineBuffer = ""
        End If

        'Add the invoice amounts to the payment
        AddInvoiceAmountOnPayment()


        ' Returns the next line read, not the one just parsed.
        Read_LormemexAutomotive_BACS = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Handles three line kinds: quoted lines starting "S" (salary), quoted lines starting "B"
    ''' (deposit), and unquoted lines with the sort code first, which become "M" payments.
    ''' </summary>
    Private Function ReadSage_UK_Bacs() As String
        'This is a GIRO file with one line per payment, each payment with transfer account and amount
        Dim sMON_InvoiceAmount As String
        Dim oInvoice As valdeNia.Invoice
        Dim oFreeText As valdeNia.Freetext
        Dim bCorrectFormat As Boolean
        Dim bFromBank As Boolean = False
        Dim bLastWasMatchingType As Boolean

        bFromBank = False
        bCancel = False
        bLastWasMatchingType = False

        If Not bFromBank Then
            bCorrectFormat = True
        End If

        If bCorrectFormat = True Then

            sFormatType = "Sage_UK_Bacs"
            'The first column tells the kind of payment
            If Left(sImportLineBuffer, 4) = Chr(34) + "B" + Chr(34) + "," Then
                'Deposit
                sPayType = "D"
                ' Anything not starting with a quoted B is provisionally treated as salary; the
                ' unquoted branch below replaces these values.
                sPayCode = "150"
            Else
                'Salary
                sPayType = "S"
                sPayCode = "203"
                sREF_Own = "Salary"
            End If
            sImportLineBuffer = Trim(sImportLineBuffer)
            If Left(sImportLineBuffer, 4) = Chr(34) + "S" + Chr(34) + "," Or Left(sImportLineBuffer, 4) = Chr(34) + "B" + Chr(34) + "," Then
                ' S and B lines share the quoted layout; only the debit account and the date
                ' come from different places.
                If Left(sImportLineBuffer, 4) = Chr(34) + "S" + Chr(34) + "," Then
                    'Salary
                    sI_Account = xDelim(sImportLineBuffer, ",", 7, Chr(34), "", "")
                    ' An S line with an empty field 9 gets today's date; DateSerial rebuilds it
                    ' from year, month and day so no time of day is carried.
                    If EmptyString(xDelim(sImportLineBuffer, ",", 9, Chr(34), "", "")) Then
                        dDate_Payment = DateSerial(Year(Date.Today), Month(Date.Today), Day(Date.Today))
                    Else
                        dDate_Payment = StringToDate(xDelim(sImportLineBuffer, ",", 9, Chr(34), "", ""))
                    End If
                Else
                    'Deposit
                    sI_Account = oCargo.I_Account
                    'Use default date
                    DATE_Payment = VB6.Format(Date.Today, "YYYYMMDD")
                End If
                'Name, sort code, account, amount
                sE_Name = xDelim(sImportLineBuffer, ",", 2, Chr(34), "", "")
                sE_Account = xDelim(sImportLineBuffer, ",", 4, Chr(34), "", "")
                eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                ' Dashes are removed from the sort code, so "12-34-56" becomes "123456".
                sBANK_BranchNo = Replace(xDelim(sImportLineBuffer, ",", 3, Chr(34), "", ""), "-", "")
                sMON_InvoiceAmount = xDelim(sImportLineBuffer, ",", 5, Chr(34), "", "")
            Else
                ' Every line that is neither an S nor a B line takes its debit account from
                ' oCargo and today's date.
                sI_Account = oCargo.I_Account
                'Use default date
                DATE_Payment = VB6.Format(Date.Today, "YYYYMMDD")
                'Sort code, name, account, amount
                sE_Name = xDelim(sImportLineBuffer, ",", 2, "", "", "")
                sE_Account = xDelim(sImportLineBuffer, ",", 3, "", "", "")
                eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                sBANK_BranchNo = Replace(xDelim(sImportLineBuffer, ",", 1, "", "", ""), "-", "")
                sMON_InvoiceAmount = xDelim(sImportLineBuffer, ",", 4, "", "", "")
                ' The pay type, pay code and own reference set above are overwritten here for
                ' every line that is neither S nor B.
                sPayType = "M"
                sPayCode = "250"
                sREF_Own = "Payment"
            End If
            'Set Currency0 and currency1
            sMON_TransferCurrency = "GBP"
            sMON_InvoiceCurrency = "GBP"
            sMON_AccountCurrency = "GBP"
            nMON_AccountExchRate = 100
            nMON_LocalExchRate = 100

            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.ImportFormat = iImportFormat
            ' The amount goes through ConvertToAmount rather than Val as in the comma reader
            ' above.
            oInvoice.MON_InvoiceAmount = ConvertToAmount(sMON_InvoiceAmount, "", ".,", True, False)
            ' An S line gives "Salary" here and an unquoted line "Payment". A B line does not
            ' assign sREF_Own before this point, so the invoice takes whatever value the field
            ' already holds, and the "BACS" set below reaches only CheckAccountNo.
            oInvoice.REF_Own = sREF_Own

            'Add creditinforefereance as freetext
            oFreeText = oInvoice.Freetexts.Add("")
            ' S lines use field 6 as free text, with "Salary" when the field is empty.
            If Left(sImportLineBuffer, 4) = Chr(34) + "S" + Chr(34) + "," Then
                oFreeText.Text = Trim(xDelim(sImportLineBuffer, ",", 6, Chr(34), "", ""))
                If EmptyString(xDelim(sImportLineBuffer, ",", 6, Chr(34), "", "")) Then
                    oFreeText.Text = "Salary"
                End If
            ElseIf Left(sImportLineBuffer, 4) = Chr(34) + "B" + Chr(34) + "," Then
                oFreeText.Text = Trim(xDelim(sImportLineBuffer, ",", 6, Chr(34), "", ""))
                sREF_Own = "BACS"
            Else
                ' For unquoted lines an empty field 5 takes the free text from oCargo; a filled
                ' field 5 gives the literal "Payment", not the field's contents.
                If EmptyString(xDelim(sImportLineBuffer, ",", 5, "", "", "")) Then
                    oFreeText.Text = oCargo.FreeText
                Else
                    oFreeText.Text = "Payment"
                End If
            End If

            ' For this special setting, field 5 read with unquoted delimiting replaces the free
            ' text and also becomes the end-to-end reference, whatever the line kind.
            If oCargo.Special = "ICELAND_SEAFOOD_SALARY" Then
                oFreeText.Text = Trim(xDelim(sImportLineBuffer, ",", 5, "", "", ""))
                sREF_EndToEnd = Trim(xDelim(sImportLineBuffer, ",", 5, "", "", ""))
            End If

        End If

        If bCorrectFormat Then
            If bProfileInUse Then
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        'Read next line from inputfile
        If Not oFile.AtEndOfStream Then
            'Read one line from the inputfile
            sImportLineBuffer = ReadGenericRecord(oFile, False)

        Else
            'End of file
            sImportLineBuffer = ""
        End If


        'Add the invoice amounts to the payment
        AddInvoiceAmountOnPayment()


        ' Unlike the reader above, no EOF1 check is made, so a trailer line is returned as the
        ' next line.
        ReadSage_UK_Bacs = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Reads a fixed-width salary record by character position, with all amounts in SGD and the
    ''' beneficiary bank identified by a MEPS branch number.
    ''' </summary>
    Private Function ReadTormefenSingaporeSalary() As String
        'This is a GIRO file with one line per payment, each payment with transfer account and amount
        Dim oInvoice As valdeNia.Invoice
        Dim oFreeText As valdeNia.Freetext
        Dim bCorrectFormat As Boolean
        Dim bFromBank As Boolean = False
        Dim sAmount As String
        Dim bx As Boolean
        Dim sString As String

        bFromBank = False
        bCancel = False

        If Not bFromBank Then
            bCorrectFormat = True
        End If

        If bCorrectFormat Then
            sFormatType = "TormefenSingaporeSalary "

            sPayType = "S"
            sPayCode = "203"
            ' Positions are 1-based: the debit account sits in columns 90-99 and is trimmed.
            sI_Account = Trim(Mid(sImportLineBuffer, 90, 10))

            ' The date is DDMMYYYY at columns 123-130, so "15012024" there gives DateSerial(2024,
            ' 1, 15). CInt throws on non-numeric text, so a short or blank line stops here.
            dDate_Payment = DateSerial(CInt(Mid(sImportLineBuffer, 127, 4)), CInt(Mid(sImportLineBuffer, 125, 2)), CInt(Mid(sImportLineBuffer, 123, 2)))

            ' Name columns 13-32 are kept untrimmed; the account in columns 33-42 is trimmed and
            ' the branch number comes from columns 6-12.
            sE_Name = Mid(sImportLineBuffer, 13, 20)
            sE_Account = Trim(Mid(sImportLineBuffer, 33, 10))
            eBANK_BranchType = BabelFiles.BankBranchType.MEPS
            sBANK_BranchNo = Mid(sImportLineBuffer, 6, 7)

            'Set Currency0 and currency1
            sMON_TransferCurrency = "SGD"
            sMON_InvoiceCurrency = "SGD"
            sMON_AccountCurrency = "SGD"
            nMON_AccountExchRate = 100
            nMON_LocalExchRate = 100
            ' The amount is columns 43-54, left-trimmed before ConvertToAmount.
            sAmount = LTrim(Mid(sImportLineBuffer, 43, 12))
            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.ImportFormat = iImportFormat
            oInvoice.MON_InvoiceAmount = ConvertToAmount(sAmount, "", ".,", True, False)

            'Add creditinforefereance as freetext
            oFreeText = oInvoice.Freetexts.Add("")
            ' Columns 55-89, 35 characters, become the free text unchanged.
            sString = Mid(sImportLineBuffer, 55, 35)
            oFreeText.Text = sString

            ' Because sE_Name is not trimmed, a blank but padded name gives spaces rather than an
            ' empty string, so the "-" fallback applies only when Mid returns nothing.
            oInvoice.REF_Own = Left(sE_Name, 12)
            If Len(oInvoice.REF_Own) = 0 Then
                oInvoice.REF_Own = "-"
            End If
        End If

        If bCorrectFormat Then
            If bProfileInUse Then
                ' sREF_Own is not assigned in this reader, so the check uses the value the field
                ' already holds.
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        'Read next line from inputfile
        sImportLineBuffer = ReadGenericRecord(oFile, False)


        'Add the invoice amounts to the payment
        bx = AddInvoiceAmountOnPayment()

        ' The next record was read without an end-of-stream test, and that record is what is
        ' returned.
        ReadTormefenSingaporeSalary = sImportLineBuffer

    End Function

End Class
