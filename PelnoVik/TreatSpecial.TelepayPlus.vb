Imports System.Xml.XPath
Partial Module TreatSpecial

    ''' <summary>
    ''' Adjusts every payment in every batch of every file in place before export. The result is
    ''' always True, so callers cannot detect a failed payment from it.
    ''' </summary>
    Public Function TreatTelepayPlus(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile, ByVal iMergePayments As Integer, ByVal iSorting As Integer, ByVal iFilesetup_ID As Integer, ByVal sSpecial As String) As Boolean
        Dim sOldOwnAccount As String
        Dim sSwiftCode As String
        Dim sClientFormat As String
        Dim lCounter As Long
        Dim sSeqNoTotal As String
        ' added 20.12.2016:
        ' for each payment: test def of DATE_Payment to see if the date is earlier then today.
        Dim sDateTest As String = "2  ' added 20.12.2016"
        Dim ocountry_ToAccountCountry As String
        Dim bBankSWIFTCode As Boolean
        Dim bCountryCode As Boolean
        Dim bOK As Boolean
        Dim bI_Countrycode As Boolean
        Dim bI_Domestic As Boolean
        Dim bE_Account As Boolean
        Dim bE_Countrycode As Boolean

        ' Check if client_no is different in oFilesetup, to prepare for new start of numbering
        sClientFormat = oProfile.FileSetups(oProfile.FileSetups(iFilesetup_ID).FileSetupOut).SpecialMarker

        bBankSWIFTCode = True
        bCountryCode = True
        bOK = True
        bI_Countrycode = True
        bI_Domestic = True
        bE_Account = True
        bE_Countrycode = True


        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments

                    'XNET - 15.10.2014
                    ' E_Account don't hold a CountryCode any longer, (due to IBAN) so generate this in sBANK_CountryCode
                    If vb_Utils.IsIBANNumber(Trim$(oPayment.E_Account), False, True, "") Then
                        ' The first two characters of an IBAN are its country code, so an account
                        ' "NO93…" gives BANK_CountryCode "NO".
                        oPayment.BANK_CountryCode = LTrim$(Left$(oPayment.E_Account, 2))
                    End If

                    ' 10.04.2008 changed several lines later:
                    oPayment.BANK_I_Domestic = False

                    ' Find BIC and Countrycode for the own account:
                    If sOldOwnAccount <> Trim$(oPayment.I_Account) Then
                        ' only call if first time, or if ownaccount has changed
                        sOldOwnAccount = Trim$(oPayment.I_Account)
                        ' The outputs are cleared first so that nothing found for the previous own
                        ' account carries over to this one.
                        sSwiftCode = ""
                        ocountry_ToAccountCountry = ""
                        sDateTest = ""
                        bb_utils.FindAccSWIFTAddr(oPayment.I_Account, oProfile, oPayment.VB_FilenameOut_ID, sSwiftCode, True, ocountry_ToAccountCountry, sDateTest)
                    End If

                    'We must only consider other banks than ZENMETRO
                    If Left(sSwiftCode, 6) <> "DNBANO" Then

                        'All Telepay importfiles have the currency-info on oPayment as INVOICECURRENCY,
                        'But only define which of the two to set, by checking the Fileseup
                        sClientFormat = oProfile.FileSetups(iFilesetup_ID).CurrencyToUse
                        ' Only for own banks outside the prefix tested above. CurrencyToUse
                        ' decides which currency field is copied onto the other; any other value
                        ' leaves both unchanged.
                        If sClientFormat = "INVOICECURRENCY" Then
                            oPayment.MON_TransferCurrency = oPayment.MON_InvoiceCurrency
                        ElseIf sClientFormat = "TRANSFERCURRENCY" Then
                            oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency
                        End If

                    End If

                    ' Payments dated today or earlier are moved to a bank day counted from today,
                    ' offset 0. The calendar comes from characters 5-6 of the own account's SWIFT
                    ' code, e.g. "XXXXSEXX" gives "SE". Future dates are kept.
                    If vb_Utils.StringToDate(oPayment.DATE_Payment) <= Date.Today Then
                        '--------------------------------------------
                        ' Set DATE_Payment:
                        If Mid$(sSwiftCode, 5, 2) = "NO" Then
                            oPayment.DATE_Payment = vb_Utils.DateToString(vb_Utils.GetBankday(Date.Today, "NO", 0))
                        ElseIf Mid$(sSwiftCode, 5, 2) = "SE" Then
                            oPayment.DATE_Payment = vb_Utils.DateToString(vb_Utils.GetBankday(Date.Today, "SE", 0))
                        ElseIf Mid$(sSwiftCode, 5, 2) = "DK" Then
                            oPayment.DATE_Payment = vb_Utils.DateToString(vb_Utils.GetBankday(Date.Today, "DK", 0))
                        ElseIf Mid$(sSwiftCode, 5, 2) = "FI" Then
                            oPayment.DATE_Payment = vb_Utils.DateToString(vb_Utils.GetBankday(Date.Today, "FI", 0))
                        ElseIf Mid$(sSwiftCode, 5, 2) = "GB" Then
                            oPayment.DATE_Payment = vb_Utils.DateToString(vb_Utils.GetBankday(Date.Today, "GB", 0))
                        ElseIf Mid$(sSwiftCode, 5, 2) = "DE" Then
                            oPayment.DATE_Payment = vb_Utils.DateToString(vb_Utils.GetBankday(Date.Today, "DE", 0))
                            ' XNET - 05.10.2011 - Added next if, use CANADA as country for ..US2CA transactions
                        ElseIf Mid$(sSwiftCode, 5, 2) = "US" And ocountry_ToAccountCountry = "CA" Then
                            ' This US-to-Canada test must stay before the plain US test, or it
                            ' would never be reached.
                            oPayment.DATE_Payment = vb_Utils.DateToString(vb_Utils.GetBankday(Date.Today, "CA", 0))
                        ElseIf Mid$(sSwiftCode, 5, 2) = "US" Then
                            oPayment.DATE_Payment = vb_Utils.DateToString(vb_Utils.GetBankday(Date.Today, "US", 0))
                        ElseIf Mid$(sSwiftCode, 5, 2) = "SG" And ocountry_ToAccountCountry = "AU" Then
                            ' This SG-to-Australia test must stay before the plain SG test for the
                            ' same reason.
                            oPayment.DATE_Payment = vb_Utils.DateToString(vb_Utils.GetBankday(Date.Today, "AU", 0))
                        ElseIf Mid$(sSwiftCode, 5, 2) = "SG" Then
                            oPayment.DATE_Payment = vb_Utils.DateToString(vb_Utils.GetBankday(Date.Today, "SG", 0))
                        Else
                            ' Only hope, and prayer
                            oPayment.DATE_Payment = vb_Utils.DateToString(vb_Utils.GetBankday(Date.Today, "NO", 0))
                        End If

                    End If

                    ' Set correct paytype for all paymnets, based upon swiftcode and currency
                    ' but leave all normal Telepay internationalpayments untouched
                    If oPayment.PayType <> "I" And vb_Utils.EmptyString(oPayment.BANK_SWIFTCode) And vb_Utils.EmptyString(oPayment.BANK_CountryCode) Then
                        ' do nothing
                    Else
                        ' A non-international payment with no beneficiary SWIFT code and no bank
                        ' country is left alone. A domestic payment only gets a blank
                        ' E_CountryCode from the own bank. Anything else becomes "I", except an
                        ' "S" payment that qualifies as SEPA.
                        If bb_utils.IsPaymentDomestic(oPayment, "", True, True, True, "") Then
                            ' Set Ecountrycode if blank, based upon swiftcode
                            If vb_Utils.EmptyString(oPayment.E_CountryCode) Then
                                oPayment.E_CountryCode = Mid$(sSwiftCode, 5, 2)
                            End If
                        Else
                            If oPayment.PayType = "S" And bb_utils.IsSEPAPayment(oPayment, "", True, False) Then
                                ' nothing
                            Else
                                oPayment.PayType = "I"
                            End If
                        End If
                    End If
                    ' XNET - 20.07.2015
                    ' added next If
                    If oPayment.PayType = "I" Then
                        'nothing
                    Else
                        ' XokNET - 18.03.2010
                        ' Due to changes in formats, some fields weren't filled as before in this
                        ' procedure(before they were set for all formats, now they are only set in the special TELEPAY formats
                        ' Solution: First: Fill CountyCodes if empty
                        If vb_Utils.EmptyString(oPayment.E_CountryCode) Then
                            ' Blank country codes on non-international payments default to the own
                            ' bank's country. The branch-type checks below depend on
                            ' BANK_CountryCode.
                            oPayment.E_CountryCode = Mid$(sSwiftCode, 5, 2)
                        End If
                        If vb_Utils.EmptyString(oPayment.BANK_CountryCode) Then
                            oPayment.BANK_CountryCode = Mid$(sSwiftCode, 5, 2)
                        End If

                        ' XNET - 24.03.2011
                        ' If UK, and Sortcode is 6 long, and SWIFTCode is blank
                        ' then set as Domestic payment.
                        If (oPayment.BANK_CountryCode = "GB" Or oPayment.BANK_CountryCode = "JE" Or oPayment.BANK_CountryCode = "IM" Or oPayment.BANK_CountryCode = "GG" Or oPayment.BANK_CountryCode = "GI") And Len(oPayment.BANK_BranchNo) = 6 And vb_Utils.EmptyString(oPayment.BANK_SWIFTCode) Then
                            ' Set Branchtype = SortCode
                            oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode

                        Else
                            'XokNET 22.02.2010
                            'Coded for GER
                            If oPayment.BANK_CountryCode = "DE" And Len(oPayment.BANK_BranchNo) = 8 And vb_Utils.EmptyString(oPayment.BANK_SWIFTCode) Then
                                ' A German 8-digit branch number without a SWIFT code is treated
                                ' as a Bankleitzahl, just as a 6-digit GB-area number is treated
                                ' as a sort code.
                                oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.Bankleitzahl
                            End If
                        End If ' If UKPaymentWithoutSwiftCode Then

                    End If

                    ' This is stored for every payment. The test below reads it, so the assignment
                    ' must come first.
                    oPayment.BANK_I_SWIFTCode = sSwiftCode

                    ' Specialtreatment for TELEPAYPLUS for those specified to ZENMETRO
                    If Left(oPayment.BANK_I_SWIFTCode, 3) = "ZENMETRO" And (Mid(oPayment.BANK_I_SWIFTCode, 5, 2) = "NO" Or Mid(oPayment.BANK_I_SWIFTCode, 5, 2) = "SE" Or Mid(oPayment.BANK_I_SWIFTCode, 5, 2) = "DK" Or Mid(oPayment.BANK_I_SWIFTCode, 5, 2) = "DE" Or Mid(oPayment.BANK_I_SWIFTCode, 5, 2) = "GB" Or Mid(oPayment.BANK_I_SWIFTCode, 5, 2) = "FI" Or Mid(oPayment.BANK_I_SWIFTCode, 5, 2) = "US" Or Mid(oPayment.BANK_I_SWIFTCode, 5, 2) = "US" And ocountry_ToAccountCountry = "CA" Or Mid(oPayment.BANK_I_SWIFTCode, 5, 2) = "SG" Or Mid(oPayment.BANK_I_SWIFTCode, 5, 2) = "SG" And ocountry_ToAccountCountry = "AU") Then

                        'XNET - 16.01.2012
                        If vb_Utils.EmptyString(oPayment.BANK_CountryCode) Then
                            ' Because And binds tighter than Or, the condition admits any own
                            ' SWIFT code with the tested prefix and country NO, SE, DK, DE, GB,
                            ' FI, US or SG. The beneficiary bank's SWIFT code gives the bank
                            ' country. If that code is blank, Mid returns "".
                            oPayment.BANK_CountryCode = Mid$(oPayment.BANK_SWIFTCode, 5, 2)
                        End If
                        ' The E_CountryCode fallback order is bank country, then beneficiary SWIFT
                        ' code, then own SWIFT code. A DK own bank with an empty E_Account keeps
                        ' the blank.
                        If vb_Utils.EmptyString(oPayment.E_CountryCode) Then
                            If Not vb_Utils.EmptyString(oPayment.BANK_CountryCode) Then
                                oPayment.E_CountryCode = oPayment.BANK_CountryCode
                            ElseIf Not vb_Utils.EmptyString(oPayment.BANK_SWIFTCode) Then
                                oPayment.E_CountryCode = Mid$(oPayment.BANK_SWIFTCode, 5, 2)
                            Else
                                ' Dirty solution, DK back to DK
                                If Mid(sSwiftCode, 5, 2) = "DK" And oPayment.E_Account = "" Then
                                    'Leave ECountryCode unchanged
                                Else
                                    oPayment.E_CountryCode = Mid$(sSwiftCode, 5, 2)
                                End If

                            End If
                        End If 'If vb_Utils.EmptyString(oPayment.E_CountryCode) Then
                        ' (Bank countycode will normally be filled at this point, even if normally (Telepay) the E_CountryCode will be set.
                        If ocountry_ToAccountCountry = oPayment.BANK_CountryCode Or (oPayment.BANK_CountryCode = "" And ocountry_ToAccountCountry = oPayment.E_CountryCode) Or oPayment.E_CountryCode = "" Or ocountry_ToAccountCountry = "" Then
                            ' The payment is flagged domestic only when its invoice currency
                            ' appears among the domestic currencies of the own account's country.
                            If bb_utils.FindDomesticCurrency(Trim$(ocountry_ToAccountCountry), False).IndexOf(oPayment.MON_InvoiceCurrency) > -1 Then
                                oPayment.BANK_I_Domestic = True
                                If oPayment.PayType = "I" Then
                                    If bb_utils.IsPaymentDomestic(oPayment, sSwiftCode, True, True, True, sDateTest) Then
                                        ' Even when domestic, a payment to an IBAN stays "I". Only
                                        ' non-IBAN accounts become "D".
                                        If Not vb_Utils.IsIBANNumber(oPayment.E_Account, False, False, "") Then
                                            ' if IBAN, keep as I
                                            ' Do like this instead of setting it to D in IsPaymentDomestic
                                            oPayment.PayType = "D"
                                        End If
                                    Else
                                        ' Do like this instead of setting it to D in IsPaymentDomestic
                                        oPayment.BANK_I_Domestic = False
                                    End If
                                End If
                            Else
                                ' currency is not Krone or SEK or other DOMCurrency:
                                oPayment.BANK_I_Domestic = False
                            End If
                        Else
                            ' The countries differ here. A Norwegian own account still counts as
                            ' domestic.
                            If ocountry_ToAccountCountry = "NO" Then
                                oPayment.BANK_I_Domestic = True
                            ElseIf ocountry_ToAccountCountry <> oPayment.BANK_CountryCode Then
                                oPayment.BANK_I_Domestic = False
                            Else
                                oPayment.PayType = "I"
                            End If
                        End If
                    End If

                    ' XNET 22.06.2011
                    ' Occured an error on a payment with paycode 406, E_Account missing,
                    ' sFromcountry = DK
                    If oPayment.PayCode = "406" Then
                        ' For PayCode "406" from NO, SE, US or FI own accounts, a missing
                        ' beneficiary account is filled with the beneficiary bank's SWIFT code.
                        If ocountry_ToAccountCountry = "NO" Or ocountry_ToAccountCountry = "SE" Or ocountry_ToAccountCountry = "US" Or ocountry_ToAccountCountry = "FI" Then
                            If vb_Utils.EmptyString(oPayment.E_Account) Then
                                oPayment.E_Account = oPayment.BANK_SWIFTCode
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' There is no failure path. Every payment is processed even if lookups return blanks.
        Return True

    End Function

End Module
