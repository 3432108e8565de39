' Reads single payments from several bank and payroll import formats into the shared fields of
' Payment and into Invoice objects with Freetexts. Each reader starts from the line already held
' in sImportLineBuffer and reads further lines from oFile through ReadGenericRecord. It adds at
' most one invoice to oInvoices and, when a profile is in use, sets iFilenameOut_ID through
' CheckAccountNo. It then calls AddInvoiceAmountOnPayment and returns the buffer, so the caller
' gets the next line still to be processed. Option Compare Text makes the string comparisons here
' case-insensitive, including the Select Case tags and the "CONTRA" and "UTL1" tests.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment

    ' XOKNET 13.01.2012

    'Added 11.11.2012

    Private Function ReadMT942_Ralnebex() As String
        Dim bContinue As Boolean
        Dim sLine As String
        Dim bNewPayment, bEnd As Boolean
        Dim bLastInvoice As Boolean
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sTxt34F As String
        Dim sText As String
        'UPGRADE_WARNING: Couldn't resolve default property of object oInvoices.Add. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object oInvoice. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object oFreetext. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'

        bEnd = False
        bCancel = False

        ' Each pass dispatches on the three characters at column 9 of the buffered line. For the
        ' tags handled, the value is taken from a record after the tag line, at column 13 or
        ' later. The loop ends on a "20:" tag, after an invoice is added, or when the buffer is
        ' empty, so each call yields at most one invoice.
        Do While Not bEnd
            bLastInvoice = False

            sFormatType = "MT942_Ralnebex"
            bNewPayment = True
            bContinue = True
            ' This is set to True on every pass. Tags that don't reset it (34F and any tag falling
            ' to Case Else) therefore also add an invoice with the amount held so far and end the
            ' loop, because bContinue is also True for them.
            bLastInvoice = True
            sStatusCode = "02"

            Select Case Mid$(sImportLineBuffer, 9, 3)
                Case "13D"
                    ' ':13D:171012
                    sImportLineBuffer = ReadGenericRecord(oFile, False)
                    ' The date is built as "20" followed by yymmdd, so "171012" becomes "20171012"
                    ' before StringToDate.
                    dDate_Payment = StringToDate("20" & Mid$(sImportLineBuffer, 13, 6))

                    bContinue = True
                    bLastInvoice = False

                Case "20:"
                    ' ':20:20170628BGMAX
                    ' First line for each payment
                    bContinue = False
                    bLastInvoice = False
                    ' Exit Do skips the read at the end of the loop, so the ":20:" line stays in
                    ' sImportLineBuffer and reaches the caller as the first line of the next
                    ' payment.
                    Exit Do

                Case "25:"
                    sImportLineBuffer = ReadGenericRecord(oFile, False)
                    ' The account is everything from column 13 of the record after the tag line,
                    ' with spaces trimmed.
                    sI_Account = Trim$(Mid$(sImportLineBuffer, 13))
                    bContinue = True
                    bLastInvoice = False

                Case "28C"
                    ' ':28C:00000
                    sImportLineBuffer = ReadGenericRecord(oFile, False)
                    sREF_Bank2 = Trim$(Mid$(sImportLineBuffer, 13))
                    bContinue = True
                    bLastInvoice = False

                Case "34F"
                    ' ':34F:SEK16827,82

                Case "61:"
                    ' ':61:1711230323C16827,82NMSC2017112300000000
                    sImportLineBuffer = ReadGenericRecord(oFile, False)
                    bNewPayment = True
                    ' The dates come from the second record after the tag line; the first one read
                    ' is passed over.
                    sImportLineBuffer = ReadGenericRecord(oFile, False)
                    dDATE_Value = StringToDate("20" & Mid$(sImportLineBuffer, 13, 6))
                    ' The payment date joins the two-digit year at column 13 with the mmdd at
                    ' column 20. For example, year 17 and "1123" give 20171123.
                    dDate_Payment = StringToDate("20" & Mid$(sImportLineBuffer, 13, 2) & Mid$(sImportLineBuffer, 20, 4))

                    'Special handling over the turning of the year
                    ' Skal ikke være mer enn x dager - Size 16,32,50 days?
                    If DateDiff("d", dDATE_Value, dDate_Payment) > 50 Then
                        ' If the built payment date is more than 50 days after the value date, the
                        ' entry month and day are taken to belong to the year before. Str puts a
                        ' leading space before a positive number and Trim$ removes it. Example:
                        ' value 180105 and entry 1229 first give 20181229, which is 358 days
                        ' later, so it is rebuilt as 20171229.
                        dDate_Payment = StringToDate("20" & Trim$(Str(Val(Mid$(sImportLineBuffer, 13, 2)) - 1)) & Mid$(sImportLineBuffer, 20, 4))
                    End If

                    'Amount
                    If Mid$(sImportLineBuffer, 77, 1) = "D" Then
                        ' A deviation
                        bNewPayment = True
                        bContinue = True
                        bLastInvoice = False
                    Else
                        'OK
                        bNewPayment = False
                        ' Any character other than "D" at column 77 stores the amount below and
                        ' marks this as the last record, so an invoice is added once the 86 lines
                        ' are read. A "D" keeps reading and leaves nMON_InvoiceAmount unchanged.
                        bContinue = False
                        bLastInvoice = True
                    End If


                    'Find amount

                    sLine = Mid$(sImportLineBuffer, InStr(sImportLineBuffer, "#", CompareMethod.Text) + 1)
                    ' The amount is the text between the first and second '#'.
                    ' With no second '#' the length is -1 and Left$ throws.
                    sLine = Left$(sLine, InStr(sLine, "#", CompareMethod.Text) - 1)
                    ' The decimals are padded to two places: "16827," becomes "16827,00" and
                    ' "16827,8" becomes "16827,80".
                    If Right$(sLine, 1) = "," Then
                        sLine = sLine & "00"
                    ElseIf Mid$(sLine, Len(sLine) - 1, 1) = "," Then
                        sLine = sLine & "0"
                    End If

                    ' The amount is converted only when the column-77 test did not flag a
                    ' deviation. Otherwise nMON_InvoiceAmount keeps whatever value it held before.
                    If bNewPayment = True Then
                    Else
                        nMON_InvoiceAmount = CDbl(ConvertToAmount(sLine, vbNullString, ",", False, False))

                    End If

                    sImportLineBuffer = ReadGenericRecord(oFile, False)
                    ' '86' is already read, only in buffer

                    'XNET - 11.11.2012 - Changes MASSIVE to sREF_Bank1 due to the fact that this is used only as a free text on items
                    sREF_Bank1 = Mid(sImportLineBuffer, 32)

                    ' Read next record
                    sImportLineBuffer = ReadGenericRecord(oFile, False)

                    '86 Name

                    sE_Name = Mid$(sImportLineBuffer, 33)
                    ' This record decides the next step: a payment-level 86 text block, the
                    ' message trailer, or a line left for the next pass.
                    sImportLineBuffer = ReadGenericRecord(oFile, False)

                    ' 86Freetext
                    If Mid$(sImportLineBuffer, 13, 3) = "86:" Then
                        '  86 freetext on payment level
                        sImportLineBuffer = ReadGenericRecord(oFile, False)
                        ' sText takes the 86 text from column 13. It is later added to the invoice
                        ' as its own Freetext.
                        sText = Mid$(sImportLineBuffer, 13)

                        ' Read next record
                        sImportLineBuffer = ReadGenericRecord(oFile, False)
                        ' A record whose column 15 is not a colon is taken as a continuation line
                        ' and kept in sTxt34F, and reading goes on. A colon there means a new tag
                        ' starts, so bContinue is cleared. In both cases one more record is read
                        ' after this.
                        If Mid$(sImportLineBuffer, 15, 1) <> ":" Then
                            sTxt34F = Mid$(sImportLineBuffer, 13)
                            bContinue = True
                        Else
                            bContinue = False
                        End If
                        ' Read next record
                        sImportLineBuffer = ReadGenericRecord(oFile, False)

                    ElseIf InStr(sImportLineBuffer, "--------------------------- Message Trailer ------------------------", CompareMethod.Text) > 0 Then
                        'New 4. nov 2011
                        'Last record on file, but we have to check not empty
                        If nMON_InvoiceAmount > 0 Then
                            ' On the trailer, an invoice is added only if a positive amount was
                            ' stored. With a zero or negative amount, bLastInvoice is set False
                            ' and nothing is added.
                            bLastInvoice = True
                        Else
                            bLastInvoice = False
                        End If
                    ElseIf IsNumeric(Mid$(sImportLineBuffer, 13, 6)) And InStr(sImportLineBuffer, "#", CompareMethod.Text) > 0 Then
                        'Not processed by this function
                    End If

                Case Else
                    ' Not processed by this function

            End Select

            If bProfileInUse Then
                ' This runs on each pass of the loop, not only on the pass that adds an invoice.
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
            If bLastInvoice Then
                ' The two text locals hold values only when the 86 block was read. Each non-empty
                ' one becomes its own Freetext on the invoice.
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.REF_Bank = sREF_Bank1

                If Not EmptyString((sText)) Then
                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = sText
                End If
                If Not EmptyString((sTxt34F)) Then
                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = sTxt34F
                End If

                ' Ending here limits each call to one invoice, whatever lines follow.
                bEnd = True

            End If

            If bContinue Then
                ' At end of stream the buffer is emptied. That ends the loop below and is what the
                ' caller receives.
                If oFile.AtEndOfStream Then
                    sImportLineBuffer = ""
                Else
                    sImportLineBuffer = ReadGenericRecord(oFile, False)
                End If
            End If

            If sImportLineBuffer = vbNullString Then
                Exit Do
            End If
        Loop

        ' This runs however the loop ended, including when no invoice was added.
        AddInvoiceAmountOnPayment()

        Return sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads one fixed-width UK BACS record: sort code at columns 1-6, payee account 7-14, own
    ''' account 24-31, amount 36-46, text 47-64, reference 65-82 and name 83-98. Currencies are
    ''' fixed to GBP with exchange rates of 100. The payment date is computed by GetBankday from
    ''' today's date rather than read from the file. The loop makes one pass per call, since bFileOK
    ''' is set once the invoice is added.
    ''' </summary>
    Private Function Read_MelveNix_UK_BACS() As String
        Dim bLastInvoice As Boolean
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sLine As String
        Dim bNewPayment As Boolean

        Dim bContinue As Boolean
        'UPGRADE_WARNING: Couldn't resolve default property of object oInvoices.Add. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object oInvoice. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object oFreetext. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        Dim bx As Boolean
        Dim bFileOK As Boolean
        bFileOK = False


        Do While Not bFileOK

            bContinue = False
            bNewPayment = False
            ' A record with "CONTRA" at column 65 adds no invoice, and the buffer is not advanced,
            ' so that same line is returned to the caller.
            If Mid$(sImportLineBuffer, 65, 6) = "CONTRA" Then
                'Exit loop and function
                Exit Do
            End If

            bNewPayment = True
            bLastInvoice = True

            ' XokNET 07.02.2012 - Changed constants here and down with lowercase to compile in VB.NET
            sFormatType = "MelveNix"
            sPayType = "M"
            sPayCode = "200"
            eBANK_BranchType = BabelFiles.BankBranchType.SortCode '.SortCode
            sMON_TransferCurrency = "GBP"
            sMON_InvoiceCurrency = "GBP"
            sMON_AccountCurrency = "GBP"
            nMON_AccountExchRate = 100
            nMON_LocalExchRate = 100
            eBANK_BranchType = BabelFiles.BankBranchType.SortCode '.SortCode
            sE_Name = Mid$(sImportLineBuffer, 83, 16)
            sBANK_BranchNo = Mid$(sImportLineBuffer, 1, 6)
            sE_Account = Mid$(sImportLineBuffer, 7, 8)
            ' CDbl works on the raw 11 characters, so "00000012345" gives 12345 with no decimal
            ' point inserted. A non-numeric field throws here.
            nMON_InvoiceAmount = CDbl(Mid$(sImportLineBuffer, 36, 11))
            dDate_Payment = GetBankday(Date.Today, "GB", 2)

            sI_Account = Mid$(sImportLineBuffer, 24, 8)
            ' The own reference covers the same columns that are tested for "CONTRA" at the top of
            ' the loop.
            sREF_Own = Mid$(sImportLineBuffer, 65, 18)

            bContinue = True

            If bNewPayment Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bContinue Then

                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oFreetext = oInvoice.Freetexts.Add("")
                oFreetext.Text = Mid$(sImportLineBuffer, 47, 18)
                oInvoice.REF_Own = sREF_Own

                bFileOK = True
            End If

            If bLastInvoice Then
                If oFile.AtEndOfStream Then
                    sImportLineBuffer = ""
                Else
                    sImportLineBuffer = ReadGenericRecord(oFile, False)
                End If
            End If


            ' bFileOK already stops the loop after this pass. The next line, whether empty or
            ' starting with "UTL1", is what the caller receives.
            If EmptyString((sImportLineBuffer)) Or Left$(sImportLineBuffer, 4) = "UTL1" Then
                Exit Do
            End If
        Loop

        bx = AddInvoiceAmountOnPayment()


        Return sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads one UK payment line in either of two comma-separated layouts with double-quote text
    ''' qualifiers, chosen by whether the line begins with a quoted "B". Both layouts use GBP with
    ''' rates of 100 and produce one invoice with one Freetext per call. The next line is then read
    ''' into the buffer.
    ''' </summary>
    Private Function Read_Zaldenia_UK_BACS() As String
        Dim bLastInvoice As Boolean
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sLine As String
        Dim bNewPayment As Boolean

        Dim bContinue As Boolean
        'UPGRADE_WARNING: Couldn't resolve default property of object oInvoices.Add. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object oInvoice. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object oFreetext. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        Dim bx As Boolean
        Dim bFileOK As Boolean
        bFileOK = False


        Do While Not bFileOK

            bContinue = False
            bNewPayment = False

            bNewPayment = True
            bLastInvoice = True

            ' XokNET 07.02.2012 - Changed constants here and down with lowercase to compile in VB.NET
            sFormatType = "Zaldenia"
            sPayType = "M"
            sPayCode = "200"
            eBANK_BranchType = BabelFiles.BankBranchType.SortCode '.SortCode
            sMON_TransferCurrency = "GBP"
            sMON_InvoiceCurrency = "GBP"
            sMON_AccountCurrency = "GBP"
            nMON_AccountExchRate = 100
            nMON_LocalExchRate = 100
            eBANK_BranchType = BabelFiles.BankBranchType.SortCode '.SortCode
            ' In the quoted "B" layout, fields 2 to 6 hold name, sort code, account, amount and
            ' reference, and the reference also becomes the invoice text. The own account comes
            ' from oCargo, and the date comes from GetBankday on today's date.
            If Left(sImportLineBuffer, 3) = Chr(34) & "B" & Chr(34) Then
                ' Names are cut to 16 characters, the width of the MelveNix name field.
                sE_Name = Left(xDelim(sImportLineBuffer, ",", 2, Chr(34), "", ""), 16)
                sBANK_BranchNo = xDelim(sImportLineBuffer, ",", 3, Chr(34), "", "")

                sE_Account = xDelim(sImportLineBuffer, ",", 4, Chr(34), "", "")
                nMON_InvoiceAmount = CDbl(ConvertToAmount(xDelim(sImportLineBuffer, ",", 5, Chr(34), "", ""), "", ".,", True, False))
                dDate_Payment = GetBankday(Date.Today, "GB", 2)

                sI_Account = oCargo.I_Account
                sREF_Own = xDelim(sImportLineBuffer, ",", 6, Chr(34), "", "")

                bContinue = True
                If bNewPayment Then
                    If bProfileInUse Then
                        iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                    End If
                End If

                If bContinue Then

                    oInvoice = oInvoices.Add("")
                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                    oInvoice.ImportFormat = iImportFormat
                    oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = xDelim(sImportLineBuffer, ",", 6, Chr(34), "", "")

                    oInvoice.REF_Own = sREF_Own

                    bFileOK = True
                End If

            Else

                ' In the other layout, field 5 holds sort code and account together:
                ' "12345687654321" splits into "123456" and "87654321". Field 10 is the name,
                ' which is also used as own reference, and field 17 is the invoice text.
                sE_Name = Left(xDelim(sImportLineBuffer, ",", 10, Chr(34), "", ""), 16)
                sLine = xDelim(sImportLineBuffer, ",", 5, Chr(34), "", "")
                sBANK_BranchNo = Mid(sLine, 1, 6)
                sE_Account = Mid(sLine, 7, 8)
                nMON_InvoiceAmount = CDbl(ConvertToAmount(xDelim(sImportLineBuffer, ",", 6, Chr(34), "", ""), "", ".,", True, False))

                sLine = xDelim(sImportLineBuffer, ",", 7, Chr(34), "", "")
                If Not EmptyString((sLine)) Then
                    ' A date in field 7 written as ddmmyyyy is reordered to yyyymmdd before
                    ' GetBankday, so "25122019" becomes "20191225". An empty field falls back to
                    ' today.
                    dDate_Payment = GetBankday(StringToDate(Right(sLine, 4) & Mid(sLine, 3, 2) & Left(sLine, 2)), "GB", 2)
                Else
                    dDate_Payment = GetBankday(Date.Today, "GB", 2)
                End If
                sLine = xDelim(sImportLineBuffer, ",", 3, Chr(34), "", "")
                ' The own account is characters 7-14 of field 3.
                sI_Account = Mid(sLine, 7, 8)
                sREF_Own = sE_Name
                bContinue = True
                If bNewPayment Then
                    If bProfileInUse Then
                        iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                    End If
                End If

                If bContinue Then

                    oInvoice = oInvoices.Add("")
                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                    oInvoice.ImportFormat = iImportFormat
                    oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = xDelim(sImportLineBuffer, ",", 17, Chr(34), "", "")

                    oInvoice.REF_Own = sREF_Own

                    bFileOK = True
                End If
            End If

            If bLastInvoice Then
                If oFile.AtEndOfStream Then
                    sImportLineBuffer = ""
                Else
                    sImportLineBuffer = ReadGenericRecord(oFile, False)
                End If
            End If
            If EmptyString((sImportLineBuffer)) Then
                Exit Do
            End If
        Loop

        bx = AddInvoiceAmountOnPayment()


        Return sImportLineBuffer
    End Function
    ''' <summary>
    ''' Turns one fixed-width record into a payment in NOK with pay type "D" and code "649", one
    ''' invoice and one Freetext. It then reads the next record into the buffer. Unlike the other
    ''' readers, it has no loop.
    ''' </summary>
    Private Function ReadGivertelefon() As String
        Dim bNewPayment As Boolean
        Dim bEnd As Boolean
        Dim sLine As String
        Dim lStart As Integer
        Dim bContinue As Boolean

        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bLastInvoice As Boolean
        'UPGRADE_WARNING: Couldn't resolve default property of object oInvoices.Add. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object oInvoice. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object oFreetext. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'

        Dim bAlreadyFilledPayment As Boolean
        bLastInvoice = False
        bAlreadyFilledPayment = False
        sPayType = "D"
        sPayCode = "649"
        ' The date field is read as day, month and year at offsets 1, 4 and 7, so "08.10.2019"
        ' gives 8 October 2019. CInt throws if any part is not numeric.
        sLine = Mid$(sImportLineBuffer, 169, 10)
        '08.10.2019 (new format)
        dDate_Payment = DateSerial(CInt(Mid$(sLine, 7, 4)), CInt(Mid$(sLine, 4, 2)), CInt(Mid$(sLine, 1, 2)))
        dDATE_Value = dDate_Payment
        sFormatType = "Givertelefon"
        sLine = ""
        sLine = Trim$(Mid$(sImportLineBuffer, 9, 40))
        'Interchange name and firstname
        lStart = InStr(1, sLine, ",", CompareMethod.Text)
        If lStart > 0 Then
            sLine = Mid$(sLine, lStart + 2) & " " & Left$(sLine, lStart - 1)
        End If
        sE_Name = sLine
        sE_Adr1 = Trim$(Mid$(sImportLineBuffer, 79, 30))
        sE_Adr2 = Trim$(Mid$(sImportLineBuffer, 109, 30))
        ' Adr3 is taken from column 49, which lies ahead of the Adr1 and Adr2 columns 79 and 109.
        sE_Adr3 = Trim$(Mid$(sImportLineBuffer, 49, 30))
        sE_Zip = Trim$(Mid$(sImportLineBuffer, 139, 4))
        sI_Account = Trim$(Mid$(sImportLineBuffer, 247, 9))
        sE_Account = "" 'Just use the name
        ' Columns 179-193 serve as own reference on both payment and invoice, and also as the
        ' number in the "Tlfnr.: " freetext.
        sREF_Own = Trim$(Mid$(sImportLineBuffer, 179, 15))

        sMON_TransferCurrency = "NOK"
        sMON_InvoiceCurrency = "NOK"
        sMON_AccountCurrency = "NOK"
        nMON_AccountExchRate = 100
        nMON_LocalExchRate = 100

        If bProfileInUse Then
            iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
        End If
        oInvoice = oInvoices.Add("")
        oInvoice.objFile = oFile
        oInvoice.VB_Profile = oProfile
        oInvoice.ImportFormat = iImportFormat
        ' The trimmed 9 characters at column 154 are joined with the 2 at column 163 before Val,
        ' with no separator between them, so "      125" and "50" give 12550.
        oInvoice.MON_InvoiceAmount = Val(Trim$(Mid$(sImportLineBuffer, 154, 9)) & Trim$(Mid$(sImportLineBuffer, 154 + 9, 2)))
        oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
        oInvoice.REF_Own = Trim$(Mid$(sImportLineBuffer, 179, 15))

        oFreetext = oInvoice.Freetexts.Add("")
        oFreetext.Text = "Tlfnr.: " & Trim$(Mid$(sImportLineBuffer, 179, 15))
        bLastInvoice = True

        sImportLineBuffer = ReadGenericRecord(oFile, False)

        'Add the last payment
        AddInvoiceAmountOnPayment()
        ' These are set after AddInvoiceAmountOnPayment, so both take nMON_InvoiceAmount as that
        ' call leaves it. This function assigns that field no value of its own.
        nMON_TransferredAmount = nMON_InvoiceAmount
        nMON_OriginallyPaidAmount = nMON_InvoiceAmount

        Return sImportLineBuffer
    End Function
    ''' <summary>
    ''' Reads one unquoted comma-separated payroll line into a GBP payment with pay type "S", code
    ''' "203" and one invoice whose text is "Payroll". The payment date and own account come from
    ''' oCargo, not from the line.
    ''' </summary>
    Private Function ReadZalraVio_UK() As String
        Dim bLastInvoice As Boolean
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bAlphaAccount As Boolean
        Dim sLine As String
        Dim bNewPayment As Boolean

        Dim bContinue As Boolean
        'UPGRADE_WARNING: Couldn't resolve default property of object oInvoices.Add. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object oInvoice. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        'UPGRADE_WARNING: Couldn't resolve default property of object oFreetext. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'

        bNewPayment = False
        bCancel = False
        bContinue = False

        bLastInvoice = False
        bLastInvoice = True
        sFormatType = "ZalraVio_UK"
        sPayType = "S"
        sPayCode = "203"

        sREF_Own = "Salary"

        ' Trimming first keeps leading and trailing spaces out of the first and last fields.
        sImportLineBuffer = Trim(sImportLineBuffer)
        ' Read CSV
        sE_Name = xDelim(sImportLineBuffer, ",", 33, "", "", "")

        sE_Account = xDelim(sImportLineBuffer, ",", 31, "", "", "")

        eBANK_BranchType = BabelFiles.BankBranchType.SortCode '.SortCode
        ' Dashes are removed from the sort code, so "12-34-56" becomes "123456".
        sBANK_BranchNo = Replace(xDelim(sImportLineBuffer, ",", 25, "", "", ""), "-", "")
        dDate_Payment = StringToDate(oCargo.DATE_Payment)
        sI_Account = oCargo.I_Account

        ' from English
        nMON_InvoiceAmount = CDbl(ConvertToAmount(xDelim(sImportLineBuffer, ",", 17, "", "", ""), "", ".,", True, False))

        ' Field 8 replaces the "Salary" value set above as the own reference on payment and
        ' invoice.
        sREF_Own = xDelim(sImportLineBuffer, ",", 8, "", "", "")

        sMON_TransferCurrency = "GBP"
        sMON_InvoiceCurrency = "GBP"
        sMON_AccountCurrency = "GBP"
        nMON_AccountExchRate = 100
        nMON_LocalExchRate = 100


        oInvoice = oInvoices.Add("")
        oInvoice.objFile = oFile
        oInvoice.VB_Profile = oProfile
        oInvoice.ImportFormat = iImportFormat
        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
        oInvoice.REF_Own = sREF_Own
        oFreetext = oInvoice.Freetexts.Add("")
        oFreetext.Text = "Payroll"


        If bLastInvoice Then
            If bProfileInUse Then
                ' bLastInvoice is always True here, so the account check runs whenever a profile
                ' is in use. In this reader it comes after the invoice has been added.
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        'XNET - 11.11.2012 - Changed to read next from current buffer
        If Not oFile.AtEndOfStream Then
            sImportLineBuffer = ReadGenericRecord(oFile, False)
        Else
            ' At end of stream the buffer is set to Nothing rather than to an empty string, and
            ' that is what the caller receives.
            sImportLineBuffer = Nothing
        End If

        AddInvoiceAmountOnPayment()


        Return sImportLineBuffer

    End Function

End Class
