' Reads one semicolon-delimited payment record from sImportLineBuffer into the Payment's fields:
' debit account, currency, dates, priority, charges, beneficiary, bank and correspondent bank,
' notification and references. It then derives a pay code and a pay type from those fields. On the
' first pass the same line is also handed to Invoice.Import, which returns the next line. Each
' later line is imported as a further invoice only while fields 1, 2, 3, 6 and 18 are all empty,
' and the first line that fills any of them stops the loop and stays in the buffer for the caller.
' Option Compare Text makes every string comparison here case-insensitive, so "urgent", "ben" or
' "sala" match as well.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles
Imports valdeNia.Tools
Imports valdeNia.DataLayer

Partial Public Class Payment

    ''' <summary>
    ''' Returns what is left in the buffer: the first line that belongs to a new payment,
    ''' vbNullString when input ran out, or "ERROR" after a cancel.
    ''' </summary>
    Private Function ReadDnBNOR_Connect_Test() As String
        Dim bFileStartFound As Boolean
        Dim bCreateInvoice As Boolean
        Dim oInvoice As Invoice
        Dim oClient As Client
        Dim oaccount As Account
        Dim sAccountIBAN As String
        Dim sCategoryPurpose As String
        ' bFileStartFound separates the payment's own line (first pass) from the continuation
        ' lines handled in the Else branch.
        bFileStartFound = False
        bCancel = False

        Do While True
            bCreateInvoice = False

            'Check on Transaction = new payment
            If Not bFileStartFound Then
                'ONLY ONE Line on each file-structure. The entire file
                sI_Account = Replace(Replace(xDelim(sImportLineBuffer, ";", 1, """", "", ""), " ", ""), ".", "")
                ' In field 2, both "0" and an empty value mean no cheque; any other value sends a
                ' cheque to the receiver.
                If xDelim(sImportLineBuffer, ";", 2, """", "", "") = "0" Or xDelim(sImportLineBuffer, ";", 2, """", "", "") = "" Then
                    eCheque = BabelFiles.ChequeType.noCheque
                Else
                    eCheque = BabelFiles.ChequeType.SendToReceiver
                End If
                sREF_Own = xDelim(sImportLineBuffer, ";", 3, """", "", "") 'Unique reference, combination of the sender and serial number that identifies every record

                sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ";", 5, """", "", "")
                sMON_TransferCurrency = sMON_InvoiceCurrency 'currency of account and payment is identical
                sMON_AccountCurrency = sMON_InvoiceCurrency
                ' The date is taken only when field 6 is exactly 8 characters: characters 1-4 give
                ' the year, 5-6 the month and 7-8 the day. Any other length leaves dDate_Payment
                ' unchanged.
                If Len(xDelim(sImportLineBuffer, ";", 6, """", "", "")) = 8 Then
                    dDate_Payment = DateSerial(Int(Left(xDelim(sImportLineBuffer, ";", 6, """", "", ""), 4)), Int(Mid(xDelim(sImportLineBuffer, ";", 6, """", "", ""), 5, 2)), Int(Right(xDelim(sImportLineBuffer, ";", 6, """", "", ""), 2)))
                End If
                If xDelim(sImportLineBuffer, ";", 7, """", "", "") = "Urgent" Then
                    bPriority = True
                    sPayCode = "175"
                ElseIf xDelim(sImportLineBuffer, ";", 7, """", "", "") = "SameDay" Then
                    'Not any official :-)
                    bPriority = True
                    sPayCode = "176"
                Else
                    bPriority = False
                End If
                ' Only "BEN" in field 8 clears domestic charges for the sender; any other value,
                ' including empty, sets them.
                If xDelim(sImportLineBuffer, ";", 8, """", "", "") = "BEN" Then
                    bMON_ChargeMeDomestic = False
                Else
                    bMON_ChargeMeDomestic = True
                End If
                ' Only "OUR" in field 9 sets abroad charges for the sender; everything else clears
                ' them.
                If xDelim(sImportLineBuffer, ";", 9, """", "", "") = "OUR" Then
                    bMON_ChargeMeAbroad = True
                Else
                    bMON_ChargeMeAbroad = False
                End If
                sE_CountryCode = xDelim(sImportLineBuffer, ";", 10, """", "", "")

                sNOTI_NotificationMessageToBank = xDelim(sImportLineBuffer, ";", 12, """", "", "")
                iNOTI_NotificationParty = 1 'Beneficiary
                ' Commas become points because Val only reads "." as a decimal separator, so
                ' "7,25" gives 7.25. An empty field gives 0.
                nERA_ExchRateAgreed = Val(Replace(xDelim(sImportLineBuffer, ";", 13, """", "", ""), ",", "."))
                sERA_DealMadeWith = xDelim(sImportLineBuffer, ";", 14, """", "", "")
                ' Field 15 must be 10 characters with separators at positions 5 and 8: year from
                ' characters 1-4, month from 6-7, day from 9-10.
                If Len(xDelim(sImportLineBuffer, ";", 15, """", "", "")) = 10 Then
                    dERA_Date = DateSerial(Int(Left(xDelim(sImportLineBuffer, ";", 15, """", "", ""), 4)), Int(Mid(xDelim(sImportLineBuffer, ";", 15, """", "", ""), 6, 2)), Int(Right(xDelim(sImportLineBuffer, ";", 15, """", "", ""), 2)))
                End If
                sFRW_ForwardContractNo = xDelim(sImportLineBuffer, ";", 16, """", "", "")
                sE_Name = xDelim(sImportLineBuffer, ";", 17, """", "", "")
                sE_Adr1 = xDelim(sImportLineBuffer, ";", 18, """", "", "")
                sE_Adr2 = xDelim(sImportLineBuffer, ";", 19, """", "", "")
                sE_Adr3 = xDelim(sImportLineBuffer, ";", 20, """", "", "")
                sBANK_Name = xDelim(sImportLineBuffer, ";", 21, """", "", "")
                sBANK_Adr1 = xDelim(sImportLineBuffer, ";", 22, """", "", "")
                sBANK_Adr2 = xDelim(sImportLineBuffer, ";", 23, """", "", "")
                sBANK_Adr3 = xDelim(sImportLineBuffer, ";", 24, """", "", "")
                ' The uppercased code in field 25 picks the branch type; an empty or unknown code
                ' falls back to NoBranchType.
                Select Case UCase(xDelim(sImportLineBuffer, ";", 25, """", "", ""))
                    Case Is = ""
                        eBANK_BranchType = BabelFiles.BankBranchType.NoBranchType
                    Case Is = "SW"
                        eBANK_BranchType = BabelFiles.BankBranchType.SWIFT
                    Case Is = "FW"
                        eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                    Case Is = "SC"
                        eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                    Case Is = "BL"
                        eBANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl
                    Case Is = "CH"
                        eBANK_BranchType = BabelFiles.BankBranchType.Chips
                    Case Is = "BSB"
                        eBANK_BranchType = BabelFiles.BankBranchType.BSB
                    Case Else
                        eBANK_BranchType = BabelFiles.BankBranchType.NoBranchType
                End Select
                ' Field 26 is read as a SWIFT code when the branch type is SWIFT or none, and as a
                ' branch number for every other type.
                If eBANK_BranchType = BabelFiles.BankBranchType.SWIFT Or eBANK_BranchType = BabelFiles.BankBranchType.NoBranchType Then
                    sBANK_SWIFTCode = xDelim(sImportLineBuffer, ";", 26, """", "", "")
                Else
                    sBANK_BranchNo = xDelim(sImportLineBuffer, ";", 26, """", "", "")
                End If

                ' Pay code 150 is the base value. The rules below may replace it in a fixed order:
                ' field 36, then field 38, then an empty account in field 27. A later rule wins,
                ' so moving these blocks changes the result.
                sPayCode = "150" 'SEND PAYMENT...We have it. And URG or NORM.
                ' Below added 19.07.2019
                If Not EmptyString(xDelim(sImportLineBuffer, ";", 36, """", "", "")) Then
                    ' When field 36 is filled and field 42 is "DK", its first two characters pick
                    ' 371, 373, 375, 304 or 315, and any other prefix keeps 150. When field 42 is
                    ' not "DK", the code becomes 301.
                    If xDelim(sImportLineBuffer, ";", 42, """", "", "") = "DK" Then
                        Select Case Left(xDelim(sImportLineBuffer, ";", 36, """", "", ""), 2)
                            Case Is = "71"
                                sPayCode = "371"
                            Case Is = "73"
                                sPayCode = "373"
                            Case Is = "75"
                                sPayCode = "375"
                            Case Is = "04"
                                sPayCode = "304"
                            Case Is = "15"
                                sPayCode = "315"
                        End Select
                    Else
                        sPayCode = "301"
                    End If
                End If
                ' Category purpose in field 38: SALA sets pay type S; PENS sets pay type M and
                ' code 201; INTC flags a transfer to own account; TREA sets code 405. CORT and any
                ' other value change nothing.
                If Not EmptyString(xDelim(sImportLineBuffer, ";", 38, """", "", "")) Then
                    sCategoryPurpose = xDelim(sImportLineBuffer, ";", 38, """", "", "")
                    Select Case sCategoryPurpose
                        Case Is = "SALA"
                            sPayType = "S" 'Salaries (Lønn)
                        Case Is = "PENS"
                            sPayType = "M" 'Pensions
                            sPayCode = "201"
                        Case Is = "CORT"
                            'Tax,fines etc. (Skatt, bøter etc.'
                        Case Is = "INTC"
                            bToOwnAccount = True
                            'Domestic cash management transfer (To accounts in own company)
                        Case Is = "TREA"
                            sPayCode = "405"
                            'Treasury payment (Suppliers)
                        Case Else
                            'Do not care
                    End Select
                End If

                ' An empty beneficiary account overrides every pay code chosen above with 160.
                sE_Account = xDelim(sImportLineBuffer, ";", 27, """", "", "")
                If EmptyString(sE_Account) Then
                    sPayCode = "160"
                End If
                ' Field 28 uses the same code-to-branch-type mapping as field 25, but for the
                ' correspondent bank.
                Select Case UCase(xDelim(sImportLineBuffer, ";", 28, """", "", ""))
                    Case Is = ""
                        eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.NoBranchType
                    Case Is = "SW"
                        eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.SWIFT
                    Case Is = "FW"
                        eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.Fedwire
                    Case Is = "SC"
                        eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.SortCode
                    Case Is = "BL"
                        eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.Bankleitzahl
                    Case Is = "CH"
                        eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.Chips
                    Case Is = "BSB"
                        eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.BSB
                    Case Else
                        eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.NoBranchType
                End Select
                sBANK_SWIFTCodeCorrBank = xDelim(sImportLineBuffer, ";", 29, """", "", "")
                sBANK_NameAddressCorrBank1 = xDelim(sImportLineBuffer, ";", 30, """", "", "")
                sBANK_NameAddressCorrBank2 = xDelim(sImportLineBuffer, ";", 31, """", "", "")
                sBANK_NameAddressCorrBank3 = xDelim(sImportLineBuffer, ";", 32, """", "", "")
                sBANK_NameAddressCorrBank4 = xDelim(sImportLineBuffer, ";", 33, """", "", "")
                sNOTI_NotificationMessageToBank = xDelim(sImportLineBuffer, ";", 34, """", "", "")
                iNOTI_NotificationParty = 2 'Beneficiarys Bank.

                sREF_EndToEnd = xDelim(sImportLineBuffer, ";", 41, """", "", "")
                ' Field 42 replaces the country code read from field 10, so field 10 only matters
                ' if field 42 is absent.
                sE_CountryCode = xDelim(sImportLineBuffer, ";", 42, """", "", "")
                'AccountType can be derived from the format of the accountnumber...
                'This accounttype may be changed later
                If Not EmptyString(sE_Account) Then
                    ' The account type comes from hyphen placement. A hyphen as the second-to-last
                    ' character, as in "1234-5", gives PlusGiro. A hyphen anywhere else, as in
                    ' "123-4567", gives Bankgiro, and no hyphen gives a bank account.
                    If Mid(sE_Account, Len(sE_Account) - 1, 1) = "-" Then
                        E_AccountType = BabelFiles.AccountType.SE_PlusGiro
                    ElseIf InStr(sE_Account, "-") > 0 Then
                        E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                    Else
                        E_AccountType = BabelFiles.AccountType.SE_Bankaccount
                    End If
                End If
                sFormatType = "DnBNOR_Connect_Test"
                bCreateInvoice = True

                ' When bCancel is set, the remaining lines are skipped and "ERROR" is returned.
                ' Exit Do leaves before the invoice block, so no invoice is created although
                ' bCreateInvoice is already true.
                If bCancel Then
                    Do While Not oFile.AtEndOfStream = True
                        'Reset File
                        oFile.SkipLine()
                    Loop
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If

                ' With a profile in use, CheckAccountNo chooses iFilenameOut_ID; otherwise the
                ' current value of iFilenameOut_ID selects the file setup below.
                If bProfileInUse Then
                    'Check if CompanyNo (BETFOR00) and/or Account match
                    'Observe bSpecial
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                Else
                    'We don't check for IBAN, because we probably have to create a no profile
                    ' setup for the account. Several different connect companies may deliver
                    ' a IBAN account - but they go to a no profile company (can't find company, ...)
                    'Don't ask for setup at all at this point.
                End If

                'Added here because we need global BANK_AccountCountryCode further down (Changed 12.02.2004):
                'Find ClientNo and BANK_No from I_Account in profile:
                For Each oClient In oProfile.FileSetups(iFilenameOut_ID).Clients
                    ' Matches sI_Account against each client account in the chosen setup, trimmed.
                    ' Characters 5-6 of the account's SWIFT address give the debit country, so
                    ' "ABCDNOKK" gives "NO". When that address is empty, the account's own country
                    ' code is used instead. Exit For leaves only the inner loop, so a match under
                    ' a later client overwrites an earlier one.
                    For Each oaccount In oClient.Accounts
                        If Trim$(oaccount.Account) = sI_Account Then
                            sAccountIBAN = oaccount.SWIFTAddress
                            sBANK_AccountCountryCode = Mid(sAccountIBAN, 5, 2)
                            If EmptyString(sAccountIBAN) Then
                                sBANK_AccountCountryCode = oaccount.AccountCountryCode
                            Else
                                'OK
                            End If
                            oCargo.BANK_I_SWIFTCode = sAccountIBAN  'needed for setting BANK_I_CountryCode
                            Exit For
                        End If
                    Next oaccount
                Next oClient

                ' For a DK debit account with field 36 filled, the beneficiary account is replaced
                ' by part 1 of field 36 as returned by SplitFI.
                If sBANK_AccountCountryCode = "DK" And Not EmptyString(xDelim(sImportLineBuffer, ";", 36, """", "", "")) Then
                    'Obs! Deleivers a account, but only for receiving bank codes in DK
                    sE_Account = SplitFI((xDelim(sImportLineBuffer, ";", 36, """", "", "")), 1)
                End If

                ' With a SWIFT code, the bank country comes from its characters 5-6 and the pay
                ' type stays as field 38 left it. Without one and with no account, different debit
                ' and beneficiary countries give I, and equal ones give D. Without one but with an
                ' account, S or M turn into I, and anything else becomes D.
                If Not EmptyString(sBANK_SWIFTCode) Then
                    sBANK_CountryCode = Mid(sBANK_SWIFTCode, 5, 2)
                Else
                    If EmptyString(sE_Account) Then
                        If sBANK_AccountCountryCode <> sE_CountryCode Then
                            sPayType = "I"
                        Else
                            sPayType = "D"
                        End If
                    Else
                        If sPayType <> "S" And sPayType <> "M" Then
                            sPayType = "D" 'Domestic payment
                            If Mid(sBANK_SWIFTCode, 5, 2) = "US" Or eBANK_BranchType = BabelFiles.BankBranchType.Fedwire Then
                                sBANK_CountryCode = sE_CountryCode
                            End If
                        Else
                            sPayType = "I"
                        End If
                    End If
                End If

                ' Any pay type still unset, for example when a SWIFT code is present and field 38
                ' set nothing, defaults to I.
                If sPayType = "" Then
                    sPayType = "I"
                End If
            Else
                ' A continuation line must have fields 1, 2, 3, 6 and 18 all empty to add another
                ' invoice to this payment. Any filled field marks a new payment and ends the loop
                ' with that line still buffered.
                If EmptyString(xDelim(sImportLineBuffer, ";", 1, """", "", "")) And EmptyString(xDelim(sImportLineBuffer, ";", 2, """", "", "")) And EmptyString(xDelim(sImportLineBuffer, ";", 3, """", "", "")) And EmptyString(xDelim(sImportLineBuffer, ";", 6, """", "", "")) And EmptyString(xDelim(sImportLineBuffer, ";", 18, """", "", "")) Then
                    bCreateInvoice = True
                Else
                    Exit Do
                End If
            End If

            If bCreateInvoice Then
                ' Invoice.Import consumes the buffer and returns the next line. Setting
                ' bFileStartFound makes the next pass treat that line as a possible continuation
                ' instead of re-reading payment fields.
                oInvoice = oInvoices.Add("")
                oInvoice.objXLSheet = oXLWSheet
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                bFileStartFound = True
            End If

            ' vbNullString is the signal that input is exhausted.
            If sImportLineBuffer = vbNullString Then
                Exit Do
            End If
        Loop

        ' Called once, after the loop, so it runs over every invoice added for this payment.
        AddInvoiceAmountOnPayment() 'Not tested yet 30.10.2017 - Observe this is a subroutine in Imports.vb
        ReadDnBNOR_Connect_Test = sImportLineBuffer
    End Function

End Class
