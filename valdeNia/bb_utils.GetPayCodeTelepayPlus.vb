' Picks the pay-code string exported for one Payment, based on where the payer's bank is, what
' kind of payment it is and how the beneficiary account looks. The function first separates
' domestic payments from international ones. It then branches on the country letters in the
' payer's SWIFT code, and within each country on PayType, PayCode, Priority, currencies, charge
' flags and IBAN form. Branches that cannot decide set the marker "common", which a shared
' fallback after the country switch replaces with a generic code. Own-account transfers look the
' accounts up with dbSelectAccountCurrency or dbSelectAccountSWIFT, and stop with a message box
' and error 20045 when the receiving account is unknown. Option Compare Text makes the = and <>
' tests and the string Select Case here ignore letter case, so for example "ipblow" matches
' "IPBLOW".
Option Compare Text
Option Strict Off
Option Explicit On

Partial Module bb_utils


    ''' <summary>
    ''' Returns the code for oPayment as a string. sTP_PayType is a second pay-type hint. When it is
    ''' "M", several branches handle the payment as a multiple payment even if oPayment.PayType says
    ''' otherwise, and the "D" branches of several countries exclude it. The result is built in
    ''' sReturnString and assigned to the function name at the end. The only other way out is the
    ''' error raised when an own-account receiver is not found.
    ''' </summary>
    Public Function bbGetPayCodeTelepayPlus(ByVal oPayment As Payment, ByVal sTP_PayType As String) As String
        ' Will return a TelepayPlus-code (Freetext) from code from discription/code in Exchangefile
        Dim sReturnString As String = ""

        '05.02.2018 - Added eufte and cbiEU
        Dim bEUFTE As Boolean = False
        ' Set only inside the "common" fallback. It is taken from the payer's SWIFT country
        ' letters, while bEUFTE is taken from BANK_CountryCode, so the fallback's euro code needs
        ' both sides to pass IsSEPACountry.
        Dim bTarget2 As Boolean = False
        ' Reflects BANK_CountryCode, not the payer's country. It is read by the SE, DK and GB IBAN
        ' tests.
        Dim bIsEU As Boolean
        ' Holds two letters of text despite its prefix. It is read only in the "common" fallback,
        ' for the cheque-country test and for bTarget2.
        Dim iCountryCode As String

        ' In a SWIFT/BIC code, characters 5 and 6 are the country, so "ABCDSESS" gives "SE". A
        ' code shorter than five characters gives "", which matches no country case below.
        iCountryCode = Mid(oPayment.BANK_I_SWIFTCode, 5, 2) 'Country part of Payers SWIFT-address

        ' check if paymentuses EUFTE
        bEUFTE = IsSEPACountry(oPayment.BANK_CountryCode)
        '02.04.2020
        bIsEU = IsEUCountry(oPayment.BANK_CountryCode)
        'Recode 07.06.2010, now only recode from PayTypeNNN..
        'Replace PayTypeNNN w/TP-codes
        If (oPayment.BANK_I_Domestic = True Or oPayment.BANK_CountryCode = oPayment.BANK_AccountCountryCode) And Left(oPayment.BANK_I_SWIFTCode, 4) <> "DNBA" Then
            'Domestic payment
            ' XNET 08.02.2013
            ' Change fom 04/
            sReturnString = "51"
        Else
            'International Payment
            'From "Domestic Payment, Foreign specification" to "International Credit Transfer - Transferno"
            Select Case Mid(oPayment.BANK_I_SWIFTCode, 5, 2)
                ' The international switch is reached when the payment is neither domestic nor to
                ' the same country, or when the payer's SWIFT starts with the fixed bank code the
                ' domestic test excludes. Only the eight countries listed have branches. Any other
                ' country letters match no Case, leave the result empty and skip the fallback, so
                ' an empty string is returned.
                Case "NO"
                    ' Applies when DnBNORTBIPayType starts with "IPB", the payer or its account is
                    ' in NO, and invoice and account currency are both AUD with the beneficiary
                    ' bank in AU. Only IPBLOW and IPBHIGH set a code. Another IPB-prefixed value
                    ' leaves the result empty, and since that is not "common" it is returned
                    ' empty.
                    If Left$(oPayment.DnBNORTBIPayType, 3) = "IPB" And (oPayment.I_CountryCode = "NO" Or oPayment.BANK_AccountCountryCode = "NO") And oPayment.MON_InvoiceCurrency = "AUD" And oPayment.MON_InvoiceCurrency = oPayment.MON_AccountCurrency And oPayment.BANK_CountryCode = "AU" Then
                        'International Priority Billing
                        ' XNET 04.07.2013
                        ' Change fom FOR/FORHIGH
                        If oPayment.DnBNORTBIPayType = "IPBLOW" Then
                            sReturnString = CStr(97)
                        ElseIf oPayment.DnBNORTBIPayType = "IPBHIGH" Then
                            sReturnString = CStr(98)
                        End If
                    ElseIf Left$(oPayment.DnBNORTBIPayType, 3) = "IPB" And (oPayment.I_CountryCode = "NO" Or oPayment.BANK_AccountCountryCode = "NO") And oPayment.MON_InvoiceCurrency = "SGD" And oPayment.MON_InvoiceCurrency = oPayment.MON_AccountCurrency And oPayment.BANK_CountryCode = "SG" Then
                        'International Priority Billing
                        ' XNET 04.07.2013
                        ' Change fom FOR/FORHIGH
                        If oPayment.DnBNORTBIPayType = "IPBLOW" Then
                            sReturnString = CStr(93)
                        ElseIf oPayment.DnBNORTBIPayType = "IPBHIGH" Then
                            sReturnString = CStr(94)
                        End If
                    Else
                        ' Without an IPB match, PayType decides. "I" splits on ToOwnAccount, "M"
                        ' or an "S" with hint "M" gives "52", and everything else, including "D",
                        ' falls to "01".
                        If oPayment.PayType = "I" Then
                            ' XNET 08.02.2013
                            ' Change fom 22 /
                            If oPayment.ToOwnAccount Then
                                sReturnString = "54"
                            Else
                                sReturnString = "02"
                            End If

                        ElseIf oPayment.PayType = "M" Or (oPayment.PayType = "S" And sTP_PayType = "M") Then
                            sReturnString = "52" 'Multiple i ZenmeTro NOR
                        Else
                            sReturnString = "01"
                        End If
                    End If
                ' Sweden. A "D" payment with hint "M" skips the first branch and, being neither
                ' "S" nor "I", ends in the final Else with "07".
                Case "SE"
                    ' The tests below run in order and the first match wins. Priority is checked
                    ' before PayCode, so a priority payment never reaches the own-account or giro
                    ' tests.
                    If oPayment.PayType = "D" And sTP_PayType <> "M" Then
                        ' NBNO XNET 23.09.2011 - Endret linje under sReturnstring = 25 pga. ny måte å håndtere IPB på
                        If oPayment.Priority Then
                            ' A priority payment gets "13" only with PayCode 406, and "09" for
                            ' every other code.
                            If oPayment.PayCode = "406" Then
                                sReturnString = "13"
                            Else
                                sReturnString = "09"
                            End If
                        Else
                            ' For non-priority payments the order is PayCode 105, then own-account
                            ' transfer inside the same bank, then own-account elsewhere, then 160,
                            ' then 175/176, and finally the account-shape tests.
                            If oPayment.PayCode = "105" Then
                                sReturnString = "11"
                            ElseIf (oPayment.PayCode = "403" Or oPayment.ToOwnAccount = True) And Left$(oPayment.BANK_SWIFTCode, 6) = "DNBASE" Then
                                ' Own-account transfer within the same bank and country. Both
                                ' account currencies are read from the account table, and an empty
                                ' receiver currency is taken to mean the receiving account is not
                                ' registered.
                                Dim sOwnI_AccountCurrency As String = dbSelectAccountCurrency(oPayment.I_Account)
                                Dim sOwnE_AccountCurrency As String = dbSelectAccountCurrency(oPayment.E_Account)

                                If Len(sOwnE_AccountCurrency) > 0 Then
                                    ' "10" needs all three currencies equal: payer account SEK,
                                    ' receiver account SEK and invoice SEK gives "10". Payer
                                    ' account SEK with receiver account EUR gives "17", as does
                                    ' any invoice currency that differs.
                                    If sOwnI_AccountCurrency = sOwnE_AccountCurrency And sOwnI_AccountCurrency = oPayment.MON_InvoiceCurrency Then
                                        ' Fra samme land, samme valuta. Ingen konv. Kan ikke velge salg-kjøp
                                        sReturnString = "10"
                                    Else
                                        ' Fra samme land, samme valuta. Sjekker om de er i samme valuta. IF ikke, bruk salg-kjøp
                                        sReturnString = "17" ' S-K
                                    End If
                                Else
                                    ' Builds a multi-line message. Each line holds one detail:
                                    ' payer account, payment date, receiver name, receiver account
                                    ' and amount. The amount is held in hundredths, so 1234550
                                    ' prints as "12,345.50". The message box then shows the
                                    ' LRSCommon 20045 text above it.
                                    Dim sMessage As String
                                    ' No recipientaccount in ZENMETRO NOR
                                    sMessage = LRSCommon(20040) & " " & oPayment.I_Account & vbCrLf
                                    '20041=Date
                                    sMessage = sMessage & LRSCommon(20041) & " " & CStr(StringToDate(oPayment.DATE_Payment)) & vbCrLf
                                    sMessage = sMessage & LRSCommon(20042) & " " & oPayment.E_Name & vbCrLf
                                    '20043=Account
                                    sMessage = sMessage & LRSCommon(20043) & " " & oPayment.E_Account & vbCrLf
                                    '20044=Amount
                                    sMessage = sMessage & LRSCommon(20044) & " " & Format(oPayment.MON_InvoiceAmount / 100, "##,##0.00")


                                    '20045=Recipient account not found in ZenmeTro NOR's database.
                                    'The transfer from localaccounts is not PelnoVik-supported.%1"%2Payment will not be exported.%1%1Parts of the payment:%1"%3
                                    MsgBox(LRSCommon(20045) & vbCrLf & sMessage, MsgBoxStyle.Exclamation, "PelnoVik")

                                    ' The "-1" is set just before the raise. Err.Raise then
                                    ' throws, so the caller gets error 20045 carrying the same
                                    ' message rather than a normal return.
                                    sReturnString = "-1"
                                    Err.Raise(20045, , sMessage)

                                End If
                            ElseIf oPayment.PayCode = "403" Or oPayment.ToOwnAccount = True Then
                                Dim sOwnI_AccountCurrency As String = dbSelectAccountCurrency(oPayment.I_Account)
                                Dim sOwnE_AccountCurrency As String = dbSelectAccountCurrency(oPayment.E_Account)

                                ' An own-account or PayCode 403 transfer whose receiving bank is
                                ' not the same bank and country gets "48". The two currency
                                ' lookups above do not affect it.
                                sReturnString = "48"
                            ElseIf oPayment.PayCode = "160" Then
                                sReturnString = "05" ' 03 --> 05 / 03.02.2017 --> Pensjonsutbet.valuta swift

                                'XNET 23.03.2010
                            ElseIf oPayment.PayCode = "175" Or oPayment.PayCode = "176" Then

                                sReturnString = "09" 'IPA
                            Else
                                ' A blank receiver account gives "05" before any invoice or
                                ' account-shape test. This is the same code as PayCode 160.
                                If EmptyString(oPayment.E_Account) Then
                                    ' Pensjonsutbetaling
                                    sReturnString = "05"
                                Else
                                    ' Account shape is examined only when the first invoice
                                    ' carries free text or a non-blank Unique_Id. No invoices, or
                                    ' an invoice with neither, gives "07".
                                    If oPayment.Invoices.Count > 0 Then
                                        If oPayment.Invoices(1).Freetexts.Count > 0 Or Len(Trim$(oPayment.Invoices(1).Unique_Id)) > 0 Then
                                            ' The Mid$ test looks at the second-to-last character.
                                            ' For "1234567-8" it reads position 8 and finds "-".
                                            ' PayCode 190 or a PlusGiro account type also lead
                                            ' here. All three operands are evaluated, because Or
                                            ' does not short-circuit.
                                            If oPayment.PayCode = "190" Or oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Or Mid$(oPayment.E_Account, Len(oPayment.E_Account) - 1, 1) = "-" Then  '"2" <blanks> then '3 to 10 digits
                                                sReturnString = "04" 'Plusgiro
                                                'XNET 23.03.2010
                                            ElseIf Len(oPayment.E_Account) < 9 Or oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                ' A receiver account shorter than 9 characters, such
                                                ' as "12345678", or a Bankgiro account type gives
                                                ' "03". A longer account with neither type, such as
                                                ' "12345678901", gives "06".
                                                sReturnString = "03" 'Bankgiro - 3
                                            Else
                                                sReturnString = "06" 'Bankgiro
                                            End If
                                        Else
                                            sReturnString = "07" ' Utbetalinger
                                        End If
                                    Else
                                        sReturnString = "07" ' Utbetalinger
                                    End If
                                End If
                            End If
                        End If
                    ElseIf oPayment.PayType = "S" Then
                        ' Every "S" payment gets "08", whatever the hint says.
                        sReturnString = "08"
                    ElseIf oPayment.PayType = "I" Then 'IPI
                        'Added codecheck for IPA Utenlandsbetaling Sverige 06.12.2010
                        If oPayment.PayCode = "406" Then
                            ' PayCode 406 is checked before the receiver account is looked at, so
                            ' even a blank account gets "13".
                            sReturnString = "13" ' International priority payment in DnBNOR
                        Else
                            If EmptyString(oPayment.E_Account) Then
                                ' Pensjonsutbetaling
                                sReturnString = "14"
                            Else
                                ' With an account present, Priority wins over the own-account
                                ' tests that follow.
                                If oPayment.Priority Then
                                    sReturnString = "16"
                                    'XokNET 05.11.2013 added check for DnBNOR as Sender ==> change from 21 to 53, added transferno
                                ElseIf (oPayment.PayCode = "403" Or oPayment.ToOwnAccount = True) And Left$(oPayment.BANK_SWIFTCode, 6) = "DNBASE" Then
                                    ' Same lookup and codes as the "D" path above: "10" when all
                                    ' currencies match, "17" otherwise, and error 20045 when the
                                    ' receiver account is unknown.
                                    Dim sOwnI_AccountCurrency As String = dbSelectAccountCurrency(oPayment.I_Account)
                                    Dim sOwnE_AccountCurrency As String = dbSelectAccountCurrency(oPayment.E_Account)

                                    If Len(sOwnE_AccountCurrency) > 0 Then
                                        If sOwnI_AccountCurrency = sOwnE_AccountCurrency And sOwnI_AccountCurrency = oPayment.MON_InvoiceCurrency Then
                                            ' Fra samme land, samme valuta. Ingen konv. Kan ikke velge salg-kjøp
                                            sReturnString = "10"
                                        Else
                                            ' Fra samme land, samme valuta. Sjekker om de er i samme valuta. IF ikke, bruk salg-kjøp
                                            sReturnString = "17" ' S-K
                                        End If
                                    Else
                                        Dim sMessage As String
                                        ' No recipientaccount in ZENMETRO NOR
                                        sMessage = LRSCommon(20040) & " " & oPayment.I_Account & vbCrLf
                                        '20041=Date
                                        sMessage = sMessage & LRSCommon(20041) & " " & CStr(StringToDate(oPayment.DATE_Payment)) & vbCrLf
                                        sMessage = sMessage & LRSCommon(20042) & " " & oPayment.E_Name & vbCrLf
                                        '20043=Account
                                        sMessage = sMessage & LRSCommon(20043) & " " & oPayment.E_Account & vbCrLf
                                        '20044=Amount
                                        sMessage = sMessage & LRSCommon(20044) & " " & Format(oPayment.MON_InvoiceAmount / 100, "##,##0.00")


                                        '20045=Recipient account not found in ZenmeTro NOR's database.
                                        'The transfer from localaccounts is not PelnoVik-supported.%1"%2Payment will not be exported.%1%1Parts of the payment:%1"%3
                                        MsgBox(LRSCommon(20045) & vbCrLf & sMessage, MsgBoxStyle.Exclamation, "PelnoVik")

                                        sReturnString = "-1"
                                        Err.Raise(20045, , sMessage)
                                    End If

                                ElseIf oPayment.PayCode = "403" Or oPayment.ToOwnAccount = True Then
                                    ' Own-account or PayCode 403 transfers to a different bank get
                                    ' "48".
                                    sReturnString = "48"
                                Else
                                    'Added 04.04.2020
                                    ' Added also check for IBAN
                                    If IsIBANNumber(oPayment.E_Account) And Not EmptyString(oPayment.BANK_SWIFTCode) And (oPayment.MON_TransferCurrency = "EUR" Or oPayment.MON_TransferCurrency = "SEK") And bIsEU Then
                                        ' Needs an IBAN receiver account, a non-empty SWIFT code,
                                        ' transfer currency EUR or SEK, and a beneficiary bank in
                                        ' a country for which IsEUCountry is true. Any other case
                                        ' leaves the result empty for the default below.
                                        sReturnString = "19"
                                    End If
                                End If
                            End If
                        End If
                        ' Catches only the "I" path that fell through the IBAN test. Every other
                        ' "I" path has already set a code or raised.
                        If EmptyString(sReturnString) Then sReturnString = "20" 'standard betaling
                    Else 'IUO
                        ' Also reached by a "D" payment carrying hint "M".
                        sReturnString = "07"
                    End If
                ' Denmark. The branch order matters here as well: the large-priority test runs
                ' before PayCode 301 and the own-account tests.
                Case "DK"
                    If oPayment.PayType = "D" And sTP_PayType <> "M" Then
                        ' Amounts are in hundredths, so 500000000 is 5,000,000.00. A priority
                        ' payment of 6,000,000.00 with a SWIFT code gets "35" even if its PayCode
                        ' is 301 or 403.
                        If oPayment.Priority And oPayment.MON_InvoiceAmount > 500000000 And Not EmptyString(oPayment.BANK_SWIFTCode) Then
                            'IPA
                            'XokNET 10.05.2013 - added Emptystring-check to be sure
                            'that IBAN-payments not are exported as IPA
                            sReturnString = "35" 'IPA-utlandsbetaling:
                        ElseIf oPayment.PayCode = "301" Then
                            If oPayment.Invoices.Count > 0 Then
                                ' Uses the first two characters of the first invoice's Unique_Id.
                                ' An empty or unlisted prefix goes to Case Else, giving "21", the
                                ' same code as prefix "71".
                                Select Case Left$(oPayment.Invoices(1).Unique_Id, 2)  'KID/OCR-nr
                                    Case "71"
                                        sReturnString = "21" 'Kreditoverføring
                                    Case "73"
                                        sReturnString = "22" 'Debetoverføring
                                    Case "75"
                                        sReturnString = "23" 'Rentenotaoverføring
                                    Case "01"
                                        sReturnString = "24" 'Kreditoverføring
                                    Case "04"
                                        sReturnString = "25" 'Debetoverføring
                                    Case "15"
                                        sReturnString = "26" 'Overføring til konti i ZenmeTro NOR Danmark
                                    Case Else
                                        sReturnString = "21" 'Kreditoverføring

                                End Select
                            Else
                                sReturnString = "21" 'Kreditoverføring
                            End If
                        ElseIf Left$(oPayment.BANK_SWIFTCode, 6) = "DNBADK" And (oPayment.PayCode = "403" Or oPayment.ToOwnAccount = True) Then
                            ' Own-account transfer within the same bank in DK. The currency rule
                            ' is the same as Sweden's, but it yields "52" and "53" instead of "10"
                            ' and "17".
                            Dim sOwnI_AccountCurrency As String = dbSelectAccountCurrency(oPayment.I_Account)
                            Dim sOwnE_AccountCurrency As String = dbSelectAccountCurrency(oPayment.E_Account)

                            If Len(sOwnE_AccountCurrency) > 0 Then
                                If sOwnI_AccountCurrency = sOwnE_AccountCurrency And sOwnI_AccountCurrency = oPayment.MON_InvoiceCurrency Then
                                    ' Fra samme land, samme valuta. Ingen konv. Kan ikke velge salg-kjøp
                                    sReturnString = "52"
                                Else
                                    ' Fra samme land, samme valuta. Sjekker om de er i samme valuta. IF ikke, bruk salg-kjøp
                                    sReturnString = "53" 'S-K
                                End If
                            Else
                                ' Same message and error 20045 as the Swedish branch when the
                                ' receiving account has no currency on record.
                                Dim sMessage As String
                                ' No recipientaccount in ZENMETRO NOR
                                sMessage = LRSCommon(20040) & " " & oPayment.I_Account & vbCrLf
                                '20041=Date
                                sMessage = sMessage & LRSCommon(20041) & " " & CStr(StringToDate(oPayment.DATE_Payment)) & vbCrLf
                                sMessage = sMessage & LRSCommon(20042) & " " & oPayment.E_Name & vbCrLf
                                '20043=Account
                                sMessage = sMessage & LRSCommon(20043) & " " & oPayment.E_Account & vbCrLf
                                '20044=Amount
                                sMessage = sMessage & LRSCommon(20044) & " " & Format(oPayment.MON_InvoiceAmount / 100, "##,##0.00")


                                '20045=Recipient account not found in ZenmeTro NOR's database.
                                'The transfer from localaccounts is not PelnoVik-supported.%1"%2Payment will not be exported.%1%1Parts of the payment:%1"%3
                                MsgBox(LRSCommon(20045) & vbCrLf & sMessage, MsgBoxStyle.Exclamation, "PelnoVik")

                                sReturnString = "-1"
                                Err.Raise(20045, , sMessage)
                            End If

                        ElseIf oPayment.PayCode = "403" Or oPayment.ToOwnAccount = True Then
                            ' Own-account or PayCode 403 to another bank.
                            sReturnString = "48"
                        Else
                            ' PayCode 150 gives "27", and 160 gives "30". Code 151 and any other
                            ' code with a receiver account both end in "28", while a blank account
                            ' gives "30".
                            Select Case oPayment.PayCode
                                Case "150"
                                    'Dankort - emission (43) - Grønland
                                    sReturnString = "27"
                                Case "151"
                                    'Dankort - emission (43) - Øvrige
                                    sReturnString = "28"
                                Case "160"
                                    ' Pensjonsutbetaling
                                    sReturnString = "30"
                                Case Else
                                    ' Pensjonsutbetaling
                                    If EmptyString(oPayment.E_Account) Then
                                        sReturnString = "30"
                                    Else
                                        sReturnString = "28"
                                    End If
                            End Select
                        End If
                    ElseIf oPayment.PayType = "S" Then
                        ' "S" and "M" give the same code here. Hint "M" alone does not lead here
                        ' unless PayType is also "S" or "M".
                        sReturnString = "29"
                    ElseIf oPayment.PayType = "M" Then
                        sReturnString = "29"
                    ElseIf oPayment.PayType = "I" Then
                        'Added codecheck for IPA Utenlandsbetaling Denmark
                        If oPayment.PayCode = "406" Then
                            ' PayCode 406 is tested before the account, as in Sweden.
                            sReturnString = "33" ' International priority payment in DnBNOR
                        Else
                            ' A blank account gives "31". With an account present, Priority gives
                            ' "50" before any IBAN test.
                            If EmptyString(oPayment.E_Account) Then
                                sReturnString = "31"
                            ElseIf oPayment.Priority Then
                                sReturnString = "50"
                            Else
                                ' The two conditions both give "36" but differ. The first needs
                                ' IsSEPACountry and EUR; the second needs IsEUCountry and EUR or
                                ' SEK. A SEPA-only bank country with a SEK IBAN payment therefore
                                ' falls to "50".
                                If bEUFTE = True And IsIBANNumber(oPayment.E_Account) And oPayment.MON_TransferCurrency = "EUR" Then
                                    sReturnString = "36" 'telgipen
                                ElseIf bIsEU = True And IsIBANNumber(oPayment.E_Account) And (oPayment.MON_TransferCurrency = "EUR" Or oPayment.MON_TransferCurrency = "SEK") Then
                                    sReturnString = "36" 'telgipen
                                Else
                                    sReturnString = "50" 'Standard
                                End If
                            End If
                        End If
                    Else    ' unknown paytype
                        ' Also reached by a "D" payment with hint "M".
                        sReturnString = "50" 'Standard
                    End If
                ' Finland. PayCode 406 is checked before PayType, so any 406 payment gets "59".
                Case "FI"
                    If oPayment.PayCode = "406" Then
                        sReturnString = "59"
                    ElseIf oPayment.PayType = "D" And sTP_PayType <> "M" Then
                        ' Own-account transfer within the same bank in FI follows the same 52/53
                        ' rule and error as Denmark.
                        If Left$(oPayment.BANK_SWIFTCode, 6) = "DNBAFI" And (oPayment.PayCode = "403" Or oPayment.ToOwnAccount = True) Then
                            Dim sOwnI_AccountCurrency As String = dbSelectAccountCurrency(oPayment.I_Account)
                            Dim sOwnE_AccountCurrency As String = dbSelectAccountCurrency(oPayment.E_Account)

                            If Len(sOwnE_AccountCurrency) > 0 Then
                                If sOwnI_AccountCurrency = sOwnE_AccountCurrency And sOwnI_AccountCurrency = oPayment.MON_InvoiceCurrency Then
                                    sReturnString = "52" ' Lik valuta: Euro-Euro
                                Else
                                    sReturnString = "53" ' differende valuta: SK, NOK-EUR
                                End If
                            Else
                                Dim sMessage As String
                                ' No recipientaccount in ZENMETRO NOR
                                sMessage = LRSCommon(20040) & " " & oPayment.I_Account & vbCrLf
                                '20041=Date
                                sMessage = sMessage & LRSCommon(20041) & " " & CStr(StringToDate(oPayment.DATE_Payment)) & vbCrLf
                                sMessage = sMessage & LRSCommon(20042) & " " & oPayment.E_Name & vbCrLf
                                '20043=Account
                                sMessage = sMessage & LRSCommon(20043) & " " & oPayment.E_Account & vbCrLf
                                '20044=Amount
                                sMessage = sMessage & LRSCommon(20044) & " " & Format(oPayment.MON_InvoiceAmount / 100, "##,##0.00")


                                '20045=Recipient account not found in ZenmeTro NOR's database.
                                'The transfer from localaccounts is not PelnoVik-supported.%1"%2Payment will not be exported.%1%1Parts of the payment:%1"%3
                                MsgBox(LRSCommon(20045) & vbCrLf & sMessage, MsgBoxStyle.Exclamation, "PelnoVik")

                                sReturnString = "-1"
                                Err.Raise(20045, , sMessage)
                            End If

                        Else
                            ' The FI euro test needs EUR for both account and invoice, an IBAN
                            ' receiver, a SWIFT code of 8 or 11 characters or none at all, and
                            ' charges split with ChargeMeDomestic set and ChargeMeAbroad clear. A
                            ' 9-character SWIFT code, or any charge flag mismatch, drops to "61".
                            If (oPayment.MON_AccountCurrency = "EUR" And oPayment.MON_InvoiceCurrency = "EUR") And IsIBANNumber(oPayment.E_Account) And (Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11 Or Len(oPayment.BANK_SWIFTCode) = 0) And oPayment.MON_ChargeMeDomestic = True And oPayment.MON_ChargeMeAbroad = False Then
                                ' Priority is checked before structure, so a priority payment gets
                                ' "63" even if it is structured.
                                If oPayment.Priority Then
                                    sReturnString = "63"
                                ElseIf oPayment.PayCode = "301" Or IsPaymentStructured(oPayment) Then
                                    If Left$(oPayment.BANK_SWIFTCode, 6) = "DNBAFI" Then
                                        sReturnString = "65"
                                    Else
                                        sReturnString = "60"
                                    End If
                                Else
                                    'FIN-betaling til utlandet, domestic/SHARE
                                    If Left$(oPayment.BANK_SWIFTCode, 6) = "DNBAFI" Then
                                        sReturnString = "66"
                                    Else
                                        sReturnString = "61"
                                    End If
                                End If
                            Else
                                sReturnString = "61"
                            End If
                        End If
                    ElseIf oPayment.PayType = "S" Or sTP_PayType = "M" Then
                        ' Also reached by a "D" payment with hint "M", because the branch above
                        ' excludes that hint. On top of the euro test it needs bEUFTE, otherwise
                        ' "50".
                        If (oPayment.MON_AccountCurrency = "EUR" And oPayment.MON_InvoiceCurrency = "EUR") And IsIBANNumber(oPayment.E_Account) And (Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11 Or Len(oPayment.BANK_SWIFTCode) = 0) And oPayment.MON_ChargeMeDomestic = True And oPayment.MON_ChargeMeAbroad = False And bEUFTE = True Then
                            sReturnString = "62"  'Euro-Gire
                        Else
                            sReturnString = "50"  'standard
                        End If
                    ElseIf oPayment.PayType = "I" Then
                        ' Unlike the "D" and "S" tests, this one requires a SWIFT code of 8 or 11
                        ' characters. An "I" payment with no SWIFT code therefore goes to
                        ' "common".
                        If (oPayment.MON_AccountCurrency = "EUR" And oPayment.MON_InvoiceCurrency = "EUR") And IsIBANNumber(oPayment.E_Account) And (Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11) And oPayment.MON_ChargeMeDomestic = True And oPayment.MON_ChargeMeAbroad = False Then
                            'FIN-betaling til utlandet, domestic/SHARE
                            If bEUFTE Then
                                If oPayment.Structured Or IsPaymentStructured(oPayment) Then
                                    sReturnString = "60"
                                Else
                                    sReturnString = "61"
                                End If
                            Else
                                ' "common" is a marker and is never returned. The fallback after
                                ' the country switch replaces it with a real code.
                                sReturnString = "common" 'get this from CodesfromDet-file
                            End If
                        Else
                            sReturnString = "common" 'get this from CodesfromDet-file
                        End If
                    Else    'unknown paytype
                        sReturnString = "common" 'get this from CodesfromDet-file
                    End If
                ' United Kingdom.
                Case "GB"
                    ' ta vare på ACH, Automated Clearing House. gir 70, AC, ACH
                    If oPayment.PayType = "D" And sTP_PayType <> "M" Then
                        ' The payer account currency is fetched once here and reused by the
                        ' same-bank currency test and by the priority test further down.
                        Dim sOwnI_AccountCurrency As String = dbSelectAccountCurrency(oPayment.I_Account)

                        ' A payer bank that is not domestic and whose SWIFT lacks the fixed bank
                        ' code gets "51", as in the domestic branch.
                        If oPayment.BANK_I_Domestic = False And Left$(oPayment.BANK_I_SWIFTCode, 4) <> "DNBA" Then
                            'Payment from other SWIFT 2000 other than DnBNOR
                            sReturnString = "51"

                        ElseIf oPayment.ToOwnAccount = True And Left$(oPayment.BANK_SWIFTCode, 6) = "DNBAGB" Then
                            ' Same-bank own-account transfer follows the 52/53 currency rule and
                            ' the error 20045 path.
                            Dim sOwnE_AccountCurrency As String = dbSelectAccountCurrency(oPayment.E_Account)

                            If Len(sOwnE_AccountCurrency) > 0 Then
                                If sOwnI_AccountCurrency = sOwnE_AccountCurrency And sOwnI_AccountCurrency = oPayment.MON_InvoiceCurrency Then
                                    ' Fra samme land, samme valuta. Ingen konv. Kan ikke velge salg-kjøp
                                    sReturnString = "52"
                                Else
                                    ' Fra samme land, samme valuta. Sjekker om de er i samme valuta. IF ikke, bruk salg-kjøp
                                    sReturnString = "53" 'S-K
                                End If
                            Else
                                ' Same message and error 20045 when the receiving own account has
                                ' no currency on record.
                                Dim sMessage As String
                                ' No recipientaccount in ZENMETRO NOR
                                sMessage = LRSCommon(20040) & " " & oPayment.I_Account & vbCrLf
                                '20041=Date
                                sMessage = sMessage & LRSCommon(20041) & " " & CStr(StringToDate(oPayment.DATE_Payment)) & vbCrLf
                                sMessage = sMessage & LRSCommon(20042) & " " & oPayment.E_Name & vbCrLf
                                '20043=Account
                                sMessage = sMessage & LRSCommon(20043) & " " & oPayment.E_Account & vbCrLf
                                '20044=Amount
                                sMessage = sMessage & LRSCommon(20044) & " " & Format(oPayment.MON_InvoiceAmount / 100, "##,##0.00")


                                '20045=Recipient account not found in ZenmeTro NOR's database.
                                'The transfer from localaccounts is not PelnoVik-supported.%1"%2Payment will not be exported.%1%1Parts of the payment:%1"%3
                                MsgBox(LRSCommon(20045) & vbCrLf & sMessage, MsgBoxStyle.Exclamation, "PelnoVik")

                                sReturnString = "-1"
                                Err.Raise(20045, , sMessage)
                            End If

                        ElseIf Left$(oPayment.BANK_SWIFTCode, 6) = "DNBAGB" Or oPayment.BANK_BranchNo = "405114" And oPayment.BANK_BranchType = BabelFiles.BankBranchType.SortCode Then
                            ' And binds tighter than Or in the condition above, so it reads as
                            ' SWIFT match Or (branch 405114 And sort-code branch type). A matching
                            ' SWIFT code alone is enough; the branch number counts only with the
                            ' SortCode type.
                            sReturnString = "69"
                        ElseIf oPayment.Priority And oPayment.MON_InvoiceCurrency = "GBP" And sOwnI_AccountCurrency <> "GBP" Then
                            ' The order of the GBP tests decides the code. A priority GBP payment
                            ' from a non-GBP account gets "79" whatever its amount. From a GBP
                            ' account, an amount of 300,000.00 (30000000 hundredths) gets "73",
                            ' and 100,000.00 gets "71".
                            sReturnString = "79" 'IBP
                            ' XNET 26.02.2013
                            ' Added 3 elseif below
                        ElseIf oPayment.MON_InvoiceAmount > 20000000 And oPayment.MON_InvoiceCurrency = "GBP" Then
                            ' 20000000 hundredths is 200,000.00. This applies to GBP payments of
                            ' any priority.
                            sReturnString = "73" 'Kronebetaling
                        ElseIf oPayment.Priority And oPayment.MON_InvoiceCurrency = "GBP" Then
                            sReturnString = "71" 'IBP
                        ElseIf oPayment.DnBNORTBIPayType = "ACH" Then
                            ' ACH is tested before currency, so an ACH payment gets "70" in any
                            ' currency.
                            sReturnString = "70"
                            ' XokNET 18.02.2013 added parentheses in next row and corrected logic
                        ElseIf oPayment.MON_InvoiceCurrency = "GBP" Then
                            If oPayment.DnBNORTBIPayType = "ACH" Or (oPayment.PayType = "M" Or oPayment.PayType = "S") Then
                                ' Non-ACH GBP payments get "70" for PayType "M" or "S" and "71"
                                ' for the rest. Non-GBP payments go to "common".
                                sReturnString = "70"
                            Else
                                sReturnString = "71"
                            End If
                        Else
                            sReturnString = "common" 'get this from CodesfromDet-file
                        End If
                    ElseIf oPayment.PayType = "S" And sTP_PayType = "M" Then
                        ' Both of these need hint "M". Without the hint, an "S" or "M" payment
                        ' reaches the GBP test or the final "common".
                        sReturnString = "72" 'Seperate 16 into M --> 38 and S --> 39 (16 = 38, 39, ...)
                    ElseIf oPayment.PayType = "M" And sTP_PayType = "M" Then
                        sReturnString = "70" 'Seperate 16 into M --> 38 and S --> 39 (16 = 38, 39, ...)
                    ElseIf sTP_PayType = "M" And oPayment.MON_InvoiceCurrency = "GBP" Then
                        ' added 03.05.2018
                        sReturnString = "70"
                    ElseIf oPayment.PayType = "I" Then  'IPI
                        bIsEU = IsEUCountry(oPayment.BANK_CountryCode)
                        ' Needs an IBAN receiver, a SWIFT code of 8 or 11 characters, a bank
                        ' country for which IsEUCountry is true, EUR invoice currency and split
                        ' charges. Otherwise the code comes from the fallback.
                        If IsIBANNumber(oPayment.E_Account) And (Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11) And bIsEU = True And oPayment.MON_InvoiceCurrency = "EUR" And oPayment.MON_ChargeMeDomestic = True And oPayment.MON_ChargeMeAbroad = False Then
                            'bank transfer - domestic - within europe
                            sReturnString = "55"
                        Else
                            sReturnString = "common" 'get this from CodesfromDet-file
                        End If

                    Else    ' unknown paytype
                        sReturnString = "common" 'get this from CodesfromDet-file
                    End If
                ' Germany. PayType is not tested until late, so the own-account and IBAN rules
                ' apply to every PayType.
                Case "DE"
                    ' Salg-kjøp if payer is domestic
                    Dim sOwnI_AccountCurrency As String = dbSelectAccountCurrency(oPayment.I_Account)
                    ' Same-bank own-account transfers in DE use the 52/53 rule and the error path.
                    ' The payer currency fetched above is used only here.
                    If Left$(oPayment.BANK_SWIFTCode, 6) = "DNBADE" And (oPayment.PayCode = "403" Or oPayment.ToOwnAccount = True) Then
                        Dim sOwnE_AccountCurrency As String = dbSelectAccountCurrency(oPayment.E_Account)

                        If Len(sOwnE_AccountCurrency) > 0 Then
                            If sOwnI_AccountCurrency = sOwnE_AccountCurrency And sOwnI_AccountCurrency = oPayment.MON_InvoiceCurrency Then
                                ' Fra samme land, samme valuta. Ingen konv. Kan ikke velge salg-kjøp
                                sReturnString = "52"
                            Else
                                ' Fra samme land, samme valuta. Sjekker om de er i samme valuta. IF ikke, bruk salg-kjøp
                                sReturnString = "53" 'S-K
                            End If
                        Else
                            ' Same message and error 20045 as the other same-bank branches.
                            Dim sMessage As String
                            ' No recipientaccount in ZENMETRO NOR
                            sMessage = LRSCommon(20040) & " " & oPayment.I_Account & vbCrLf
                            '20041=Date
                            sMessage = sMessage & LRSCommon(20041) & " " & CStr(StringToDate(oPayment.DATE_Payment)) & vbCrLf
                            sMessage = sMessage & LRSCommon(20042) & " " & oPayment.E_Name & vbCrLf
                            '20043=Account
                            sMessage = sMessage & LRSCommon(20043) & " " & oPayment.E_Account & vbCrLf
                            '20044=Amount
                            sMessage = sMessage & LRSCommon(20044) & " " & Format(oPayment.MON_InvoiceAmount / 100, "##,##0.00")


                            '20045=Recipient account not found in ZenmeTro NOR's database.
                            'The transfer from localaccounts is not PelnoVik-supported.%1"%2Payment will not be exported.%1%1Parts of the payment:%1"%3
                            MsgBox(LRSCommon(20045) & vbCrLf & sMessage, MsgBoxStyle.Exclamation, "PelnoVik")

                            sReturnString = "-1"
                            Err.Raise(20045, , sMessage)
                        End If
                    Else
                        ' An IBAN receiver whose bank country is DE needs no currency, SWIFT or
                        ' charge test. It gets "68" when Priority is set; otherwise structure
                        ' picks "60" or "61".
                        If IsIBANNumber(oPayment.E_Account) And oPayment.BANK_CountryCode = "DE" Then
                            If oPayment.Priority = False Then
                                If oPayment.Structured Or IsPaymentStructured(oPayment) Then
                                    sReturnString = "60"
                                Else
                                    sReturnString = "61"
                                End If
                            Else
                                '    22.07.2013
                                sReturnString = "68"
                            End If
                        ElseIf IsIBANNumber(oPayment.E_Account) And (Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11) And bEUFTE = True And oPayment.MON_InvoiceCurrency = "EUR" And oPayment.MON_ChargeMeDomestic = True And oPayment.MON_ChargeMeAbroad = False Then
                            If oPayment.Structured Or IsPaymentStructured(oPayment) Then
                                sReturnString = "60"
                            Else
                                sReturnString = "61"
                            End If
                        ElseIf oPayment.BANK_I_Domestic = False Then
                            ' What remains is decided by the payer bank and PayType. A
                            ' non-domestic payer bank gives "common"; otherwise "D", "S" and "M"
                            ' give "68" and "I" gives "common". Any other PayType leaves the
                            ' result empty, and that empty string is returned.
                            sReturnString = "common" 'get this from CodesfromDet-file
                        ElseIf oPayment.PayType = "D" Then
                            '    22.07.2013
                            sReturnString = "68"
                        ElseIf oPayment.PayType = "S" Then
                            '    22.07.2013
                            sReturnString = "68"
                        ElseIf oPayment.PayType = "M" Then
                            '    22.07.2013
                            sReturnString = "68"
                        ElseIf oPayment.PayType = "I" Then
                            sReturnString = "common" 'get this from CodesfromDet-file
                        End If
                    End If
                ' United States. PayCode 406 gives "59" before PayType is read.
                Case "US"
                    If oPayment.PayCode = "406" Then
                        sReturnString = "59"
                    ElseIf oPayment.PayType = "D" Then
                        ' A US payer paying in USD.
                        If oPayment.I_CountryCode = "US" And oPayment.MON_InvoiceCurrency = "USD" Then
                            ' The receiver account text doubles as a cheque marker. Empty or one
                            ' of the listed words means a cheque, and Option Compare Text also
                            ' accepts these words in lower case.
                            If oPayment.E_Account = "" Or oPayment.E_Account = "A CHEQUE" Or oPayment.E_Account = "CHECK" Or oPayment.E_Account = "A CHECK" Or oPayment.E_Account = "ACHECK" Then
                                ' A cheque to a US, Canadian or blank receiver country gives "30";
                                ' any other country gives "44".
                                If oPayment.E_CountryCode = "US" Or oPayment.E_CountryCode = "CA" Or oPayment.E_CountryCode = "" Then
                                    sReturnString = "30" 'Check betaling utenlands - "Cheque Domestic (US)"
                                Else
                                    sReturnString = "44" 'Cheque - within europe
                                End If

                            ElseIf (oPayment.ToOwnAccount = True Or oPayment.PayCode = "403") And Left$(oPayment.BANK_SWIFTCode, 4) = "DNBA" Then
                                ' The first eight SWIFT characters hold bank, country and
                                ' location, so equal prefixes mean a transfer inside the same bank
                                ' office. Only then is the currency rule used.
                                If Left$(oPayment.BANK_SWIFTCode, 8) = Left$(oPayment.BANK_I_SWIFTCode, 8) Then
                                    Dim sOwnI_AccountCurrency As String = dbSelectAccountCurrency(oPayment.I_Account)
                                    Dim sOwnE_AccountCurrency As String = dbSelectAccountCurrency(oPayment.E_Account)
                                    ' Here an unknown receiver currency does not raise. An empty
                                    ' lookup fails the combined test and yields "53".
                                    If Len(sOwnE_AccountCurrency) > 0 And sOwnI_AccountCurrency = sOwnE_AccountCurrency And sOwnI_AccountCurrency = oPayment.MON_InvoiceCurrency Then
                                        ' Fra samme land, samme valuta. Ingen konv. Kan ikke velge salg-kjøp
                                        sReturnString = "52"
                                    Else
                                        ' Fra samme land, samme valuta. Sjekker om de er i samme valuta. IF ikke, bruk salg-kjøp
                                        sReturnString = "53" 'S-K
                                    End If
                                Else
                                    ' When the offices differ, the receiving account is looked up
                                    ' by SWIFT instead. A hit gives "54", and a miss shows the
                                    ' message and raises error 20045.
                                    Dim sSWIFTI_Account As String = dbSelectAccountSWIFT(oPayment.E_Account)
                                    If Len(sSWIFTI_Account) > 0 Then
                                        sReturnString = "54" ' Outgoing International transfer
                                    Else
                                        Dim sMessage As String
                                        ' No recipientaccount in ZENMETRO NOR
                                        sMessage = LRSCommon(20040) & " " & oPayment.I_Account & vbCrLf
                                        '20041=Date
                                        sMessage = sMessage & LRSCommon(20041) & " " & CStr(StringToDate(oPayment.DATE_Payment)) & vbCrLf
                                        sMessage = sMessage & LRSCommon(20042) & " " & oPayment.E_Name & vbCrLf
                                        '20043=Account
                                        sMessage = sMessage & LRSCommon(20043) & " " & oPayment.E_Account & vbCrLf
                                        '20044=Amount
                                        sMessage = sMessage & LRSCommon(20044) & " " & Format(oPayment.MON_InvoiceAmount / 100, "##,##0.00")

                                        '20045=Recipient account not found in ZenmeTro NOR's database.
                                        'The transfer from localaccounts is not PelnoVik-supported.%1"%2Payment will not be exported.%1%1Parts of the payment:%1"%3
                                        MsgBox(LRSCommon(20045) & vbCrLf & vbCrLf & sMessage, MsgBoxStyle.Exclamation, "PelnoVik")

                                        sReturnString = "-1"
                                        Err.Raise(20045, , sMessage)
                                    End If
                                End If
                            ElseIf Left$(oPayment.BANK_SWIFTCode, 6) = "DNBAUS" Or oPayment.BANK_BranchNo = "026005610" Then
                                ' Option Strict Off lets the integer 78 be converted to the string
                                ' "78" on assignment. The same happens for 77 below.
                                sReturnString = 78
                            Else
                                sReturnString = 77 'Domestic Wire, Full amount
                            End If
                        ElseIf oPayment.I_CountryCode = "CA" And (oPayment.MON_InvoiceCurrency = "CAD" Or oPayment.MON_InvoiceCurrency = "USD") And oPayment.MON_InvoiceCurrency = oPayment.MON_AccountCurrency Then
                            ' XNET 04.07.2013
                            ' Changed from lowIP/highIP to check Low/High
                            If oPayment.DnBNORTBIPayType = "LOCALLOW" Then
                                ' DnBNORTBIPayType is checked first. Only when it is none of the
                                ' three LOCAL values do the receiver account text and Priority
                                ' decide the code.
                                sReturnString = CStr(84)
                            ElseIf oPayment.DnBNORTBIPayType = "LOCALHIGH" Then
                                sReturnString = CStr(85)
                            ElseIf oPayment.DnBNORTBIPayType = "LOCALCHECK" Then
                                ' A LOCALCHECK payment gets "86" in CAD and "30" in USD.
                                If oPayment.MON_InvoiceCurrency = "CAD" Then
                                    sReturnString = CStr(86) ' A-CHEQUE
                                Else
                                    sReturnString = CStr(30) ' SHARE ?
                                End If
                            ElseIf oPayment.E_Account = "" Or oPayment.E_Account = "A CHEQUE" Or oPayment.E_Account = "CHECK" Then
                                'we got currency - and not currency = CAD
                                If oPayment.MON_InvoiceCurrency = "CAD" Then
                                    ' This cheque-marker list is shorter than the US one above:
                                    ' only empty, "A CHEQUE" and "CHECK" count. The CAD/USD split
                                    ' is the same as for LOCALCHECK.
                                    sReturnString = CStr(86) ' A-CHEQUE
                                Else
                                    sReturnString = CStr(30) ' SHARE ?
                                End If
                            ElseIf oPayment.Priority Then
                                sReturnString = CStr(85) ' HIGH
                            Else
                                sReturnString = CStr(84)
                            End If
                            ' END XNET 04.07.2013
                        Else
                            ' A "D" payment from any other payer country or currency goes to the
                            ' fallback.
                            sReturnString = "common" 'get this from CodesfromDet-file
                        End If
                    Else    ' unknown paytype
                        sReturnString = "common" 'get this from CodesfromDet-file
                    End If
                ' Singapore.
                Case "SG"
                    If oPayment.PayType = "D" Then
                        If oPayment.I_CountryCode = "SG" Then
                            ' Here only an empty receiver account counts as a cheque.
                            If oPayment.E_Account = "" Then ' A CHEQUE
                                Dim sOwnI_AccountCurrency As String
                                sOwnI_AccountCurrency = dbSelectAccountCurrency(oPayment.I_Account)
                                ' A cheque gets "30" only when the payer account is in SGD and the
                                ' receiver country is SG or blank. Otherwise it gets "44".
                                If sOwnI_AccountCurrency = "SGD" And (oPayment.E_CountryCode = "SG" Or oPayment.E_CountryCode = "") Then
                                    sReturnString = "30" 'Check betaling utenlands - "Cheque Domestic (US)"
                                Else
                                    sReturnString = "44" 'Cheque - within europe
                                End If

                            ElseIf oPayment.Priority Then
                                ' With an account present, Priority gives "90" before the bank
                                ' tests.
                                sReturnString = CStr(90) ' IBP  SIBOR Interest Bank Payment in DnBNOR
                            ElseIf Left$(oPayment.BANK_SWIFTCode, 6) = "DNBASG" And (oPayment.PayCode = "403" Or oPayment.ToOwnAccount = True) Then
                                ' Unlike the other countries, a same-bank own-account transfer
                                ' here gets "52" with no currency lookup and no error path.
                                sReturnString = CStr(52)
                            ElseIf Left$(oPayment.BANK_SWIFTCode, 6) <> "DNBASG" Then
                                ' To other banks, hint "M" with ACH gives "70" and hint "M" with
                                ' SAL gives "72". Every other combination gives "90".
                                If oPayment.DnBNORTBIPayType = "ACH" And sTP_PayType = "M" Then
                                    sReturnString = CStr(70)
                                ElseIf oPayment.DnBNORTBIPayType = "SAL" And sTP_PayType = "M" Then
                                    sReturnString = CStr(72)
                                Else
                                    sReturnString = CStr(90)
                                End If
                            ElseIf Left$(oPayment.BANK_SWIFTCode, 6) = "DNBASG" Then
                                ' This value is replaced on the next line, so a payment to the
                                ' same bank that is not own-account ends with "90".
                                sReturnString = CStr(69)
                                'Added 20021120 New IBP SIBOR interest bank payment
                                sReturnString = CStr(90)
                            Else
                                sReturnString = "common" 'get this from CodesfromDet-file
                            End If
                        ElseIf (oPayment.I_CountryCode = "AU" Or oPayment.BANK_AccountCountryCode = "AU") And oPayment.MON_InvoiceCurrency = "AUD" And oPayment.MON_InvoiceCurrency = oPayment.MON_AccountCurrency Then
                            ' 4.03.2010 - added check on I_CountryCode. Will however fail if payments to other accounts than AU, 6.10.2011
                            ' XNET 04.07.2013
                            ' Changed from lowIP/highIP to check Low/High
                            If oPayment.DnBNORTBIPayType = "LOCALLOW" Then
                                ' An Australian payer, or an AU account, paying AUD from an AUD
                                ' account. The LOCAL pay types are checked first, then cheque
                                ' markers, then Priority.
                                sReturnString = CStr(84)
                            ElseIf oPayment.DnBNORTBIPayType = "LOCALHIGH" Then
                                sReturnString = CStr(85)
                            ElseIf oPayment.DnBNORTBIPayType = "LOCALCHECK" Then
                                sReturnString = CStr(86) ' Local check
                            ElseIf oPayment.E_Account = "" Or oPayment.E_Account = "A CHEQUE" Or oPayment.E_Account = "CHECK" Then
                                sReturnString = CStr(86) ' Local Check
                            ElseIf oPayment.Priority Then
                                sReturnString = CStr(85) ' High
                            Else
                                sReturnString = CStr(84)
                            End If
                        Else
                            sReturnString = "common" 'get this from CodesfromDet-file
                        End If
                    ElseIf oPayment.PayType = "S" And sTP_PayType = "M" Then
                        ' Both of these need hint "M". Every other combination goes to "common".
                        sReturnString = CStr(72)
                    ElseIf oPayment.PayType = "M" And sTP_PayType = "M" Then
                        sReturnString = CStr(70)
                    Else
                        sReturnString = "common" 'get this from CodesfromDet-file
                    End If
            End Select
        End If

        ' Resolves the "common" marker. The tests run in order and the first match wins: pension
        ' or cheque, a payer bank outside the fixed bank, own-account within the fixed bank,
        ' own-account or INTC to another bank, the SEPA euro transfer, and finally "50".
        If sReturnString = "common" Then
            ' Added EUFTE-check
            bTarget2 = IsSEPACountry(iCountryCode)

            ' VB string equality treats Nothing and "" as equal, so a missing and an empty
            ' receiver account both count here, as does PayCode 160.
            If oPayment.E_Account = vbNullString Or oPayment.PayCode = "160" Then  'pensjonsutbetaling
                ' XNET 08.02.2013
                If oPayment.Cheque = BabelFiles.ChequeType.SendToPayer Then
                    ' NB! Change these if other NACHA-codes for pensions are used
                    If iCountryCode = "NO" Or iCountryCode = "GB" Or iCountryCode = "SG" Then 'CHQ
                        sReturnString = "45"
                    Else
                        sReturnString = "44"
                    End If
                Else
                    sReturnString = "44" 'Cheque
                End If
            ElseIf Not oPayment.BANK_I_Domestic = True And Left$(oPayment.BANK_I_SWIFTCode, 4) <> "DNBA" Then
                'Payment from other SWIFT 2000 other than DnBNOR
                sReturnString = "51"
            ElseIf (oPayment.ToOwnAccount = True Or oPayment.PayCode = "403") And Left$(oPayment.BANK_SWIFTCode, 4) = "DNBA" Then
                ' Same as the US rule. Equal first eight SWIFT characters use the currency test,
                ' with an unknown receiver currency giving "53" rather than an error.
                If Left$(oPayment.BANK_SWIFTCode, 8) = Left$(oPayment.BANK_I_SWIFTCode, 8) Then
                    Dim sOwnI_AccountCurrency As String = dbSelectAccountCurrency(oPayment.I_Account)
                    Dim sOwnE_AccountCurrency As String = dbSelectAccountCurrency(oPayment.E_Account)
                    If Len(sOwnE_AccountCurrency) > 0 And sOwnI_AccountCurrency = sOwnE_AccountCurrency And sOwnI_AccountCurrency = oPayment.MON_InvoiceCurrency Then
                        ' Fra samme land, samme valuta. Ingen konv. Kan ikke velge salg-kjøp
                        sReturnString = "52"
                    Else
                        ' Fra samme land, samme valuta. Sjekker om de er i samme valuta. IF ikke, bruk salg-kjøp
                        sReturnString = "53" 'S-K
                    End If
                Else

                    ' A different bank office needs the receiving account's SWIFT on record.
                    ' Without it, the message box and error 20045 follow.
                    Dim sSWIFTI_Account As String = dbSelectAccountSWIFT(oPayment.E_Account)
                    If Len(sSWIFTI_Account) > 0 Then
                        ' XNET 24.03.2010
                        ' Set code to 54 - previously 56
                        sReturnString = "54"
                    Else
                        ' Same message and error 20045 as in the country branches.
                        Dim sMessage As String
                        ' No recipientaccount in ZENMETRO NOR
                        sMessage = LRSCommon(20040) & " " & oPayment.I_Account & vbCrLf
                        '20041=Date
                        sMessage = sMessage & LRSCommon(20041) & " " & CStr(StringToDate(oPayment.DATE_Payment)) & vbCrLf
                        sMessage = sMessage & LRSCommon(20042) & " " & oPayment.E_Name & vbCrLf
                        '20043=Account
                        sMessage = sMessage & LRSCommon(20043) & " " & oPayment.E_Account & vbCrLf
                        '20044=Amount
                        sMessage = sMessage & LRSCommon(20044) & " " & Format(oPayment.MON_InvoiceAmount / 100, "##,##0.00")

                        '20045=Recipient account not found in ZenmeTro NOR's database.
                        'The transfer from localaccounts is not PelnoVik-supported.%1"%2Payment will not be exported.%1%1Parts of the payment:%1"%3
                        MsgBox(LRSCommon(20045) & vbCrLf & vbCrLf & sMessage, MsgBoxStyle.Exclamation, "PelnoVik")

                        sReturnString = "-1"
                        Err.Raise(20045, , sMessage)
                    End If
                End If
            ElseIf (oPayment.ToOwnAccount = True Or oPayment.PayCode = "403" Or InStr(oPayment.NOTI_NotificationMessageToBank, "INTC") > 0) And Left$(oPayment.BANK_SWIFTCode, 4) <> "DNBA" Then
                ' The INTC text anywhere in the notification to the bank also counts here. Only
                ' receivers without the fixed bank code reach this test, since those with it were
                ' taken by the branch above.
                sReturnString = "48"
            ElseIf IsIBANNumber(oPayment.E_Account) And (Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11) And bEUFTE = True And oPayment.MON_InvoiceCurrency = "EUR" And oPayment.MON_ChargeMeDomestic = True And oPayment.MON_ChargeMeAbroad = False And bTarget2 = True Then
                'Default values for transfer within Target-countries (except Italy) in EURO
                'Structured?
                If oPayment.Structured Or IsPaymentStructured(oPayment) Then
                    ' Needs IsSEPACountry to be true both for the beneficiary bank country
                    ' (bEUFTE) and for the payer's SWIFT country (bTarget2), plus an IBAN, a SWIFT
                    ' code of 8 or 11 characters, EUR and split charges. For example, payer
                    ' "ABCDDEFF" paying EUR to an FR bank gets "60" or "61", while the same
                    ' payment from a payer country failing IsSEPACountry gets "50".
                    sReturnString = "60"
                Else
                    sReturnString = "61"
                End If
            Else
                'Default values for 'International Credit Transfer - Transferno'
                sReturnString = "50"
            End If
        End If

        ' Only the empty string or a real code reaches this point. "common" has been replaced
        ' above, and the "-1" paths have already thrown.
        bbGetPayCodeTelepayPlus = sReturnString

    End Function

End Module
