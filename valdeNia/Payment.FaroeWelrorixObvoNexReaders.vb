Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting
Imports valdeNia.BabelFiles

Partial Public Class Payment

    'INTERNAL
    'EXTERNAL
    ' 20 Jan 04: The 4 to switch from double-fields to fixlenght fields

    ''' <summary>
    ''' Parses one comma-separated line from sImportLineBuffer into this payment with one invoice
    ''' and one free text. Quoted fields may contain commas.
    ''' </summary>
    Private Function ReadFaroe_UK() As String

        Dim oFreetext As Freetext
        Dim oInvoice As Invoice
        Dim bx As Boolean
        Dim bSpecialStartMark As Boolean
        Dim bThreeTradeID As Boolean
        Dim oClient As valdeNia.Client
        Dim bAnotherTransaction As Boolean
        Dim iPos As Double
        Dim sDato As String

        bCancel = False
        bAnotherTransaction = False
        bx = True ' True if not clean end of file
        sFormatType = "Faroe_UK"

        ' first do a check for 'between invoices/payments' 

        sImportLineBuffer = Trim(sImportLineBuffer)
        ' More than 9 commas means at least 11 fields, so the line is the newer international
        ' layout. Fewer commas means an old BACS record with a different field order. For example,
        ' 10 commas gives 11 fields and takes this branch.
        If Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ",", "")) > 9 Then
            sI_Account = Trim(xDelim(sImportLineBuffer, ",", 2, Chr(34), "", ""))
            sBANK_SWIFTCode = Trim(xDelim(sImportLineBuffer, ",", 3, Chr(34), "", ""))
            If Not EmptyString(sBANK_SWIFTCode) Then eBANK_BranchType = BankBranchType.SWIFT
            sE_Account = Trim(xDelim(sImportLineBuffer, ",", 4, Chr(34), "", ""))
            sBANK_BranchNo = Replace(xDelim(sImportLineBuffer, ",", 5, Chr(34), "", ""), "-", "")
            sBANK_Name = xDelim(sImportLineBuffer, ",", 7, Chr(34), "", "")
            sBANK_Adr1 = xDelim(sImportLineBuffer, ",", 8, Chr(34), "", "")
            sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ",", 9, Chr(34), "", "")
            sMON_TransferCurrency = sMON_InvoiceCurrency
            nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ",", 10, Chr(34), "", ""), "", ".", True, False)
            sE_Name = Trim(xDelim(sImportLineBuffer, ",", 11, Chr(34), "", ""))
            '20SEP05
            '20APR05
            '07SEP05
            sDato = xDelim(sImportLineBuffer, ",", 13, Chr(34), "", "")
            'UPGRADE_WARNING: Mid has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
            If IsNumeric(Mid(sDato, 2, 1)) Then
                ' A two-digit day such as 20SEP05 puts the month at 3-5 and gives 20/09/2005. A
                ' one-digit day such as 7SEP05 puts the month at 2-4, and "0" & "7" keeps CInt
                ' valid. The year is always read as 20xx.
                dDate_Payment = DateSerial(CInt("20" & Right$(sDato, 2)), MonthFrom3Letters(Mid$(sDato, 3, 3)), CInt(Left$(sDato, 2)))
            Else
                dDate_Payment = DateSerial(CInt("20" & Right$(sDato, 2)), MonthFrom3Letters(Mid$(sDato, 2, 3)), CInt("0" & Left$(sDato, 1)))
            End If
            sREF_Own = sE_Name
            sPayType = "I"
            sPayCode = "150"
        Else
            ' old transaction records
            sI_Account = Trim(xDelim(sImportLineBuffer, ",", 2, Chr(34), "", ""))
            eBANK_BranchType = BankBranchType.SortCode
            sBANK_BranchNo = Replace(xDelim(sImportLineBuffer, ",", 3, Chr(34), "", ""), "-", "")
            sE_Account = Trim(xDelim(sImportLineBuffer, ",", 4, Chr(34), "", ""))
            nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ",", 6, Chr(34), "", ""), "", ".", True, False)
            sE_Name = Trim(xDelim(sImportLineBuffer, ",", 7, Chr(34), "", ""))
            '20SEP05
            '20APR05
            '07SEP05
            sDato = xDelim(sImportLineBuffer, ",", 9, Chr(34), "", "")
            'UPGRADE_WARNING: Mid has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
            If IsNumeric(Mid(sDato, 2, 1)) Then
                ' Same date rule as the new layout: DDMMMYY or DMMMYY, with the century fixed at
                ' 20.
                dDate_Payment = DateSerial(CInt("20" & Right$(sDato, 2)), MonthFrom3Letters(Mid$(sDato, 3, 3)), CInt(Left$(sDato, 2)))
            Else
                dDate_Payment = DateSerial(CInt("20" & Right$(sDato, 2)), MonthFrom3Letters(Mid$(sDato, 2, 3)), CInt("0" & Left$(sDato, 1)))
            End If
            ' Old-format accounts are left-padded with zeros to 8 digits, so 1234567 becomes
            ' 01234567.
            sE_Account = PadLeft(sE_Account, 8, "0")
            sREF_Own = sE_Name
            sPayType = "M"
            sPayCode = "200"
            sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ",", 5, Chr(34), "", "")
            sMON_TransferCurrency = sMON_InvoiceCurrency

            ' No exchangerates
            nMON_AccountExchRate = 100
            nMON_LocalExchRate = 100
            ' Old records are BACS only. Any other currency stops the import with error 30000 and
            ' the offending line.
            If sMON_InvoiceCurrency <> "GBP" Then
                Err.Raise(30000, "ReadFaroe_UK - Payment", "GBP is the only currency allowed for BACS !" & vbCrLf & sImportLineBuffer)
            End If
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''
        '' PARTLY COPIED FROM ReadFaroe_DK
        ''''''''''''''''''''''''''''''''''''''''''''''''
        ' This part of the function creates invoice, or amend on transaction
        ' for old transactions, there is only one per payment

        ' Add Invoice
        oInvoice = oInvoices.Add("")
        oInvoice.objFile = oFile
        oInvoice.VB_Profile = oProfile
        '08.12.2016
        oInvoice.ImportFormat = iImportFormat
        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
        oInvoice.REF_Own = sREF_Own

        ' Add FreeText
        oFreetext = oInvoice.Freetexts.Add("")
        ' The free text sits in field 12 for the new layout and field 8 for the old one.
        If sPayType = "I" Then
            oFreetext.Text = Trim(xDelim(sImportLineBuffer, ",", 12, Chr(34), "", ""))
        Else
            oFreetext.Text = Trim(xDelim(sImportLineBuffer, ",", 8, Chr(34), "", ""))
        End If

        '--------------------------------------------------------------------
        ' Check accountnumber for validity against clients i_account numbers
        If bx Then
            ' bx is always True here, so the check runs whenever a profile is in use.
            If bProfileInUse Then
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If


        'UPGRADE_WARNING: Test for the end of the file in a TextStream. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEDAF088CC7"'
        If Not oFile.AtEndOfStream Then

            ' Look-ahead: the next line is read now and returned, so the caller can decide what it
            ' starts.
            sImportLineBuffer = ReadGenericRecord(oFile, False)

        Else
            ' This line seems dangerous, since a OK transaction may end with end of file.
            ' A solution may be to put in a check at start, if buffer empty, fill it with first record

            ' Set sImport buffer to nothing, since we are going to read newone
            sImportLineBuffer = vbNullString
        End If

        ' "TRA," lines are cleared here, so the caller receives an empty buffer instead of that
        ' line.
        If Left(sImportLineBuffer, 4) = "TRA," Then
            ' Faroe has from 08 Feb 05 their own transaction file for debit card transactions
            sImportLineBuffer = ""
        End If

        AddInvoiceAmountOnPayment()

        ' Returns the look-ahead line. It is empty at end of file or after a "TRA," line.
        ReadFaroe_UK = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads advice lines until one invoice line has been parsed or the file ends. "Kontonr:" lines
    ''' only set the payer for the invoice lines that follow.
    ''' </summary>
    Private Function ReadWelrorixBil() As String
        Dim bx, bGoingUp As Boolean
        Dim oClient As valdeNia.Client
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As Freetext
        Dim sInvoiceNo, sDato As String
        Dim bAnotherTransaction, bInvoiceOnLine As Boolean ' true if you expect another line
        ' with separate payment for same client
        Dim nMultiplefactor As Integer
        Dim bNewCargoKontonr As Boolean
        Dim sWaitForParagrafBuffer As String
        Dim bSkipThisfile As Boolean
        Dim sOldImportline As String

        bCancel = False
        bAnotherTransaction = False
        bx = False ' True if not clean end of file
        sFormatType = "WelrorixBil"

        ' bx is set only at end of file, so the loop otherwise ends through the Exit Do below.
        Do While Not bx

            ' ADVICE - NORMALLY ONE LINE, BUT SOME COMES ON TWO LINES!
            ' 
            '          2031              .  27.10.04-   114,39-   114,39-                    
            '          2031              .  27.10.04-   176,00-   176,00-                    
            '                            .            --------------------------------------
            '                            .                --------------------------------------
            '                           .                   U/R     576,35-   576,35-   
            '

            ' Advicelines, one or more pr payment from Welrorix
            ' Alle advisene ligner meget på hinanden.
            ' I de fleste tilfælde må man se bagud (sE_Account og sE_Name) for at vide hvilken kunde der er tale.
            '30.11.2010 format changed
            '2. Linje er ikke tom
            'Skal kolonne 1 eller kolonne 2 være tom 
            '	1500			.   18.10.10-     283,45-        283,45-         
            '	1500			.   18.10.10-     136,95-        136,95-         

            If Left$(sImportLineBuffer, 8) = ("Kontonr:") Then
                ' Starter a new transfer
                sI_Account = oCargo.I_Account
                'UPGRADE_WARNING: Couldn't resolve default property of object sE_Account. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                sE_Account = Trim(Mid(sImportLineBuffer, 10, 7))
                ' Account and name are kept in oCargo because later invoice lines carry neither.
                ' They take them from oCargo, even across calls.
                oCargo.E_Account = sE_Account
                'UPGRADE_WARNING: Couldn't resolve default property of object sE_Name. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                sE_Name = Trim(Mid(sImportLineBuffer, 18, 30))
                oCargo.E_Name = sE_Name
                bInvoiceOnLine = True
                ' Avoid getting Invoiceno, date, amount
                bAnotherTransaction = False
            ElseIf Left$(sImportLineBuffer, 9) = (" Kontonr:") Then
                '30.11.2010 - New advice format
                ' Starter a new transfer
                sI_Account = oCargo.I_Account
                'UPGRADE_WARNING: Couldn't resolve default property of object sE_Account. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                sE_Account = Trim(Mid(sImportLineBuffer, 11, 7))
                oCargo.E_Account = sE_Account
                'UPGRADE_WARNING: Couldn't resolve default property of object sE_Name. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                sE_Name = Trim(Mid(sImportLineBuffer, 19, 30))
                oCargo.E_Name = sE_Name
                bInvoiceOnLine = True
                ' Avoid getting Invoiceno, date, amount
                bAnotherTransaction = False
            ElseIf InStr(sImportLineBuffer, ".") > 0 Then
                ' This is the line where you find invoiceno, date and amount

                '0 7 14 21     45    55    
                '1230             .  10.09.99-    240,00     240,00-

                '1 8 15 22      46    56    
                ' 1230             .  10.09.99-    240,00     240,00-

                'find right position of "." in sImportLinebuffer
                If Left(sImportLineBuffer, 1) = " " Then
                    ' Column positions below assume the layout with a leading space. Lines without
                    ' one are shifted one column left, so every Mid start is reduced by 1.
                    nMultiplefactor = 0
                Else
                    nMultiplefactor = -1
                End If

                ' Only a "." at column 55 (after the offset) marks an invoice line. Other lines
                ' containing "." skip this block and keep both flags as they were, such as
                ' separator lines and U/R total lines.
                If Mid(sImportLineBuffer, 55 + nMultiplefactor, 1) = "." Then
                    ' Invoicedate
                    sE_Account = oCargo.E_Account
                    sE_Name = oCargo.E_Name
                    sI_Account = oCargo.I_Account

                    oInvoice = oInvoices.Add("")
                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                    '08.12.2016
                    oInvoice.ImportFormat = iImportFormat
                    ' This format always carries NOK.
                    sMON_TransferCurrency = "NOK"
                    sMON_InvoiceCurrency = "NOK"

                    sDato = Mid(sImportLineBuffer, 14 + nMultiplefactor, 6)
                    ' DateSerial reads a two-digit year into 1930-2029, so 10 becomes 2010 and 99
                    ' becomes 1999.
                    dDate_Payment = DateSerial(CInt(Right(sDato, 2)), CInt(Mid(sDato, 3, 2)), CInt(Left(sDato, 2)))
                    ' The payment reference is the payer account from the "Kontonr:" line. The
                    ' invoice reference comes from columns 8-13.
                    sREF_Own = oCargo.E_Account
                    oInvoice.REF_Own = Trim(Mid(sImportLineBuffer, 8 + nMultiplefactor, 6))
                    oInvoice.MON_InvoiceAmount = ConvertToAmount(Trim(Mid(sImportLineBuffer, 45 + nMultiplefactor, 13)), "", ".", True, False)
                    ' A trailing "-" at column 58 keeps the parsed value. Any other character
                    ' flips its sign.
                    If Mid(sImportLineBuffer, 58 + nMultiplefactor, 1) = "-" Then
                        ' OK negative amount
                    Else
                        oInvoice.MON_InvoiceAmount = oInvoice.MON_InvoiceAmount * -1
                    End If
                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = Trim(Mid(sImportLineBuffer, 21 + nMultiplefactor, 6))

                    sPayType = "D"
                    sPayCode = "150"
                    bInvoiceOnLine = True
                    bAnotherTransaction = True
                End If

            Else
                bInvoiceOnLine = False
                bAnotherTransaction = False
            End If

            ' The account check runs for "Kontonr:" lines and invoice lines alike.
            If bInvoiceOnLine Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            Else
                bAnotherTransaction = bAnotherTransaction
            End If

            'UPGRADE_WARNING: Test for the end of the file in a TextStream. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEDAF088CC7"'
            If Not oFile.AtEndOfStream Then

                sImportLineBuffer = ReadGenericRecord(oFile, False)
            Else
                ' This line seems dangerous, since a OK transaction may end with end of file.
                ' A solution may be to put in a check at start, if buffer empty, fill it with first record

                ' Set sImport buffer to nothing, since we are going to read newone
                sImportLineBuffer = vbNullString
                bx = True
            End If

            ' Exit only after the line following an invoice line has been read. That line stays in
            ' the buffer for the next call, so each call yields one invoice line.
            If bAnotherTransaction Then
                Exit Do
            End If

        Loop

        AddInvoiceAmountOnPayment()

        ReadWelrorixBil = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Parses one fixed-length line into a payment with one invoice. The line length decides which
    ''' of the two layouts applies.
    ''' </summary>
    Private Function ReadObvoNex_UK() As String
        ' Read payment. This file originally only contained invoicedata
        ' Note: This function applies to a file with only one transaction in file.
        'Based on Faroe Bank, this file has Invoice and Payment on same line in file.

        Dim oFreetext As Freetext
        Dim oInvoice As Invoice
        Dim bx As Boolean
        Dim bSpecialStartMark As Boolean
        Dim bThreeTradeID As Boolean
        Dim oClient As valdeNia.Client
        Dim bAnotherTransaction As Boolean
        Dim iPos As Double
        Dim sREF As String
        Dim oPayment As Payment

        bCancel = False
        bAnotherTransaction = True
        bx = False ' True if not clean end of file
        sFormatType = "ObvoNex_UK"

        ' first do a check for 'between invoices/payments'

        sImportLineBuffer = Trim(sImportLineBuffer)
        ' The length is measured after Trim, so trailing blanks do not count. Anything under 103
        ' characters is the short GBP BACS record, and longer lines are the full fixed-length
        ' layout.
        If Len(sImportLineBuffer) < 103 Then
            '** this is the case where there is only a 50 character record ***
            'There is always only one payment record ( H(1), T(Payments and Invoice(s)), B(2), Z(1)

            bAnotherTransaction = True
            sFormatType = "ObvoNex_UK"
            sPayType = "M"
            sPayCode = "200"
            eBANK_BranchType = BankBranchType.SortCode
            sMON_TransferCurrency = "GBP"
            sMON_InvoiceCurrency = "GBP"
            sMON_AccountCurrency = "GBP"

            ' No exchangerates
            nMON_AccountExchRate = 100
            nMON_LocalExchRate = 100

            sBANK_BranchNo = Trim(Replace(Mid(sImportLineBuffer, 1, 6), "-", ""))
            sE_Account = Mid(sImportLineBuffer, 7, 8)
            sE_Name = Mid(sImportLineBuffer, 83, 16)
            ' The amount is in minor units, so 12345 becomes 123.45.
            nMON_InvoiceAmount = ConvertToAmount(Mid(sImportLineBuffer, 32, 15), "", ".", True, False) / 100
            ' The short record carries no date, so the payment date is derived from today rather
            ' than from the file.
            dDate_Payment = GetBankday(Today, "GB", 2)
            sI_Account = Mid(sImportLineBuffer, 24, 8)
            sREF_Own = Mid(sImportLineBuffer, 75, 8)


            sREF = Trim(Mid(sImportLineBuffer, 47, 28))
            bSpecialStartMark = True
        Else
            'This is the case of currently understood record set (as above Payment, Invoice, Invoice ...)
            'The class read only with one payment (unnecessary loops retained) nevertheless records model are H, (T1,T2..Tn), B, Z
            '      H,T1,T2, ... TN,B,Z,
            sI_Account = Trim(Mid(sImportLineBuffer, 210, 18))

            sMON_TransferCurrency = Trim(Mid(sImportLineBuffer, 127, 3))
            sMON_InvoiceCurrency = sMON_TransferCurrency

            MON_InvoiceAmount = ConvertToAmount(Trim(Mid(sImportLineBuffer, 112, 15)), "", ".", True, False)
            ' Today's date with no time part. The long record carries no payment date.
            dDate_Payment = DateSerial(Year(Now), Month(Now), Day(Now))

            sE_Account = Trim(Mid(sImportLineBuffer, 29, 30))
            sE_Name = Trim(Mid(sImportLineBuffer, 1, 28))

            sBANK_SWIFTCode = Trim(Mid(sImportLineBuffer, 60, 11))
            If Not EmptyString(sBANK_SWIFTCode) Then eBANK_BranchType = BankBranchType.SWIFT
            sBANK_CountryCode = Mid(sImportLineBuffer, 318, 2)
            ' A country code at 318-319 makes this an international payment with a beneficiary
            ' address. Without one it is a BACS payment routed by the sort code at 71-76.
            If Not EmptyString(sBANK_CountryCode) Then
                ' Treat this payment as an IBAN-payment, not as a BACS payment!
                sPayType = "I"
                sE_Adr1 = Trim(Mid(sImportLineBuffer, 283, 35))
            Else
                sPayType = "M"
                sBANK_BranchNo = Mid(sImportLineBuffer, 71, 6)
                eBANK_BranchType = BankBranchType.SortCode
            End If
            sBANK_Name = Trim(Mid(sImportLineBuffer, 83, 28))
            sREF_Own = sE_Name
            sPayCode = "150"

            sREF = Trim(Mid(sImportLineBuffer, 142, 68))
        End If
        ''''''''''''''''''''''''''''''''''''''''''''''''
        '' PARTLY COPIED FROM ReadFaroe_DK
        ''''''''''''''''''''''''''''''''''''''''''''''''
        ' This part of the function creates invoice, or amend on transaction
        ' for old transactions, there is only one per payment

        ' Add Invoice
        oInvoice = oInvoices.Add("")
        oInvoice.objFile = oFile
        oInvoice.VB_Profile = oProfile
        '08.12.2016
        oInvoice.ImportFormat = iImportFormat
        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
        oInvoice.REF_Own = sREF_Own

        ' Add FreeText
        oFreetext = oInvoice.Freetexts.Add("")
        ' Free text is split into two entries: the first 40 characters, then the remainder. For
        ' example, a 68-character reference gives 40 + 28.
        oFreetext.Text = Left(sREF, 40)
        If Len(sREF) > 40 Then
            oFreetext = oInvoice.Freetexts.Add("")
            oFreetext.Text = Mid(sREF, 41)
        End If

        '--------------------------------------------------------------------
        ' Check accountnumber for validity against clients i_account numbers

        If bAnotherTransaction Then
            If bProfileInUse Then
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If


        'UPGRADE_WARNING: Test for the end of the file in a TextStream. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEDAF088CC7"'
        If Not oFile.AtEndOfStream Then

            ' Look-ahead read, returned to the caller. It is empty at end of file.
            sImportLineBuffer = ReadGenericRecord(oFile, False)

        Else
            ' This line seems dangerous, since a OK transaction may end with end of file.
            ' A solution may be to put in a check at start, if buffer empty, fill it with first record

            ' Set sImport buffer to nothing, since we are going to read newone
            sImportLineBuffer = vbNullString
        End If

        AddInvoiceAmountOnPayment()
        ReadObvoNex_UK = sImportLineBuffer

    End Function


End Class
