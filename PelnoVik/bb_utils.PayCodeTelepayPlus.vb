' Chooses a two-digit payment code for one payment, returned as a string. The choice depends on
' the debit bank's country, the payment type, the receiving bank, the currencies, the priority and
' the form of the account. A first test gives 51 to domestic or same-country payments whose
' debit-bank SWIFT does not start with DNBA. Every other payment is routed by the country in
' positions 5–6 of the debit bank's SWIFT code, and branches that cannot decide set the marker
' "common", which a shared fallback after the Select replaces with a generic code. Own-account
' transfers call dbSelectAccountCurrency or dbSelectAccountSWIFT; when the needed lookup comes
' back empty, a message box is shown and error 20045 is raised to the caller instead of returning
' a code.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO.StringReader
Imports Scripting
Imports valdeNia
Imports valdeNia.Gen
Imports valdeNia.DataAccess
Partial Module bb_utils

    ''' <summary>
    ''' The only value of sTP_PayType ever tested is "M"; with it, the regular "D" branches of SE,
    ''' DK, FI and GB are skipped. The long conditions use And/Or, which do not short-circuit in VB,
    ''' so every operand is evaluated, including calls such as IsIBANNumber and IsPaymentStructured.
    ''' </summary>
    Public Function bbGetPayCodeTelepayPlus(ByVal oPayment As Payment, ByVal sTP_PayType As String) As String

        ' Requires "sTP_PayType"; "M" marks manually entered transactions

        Dim sPayCode As String = ""
        Dim bInSEPA As Boolean = False
        Dim bI_InSEPA As Boolean
        Dim bIsEUCountry As Boolean
        ' Positions 5–6 of a SWIFT/BIC hold its country code, so "ABCDSESSXXX" gives "SE". This
        ' copy is used only by the fallback block, for its SEPA and cheque-country tests.
        Dim sI_BankCountry As String = Mid(oPayment.BANK_I_SWIFTCode, 5, 2)
        Dim sI_Currency As String, sE_Currency As String
        Dim sErrorText As String, sE_SWIFT As String

        ' Test if the countrycode is in SEPA
        bInSEPA = IsSEPACountry(oPayment.BANK_CountryCode)

        ' EU membership of the receiving bank's country feeds the Swedish and Danish international
        ' rules. GB computes the same value again inside its own branch.
        bIsEUCountry = IsEUCountry(oPayment.BANK_CountryCode)

        ' Domestic payment from a bank outside ZENMETRO
        If (oPayment.BANK_I_Domestic Or oPayment.BANK_CountryCode = oPayment.BANK_AccountCountryCode) And Left(oPayment.BANK_I_SWIFTCode, 4) <> "DNBA" Then
            ' Because this runs before the country switch, such payments never reach their
            ' country's own rules. For example, a domestic payment from a debit bank whose SWIFT
            ' is "ABCDGB2L" gets 51 without entering the GB case.
            sPayCode = "51"
        Else
            ' Country of the debit bank
            Select Case Mid(oPayment.BANK_I_SWIFTCode, 5, 2)

                ' Norwegian debit bank. The two IPB tests need the IPB prefix, a Norwegian
                ' ordering or account country, and an invoice currency equal to the account
                ' currency, with a matching receiving country: AUD to AU, or SGD to SG.
                Case "NO"
                    If Left(oPayment.DnBNORTBIPayType, 3) = "IPB" And (oPayment.I_CountryCode = "NO" Or oPayment.BANK_AccountCountryCode = "NO") And oPayment.MON_InvoiceCurrency = "AUD" And oPayment.MON_InvoiceCurrency = oPayment.MON_AccountCurrency And oPayment.BANK_CountryCode = "AU" Then
                        ' If DnBNORTBIPayType starts with IPB but is neither IPBLOW nor IPBHIGH,
                        ' neither inner branch assigns anything. The function then returns an
                        ' empty string for this payment.
                        If oPayment.DnBNORTBIPayType = "IPBLOW" Then
                            sPayCode = "97"   'A low value payment
                        ElseIf oPayment.DnBNORTBIPayType = "IPBHIGH" Then
                            sPayCode = "98"   'A high value payment
                        End If
                    ElseIf Left(oPayment.DnBNORTBIPayType, 3) = "IPB" And (oPayment.I_CountryCode = "NO" Or oPayment.BANK_AccountCountryCode = "NO") And oPayment.MON_InvoiceCurrency = "SGD" And oPayment.MON_InvoiceCurrency = oPayment.MON_AccountCurrency And oPayment.BANK_CountryCode = "SG" Then
                        If oPayment.DnBNORTBIPayType = "IPBLOW" Then
                            sPayCode = "93"   'A low value payment
                        ElseIf oPayment.DnBNORTBIPayType = "IPBHIGH" Then
                            sPayCode = "94"   'A high value payment
                        End If
                    Else
                        ' Other Norwegian payments of type "I" give 54 when flagged as own-account
                        ' transfers and 02 otherwise.
                        If oPayment.PayType = "I" Then
                            If oPayment.ToOwnAccount Then
                                sPayCode = "54" ' To own account
                            Else
                                sPayCode = "02"
                            End If
                        ElseIf oPayment.PayType = "M" Or (oPayment.PayType = "S" And sTP_PayType = "M") Then
                            sPayCode = "52"
                        Else
                            sPayCode = "01"
                        End If
                    End If

                ' Swedish debit bank. Regular "D" payments are split by priority, PayCode and
                ' receiving account form, salary "S" gives 08, and "I" is split further. Any other
                ' type, including a "D" payment marked manual, gives 07.
                Case "SE"
                    If oPayment.PayType = "D" And sTP_PayType <> "M" Then
                        ' For urgent payments PayCode 406 maps to 13 and any other code to 09,
                        ' before any own-account or giro test is made.
                        If oPayment.Priority Then
                            If oPayment.PayCode = "406" Then
                                sPayCode = "13"
                            Else
                                sPayCode = "09" 'Urgent payment
                            End If
                        Else
                            If oPayment.PayCode = "105" Then
                                sPayCode = "11"
                            ElseIf (oPayment.PayCode = "403" Or oPayment.ToOwnAccount) And Left(oPayment.BANK_SWIFTCode, 6) = "DNBASE" Then
                                sI_Currency = dbSelectAccountCurrency(oPayment.I_Account)
                                sE_Currency = dbSelectAccountCurrency(oPayment.E_Account)
                                ' An empty receiving-account currency means the lookup found
                                ' nothing. The user sees the payment details in a message box, and
                                ' Err.Raise then ends the function with error 20045 rather than
                                ' returning a code.
                                If Len(sE_Currency) > 0 Then
                                    If sI_Currency = sE_Currency And sI_Currency = oPayment.MON_InvoiceCurrency Then
                                        sPayCode = "10" ' Transfer within ZENMETRO in the same currency
                                    Else
                                        sPayCode = "17" ' Exchange
                                    End If
                                Else
                                    ' Each message line pairs a label from LRSCommon with a
                                    ' payment field. The amount is held in hundredths, so 123456
                                    ' is shown as 1,234.56 under a culture with comma grouping and
                                    ' a point decimal.
                                    sErrorText = LRSCommon(20040) & " " & oPayment.I_Account & vbCrLf
                                    sErrorText = sErrorText & LRSCommon(20041) & " " & StringToDate(oPayment.DATE_Payment) & vbCrLf
                                    sErrorText = sErrorText & LRSCommon(20042) & " " & oPayment.E_Name & vbCrLf
                                    sErrorText = sErrorText & LRSCommon(20043) & " " & oPayment.E_Account & vbCrLf
                                    sErrorText = sErrorText & LRSCommon(20044) & " " & Format(oPayment.MON_InvoiceAmount / 100, "##,##0.00")
                                    MsgBox(LRSCommon(20045) & vbCrLf & sErrorText, MsgBoxStyle.Exclamation, "PelnoVik")
                                    sPayCode = "-1"
                                    Err.Raise(20045, , sErrorText)
                                End If

                            ElseIf oPayment.PayCode = "403" Or oPayment.ToOwnAccount Then
                                sI_Currency = dbSelectAccountCurrency(oPayment.I_Account)
                                sE_Currency = dbSelectAccountCurrency(oPayment.E_Account)
                                ' The same kind of own-account or 403 transfer to a receiving bank
                                ' outside DNBASE gets 48.
                                sPayCode = "48"

                            ElseIf oPayment.PayCode = "160" Then
                                sPayCode = "05" ' Giro payment
                            ElseIf oPayment.PayCode = "175" Or oPayment.PayCode = "176" Then
                                ' PayCodes 175 and 176 share code 09 with urgent payments even
                                ' when no priority is set.
                                sPayCode = "09"

                            Else
                                ' A payment without a receiving account is treated as a giro
                                ' payment.
                                If EmptyString(oPayment.E_Account) Then
                                    sPayCode = "05" ' Giro payment
                                Else
                                    ' The Count guard makes reading the first invoice possible.
                                    ' Free texts or a non-blank Unique_Id on that invoice lead to
                                    ' 04, 03 or 06, and a payment without either, or without
                                    ' invoices, gets 07.
                                    If oPayment.Invoices.Count > 0 Then
                                        If oPayment.Invoices.Item(1).Freetexts.Count > 0 Or Len(Trim$(oPayment.Invoices.Item(1).Unique_Id)) > 0 Then
                                            ' Gives 04 for PayCode 190, a PlusGiro account type,
                                            ' or an account whose second-last character is a dash;
                                            ' for example "123456-7" has length 8, and character 7
                                            ' is "-".
                                            If oPayment.PayCode = "190" Or oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Or Mid$(oPayment.E_Account, Len(oPayment.E_Account) - 1, 1) = "-" Then
                                                sPayCode = "04"
                                            ElseIf Len(oPayment.E_Account) < 9 Or oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                sPayCode = "03"
                                            Else
                                                sPayCode = "06"
                                            End If
                                        Else
                                            sPayCode = "07"
                                        End If
                                    Else
                                        sPayCode = "07"
                                    End If
                                End If
                            End If
                        End If
                    ElseIf oPayment.PayType = "S" Then
                        ' Salary
                        sPayCode = "08"
                    ElseIf oPayment.PayType = "I" Then
                        ' Swedish international "I" payments: 406 gives 13, no account gives 14
                        ' and priority gives 16. Non-priority payments are tried against the
                        ' own-account and IBAN rules and otherwise end as 20.
                        If oPayment.PayCode = "406" Then
                            sPayCode = "13"
                        ElseIf EmptyString(oPayment.E_Account) Then
                            sPayCode = "14"
                        Else
                            If oPayment.Priority Then
                                sPayCode = "16"
                            Else
                                ' Same currency comparison as the domestic own-account branch,
                                ' giving 10 or 17, with the same message box and error 20045 when
                                ' the receiving currency lookup is empty.
                                If (oPayment.PayCode = "403" Or oPayment.ToOwnAccount) And Left(oPayment.BANK_SWIFTCode, 6) = "DNBASE" Then
                                    sI_Currency = dbSelectAccountCurrency(oPayment.I_Account)
                                    sE_Currency = dbSelectAccountCurrency(oPayment.E_Account)
                                    If Len(sE_Currency) > 0 Then
                                        If sI_Currency = sE_Currency And sI_Currency = oPayment.MON_InvoiceCurrency Then
                                            sPayCode = "10" ' Transfer within ZENMETRO in the same currency
                                        Else
                                            sPayCode = "17" ' Exchange
                                        End If
                                    Else
                                        sErrorText = LRSCommon(20040) & " " & oPayment.I_Account & vbCrLf
                                        sErrorText = sErrorText & LRSCommon(20041) & " " & StringToDate(oPayment.DATE_Payment) & vbCrLf
                                        sErrorText = sErrorText & LRSCommon(20042) & " " & oPayment.E_Name & vbCrLf
                                        sErrorText = sErrorText & LRSCommon(20043) & " " & oPayment.E_Account & vbCrLf
                                        sErrorText = sErrorText & LRSCommon(20044) & " " & Format(oPayment.MON_InvoiceAmount / 100, "##,##0.00")
                                        MsgBox(LRSCommon(20045) & vbCrLf & sErrorText, MsgBoxStyle.Exclamation, "PelnoVik")
                                        sPayCode = "-1"
                                        Err.Raise(20045, , sErrorText)
                                    End If

                                ElseIf oPayment.PayCode = "403" Or oPayment.ToOwnAccount Then
                                    sPayCode = "48"

                                ElseIf IsIBANNumber(oPayment.E_Account, True, False, "") And Not EmptyString(oPayment.BANK_SWIFTCode) And (oPayment.MON_TransferCurrency = "EUR" Or oPayment.MON_TransferCurrency = "SEK") And bIsEUCountry Then
                                    sPayCode = "19"
                                End If

                            End If
                        End If
                        ' Only a non-priority payment that matched none of the rules above reaches
                        ' this point with an empty code; it becomes 20.
                        If EmptyString(sPayCode) Then
                            sPayCode = "20"
                        End If
                    Else
                        ' Types other than "D", "S" and "I", and "D" payments marked manual, all
                        ' get 07.
                        sPayCode = "07"
                    End If

                ' Danish debit bank. Own-account transfers inside the same bank use 52 and 53
                ' here, not Sweden's 10 and 17.
                Case "DK"
                    ' Denmark
                    If oPayment.PayType = "D" And sTP_PayType <> "M" Then
                        ' Urgent payments above DKK 5 million
                        If oPayment.Priority And oPayment.MON_InvoiceAmount > 500000000 And Not EmptyString(oPayment.BANK_SWIFTCode) Then
                            sPayCode = "35"
                        ElseIf oPayment.PayCode = "301" Then
                            ' For PayCode 301, the first two characters of the first invoice's
                            ' Unique_Id choose a code from 21 to 26. For example, "7312…" gives
                            ' 22, while an unknown prefix or no invoices at all give 21.
                            If oPayment.Invoices.Count > 0 Then
                                Select Case Left$(oPayment.Invoices.Item(1).Unique_Id, 2)
                                    Case "71"
                                        sPayCode = "21"
                                    Case "73"
                                        sPayCode = "22"
                                    Case "75"
                                        sPayCode = "23"
                                    Case "01"
                                        sPayCode = "24"
                                    Case "04"
                                        sPayCode = "25"
                                    Case "15"
                                        sPayCode = "26"
                                    Case Else
                                        sPayCode = "21"
                                End Select
                            Else
                                sPayCode = "21"
                            End If
                        ElseIf Left$(oPayment.BANK_SWIFTCode, 6) = "DNBADK" And (oPayment.PayCode = "403" Or (oPayment.ToOwnAccount)) Then
                            sI_Currency = dbSelectAccountCurrency(oPayment.I_Account)
                            sE_Currency = dbSelectAccountCurrency(oPayment.E_Account)
                            If Len(sE_Currency) > 0 Then
                                If sI_Currency = sE_Currency And sI_Currency = oPayment.MON_InvoiceCurrency Then
                                    sPayCode = "52" ' Transfer within ZENMETRO in the same currency
                                Else
                                    sPayCode = "53" ' Exchange
                                End If
                            Else
                                sErrorText = LRSCommon(20040) & " " & oPayment.I_Account & vbCrLf
                                sErrorText = sErrorText & LRSCommon(20041) & " " & StringToDate(oPayment.DATE_Payment) & vbCrLf
                                sErrorText = sErrorText & LRSCommon(20042) & " " & oPayment.E_Name & vbCrLf
                                sErrorText = sErrorText & LRSCommon(20043) & " " & oPayment.E_Account & vbCrLf
                                sErrorText = sErrorText & LRSCommon(20044) & " " & Format(oPayment.MON_InvoiceAmount / 100, "##,##0.00")
                                MsgBox(LRSCommon(20045) & vbCrLf & sErrorText, MsgBoxStyle.Exclamation, "PelnoVik")
                                sPayCode = "-1"
                                Err.Raise(20045, , sErrorText)
                            End If

                        ElseIf oPayment.PayCode = "403" Or oPayment.ToOwnAccount Then
                            sPayCode = "48"
                        Else
                            ' Remaining regular domestic payments: 150 gives 27, 151 gives 28 and
                            ' 160 gives 30. Any other code gives 30 when the account is empty and
                            ' 28 when it is not.
                            Select Case oPayment.PayCode
                                Case "150"
                                    sPayCode = "27"
                                Case "151"
                                    sPayCode = "28"
                                Case "160"
                                    sPayCode = "30"
                                Case Else
                                    If EmptyString(oPayment.E_Account) Then
                                        sPayCode = "30"
                                    Else
                                        sPayCode = "28"
                                    End If
                            End Select
                        End If
                    ElseIf oPayment.PayType = "S" Then
                        ' Salary "S" and type "M" both give 29, whatever sTP_PayType holds.
                        sPayCode = "29"
                    ElseIf oPayment.PayType = "M" Then
                        sPayCode = "29"
                    ElseIf oPayment.PayType = "I" Then
                        ' Danish "I" payments: 406 gives 33, an empty account 31 and priority 50.
                        ' An IBAN in EUR to a SEPA country, or in EUR or SEK to an EU country,
                        ' gives 36; anything else gives 50.
                        If oPayment.PayCode = "406" Then
                            sPayCode = "33"
                        ElseIf EmptyString(oPayment.E_Account) Then
                            sPayCode = "31"
                        ElseIf oPayment.Priority Then
                            sPayCode = "50"
                        ElseIf bInSEPA And IsIBANNumber(oPayment.E_Account, True, False, "") And oPayment.MON_TransferCurrency = "EUR" Then
                            sPayCode = "36"
                        ElseIf bIsEUCountry And IsIBANNumber(oPayment.E_Account, True, False, "") And (oPayment.MON_TransferCurrency = "EUR" Or oPayment.MON_TransferCurrency = "SEK") Then
                            sPayCode = "36"
                        Else
                            sPayCode = "50"
                        End If
                    Else
                        ' Any other type, including a "D" payment marked manual, gives 50.
                        sPayCode = "50"
                    End If

                ' Finnish debit bank. PayCode 406 gives 59 before the payment type is even looked
                ' at.
                Case "FI"
                    ' Finland
                    If oPayment.PayCode = "406" Then
                        sPayCode = "59"
                    ElseIf oPayment.PayType = "D" And sTP_PayType <> "M" Then
                        ' A receiving SWIFT starting with DNBAFI plus an own-account flag or 403
                        ' uses the currency comparison: 52, 53, or error 20045 when the receiving
                        ' currency is missing.
                        If Left$(oPayment.BANK_SWIFTCode, 6) = "DNBAFI" And (oPayment.PayCode = "403" Or (oPayment.ToOwnAccount)) Then
                            sI_Currency = dbSelectAccountCurrency(oPayment.I_Account)
                            sE_Currency = dbSelectAccountCurrency(oPayment.E_Account)
                            If Len(sE_Currency) > 0 Then
                                If sI_Currency = sE_Currency And sI_Currency = oPayment.MON_InvoiceCurrency Then
                                    sPayCode = "52" ' Transfer within ZENMETRO in the same currency
                                Else
                                    sPayCode = "53" ' Exchange
                                End If
                            Else
                                sErrorText = LRSCommon(20040) & " " & oPayment.I_Account & vbCrLf
                                sErrorText = sErrorText & LRSCommon(20041) & " " & StringToDate(oPayment.DATE_Payment) & vbCrLf
                                sErrorText = sErrorText & LRSCommon(20042) & " " & oPayment.E_Name & vbCrLf
                                sErrorText = sErrorText & LRSCommon(20043) & " " & oPayment.E_Account & vbCrLf
                                sErrorText = sErrorText & LRSCommon(20044) & " " & Format(oPayment.MON_InvoiceAmount / 100, "##,##0.00")
                                MsgBox(LRSCommon(20045) & vbCrLf & sErrorText, MsgBoxStyle.Exclamation, "PelnoVik")
                                sPayCode = "-1"
                                Err.Raise(20045, , sErrorText)
                            End If
                        Else
                            ' This SEPA-style test needs EUR on both the account and the invoice,
                            ' an IBAN, a receiving SWIFT of 8 or 11 characters or none at all, and
                            ' charges taken domestically only. Failing any part gives 61.
                            If oPayment.MON_AccountCurrency = "EUR" And oPayment.MON_InvoiceCurrency = "EUR" And IsIBANNumber(oPayment.E_Account, True, False, "") And (Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11 Or Len(oPayment.BANK_SWIFTCode) = 0) And oPayment.MON_ChargeMeDomestic And Not oPayment.MON_ChargeMeAbroad Then
                                If oPayment.Priority Then
                                    sPayCode = "63"
                                ElseIf oPayment.PayCode = "301" Or IsPaymentStructured(oPayment) Then
                                    If Left$(oPayment.BANK_SWIFTCode, 6) = "DNBAFI" Then
                                        sPayCode = "65"
                                    Else
                                        sPayCode = "60"
                                    End If
                                Else
                                    If Left$(oPayment.BANK_SWIFTCode, 6) = "DNBAFI" Then
                                        sPayCode = "66"
                                    Else
                                        sPayCode = "61"
                                    End If
                                End If
                            Else
                                sPayCode = "61"
                            End If
                        End If

                    ElseIf oPayment.PayType = "S" Or sTP_PayType = "M" Then
                        If oPayment.MON_AccountCurrency = "EUR" And oPayment.MON_InvoiceCurrency = "EUR" And IsIBANNumber(oPayment.E_Account, True, False, "") And (Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11 Or Len(oPayment.BANK_SWIFTCode) = 0) And oPayment.MON_ChargeMeDomestic And Not oPayment.MON_ChargeMeAbroad And bInSEPA Then
                            sPayCode = "62"
                        Else
                            sPayCode = "50"
                        End If
                    ElseIf oPayment.PayType = "I" Then
                        ' Unlike the "D" branch, this test does not accept an empty receiving
                        ' SWIFT. For example, an EUR IBAN payment with no SWIFT is sent to the
                        ' fallback as "common".
                        If oPayment.MON_AccountCurrency = "EUR" And oPayment.MON_InvoiceCurrency = "EUR" And IsIBANNumber(oPayment.E_Account, True, False, "") And (Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11) And oPayment.MON_ChargeMeDomestic And Not oPayment.MON_ChargeMeAbroad Then
                            If bInSEPA Then
                                If oPayment.Structured Or IsPaymentStructured(oPayment) Then
                                    sPayCode = "60"
                                Else
                                    sPayCode = "61"
                                End If
                            Else
                                ' "common" hands the payment to the shared fallback after the
                                ' Select, where it becomes a generic code.
                                sPayCode = "common"
                            End If
                        Else
                            sPayCode = "common"
                        End If
                    Else
                        sPayCode = "common"
                    End If

                ' United Kingdom debit bank. Regular "D" payments are ranked by a fixed order of
                ' tests, manual payments get 70 or 72, and the rest go to an EU/EUR test or the
                ' fallback.
                Case "GB"
                    If oPayment.PayType = "D" And sTP_PayType <> "M" Then
                        ' The debit account currency is read up front because the priority test
                        ' below compares it with GBP.
                        sI_Currency = dbSelectAccountCurrency(oPayment.I_Account)

                        ' The opening test covers only domestic or same-country payments, so this
                        ' catches the remaining non-domestic ones from debit banks outside DNBA.
                        If oPayment.BANK_I_Domestic = False And Left$(oPayment.BANK_I_SWIFTCode, 4) <> "DNBA" Then
                            sPayCode = "51"
                        ElseIf oPayment.ToOwnAccount And Left$(oPayment.BANK_SWIFTCode, 6) = "DNBAGB" Then
                            sE_Currency = dbSelectAccountCurrency(oPayment.E_Account)
                            If Len(sE_Currency) > 0 Then
                                If sI_Currency = sE_Currency And sI_Currency = oPayment.MON_InvoiceCurrency Then
                                    sPayCode = "52"
                                Else
                                    sPayCode = "53" ' Exchange
                                End If
                            Else
                                sErrorText = LRSCommon(20040) & " " & oPayment.I_Account & vbCrLf
                                sErrorText = sErrorText & LRSCommon(20041) & " " & StringToDate(oPayment.DATE_Payment) & vbCrLf
                                sErrorText = sErrorText & LRSCommon(20042) & " " & oPayment.E_Name & vbCrLf
                                sErrorText = sErrorText & LRSCommon(20043) & " " & oPayment.E_Account & vbCrLf
                                sErrorText = sErrorText & LRSCommon(20044) & " " & Format(oPayment.MON_InvoiceAmount / 100, "##,##0.00")
                                MsgBox(LRSCommon(20045) & vbCrLf & sErrorText, MsgBoxStyle.Exclamation, "PelnoVik")
                                sPayCode = "-1"
                                Err.Raise(20045, , sErrorText)
                            End If
                        ElseIf Left$(oPayment.BANK_SWIFTCode, 6) = "DNBAGB" Or _
                            (oPayment.BANK_BranchNo = "405114" And oPayment.BANK_BranchType = BabelFiles.BankBranchType.SortCode) Then
                            ' Reached when the receiving SWIFT starts with DNBAGB, or the branch
                            ' number 405114 is given as a sort code.
                            sPayCode = "69" ' ZENMETRO to ZENMETRO
                        ElseIf oPayment.Priority And oPayment.MON_InvoiceCurrency = "GBP" And sI_Currency <> "GBP" Then
                            sPayCode = "79"
                        ElseIf oPayment.MON_InvoiceAmount > 20000000 And oPayment.MON_InvoiceCurrency = "GBP" Then
                            sPayCode = "73"
                        ElseIf oPayment.Priority And oPayment.MON_InvoiceCurrency = "GBP" Then
                            sPayCode = "71"
                        ElseIf oPayment.DnBNORTBIPayType = "ACH" Then
                            ' An ACH type gives 70 whatever the invoice currency.
                            sPayCode = "70"
                        Else
                            ' Remaining GBP payments get 70 or 71, while payments in any other
                            ' currency go to the fallback.
                            If oPayment.MON_InvoiceCurrency = "GBP" Then
                                If oPayment.DnBNORTBIPayType = "ACH" Or (oPayment.PayType = "M" Or oPayment.PayType = "S") Then
                                    sPayCode = "70"
                                Else
                                    sPayCode = "71"
                                End If
                            Else
                                sPayCode = "common"
                            End If
                        End If

                    ElseIf oPayment.PayType = "S" And sTP_PayType = "M" Then
                        ' Manual salary payments give 72 and manual "M" payments give 70. Any
                        ' other manual payment in GBP also gets 70.
                        sPayCode = "72"
                    ElseIf oPayment.PayType = "M" And sTP_PayType = "M" Then
                        sPayCode = "70" ' Payments entered manually
                    ElseIf sTP_PayType = "M" And oPayment.MON_InvoiceCurrency = "GBP" Then
                        sPayCode = "70" ' Payments entered manually
                    Else
                        ' International EUR payments to an EU country, with an IBAN, a SWIFT of 8
                        ' or 11 characters and domestic-only charges, give 55. Everything else,
                        ' including manual payments not in GBP, goes to the fallback.
                        If oPayment.PayType = "I" Then
                            bIsEUCountry = IsEUCountry(oPayment.BANK_CountryCode)
                            If IsIBANNumber(oPayment.E_Account, True, False, "") And (Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11) And bIsEUCountry And oPayment.MON_InvoiceCurrency = "EUR" And oPayment.MON_ChargeMeDomestic And Not oPayment.MON_ChargeMeAbroad Then
                                sPayCode = "55"
                            Else
                                sPayCode = "common"
                            End If
                        Else
                            sPayCode = "common"
                        End If

                    End If

                ' German debit bank. The payment type is tested only at the very end, and
                ' sTP_PayType not at all.
                Case "DE"
                    sI_Currency = dbSelectAccountCurrency(oPayment.I_Account)
                    ' A receiving SWIFT starting with DNBADE plus an own-account flag or 403
                    ' compares currencies: 52, 53, or error 20045.
                    If Left$(oPayment.BANK_SWIFTCode, 6) = "DNBADE" And (oPayment.PayCode = "403" Or (oPayment.ToOwnAccount)) Then
                        sE_Currency = dbSelectAccountCurrency(oPayment.E_Account)
                        If Len(sE_Currency) > 0 Then
                            If sI_Currency = sE_Currency And sI_Currency = oPayment.MON_InvoiceCurrency Then
                                sPayCode = "52" ' Transfer within ZENMETRO in the same currency
                            Else
                                sPayCode = "53" ' Exchange
                            End If
                        Else
                            sErrorText = LRSCommon(20040) & " " & oPayment.I_Account & vbCrLf
                            sErrorText = sErrorText & LRSCommon(20041) & " " & StringToDate(oPayment.DATE_Payment) & vbCrLf
                            sErrorText = sErrorText & LRSCommon(20042) & " " & oPayment.E_Name & vbCrLf
                            sErrorText = sErrorText & LRSCommon(20043) & " " & oPayment.E_Account & vbCrLf
                            sErrorText = sErrorText & LRSCommon(20044) & " " & Format(oPayment.MON_InvoiceAmount / 100, "##,##0.00")
                            MsgBox(LRSCommon(20045) & vbCrLf & sErrorText, MsgBoxStyle.Exclamation, "PelnoVik")
                            sPayCode = "-1"
                            Err.Raise(20045, , sErrorText)
                        End If
                    ElseIf IsIBANNumber(oPayment.E_Account, True, False, "") And oPayment.BANK_CountryCode = "DE" Then
                        If Not oPayment.Priority Then
                            If oPayment.Structured Or IsPaymentStructured(oPayment) Then
                                sPayCode = "60"
                            Else
                                sPayCode = "61"
                            End If
                        Else
                            sPayCode = "68"
                        End If
                    Else
                        ' Foreign SEPA transfer: IBAN, SWIFT of 8 or 11 characters, SEPA receiving
                        ' country, EUR invoice and domestic-only charges. Structured payments give
                        ' 60, others 61.
                        If IsIBANNumber(oPayment.E_Account, True, False, "") And (Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11) And bInSEPA And oPayment.MON_InvoiceCurrency = "EUR" And oPayment.MON_ChargeMeDomestic And Not oPayment.MON_ChargeMeAbroad Then
                            If oPayment.Structured Or IsPaymentStructured(oPayment) Then
                                sPayCode = "60"
                            Else
                                sPayCode = "61"
                            End If
                        Else
                            ' Otherwise, non-domestic payments use the fallback. Domestic "D", "S"
                            ' and "M" give 68, "I" uses the fallback, and any other type leaves
                            ' the code empty.
                            If Not oPayment.BANK_I_Domestic Then
                                sPayCode = "common"
                            Else
                                If oPayment.PayType = "D" Then
                                    sPayCode = "68"  'Domestic transfer in Germany
                                ElseIf oPayment.PayType = "S" Then
                                    sPayCode = "68"  'Domestic transfer in Germany
                                ElseIf oPayment.PayType = "M" Then
                                    sPayCode = "68"  'Domestic transfer in Germany
                                ElseIf oPayment.PayType = "I" Then
                                    sPayCode = "common"
                                End If
                            End If
                        End If
                    End If

                ' US debit bank. PayCode 406 gives 59 first, and only "D" payments get local
                ' rules.
                Case "US"
                    If oPayment.PayCode = "406" Then
                        sPayCode = "59"
                    ElseIf oPayment.PayType = "D" Then
                        ' Only US ordering customers paying USD use this branch. Canadian
                        ' customers are handled further down, and all others go to the fallback.
                        If oPayment.I_CountryCode = "US" And oPayment.MON_InvoiceCurrency = "USD" Then

                            ' An empty account or one of these fixed cheque words marks a cheque.
                            ' It gives 30 when the beneficiary country is US, CA or empty, and 44
                            ' otherwise.
                            If oPayment.E_Account = "" Or _
                                oPayment.E_Account = "A CHEQUE" Or _
                                oPayment.E_Account = "CHECK" Or _
                                oPayment.E_Account = "A CHECK" Or _
                                oPayment.E_Account = "ACHECK" Then
                                If oPayment.E_CountryCode = "US" Or oPayment.E_CountryCode = "CA" Or oPayment.E_CountryCode = "" Then
                                    sPayCode = "30"
                                Else
                                    sPayCode = "44"
                                End If

                            ElseIf (oPayment.ToOwnAccount Or oPayment.PayCode = "403") And Left$(oPayment.BANK_SWIFTCode, 4) = "DNBA" Then
                                ' Equal first eight SWIFT characters (bank, country and location)
                                ' put both accounts at the same office. Matching currencies give
                                ' 52, and any other result, including an empty receiving currency,
                                ' gives 53 without raising an error.
                                If Left$(oPayment.BANK_SWIFTCode, 8) = Left$(oPayment.BANK_I_SWIFTCode, 8) Then
                                    sI_Currency = dbSelectAccountCurrency(oPayment.I_Account)
                                    sE_Currency = dbSelectAccountCurrency(oPayment.E_Account)
                                    If Len(sE_Currency) > 0 And sI_Currency = sE_Currency And sI_Currency = oPayment.MON_InvoiceCurrency Then
                                        sPayCode = "52" ' Transfer within ZENMETRO in the same currency
                                    Else
                                        sPayCode = "53" ' Exchange
                                    End If
                                Else
                                    ' For a different DNBA office, the receiving account's SWIFT
                                    ' is looked up. A found value gives 54, while an empty one
                                    ' shows the message and raises 20045.
                                    sE_SWIFT = dbSelectAccountSWIFT(oPayment.E_Account)
                                    If Len(sE_SWIFT) > 0 Then
                                        sPayCode = "54"
                                    Else
                                        sErrorText = LRSCommon(20040) & " " & oPayment.I_Account & vbCrLf
                                        sErrorText = sErrorText & LRSCommon(20041) & " " & StringToDate(oPayment.DATE_Payment) & vbCrLf
                                        sErrorText = sErrorText & LRSCommon(20042) & " " & oPayment.E_Name & vbCrLf
                                        sErrorText = sErrorText & LRSCommon(20043) & " " & oPayment.E_Account & vbCrLf
                                        sErrorText = sErrorText & LRSCommon(20044) & " " & Format(oPayment.MON_InvoiceAmount / 100, "##,##0.00")
                                        MsgBox(LRSCommon(20045) & vbCrLf & vbCrLf & sErrorText, MsgBoxStyle.Exclamation, "PelnoVik")
                                        sPayCode = "-1"
                                        Err.Raise(20045, , sErrorText)
                                    End If
                                End If
                            ElseIf Left$(oPayment.BANK_SWIFTCode, 6) = "DNBAUS" Or oPayment.BANK_BranchNo = "026005610" Then
                                ' Gives 78 for a DNBAUS receiver or branch 026005610, while other
                                ' receiving banks get 77.
                                sPayCode = "78"
                            Else
                                sPayCode = "77"
                            End If

                        ElseIf oPayment.I_CountryCode = "CA" And (oPayment.MON_InvoiceCurrency = "CAD" Or oPayment.MON_InvoiceCurrency = "USD") And oPayment.MON_InvoiceCurrency = oPayment.MON_AccountCurrency Then
                            ' An explicit DnBNORTBIPayType decides first. LOCALCHECK gives 86 in
                            ' CAD but 30 in USD, and a cheque-like account behaves the same way;
                            ' after that, priority gives 85 and anything else 84.
                            If oPayment.DnBNORTBIPayType = "LOCALLOW" Then
                                sPayCode = "84"   ' Low value in the same currency
                            ElseIf oPayment.DnBNORTBIPayType = "LOCALHIGH" Then
                                sPayCode = "85"   ' High value in the same currency
                            ElseIf oPayment.DnBNORTBIPayType = "LOCALCHECK" Then
                                If oPayment.MON_InvoiceCurrency = "CAD" Then
                                    sPayCode = "86"   ' Cheque
                                Else
                                    sPayCode = "30"
                                End If
                            ElseIf oPayment.E_Account = "" Or _
                                oPayment.E_Account = "A CHEQUE" Or _
                                oPayment.E_Account = "CHECK" Then
                                If oPayment.MON_InvoiceCurrency = "CAD" Then
                                    sPayCode = "86"   ' Cheque
                                Else
                                    sPayCode = "30"
                                End If
                            ElseIf oPayment.Priority Then
                                sPayCode = "85"   ' High value in the same currency
                            Else
                                sPayCode = "84"   ' Low value in the same currency
                            End If
                        Else
                            sPayCode = "common"
                        End If
                    Else
                        sPayCode = "common"
                    End If

                ' Singapore debit bank. Local rules apply only to "D" payments from Singaporean or
                ' Australian ordering customers.
                Case "SG"
                    ' Singapore
                    If oPayment.PayType = "D" Then
                        ' For a Singaporean ordering customer with no receiving account, the debit
                        ' account currency decides. SGD to a Singaporean or unknown beneficiary
                        ' country gives 30, and anything else 44.
                        If oPayment.I_CountryCode = "SG" Then
                            If oPayment.E_Account = "" Then
                                sI_Currency = dbSelectAccountCurrency(oPayment.I_Account)
                                If sI_Currency = "SGD" And (oPayment.E_CountryCode = "SG" Or oPayment.E_CountryCode = "") Then
                                    sPayCode = "30"
                                Else
                                    sPayCode = "44"
                                End If
                            ElseIf oPayment.Priority Then
                                sPayCode = "90"
                            ElseIf Left$(oPayment.BANK_SWIFTCode, 6) = "DNBASG" And (oPayment.PayCode = "403" Or (oPayment.ToOwnAccount)) Then
                                sPayCode = "52" ' Transfer within ZENMETRO in the same currency
                            ElseIf Left(oPayment.BANK_SWIFTCode, 6) <> "DNBASG" Then
                                ' Other receiving banks: manual ACH gives 70, manual SAL gives 72,
                                ' and everything else 90.
                                If oPayment.DnBNORTBIPayType = "ACH" And sTP_PayType = "M" Then
                                    sPayCode = "70"
                                ElseIf oPayment.DnBNORTBIPayType = "SAL" And sTP_PayType = "M" Then
                                    sPayCode = "72"
                                Else
                                    sPayCode = "90"
                                End If
                            ElseIf Left$(oPayment.BANK_SWIFTCode, 6) = "DNBASG" Then
                                sPayCode = "69"
                                sPayCode = "90"
                            Else
                                sPayCode = "common"
                            End If
                        ElseIf (oPayment.I_CountryCode = "AU" Or oPayment.BANK_AccountCountryCode = "AU") And oPayment.MON_InvoiceCurrency = "AUD" And oPayment.MON_InvoiceCurrency = oPayment.MON_AccountCurrency Then
                            If oPayment.DnBNORTBIPayType = "LOCALLOW" Then
                                sPayCode = "84"   ' Low value in the same currency
                            ElseIf oPayment.DnBNORTBIPayType = "LOCALHIGH" Then
                                sPayCode = "85"   ' High value in the same currency
                            ElseIf oPayment.DnBNORTBIPayType = "LOCALCHECK" Then
                                sPayCode = "86"   ' Cheque
                            ElseIf oPayment.E_Account = "" Or _
                                oPayment.E_Account = "A CHEQUE" Or _
                                oPayment.E_Account = "CHECK" Then
                                sPayCode = "86"   ' Cheque
                            ElseIf oPayment.Priority Then
                                sPayCode = "85"   ' High value in the same currency
                            Else
                                sPayCode = "84"   ' Low value in the same currency
                            End If
                        Else
                            sPayCode = "common"
                        End If
                    ElseIf oPayment.PayType = "S" And sTP_PayType = "M" Then
                        ' Outside "D", manual salary gives 72 and manual "M" gives 70. All other
                        ' types go to the fallback.
                        sPayCode = "72"
                    ElseIf oPayment.PayType = "M" And sTP_PayType = "M" Then
                        sPayCode = "70" ' Payments entered manually
                    Else
                        sPayCode = "common"
                    End If
            End Select

            ' Shared fallback for every branch that set "common". Each path below either assigns a
            ' code or raises an error, so "common" is never returned.
            If sPayCode = "common" Then
                ' SEPA membership of the debit bank's country, combined with bInSEPA, so that the
                ' SEPA codes need both ends inside SEPA.
                bI_InSEPA = IsSEPACountry(sI_BankCountry)

                ' In VB an empty string compares equal to vbNullString, so this test catches both
                ' "" and Nothing, as well as PayCode 160.
                If oPayment.E_Account = vbNullString Or oPayment.PayCode = "160" Then
                    ' No account at all, or Giro
                    If oPayment.Cheque = BabelFiles.ChequeType.SendToPayer And (sI_BankCountry = "NO" Or sI_BankCountry = "GB" Or sI_BankCountry = "SG") Then
                        sPayCode = "45"
                    Else
                        sPayCode = "44" ' Cheque or domestic giro payment
                    End If
                ElseIf Not oPayment.BANK_I_Domestic And Left$(oPayment.BANK_I_SWIFTCode, 4) <> "DNBA" Then
                    ' Non-domestic payments from a debit bank outside DNBA get 51, the same as the
                    ' opening test gives for domestic ones.
                    sPayCode = "51"
                ElseIf (oPayment.ToOwnAccount Or oPayment.PayCode = "403") And Left$(oPayment.BANK_SWIFTCode, 4) = "DNBA" Then
                    If Left$(oPayment.BANK_SWIFTCode, 8) = Left$(oPayment.BANK_I_SWIFTCode, 8) Then
                        sI_Currency = dbSelectAccountCurrency(oPayment.I_Account)
                        sE_Currency = dbSelectAccountCurrency(oPayment.E_Account)
                        If Len(sE_Currency) > 0 And sI_Currency = sE_Currency And sI_Currency = oPayment.MON_InvoiceCurrency Then
                            sPayCode = "52" ' Transfer within ZENMETRO in the same currency
                        Else
                            sPayCode = "53" ' Exchange
                        End If
                    Else
                        sE_SWIFT = dbSelectAccountSWIFT(oPayment.E_Account)
                        If Len(sE_SWIFT) > 0 Then
                            sPayCode = "54"
                        Else
                            sErrorText = LRSCommon(20040) & " " & oPayment.I_Account & vbCrLf
                            sErrorText = sErrorText & LRSCommon(20041) & " " & StringToDate(oPayment.DATE_Payment) & vbCrLf
                            sErrorText = sErrorText & LRSCommon(20042) & " " & oPayment.E_Name & vbCrLf
                            sErrorText = sErrorText & LRSCommon(20043) & " " & oPayment.E_Account & vbCrLf
                            sErrorText = sErrorText & LRSCommon(20044) & " " & Format(oPayment.MON_InvoiceAmount / 100, "##,##0.00")
                            MsgBox(LRSCommon(20045) & vbCrLf & vbCrLf & sErrorText, MsgBoxStyle.Exclamation, "PelnoVik")
                            sPayCode = "-1"
                            Err.Raise(20045, , sErrorText)
                        End If
                    End If
                ElseIf (oPayment.ToOwnAccount Or oPayment.PayCode = "403" Or InStr(oPayment.NOTI_NotificationMessageToBank, "INTC") > 0) And Left$(oPayment.BANK_SWIFTCode, 4) <> "DNBA" Then
                    sPayCode = "48"
                ElseIf IsIBANNumber(oPayment.E_Account, True, False, "") And (Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11) And bInSEPA And oPayment.MON_InvoiceCurrency = "EUR" And oPayment.MON_ChargeMeDomestic And Not oPayment.MON_ChargeMeAbroad And bI_InSEPA Then
                    ' Foreign SEPA credittransfer
                    If oPayment.Structured Or IsPaymentStructured(oPayment) Then
                        sPayCode = "60"
                    Else
                        sPayCode = "61"
                    End If
                Else
                    ' Anything not caught above is an ordinary foreign payment. For example, an
                    ' EUR IBAN payment from a debit bank outside SEPA fails the SEPA test and
                    ' lands here with 50.
                    sPayCode = "50" ' Ordinary foreign payment
                End If
            End If
        End If
        ' The result is "" only where a country branch assigned nothing. When error 20045 is
        ' raised, this line is never reached.
        bbGetPayCodeTelepayPlus = sPayCode

    End Function

End Module
