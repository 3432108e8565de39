' Import readers on the partial Payment class, one per file format, each of which fills this
' payment's fields from the line held in sImportLineBuffer and adds its invoices through
' oInvoices.Add. The buffer is state shared with the rest of the class: each reader expects it to
' hold the first line of a payment on entry. On return, the buffer holds whatever line the reader
' stopped on, an empty string, or "ERROR" in one case. When a profile is in use, each reader calls
' CheckAccountNo after parsing to pick iFilenameOut_ID. Each then calls AddInvoiceAmountOnPayment
' once its invoices exist, so payment totals reflect the invoice amounts.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment
    ' Fra Group Payment type 4
    ' Fra BETFOR00
    ' Fra Telepay, BETFOR00 og Group_Payment
    ' Amounts etc
    ' Bank used, brancg, receiver country and error message

    ' Buffer for the import process

    Private Function ReadOPrivolorSingaporeSalary() As String
        ' Reads one comma-separated salary line into one payment with a single invoice, then reads
        ' ahead one record so the returned buffer holds the next line.
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bExitSub As Boolean
        Dim bFoundPayment As Boolean
        Dim sLine, sMON As String
        Dim sREF As String
        Dim bFileOpen, ret As Boolean

        bExitSub = False
        bCancel = False
        bFileOpen = False
        bFoundPayment = False

        If bExitSub = False Then
            bFoundPayment = True
            sFormatType = "OPrivolorSingaporeSalary "
            sPayType = "S"
            sPayCode = "203"

            'The date
            sLine = xDelim(sImportLineBuffer, ",", 1, "", "", "")
            ' Field 1 is read positionally, with characters 1-2 as day, 3-4 as month and 5-8 as
            ' year. A shorter or non-numeric field makes CInt throw.
            dDate_Payment = DateSerial(CInt(Mid(sLine, 5, 4)), CInt(Mid(sLine, 3, 2)), CInt(Mid(sLine, 1, 2)))

            sI_Account = Trim(xDelim(sImportLineBuffer, ",", 2, "", "", ""))

            sMON = LTrim(xDelim(sImportLineBuffer, ",", 3, "", "", ""))
            sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ",", 4, "", "", "")
            ' Field 4 is the only currency in the line, so invoice, account and transfer currency
            ' are all the same.
            sMON_AccountCurrency = sMON_InvoiceCurrency
            sMON_TransferCurrency = sMON_InvoiceCurrency

            sE_Name = Trim(xDelim(sImportLineBuffer, ",", 5, "", "", ""))
            sE_Account = Trim(xDelim(sImportLineBuffer, ",", 6, "", "", ""))
            sBANK_Name = Trim(xDelim(sImportLineBuffer, ",", 7, "", "", ""))
            eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.MEPS
            ' The branch number is fields 8 and 9 joined with no separator, each trimmed first.
            sBANK_BranchNo = Trim(xDelim(sImportLineBuffer, ",", 8, "", "", "")) & Trim(xDelim(sImportLineBuffer, ",", 9, "", "", ""))
            sI_Name = Trim(xDelim(sImportLineBuffer, ",", 12, "", "", ""))

            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.ImportFormat = iImportFormat
            ' The amount text keeps only its leading spaces trimmed, and conversion is left to
            ' ConvertToAmount.
            oInvoice.MON_InvoiceAmount = ConvertToAmount(sMON, "", ".,", True, False)

            oFreetext = oInvoice.Freetexts.Add("")
            sREF = Trim(xDelim(sImportLineBuffer, ",", 10, "", "", ""))
            oFreetext.Text = sREF

            oInvoice.REF_Own = Trim(xDelim(sImportLineBuffer, ",", 11, "", "", ""))
            ' An empty own reference in field 11 is stored as "-", so the invoice never carries a
            ' blank REF_Own.
            If Len(oInvoice.REF_Own) = 0 Then
                oInvoice.REF_Own = "-"
            End If

        End If


        If bFoundPayment = True Then
            If bProfileInUse = True Then
                ' The account and own reference must already be set above, because CheckAccountNo
                ' uses them to choose the output file.
                Me.iFilenameOut_ID = CheckAccountNo(Me.I_Account, Me.sREF_Own, oProfile, False)
            End If

        End If
        ' Reading ahead happens before the invoice totals are added, and this new line is what the
        ' function returns.
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False) 'Read a new record

        ' check if invoice amount is_ placed in original invoice amount;
        ret = AddInvoiceAmountOnPayment()

        ReadOPrivolorSingaporeSalary = sImportLineBuffer

    End Function
    Private Function ReadCydazoSG_Salary() As String
        ' Reads one fixed-width salary line. Payer account, payment date and reference come from
        ' oCargo rather than from the line itself.
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bExitSub As Boolean
        Dim bFoundPayment As Boolean
        Dim sMON As String
        Dim sREF As String
        Dim bFileOpen, ret As Boolean

        bExitSub = False
        bCancel = False
        bFileOpen = False
        bFoundPayment = False

        If bExitSub = False Then
            bFoundPayment = True
            sFormatType = "CydazoSG_Salary "
            sPayType = "S"
            sPayCode = "203"

            sI_Account = oCargo.I_Account
            dDate_Payment = StringToDate(oCargo.DATE_Payment)

            ' Characters 20-39 hold the name, which is not trimmed, so trailing spaces stay in
            ' sE_Name.
            sE_Name = Mid(sImportLineBuffer, 20, 20)
            sE_Account = Trim(Mid(sImportLineBuffer, 9, 11))
            eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.MEPS
            ' Characters 2-8 hold the branch number and characters 9-19 hold the trimmed receiver
            ' account.
            sBANK_BranchNo = Mid(sImportLineBuffer, 2, 7)

            sREF_Own = oCargo.REF

            sMON_TransferCurrency = "SGD"
            sMON_InvoiceCurrency = "SGD"
            sMON_AccountCurrency = "SGD"
            ' The currency is fixed to SGD with exchange rates of 100, so no conversion applies.
            nMON_AccountExchRate = 100
            nMON_LocalExchRate = 100

            sMON = LTrim(Mid(sImportLineBuffer, 42, 11))

            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.ImportFormat = iImportFormat
            ' Val reads characters 42-52 up to the first character it cannot parse. For example,
            ' "1500.25" gives 1500.25, but "1,500" gives 1.
            oInvoice.MON_InvoiceAmount = Val(sMON)

            oFreetext = oInvoice.Freetexts.Add("")
            sREF = oCargo.REF
            oFreetext.Text = sREF

            oInvoice.REF_Own = oCargo.REF
            If Len(oInvoice.REF_Own) = 0 Then
                oInvoice.REF_Own = "-"
            End If

        End If


        If bFoundPayment = True Then
            If bProfileInUse = True Then
                Me.iFilenameOut_ID = CheckAccountNo(Me.I_Account, Me.sREF_Own, oProfile, False)
            End If

        End If
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False) 'Read a new record
        ' A following line that starts with "9" ends the payments, so the buffer is cleared and
        ' the function returns an empty string instead of that line.
        If Left$(sImportLineBuffer, 1) = "9" Then
            sImportLineBuffer = ""
        End If

        ' check if invoice amount is_ placed in original invoice amount;
        ret = AddInvoiceAmountOnPayment()

        ReadCydazoSG_Salary = sImportLineBuffer

    End Function

    Private Function norlelinReadOneTimeFormat() As String
        ' Reads one semicolon-separated record of name, address, zip and city. A bad zip stops the
        ' whole import.
        Dim oInvoice As Invoice
        Dim bExitSub As Boolean
        Dim bFoundPayment As Boolean
        Dim bFoundRecord As Boolean
        Dim bError As Boolean
        Dim bPostSalaryAccount As Boolean
        Dim bZipOK As Boolean
        Dim ret As Boolean
        Dim sREF As String = ""

        bExitSub = False
        bError = False

        Do
            bFoundRecord = False
            bFoundPayment = False

            If Not bExitSub Then
                sFormatType = "OneTimeRecord"
                sPayType = "D"

                sE_Name = xDelim(sImportLineBuffer, ";", 1, "", "", "")
                sE_Adr1 = xDelim(sImportLineBuffer, ";", 2, "", "", "")
                ' sE_Adr2 is not read from this line; a value left from before is cleared when it
                ' starts with a tab.
                If Left(sE_Adr2, 1) = vbTab Then
                    sE_Adr2 = ""
                End If
                sE_Zip = Trim(xDelim(sImportLineBuffer, ";", 3, "", "", ""))
                sE_City = xDelim(sImportLineBuffer, ";", 4, "", "", "")

                bZipOK = False
                If IsNumeric(sE_Zip) Then
                    bZipOK = True
                End If
                ' A 4-character zip passes. A 3- or 2-character zip passes only when the city
                ' starts with "OSL", after being left-padded with zeros, so "150" with "Oslo"
                ' becomes "0150". Any other length fails.
                If Len(sE_Zip) = 4 Then
                    bZipOK = True
                ElseIf Len(sE_Zip) = 3 And UCase(Left(sE_City, 3)) = "OSL" Then
                    sE_Zip = "0" & sE_Zip
                    bZipOK = True
                ElseIf Len(sE_Zip) = 2 And UCase(Left(sE_City, 3)) = "OSL" Then
                    sE_Zip = "00" & sE_Zip
                    bZipOK = True
                Else
                    bZipOK = False
                End If

                If Not bZipOK Then
                    ' MsgBox waits for the user before import continues.
                    MsgBox("Feil i mottakers postnummer!" & vbCrLf & "Navn:      " & sE_Name & vbCrLf & "Postnr.:    " & sE_Zip & vbCrLf & vbCrLf & "Pelnovik avbrytes!", MsgBoxStyle.OkOnly, "Feil postnummer")
                    bError = True
                End If

                sMON_TransferCurrency = "NOK"
                sMON_InvoiceCurrency = "NOK"
                sMON_AccountCurrency = "NOK"
                nMON_AccountExchRate = 100
                nMON_LocalExchRate = 100

                ' The receiver account is always this fixed value, whatever the line contains.
                sE_Account = "00000000019"
                bPostSalaryAccount = False
                bFoundPayment = True
                bFoundRecord = True

                If bError Then
                    ' On a zip error, all remaining lines of the file are skipped and the buffer
                    ' is set to "ERROR", so the import ends instead of continuing with the next
                    ' record.
                    Do While Not oFile.AtEndOfStream
                        oFile.SkipLine()
                    Loop
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If
            Else
                Exit Do
            End If

            If bFoundPayment = True Then
                If bProfileInUse = True Then
                    Me.iFilenameOut_ID = CheckAccountNo(Me.I_Account, Me.sREF_Own, oProfile, False)
                End If
            End If

            If bFoundRecord = True Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.Unique_Id = sREF
                ' Setting bExitSub makes the next pass of the loop leave at the Else branch, so at
                ' most one invoice is added per call.
                bExitSub = True
            End If

            ' The loop also ends when the file is exhausted and the buffer is empty.
            If oFile.AtEndOfStream AndAlso sImportLineBuffer = "" Then
                Exit Do
            End If
        Loop

        ret = AddInvoiceAmountOnPayment()

        norlelinReadOneTimeFormat = sImportLineBuffer

    End Function
    Private Function ReadOneTimeFormat() As String
        ' Parses one payment from a free-text report by scanning lines for fixed labels and a
        ' fixed value-date line. It builds a single invoice whose amount and reference come from
        ' different lines.
        Dim oInvoice As Invoice
        Dim bExitSub As Boolean
        Dim bFoundPayment As Boolean
        Dim bFoundRecord As Boolean
        Dim bError As Boolean
        Dim bPostSalaryAccount As Boolean
        Dim ret As Boolean
        Dim sREF As String = ""

        bExitSub = False
        bError = False

        Do
            bFoundRecord = False
            bFoundPayment = False

            If Not bExitSub Then
                sFormatType = "OneTimeRecord"
                sPayType = "D"
                sI_Account = "95360565700"

                ' The second space-separated token, with dots removed, is first used as the
                ' amount. For example, "1.250,00" becomes "1250,00"; Val stops at the comma giving
                ' 1250, and multiplying by 100 stores 125000. sREF is overwritten later with the
                ' real reference.
                sREF = Replace(xDelim(sImportLineBuffer, " ", 2, "", "", ""), ".", "")
                nMON_InvoiceAmount = Val(sREF) * 100
                nMON_TransferredAmount = nMON_InvoiceAmount

                ' Tokens 3 to 5 are joined with single spaces to form the name.
                sE_Name = xDelim(sImportLineBuffer, " ", 3, "", "", "") & " " & xDelim(sImportLineBuffer, " ", 4, "", "", "") & " " & xDelim(sImportLineBuffer, " ", 5, "", "", "")

                dDate_Payment = StringToDate("20170403")

                If oFile.AtEndOfStream Then
                    sImportLineBuffer = ""
                    Exit Do
                End If

                ' This skips forward line by line, trimming each one, until a line starts with the
                ' fixed value-date header.
                Do While Left(sImportLineBuffer, 23) <> "Valuta dato: 03.04.2017"
                    sImportLineBuffer = Trim(ReadRecords.ReadGenericRecord(oFile, False))
                Loop

                If oFile.AtEndOfStream Then
                    sImportLineBuffer = ""
                    Exit Do
                End If

                If InStr(sImportLineBuffer, "Fra konto:") > 0 Then
                    ' The sender account is the last 13 characters of the "Fra konto:" line with
                    ' dots removed. For example, "1234.56.78901" becomes "12345678901".
                    sE_Account = Replace(Right(sImportLineBuffer, 13), ".", "")
                Else
                    sE_Account = ""
                End If

                ' The scan keeps taking the latest "Fra konto:" line. It stops at "Beløpet
                ' gjelder:", at a dashed separator, or when a line starts with the fixed date that
                ' opens the next entry.
                Do While Not oFile.AtEndOfStream
                    If InStr(sImportLineBuffer, "Fra konto:") > 0 Then
                        sE_Account = Replace(Right(sImportLineBuffer, 13), ".", "")
                    End If
                    If InStr(sImportLineBuffer, "Beløpet gjelder:") > 0 Then
                        Exit Do
                    End If
                    If Left(sImportLineBuffer, 20) = "--------------------" Then
                        Exit Do
                    End If
                    sImportLineBuffer = Trim(ReadRecords.ReadGenericRecord(oFile, False))
                    If Left(sImportLineBuffer, 10) = "03.04.2017" Then
                        Exit Do
                    End If
                Loop

                ' When the scan stopped before the next entry, the line after it may be the
                ' invoice table header. Only then, after a dashed line, is the reference taken
                ' from the first token of the table row.
                If Left(sImportLineBuffer, 10) <> "03.04.2017" Then
                    sImportLineBuffer = Trim(ReadRecords.ReadGenericRecord(oFile, False))
                    If InStr(sImportLineBuffer, "FAKTURANUMMER BELØP FAKTURADATO KUNDENUMMER") > 0 Then
                        sImportLineBuffer = Trim(ReadRecords.ReadGenericRecord(oFile, False))
                        If Left(sImportLineBuffer, 20) = "--------------------" Then
                            sImportLineBuffer = Trim(ReadRecords.ReadGenericRecord(oFile, False))
                            sREF = Trim(xDelim(sImportLineBuffer, " ", 1, "", "", ""))
                        End If
                    Else
                        ' Without an invoice table, the reference falls back to a fixed all-nines
                        ' value.
                        sREF = "99999999999"
                    End If
                Else
                    sREF = "99999999999"
                End If

                If oFile.AtEndOfStream Then
                    sImportLineBuffer = ""
                    Exit Do
                End If

                ' This advances to the line that starts the next entry, so the buffer is left
                ' pointing at it for the next call.
                Do While Not oFile.AtEndOfStream
                    If Left(sImportLineBuffer, 10) = "03.04.2017" Then
                        Exit Do
                    End If
                    sImportLineBuffer = Trim(ReadRecords.ReadGenericRecord(oFile, False))
                Loop

                If IsNumeric(sImportLineBuffer) Then
                    sREF_Bank1 = sImportLineBuffer
                End If

                ' If the earlier loop ended at end of file without finding the date, this reads
                ' again and leaves the buffer empty once the stream is exhausted.
                Do
                    If Left(sImportLineBuffer, 10) = "03.04.2017" Then
                        Exit Do
                    End If
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                    If oFile.AtEndOfStream Then
                        sImportLineBuffer = ""
                        Exit Do
                    End If
                Loop

                sMON_TransferCurrency = "NOK"
                sMON_InvoiceCurrency = "NOK"
                sMON_AccountCurrency = "NOK"
                nMON_AccountExchRate = 100
                nMON_LocalExchRate = 100

                bPostSalaryAccount = True
                bFoundPayment = True
                bFoundRecord = True
            Else
                Exit Do
            End If

            If bFoundPayment = True Then
                If bProfileInUse = True Then
                    Me.iFilenameOut_ID = CheckAccountNo(Me.I_Account, Me.sREF_Own, oProfile, False)
                End If
            End If

            If bFoundRecord = True Then
                ' The invoice gets the amount parsed from the first line and the reference found
                ' in the table, or the fallback.
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.Unique_Id = sREF
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                bExitSub = True
            End If

            ' The outer Do runs only once; it serves as a block that the Exit Do statements above
            ' can leave early.
            Exit Do
        Loop

        ret = AddInvoiceAmountOnPayment()

        ReadOneTimeFormat = sImportLineBuffer

    End Function
    Private Function ReadDnBTBUKIncoming() As String

        ' Reads fixed-width MT940-style records keyed by their first 8 characters. Only one
        ' "940SWI02" detail is taken per payment, and a "940SWI05" currency record ends the
        ' payment.
        Dim bx As Boolean
        Dim oInvoice As Invoice
        Dim bFoundPayment As Boolean
        Dim bExitSub As Boolean
        Dim bOK As Boolean
        Dim sDateValue As String
        Dim bFoundRecord As Boolean

        bExitSub = False
        bFoundPayment = False

        Do While True

            bFoundRecord = False

            Select Case Left$(sImportLineBuffer, 8)
                Case "940SWI02"
                    'Detail - kan være flere av disse
                    If bFoundPayment Then
                        bOK = False
                        bFoundRecord = False
                        bx = False
                        Exit Do
                    End If

                    sPayType = "I"
                    ' The pay code is derived from characters 119-122.
                    sPayCode = bbSetPayCode(Mid$(sImportLineBuffer, 119, 4), "", "MT940", True, "", "", valdeNia.BabelFiles.CountryName.Unknown, "", valdeNia.BabelFiles.Bank.No_Bank_Specified)
                    sFormatType = "DnBTBUKIncoming"

                    ' The account is the part of characters 42-76 up to and including the first
                    ' space, then trimmed. If there is no space, InStr gives 0 and the account is
                    ' empty.
                    sI_Account = Trim(Left$(Mid$(sImportLineBuffer, 42, 35), InStr(Mid$(sImportLineBuffer, 42, 35), " ")))
                    sDateValue = Mid$(sImportLineBuffer, 91, 6)
                    ' Characters 91-96 are YYMMDD and the century is fixed as 20.
                    dDATE_Value = DateSerial(CInt("20" & Mid$(sDateValue, 1, 2)), CInt(Mid$(sDateValue, 3, 2)), CInt(Mid$(sDateValue, 5, 2)))
                    sDateValue = Mid$(sImportLineBuffer, 97, 4)
                    ' Characters 97-100 are a booking date in MMDD form. "0000" means it is the
                    ' same as the value date.
                    If sDateValue = "0000" Then
                        dDate_Payment = dDATE_Value
                    Else
                        dDate_Payment = DateSerial(Year(Now()), CInt(Mid$(sDateValue, 1, 2)), CInt(Mid$(sDateValue, 3, 2)))
                        ' The booking date has no year, so the current year is assumed. If that
                        ' puts it more than one day in the future, the previous year is used; for
                        ' example, MMDD 1230 read in early January falls back to last December.
                        If dDate_Payment > System.DateTime.FromOADate(Now().ToOADate + 1) Then
                            dDate_Payment = DateSerial(Year(Now()) - 1, CInt(Mid$(sDateValue, 1, 2)), CInt(Mid$(sDateValue, 3, 2)))
                        End If
                    End If

                    ' Characters 141-156 and 80-87 hold the two bank references, and characters
                    ' 157-190 hold the trimmed payer name.
                    sREF_Bank1 = Mid$(sImportLineBuffer, 141, 16)
                    sREF_Bank2 = Mid$(sImportLineBuffer, 80, 8)
                    sE_Name = Trim$(Mid$(sImportLineBuffer, 157, 34))

                    bOK = True
                    bFoundRecord = True


                Case "940SWI05"
                    'Currencyrecord
                    sMON_InvoiceCurrency = Mid$(sImportLineBuffer, 98, 3)
                    sMON_TransferCurrency = Mid$(sImportLineBuffer, 98, 3)
                    sMON_AccountCurrency = Mid$(sImportLineBuffer, 98, 3)
                    sMON_OriginallyPaidCurrency = Mid$(sImportLineBuffer, 98, 3)
                    Exit Do

                Case Else
                    Exit Do

            End Select

            If bOK Then
                If bProfileInUse = True Then
                    Me.iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bx Then
                sImportLineBuffer = ReadRecords.ReadDnBTBUKIncomingRecord(oFile)
            End If

            If bFoundRecord Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                ' Invoice.Import consumes the detail line and returns the next unprocessed line.
                ' bFoundPayment then makes the next detail end this payment.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                bFoundPayment = True
            End If

            ' This stops at end of file even when the buffer still holds an unhandled line.
            If oFile.AtEndOfStream = True Then
                Exit Do
            End If

        Loop

        AddInvoiceAmountOnPayment()

        ' Transferred , original amount and accountamount the same
        nMON_TransferredAmount = nMON_InvoiceAmount
        ' These copies must follow AddInvoiceAmountOnPayment, because they take nMON_InvoiceAmount
        ' as the total it has just built.
        nMON_OriginallyPaidAmount = nMON_InvoiceAmount
        nMON_AccountAmount = nMON_InvoiceAmount

        ReadDnBTBUKIncoming = sImportLineBuffer

    End Function

End Class
