' Parses one fixed-width payment record from the current import line into this Payment's fields,
' choosing the layout from the six-character record code at the start of sImportLineBuffer. Each
' record type fills the pay type and code, dates, currency, accounts, names and addresses, and
' bank data from fixed 1-based columns, where later positions often shift by a count field read
' earlier in the line. After parsing, the account may be matched against the profile to set
' iFilenameOut_ID, and one Invoice is created that reads the following lines and returns the first
' line it did not consume. That returned line becomes sImportLineBuffer, is handed back to the
' caller, and must already be loaded before this method is called. With Option Compare Text,
' string comparisons such as the record codes, "SE" and "SC" ignore case.
Option Compare Text
Option Strict Off
Option Explicit On
Imports valdeNia.BabelFiles
Imports Scripting

Partial Public Class Payment

    ''' <summary>
    ''' Returns the first line not consumed by this payment or its invoice. The loop runs at most
    ''' twice: the first pass parses the record and imports the invoice, and the second pass leaves
    ''' through the Else branch because bInvoiceImported is then True.
    ''' </summary>
    Private Function ReadMiderelDK_EDI() As String
        Dim bCheckAccount As Boolean
        Dim oInvoice As Invoice = Nothing
        Dim oAccount As Account = Nothing
        Dim bInvoiceImported As Boolean
        Dim bInvoiceDetail As Boolean
        Dim sDateString As String
        Dim iAddPayments As Short = 0
        Dim iAddAddresses As Short = 0
        Dim iNoOfNames As Short = 0

        ' Gate for the loop: once an invoice has been read, the next pass stops instead of parsing
        ' the following record as part of this payment.
        bInvoiceImported = False

        Do While True

            bInvoiceDetail = False

            If Not bInvoiceImported Then

                Select Case Left(sImportLineBuffer, 6)

                    Case "UBT033"
                        'Received payment

                        sPayType = "D"
                        sPayCode = "180"
                        sFormatType = "MiderelDK_EDI"

                        'Posting date
                        sDateString = Mid(sImportLineBuffer, 40, 8)
                        ' Mid returns an empty string only when the line ends before column 40, so
                        ' a short line takes today's date. Otherwise the eight characters are read
                        ' as YYYYMMDD: the first four give the year, characters 5 and 6 the month,
                        ' and the last two the day.
                        If Len(sDateString) = 0 Then
                            dDate_Payment = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.DateAndTime.Day(Now))
                        Else
                            dDate_Payment = DateSerial(CInt(Left(sDateString, 4)), CInt(Mid(sDateString, 5, 2)), CInt(Microsoft.VisualBasic.Right(sDateString, 2)))
                        End If

                        sMON_InvoiceCurrency = "DKK"
                        sI_Account = Mid(sImportLineBuffer, 11, 14)
                        sE_Account = Mid(sImportLineBuffer, 68, 14)

                        'Sender name and address
                        sE_Name = Mid(sImportLineBuffer, 181, 35)
                        sE_Adr1 = Mid(sImportLineBuffer, 216, 35)

                        ' When column 286 is blank, the segment at 251 holds zip and city, split
                        ' by a four-character numeric prefix. Otherwise 251 holds a second address
                        ' line, and zip and city start at 286.
                        If Trim(Mid(sImportLineBuffer, 286, 35)) = "" Then
                            ' If first 4 is numeric, then ZipCode
                            If IsNumeric(Mid(sImportLineBuffer, 251, 4)) Then
                                sE_Zip = Mid(sImportLineBuffer, 251, 4)
                                sE_City = Trim(Mid(sImportLineBuffer, 255, 31))
                            Else 'City only
                                sE_City = Trim(Mid(sImportLineBuffer, 251, 35))
                            End If
                        Else
                            ' Address line, then Zip and City
                            sE_Adr2 = Trim(Mid(sImportLineBuffer, 251, 35))
                            sE_Zip = Mid(sImportLineBuffer, 286, 4)
                            sE_City = Trim(Mid(sImportLineBuffer, 290, 31))
                        End If

                        sREF_Own = Mid(sImportLineBuffer, 48, 20)

                        ' Two-digit count of extra 35-character lines at column 321. The receiver
                        ' name starts after those lines, so a count of 2 places sI_Name at 395 and
                        ' sI_Adr1 at 430. Val yields 0 for a blank count.
                        iAddAddresses = CShort(Val(Mid(sImportLineBuffer, 321, 2)))
                        ' Set addresspointer to first address
                        sI_Name = Mid(sImportLineBuffer, 325 + iAddAddresses * 35, 35)
                        sI_Adr1 = Mid(sImportLineBuffer, 325 + (iAddAddresses + 1) * 35, 35)
                        sI_Adr2 = Mid(sImportLineBuffer, 325 + (iAddAddresses + 2) * 35, 35)
                        sI_Adr3 = Mid(sImportLineBuffer, 325 + (iAddAddresses + 3) * 35, 35)

                        bCheckAccount = True
                        bInvoiceDetail = True


                    Case "UBT043"
                        'Payment with receivers bank information

                        sPayType = "D"
                        sPayCode = "150"
                        sFormatType = "MiderelDK_EDI"

                        'Posting date
                        sDateString = Mid(sImportLineBuffer, 60, 8)
                        If Len(sDateString) = 0 Then
                            dDate_Payment = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.DateAndTime.Day(Now))
                        Else
                            dDate_Payment = DateSerial(CInt(Left(sDateString, 4)), CInt(Mid(sDateString, 5, 2)), CInt(Microsoft.VisualBasic.Right(sDateString, 2)))
                        End If
                        sMON_InvoiceCurrency = Mid(sImportLineBuffer, 118, 3)
                        sMON_TransferCurrency = sMON_InvoiceCurrency

                        ' Only digits are kept for the own account. The receiver account has its
                        ' hyphens removed, so "1234-5678" becomes "12345678". That length decides
                        ' the Swedish account type below.
                        sI_Account = KeepNumericsOnly(Mid(sImportLineBuffer, 11, 34))
                        sE_Account = Trim(Replace(Mid(sImportLineBuffer, 84, 34), "-", ""))

                        'Charges
                        Select Case Mid(sImportLineBuffer, 121, 1)
                            Case "N"
                                bMON_ChargeMeAbroad = False
                                bMON_ChargeMeDomestic = True
                            Case "A"
                                bMON_ChargeMeAbroad = True
                                bMON_ChargeMeDomestic = True
                            Case Else 'Default should be our customer
                                bMON_ChargeMeAbroad = False
                                bMON_ChargeMeDomestic = True
                        End Select

                        ' Bank / address on segment 1
                        iAddPayments = CShort(Val(Mid(sImportLineBuffer, 125, 2)))
                        If iAddPayments > 0 Then
                            sBANK_Name = Mid(sImportLineBuffer, 127, 35).Trim
                        End If
                        If iAddPayments > 1 Then
                            sBANK_Adr1 = Mid(sImportLineBuffer, 162, 35).Trim
                        End If
                        If iAddPayments > 2 Then
                            sBANK_Adr2 = Mid(sImportLineBuffer, 197, 35).Trim
                        End If
                        If iAddPayments > 3 Then
                            sBANK_Adr3 = Mid(sImportLineBuffer, 232, 35).Trim
                        End If
                        sBANK_SWIFTCode = Trim(Mid(sImportLineBuffer, 127 + iAddPayments * 35, 11))
                        'Country code from BIC
                        sBANK_CountryCode = Mid(sBANK_SWIFTCode, 5, 2)
                        If EmptyString(sBANK_CountryCode) Then
                            ' The profile is looked up through the I_Account property, not
                            ' sI_Account. Exit For leaves only the account loop, so the remaining
                            ' clients are still scanned, and a later match replaces the country
                            ' code. If SWIFTAddress gives no country, the account's debit country
                            ' code is used.
                            iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)

                            For Each oClient In oProfile.FileSetups(iFilenameOut_ID).Clients
                                For Each oAccount In oClient.Accounts
                                    If Trim(oAccount.Account) = sI_Account Then
                                        sBANK_CountryCode = Mid(oAccount.SWIFTAddress, 5, 2)
                                        If EmptyString(sBANK_CountryCode) Then
                                            sBANK_CountryCode = oAccount.DebitAccountCountryCode
                                        End If
                                        Exit For
                                    End If
                                Next oAccount
                            Next oClient
                        End If

                        ' Swedish receivers: BGABSESS and any other BIC mean Bankgiro, and
                        ' NDEASESS means PlusGiro. An account of more than 8 characters after
                        ' hyphen removal is always treated as a bank account, whatever the BIC.
                        If sBANK_CountryCode = "SE" Then
                            If sBANK_SWIFTCode = "BGABSESS" Then
                                E_AccountType = AccountType.SE_Bankgiro
                            ElseIf sBANK_SWIFTCode = "NDEASESS" Then
                                E_AccountType = AccountType.SE_PlusGiro
                            Else
                                E_AccountType = AccountType.SE_Bankgiro
                            End If
                            If Len(sE_Account) > 8 Then
                                E_AccountType = AccountType.SE_Bankaccount
                            End If
                        End If
                        ' British sort code sources, in order: a bank name prefixed "SC", then a
                        ' SWIFT field prefixed "SC", then a SWIFT field of exactly 6 digits. The
                        ' "SC" prefix is stripped from the stored branch number.
                        If sBANK_CountryCode = "GB" Then

                            If Left(sBANK_Name, 2) = "SC" Then
                                sBANK_BranchNo = Mid(sBANK_Name, 3)
                                eBANK_BranchType = BankBranchType.SortCode
                            ElseIf Not EmptyString(sBANK_SWIFTCode) Then
                                If Left(sBANK_SWIFTCode, 2) = "SC" Then
                                    sBANK_BranchNo = Mid(sBANK_SWIFTCode, 3)
                                    eBANK_BranchType = BankBranchType.SortCode
                                ElseIf Len(sBANK_SWIFTCode) = 6 And IsNumeric(sBANK_SWIFTCode) Then
                                    sBANK_BranchNo = sBANK_SWIFTCode
                                    eBANK_BranchType = BankBranchType.SortCode
                                End If
                            End If

                        End If

                        ' Name / address on segment 2, in lines of 35 chars.
                        iNoOfNames = CShort(Val(Mid(sImportLineBuffer, 138 + iAddPayments * 35, 2)))
                        If iNoOfNames > 0 Then
                            sE_Name = Mid(sImportLineBuffer, 140 + iAddPayments * 35, 35).Trim
                        End If
                        If iNoOfNames > 1 Then
                            sE_Adr1 = Mid(sImportLineBuffer, 175 + iAddPayments * 35, 35).Trim
                        End If
                        If iNoOfNames > 2 Then
                            sE_Adr2 = Trim(Mid(sImportLineBuffer, 210 + iAddPayments * 35, 35)).Trim
                        End If
                        If iNoOfNames > 3 Then
                            sE_Adr3 = Trim(Mid(sImportLineBuffer, 245 + iAddPayments * 35, 35)).Trim
                        End If

                        ' For this record the own reference is taken from columns 68 to 83, just
                        ' before the receiver account at column 84.
                        sREF_Own = Mid(sImportLineBuffer, 68, 16).Trim

                        bCheckAccount = True
                        bInvoiceDetail = True


                    Case "UBT045"
                        'Payment with free text

                        sPayType = "D"
                        sPayCode = "150"
                        sFormatType = "MiderelDK_EDI"

                        sI_Account = Mid(sImportLineBuffer, 11, 35).Trim
                        ' Val reads the 15-character amount up to its first non-numeric character
                        ' and yields 0 when the field is blank.
                        nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 46, 15))
                        sMON_InvoiceCurrency = Mid(sImportLineBuffer, 61, 3)
                        sMON_TransferCurrency = sMON_InvoiceCurrency

                        sDateString = Mid(sImportLineBuffer, 65, 8)
                        If Len(sDateString) = 0 Then
                            dDate_Payment = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.DateAndTime.Day(Now))
                        Else
                            dDate_Payment = DateSerial(CInt(Left(sDateString, 4)), CInt(Mid(sDateString, 5, 2)), CInt(Microsoft.VisualBasic.Right(sDateString, 2)))
                        End If
                        sREF_Own = Mid(sImportLineBuffer, 73, 20).Trim

                        sE_Account = Mid(sImportLineBuffer, 93, 35).Trim
                        sText_E_Statement = Mid(sImportLineBuffer, 132, 20).Trim

                        iNoOfNames = CShort(Val(Mid(sImportLineBuffer, 225, 2)))
                        sE_Name = Mid(sImportLineBuffer, 227, 35)
                        If iNoOfNames > 1 Then
                            sE_Adr1 = Mid(sImportLineBuffer, 262, 35).Trim
                        End If
                        If iNoOfNames > 2 Then
                            sE_Adr2 = Trim(Mid(sImportLineBuffer, 297, 35)).Trim
                        End If
                        If iNoOfNames > 3 Then
                            sE_Adr3 = Trim(Mid(sImportLineBuffer, 332, 35)).Trim
                        End If
                        ' Split Zip/City from E_Adr3
                        If IsNumeric(Microsoft.VisualBasic.Left(sE_Adr3, 4)) Then
                            sE_Zip = Microsoft.VisualBasic.Left(sE_Adr3, 4)
                            sE_City = Trim(Mid(sE_Adr3, 5, 31))
                        Else
                            sE_City = sE_Adr3
                        End If

                        bCheckAccount = True
                        bInvoiceDetail = True

                    Case "UBT046"
                        'Payment out, paycode from type of recipient

                        sPayType = "D"
                        ' "301" is the default. The two-character recipient type at column 103,
                        ' directly after the 10-character receiver account at 93, maps "01" to 311
                        ' and other listed codes to "3" plus the code.
                        sPayCode = "301"
                        Select Case Mid(sImportLineBuffer, 103, 2)
                            Case "01"
                                sPayCode = "311"
                            Case "04"
                                sPayCode = "304"
                            Case "15"
                                sPayCode = "315"
                            Case "71"
                                sPayCode = "371"
                            Case "73"
                                sPayCode = "373"
                            Case "75"
                                sPayCode = "375"
                            Case Else
                                sPayCode = "301"
                        End Select

                        sFormatType = "MiderelDK_EDI"

                        sI_Account = Mid(sImportLineBuffer, 11, 35).Trim
                        nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 46, 15))
                        sMON_InvoiceCurrency = Mid(sImportLineBuffer, 61, 3)
                        sMON_TransferCurrency = sMON_InvoiceCurrency
                        sDateString = Mid(sImportLineBuffer, 65, 8)
                        If Len(sDateString) = 0 Then
                            dDate_Payment = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.DateAndTime.Day(Now))
                        Else
                            dDate_Payment = DateSerial(CInt(Left(sDateString, 4)), CInt(Mid(sDateString, 5, 2)), CInt(Microsoft.VisualBasic.Right(sDateString, 2)))
                        End If
                        sREF_Own = Mid(sImportLineBuffer, 73, 20).Trim
                        sE_Account = Mid(sImportLineBuffer, 93, 10).Trim
                        ' The count of name lines sits at column 127, and the name lines follow
                        ' from 129 in 35-character steps.
                        iNoOfNames = CShort(Val(Mid(sImportLineBuffer, 127, 2)))

                        ' Receivers name and address
                        sE_Name = Mid(sImportLineBuffer, 129, 35).Trim
                        If iNoOfNames > 1 Then
                            sE_Adr1 = Mid(sImportLineBuffer, 164, 35).Trim
                        End If
                        If iNoOfNames > 2 Then
                            sE_Adr2 = Trim(Mid(sImportLineBuffer, 199, 35)).Trim
                        End If
                        If iNoOfNames > 3 Then
                            sE_Adr3 = Trim(Mid(sImportLineBuffer, 234, 35)).Trim
                        End If

                        ' Split Zip/City from E_Adr3
                        If IsNumeric(Microsoft.VisualBasic.Left(sE_Adr3, 4)) Then
                            sE_Zip = Microsoft.VisualBasic.Left(sE_Adr3, 4)
                            sE_City = Trim(Mid(sE_Adr3, 5, 31))
                        Else
                            sE_City = sE_Adr3
                        End If

                        bCheckAccount = True
                        bInvoiceDetail = True

                    Case "UBT049"
                        'Payment abroad

                        sPayType = "I"
                        sPayCode = "150"
                        sFormatType = "MiderelDK_EDI"
                        'Posting date
                        sDateString = Mid(sImportLineBuffer, 65, 8)
                        If Len(sDateString) = 0 Then
                            dDate_Payment = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.DateAndTime.Day(Now))
                        Else
                            dDate_Payment = DateSerial(CInt(Left(sDateString, 4)), CInt(Mid(sDateString, 5, 2)), CInt(Microsoft.VisualBasic.Right(sDateString, 2)))
                        End If
                        sMON_InvoiceCurrency = Mid(sImportLineBuffer, 61, 3)
                        sMON_TransferCurrency = sMON_InvoiceCurrency
                        sI_Account = Mid(sImportLineBuffer, 11, 14)
                        sE_Account = Trim(Mid(sImportLineBuffer, 134, 35))
                        ' Bank / address
                        sBANK_Name = Mid(sImportLineBuffer, 169, 35)
                        sBANK_Adr1 = Mid(sImportLineBuffer, 204, 35)
                        sBANK_Adr2 = Mid(sImportLineBuffer, 239, 35)
                        sBANK_Adr3 = Mid(sImportLineBuffer, 274, 35)
                        sBANK_CountryCode = Mid(sImportLineBuffer, 320, 2)
                        sBANK_SWIFTCode = Trim(Mid(sImportLineBuffer, 309, 11))

                        '   Segment 2
                        iNoOfNames = CShort(Val(Mid(sImportLineBuffer, 475, 2)))
                        sE_Name = Mid(sImportLineBuffer, 477, 35)
                        If iNoOfNames > 1 Then
                            sE_Adr1 = Mid(sImportLineBuffer, 512, 35)
                        End If
                        If iNoOfNames > 2 Then
                            sE_Adr2 = Trim(Mid(sImportLineBuffer, 547, 35))
                        End If
                        If iNoOfNames > 3 Then
                            sE_Adr3 = Trim(Mid(sImportLineBuffer, 582, 35))
                        End If

                        sREF_Own = Mid(sImportLineBuffer, 73, 20)

                        bCheckAccount = True
                        bInvoiceDetail = True

                    Case Else
                        ' An unknown record code is reported with error code "10010-007" and the
                        ' offending line. No flag is set, so no invoice is created from it.
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007", "", "", "", 0)

                End Select

            Else
                Exit Do
            End If

            ' bCheckAccount is never reset inside the loop. When a profile is in use,
            ' CheckAccountNo picks the output file setup from the own account and reference.
            If bCheckAccount Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If ' If bProfileInUse
            End If

            If bInvoiceDetail Then
                ' The invoice takes over the file, profile, import format and this payment's
                ' status code before it reads the detail lines. Import returns the first line it
                ' did not consume, and that line replaces the buffer.
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = Me.sStatusCode
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

                bInvoiceImported = True
                bInvoiceImported = True
            End If

            ' Stops at once when the file is exhausted and no pending line remains. Otherwise the
            ' next pass leaves through the Else branch.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then
                    Exit Do
                End If
            End If
        Loop

        ' Runs once, after this payment's invoice has been imported.
        AddInvoiceAmountOnPayment()

        Return sImportLineBuffer

    End Function

End Class
