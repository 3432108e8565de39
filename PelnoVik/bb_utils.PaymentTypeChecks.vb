Option Strict Off
Option Explicit On

Imports valdeNia

Partial Module bb_utils

    ''' <summary>
    ''' Returns the offset of the next subfield code in sTxt, or -1 when neither code is present.
    ''' Hits are counted as the number of characters Replace removes, so the totals tested below
    ''' assume three-character codes: one occurrence gives 3 and two give 6. Matching ignores case
    ''' (vbTextCompare).
    ''' </summary>
    Private Function LocalFindNextSubfieldMT940(ByRef sTxt As String, ByRef iMaxLength As Short, ByRef sFirstPossibleSubfield As String, Optional ByRef sSecondPossibleSubfield As String = "") As Short
        On Error GoTo LocalFindNextSubfieldMT940_Error

        Dim iPos1, iPos2 As Short
        Dim i, j As Short
        Dim sCheckText As String

        ' When sTxt is longer than the window, only text from its third character on is examined.
        ' Each '#' line mark in the first cut widens the window by one character, so the marks do
        ' not use up iMaxLength. Example: iMaxLength 30 with two '#' in the first cut gives
        ' Mid(sTxt, 3, 35).
        If Len(sTxt) + 3 > iMaxLength Then
            sCheckText = Mid(sTxt, 3, iMaxLength + 3)
            ' find number of lineshifts and add this to iMaxLength;
            j = Len(sCheckText) - Len(Replace(sCheckText, "#", ""))
            ' Then we must find the next cut
            sCheckText = Mid(sTxt, 3, iMaxLength + 3 + j)
        Else
            sCheckText = sTxt
        End If

        ' Find pos of first subfield
        iPos1 = Len(sCheckText) - Len(Replace(sCheckText, "#" & Mid(sFirstPossibleSubfield, 2), "", , , vbTextCompare))
        If Len(sSecondPossibleSubfield) > 0 Then
            iPos2 = Len(sCheckText) - Len(Replace(sCheckText, "#" & Mid(sSecondPossibleSubfield, 2), "", , , vbTextCompare))
        End If

        ' iPos1 and iPos2 count a code written with '#' in place of its first character. They must
        ' be taken before the marks are removed here, because afterwards only the plain form of
        ' the code can be counted.
        sCheckText = Replace(sCheckText, "#", "")

        i = iPos1 + Len(sCheckText) - Len(Replace(sCheckText, sFirstPossibleSubfield, "", , , vbTextCompare))
        ' j is reused, and its earlier value (the '#' count) is no longer needed. With no second
        ' code, Replace with an empty search string leaves the text unchanged and iPos2 stays 0,
        ' so j is 0.
        j = iPos2 + Len(sCheckText) - Len(Replace(sCheckText, sSecondPossibleSubfield, "", , , vbTextCompare))

        ' Any total other than 0, 3 or 6 leaves the return value at its default of 0. So does a
        ' total of 6 unless the first code was hit once and its second character is "2".
        If i + j = 0 Then
            ' No hit, use default = 86
            LocalFindNextSubfieldMT940 = -1
        ElseIf i + j = 3 Then
            ' one hit, either ? or ?;
            ' find which one if first is hit;
            If i = 3 Then
                ' iPos1 = 3 means the single hit was in the '#' form, so the search in sTxt must
                ' use that form too.
                If iPos1 = 3 Then
                    LocalFindNextSubfieldMT940 = InStr(sTxt, "#" & Mid(sFirstPossibleSubfield, 2)) - 3
                Else
                    ' Offsets in sTxt are reduced by 3. A code found only after the '#' marks were
                    ' stripped is not in sTxt verbatim, so InStr gives 0 and the result is -3. The
                    ' position is then taken from the stripped text, less 1.
                    LocalFindNextSubfieldMT940 = InStr(sTxt, sFirstPossibleSubfield) - 3
                    If LocalFindNextSubfieldMT940 = -3 Then
                        LocalFindNextSubfieldMT940 = InStr(sCheckText, sFirstPossibleSubfield) - 1
                    End If
                End If
            Else
                ' second was hit
                If j = 3 Then
                    If iPos2 = 3 Then
                        LocalFindNextSubfieldMT940 = InStr(sTxt, "#" & Mid(sSecondPossibleSubfield, 2)) - 3
                    Else
                        LocalFindNextSubfieldMT940 = InStr(sTxt, sSecondPossibleSubfield) - 3
                        If LocalFindNextSubfieldMT940 = -3 Then
                            LocalFindNextSubfieldMT940 = InStr(sCheckText, sSecondPossibleSubfield) - 1
                        End If
                    End If
                Else
                    LocalFindNextSubfieldMT940 = -1
                End If
            End If
        ElseIf i + j = 6 Then
            ' Both 86 and 87
            If i = 3 Then
                ' Take 86 if av0 = 2 in sFirstPossibleSubfield
                If Mid(sFirstPossibleSubfield, 2, 1) = "2" Then
                    LocalFindNextSubfieldMT940 = InStr(sTxt, sFirstPossibleSubfield) - 3
                End If
            End If
        End If

        Exit Function

' Any runtime error gives -1, the same result as no hit.
LocalFindNextSubfieldMT940_Error:

        LocalFindNextSubfieldMT940 = -1

    End Function

    ''' <summary>
    ''' Splits sInString into a leading part and its trailing run of digits. Example: "INV0042"
    ''' gives sAlphaPart "INV" and nSequenceNo 42. With no trailing digit, the whole string is the
    ''' alpha part and nSequenceNo is 0.
    ''' </summary>
    Public Function FindNumericPartOfString(ByRef sInString As String, ByRef nSequenceNo As Double, ByRef sAlphaPart As String) As Boolean
        On Error GoTo BarsEkstraher

        Dim i As Short
        Dim iSaveI As Integer

        If Len(sInString) > 0 Then

            iSaveI = 0
            sAlphaPart = ""

            ' i is a Short, so a string longer than 32767 characters overflows here and ends in
            ' the error handler.
            For i = Len(sInString) To 1 Step -1
                If IsNumeric(Mid$(sInString, i, 1)) Then
                    iSaveI = iSaveI + 1
                Else
                    Exit For
                End If
            Next i

            sAlphaPart = Left$(sInString, Len(sInString) - iSaveI)
            nSequenceNo = Val(Right$(sInString, iSaveI))

        Else
            ' The active error handler catches this raise as well, so an empty string reaches the
            ' caller as error 20017, not 20018.
            Err.Raise(20018, "FindNumericPartOfString", LRSCommon(20018))
        End If

        FindNumericPartOfString = True

        Exit Function

BarsEkstraher:

        Err.Raise(20017, "FindNumericPartOfString", LRSCommon(20017, sInString))

        FindNumericPartOfString = False

    End Function
    ''' <summary>
    ''' True only if every invoice has a Unique_Id or an InvoiceNo. A payment with no invoices
    ''' counts as structured.
    ''' </summary>
    Public Function IsPaymentStructured(oPayment As Payment) As Boolean

        Dim oInvoice As Invoice
        Dim bStructured As Boolean

        bStructured = True

        For Each oInvoice In oPayment.Invoices
            If EmptyString(oInvoice.Unique_Id) = True And EmptyString(oInvoice.InvoiceNo) = True Then
                bStructured = False
                Exit For
            End If

        Next oInvoice

        IsPaymentStructured = bStructured

    End Function
    ''' <summary>
    ''' sSWIFTAdressDebitAccount and bValidateOnE_CountryCode are ByRef and may change for the
    ''' caller. The looked-up SWIFT address is written back, and the flag is cleared when
    ''' BANK_CountryCode decides the result. The payment is also changed: BANK_SWIFTCode is trimmed,
    ''' and an empty I_CountryCode is filled from the debit country.
    ''' </summary>
    Public Function IsPaymentDomestic(ByRef oPayment As Payment, Optional ByRef sSWIFTAdressDebitAccount As String = "", Optional ByRef bValidateOnE_CountryCode As Boolean = True, Optional ByRef bValidateOnE_BankCountryCode As Boolean = True, Optional ByRef bMustBeDomesticCurrency As Boolean = False, Optional ByRef sDebetAccountCurrency As String = "") As Boolean
        ' 05.10.2016 - Validate based on E/BANK_CountryCode
        ' If BANK_CountryCode = "NO", then the E_CountryCode must be NO, otherwise not a domestic payment.
        ' Use BANK_CountryCode when BANK_BranchType = Domestic, and E_CountryCode when BANK_BranchType AbroadMark, or BANK_BranchType misses

        Dim bReturnValue As Boolean
        Dim sE_Account As String
        Dim bValidatedOnCountryCode As Boolean = False
        Dim bSearchBankAccount As Boolean
        Dim sDebitCountryCode As String

        bValidatedOnCountryCode = False 'Not validated on E/BANK_CountryCode

        ' A PayType set during import decides alone: "I" gives False and any other value gives
        ' True. None of the checks or payment changes below run.
        If oPayment.PayTypeSetInImport Then
            ' may overwrite SWIFT-logic;
            If oPayment.PayType = "I" Then
                bReturnValue = False
            Else
                ' maybe not 100%, but if not importet on domestic paytype then assumed Abroad;
                bReturnValue = True
            End If
            IsPaymentDomestic = bReturnValue
            Exit Function
        End If

        If EmptyString(sSWIFTAdressDebitAccount) Then
            ' First find relevant SWIFTAddress
            ' From 23.08.2019; run via central Function FindAccSWIFTAddr;
            If Not oPayment.VB_Profile Is Nothing Then
                ' The lookup runs only when no SWIFT address was passed and the payment has a
                ' profile.
                bSearchBankAccount = FindAccSWIFTAddr(oPayment.I_Account, oPayment.VB_Profile, oPayment.VB_FilenameOut_ID, sSWIFTAdressDebitAccount, False, sDebitCountryCode, "")
            End If
        End If

        ' Without a country from the account lookup, characters 5-6 of the BIC (its country code)
        ' are used. An empty SWIFT address leaves the debit country empty.
        If EmptyString(sDebitCountryCode) Then
            sDebitCountryCode = Mid$(sSWIFTAdressDebitAccount, 5, 2)
        End If

        oPayment.BANK_SWIFTCode = Trim(oPayment.BANK_SWIFTCode)

        ' sE_Account holds the trimmed account. For an IBAN, the
        ' first two characters are its country code, and they are compared with the debit country.
        sE_Account = Trim(oPayment.E_Account)
        If IsIBANNumber(sE_Account, False, True, "") Then

            If sDebitCountryCode = Trim(Left(oPayment.E_Account, 2)) Then
                bReturnValue = True
            Else
                bReturnValue = False
            End If
            ' 31.03.2009 Special for Sweden
            If sDebitCountryCode = "SE" And (Trim(Left(oPayment.E_Account, 2)) = "BG" Or Trim(Left(oPayment.E_Account, 2)) = "PG") And Len(Trim(oPayment.E_Account)) < 12 Then
                ' Bankgiro or postgiro
                bReturnValue = True
            End If

        Else
            ' BANK_BranchType only available in DnBNORFI for the moment
            ' cannot use oPayment.BANK_BrNo, because DnBNORFI adds BANKGIRO to this, but not in BANK_BranchType

            Select Case oPayment.BANK_BranchType

                ' BANKGIRO from ISO 20022 or pain.002 imports is domestic only for a Swedish debit
                ' account. An 8- or 11-character BANK_SWIFTCode is treated as a BIC and its
                ' country (characters 5-6) is compared. Otherwise the transfer currency must
                ' appear among the domestic currencies of I_CountryCode, or of the debit country
                ' if I_CountryCode is empty. If both are empty the result stays False.
                Case valdeNia.BabelFiles.BankBranchType.Domestic
                    ' When Swift_Code contains He+Br-code
                    ' Have to check Bankgirocodes etc.
                    ' Local use

                    If ((oPayment.ImportFormat = valdeNia.BabelFiles.FileType.ISO20022 Or oPayment.ImportFormat = valdeNia.BabelFiles.FileType.Pain002_001) And oPayment.BANK_SWIFTCode = "BANKGIRO") Then
                        If sDebitCountryCode = "SE" Then
                            bReturnValue = True
                        Else
                            bReturnValue = False
                        End If
                    ElseIf Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11 Then
                        ' If 8 or 11 - digits then check if domestic
                        If sDebitCountryCode = Mid(oPayment.BANK_SWIFTCode, 5, 2) Then
                            bReturnValue = True
                        Else
                            bReturnValue = False
                        End If
                    Else
                        'Added test that the domestic-money is used

                        ' Do NOT use eCountryCode here. Can be "x" Dollar;
                        ' Possibility for some country specific handling;
                        ' Like France;

                        If oPayment.I_CountryCode.Length > 0 Then
                            If FindDomesticCurrency(Trim(oPayment.I_CountryCode), False).IndexOf(oPayment.MON_TransferCurrency) = -1 Then
                                bReturnValue = False
                            Else
                                bReturnValue = True
                            End If

                        ElseIf sDebitCountryCode.Length > 0 Then
                            If FindDomesticCurrency(Trim(sDebitCountryCode), False).IndexOf(oPayment.MON_TransferCurrency) = -1 Then
                                bReturnValue = False
                            Else
                                bReturnValue = True
                            End If
                        End If
                    End If

                ' When checked and two characters long, BANK_CountryCode decides alone and
                ' switches off the E_CountryCode test. A missing code of either kind counts as
                ' domestic, as does turning both checks off.
                Case valdeNia.BabelFiles.BankBranchType.FromBanksDatFile
                    ' London Example:
                    ' Swift_Code contains only the He-code
                    ' For the moment we assume UK-country is domestic for London-payments

                    ' Changed 05.10.2016 !!!! - REALLY WEIRD CODE IN THIS ENTIRE FUNCTION
                    ' The test included tests on E-country, as Abroad, but forced it to domestic (I think)
                    ' We also forgot BANKGIRO and Local use
                    If bValidateOnE_BankCountryCode Then
                        If Len(Trim(oPayment.BANK_CountryCode)) = 2 Then
                            If oPayment.BANK_CountryCode = sDebitCountryCode Then
                                bReturnValue = True
                            Else
                                bReturnValue = False
                            End If
                            bValidateOnE_CountryCode = False
                            bValidatedOnCountryCode = True
                        Else
                            bReturnValue = True
                        End If
                    End If

                    If bValidateOnE_CountryCode And Not bValidatedOnCountryCode Then
                        If Len(Trim(oPayment.E_CountryCode)) = 2 Then
                            If oPayment.E_CountryCode = sDebitCountryCode Then
                                bReturnValue = True
                            Else
                                bReturnValue = False
                            End If
                        Else
                            bReturnValue = True
                        End If
                    Else
                        If bValidatedOnCountryCode Then
                        Else 'The code beneath should be here, but some codes earlier in this Function fails if it is done
                            bReturnValue = True
                        End If
                    End If

                ' From here on, each clearing type needs both the listed debit country and the
                ' listed currency; anything else leaves the result False. MEPS accepts any
                ' currency except USD.
                Case valdeNia.BabelFiles.BankBranchType.EQUENS_Germany
                    If sDebitCountryCode = "DE" Then
                        If oPayment.MON_TransferCurrency = "EUR" Then bReturnValue = True
                    End If

                Case valdeNia.BabelFiles.BankBranchType.EQUENS_Austria
                    If sDebitCountryCode = "AT" Then
                        If oPayment.MON_TransferCurrency = "EUR" Then bReturnValue = True
                    End If

                Case valdeNia.BabelFiles.BankBranchType.Fedwire
                    ' USA
                    If sDebitCountryCode = "US" Then
                        If oPayment.MON_TransferCurrency = "USD" Then bReturnValue = True
                    End If

                Case valdeNia.BabelFiles.BankBranchType.Chips
                    ' US and Canada
                    If sDebitCountryCode = "US" Then
                        If oPayment.MON_TransferCurrency = "USD" Then bReturnValue = True
                    ElseIf sDebitCountryCode = "CA" Then
                        If oPayment.MON_TransferCurrency = "USD" Or oPayment.MON_TransferCurrency = "CAD" Then bReturnValue = True
                    End If

                Case valdeNia.BabelFiles.BankBranchType.FasterPayments
                    If sDebitCountryCode = "GB" Then
                        If oPayment.MON_TransferCurrency = "GBP" Then bReturnValue = True
                    End If

                Case valdeNia.BabelFiles.BankBranchType.CHATS
                    If sDebitCountryCode = "SG" Then
                        If oPayment.MON_TransferCurrency = "SGD" Then bReturnValue = True
                    End If

                Case valdeNia.BabelFiles.BankBranchType.MEPS
                    ' Return True if SWIFT-address is SG or AU
                    ' Have not validated if currency=SGD;
                    ' Let's add this control;
                    If sDebitCountryCode = "SG" Or sDebitCountryCode = "AU" Then
                        ' but not if the payments are in USD
                        If oPayment.MON_TransferCurrency <> "USD" Then
                            bReturnValue = True
                        End If
                    End If

                Case valdeNia.BabelFiles.BankBranchType.CREST ' Changed 06.04.2009 - old code = IDEAL
                    If sDebitCountryCode = "US" Or sDebitCountryCode = "CA" Then
                        If oPayment.MON_TransferCurrency = "CAD" Or oPayment.MON_TransferCurrency = "USD" Then bReturnValue = True
                    End If

                ' A branch type that is not set counts as domestic.
                Case Else ' Not set
                    bReturnValue = True  'Previouse false

            End Select

        End If

        ' This is filled before the currency check below, which relies on I_CountryCode.
        If Len(Trim(oPayment.I_CountryCode)) = 0 Then oPayment.I_CountryCode = sDebitCountryCode

        If bReturnValue Then
            ' Only for returnvalue = true, check currency and charges
            If bMustBeDomesticCurrency Then
                If FindDomesticCurrency(Trim(oPayment.I_CountryCode), False).IndexOf(oPayment.MON_TransferCurrency) = -1 Then
                    bReturnValue = False
                End If
                If EmptyString(sDebetAccountCurrency) = False Then
                    ' Check to see if currency to be transfered are the same as the debetaccount is registered in;
                    If Not oPayment.MON_TransferCurrency = sDebetAccountCurrency Then
                        bReturnValue = False
                    End If
                End If
            End If

        End If

        ' 17.02.2012 - Extra check for Norway
        ' Do NOT consider NORGESGIRO to be domestic
        ' This is bad code, but I cannot see any other way to adjust to both SWIFT and NORGESGIRO payments
        If bReturnValue And oPayment.I_CountryCode = "NO" And oPayment.Priority Then
            ' Priority payments from Norway are never domestic, whatever the checks above decided.
            bReturnValue = False
        End If

        IsPaymentDomestic = bReturnValue

    End Function
    ''' <summary>
    ''' Priority payments are never SEPA. sSWIFTAdressDebitAccount is ByVal here, so the looked-up
    ''' address is not returned. With bNewTypeOfCheck every rule is evaluated and charges are
    ''' ignored. The older check returns at the first failing rule and does look at charges.
    ''' </summary>
    Public Function IsSEPAPayment(oPayment As Payment, Optional ByVal sSWIFTAdressDebitAccount As String = "", Optional bCheckCharges As Boolean = True, Optional ByVal bNewTypeOfCheck As Boolean = False) As Boolean
        Dim sDebitCountryCode As String
        Dim sE_CountryCode As String = ""
        Dim bBankFound As Boolean

        If oPayment.Priority Then
            ' Norwegian check;
            Return False
        End If

        If EmptyString(sSWIFTAdressDebitAccount) Then
            ' First find relevant SWIFTAddress
            ' From 23.08.2019; run via central Function FindAccSWIFTAddr;
            If Not oPayment.VB_Profile Is Nothing Then
                bBankFound = FindAccSWIFTAddr(oPayment.I_Account, oPayment.VB_Profile, oPayment.VB_FilenameOut_ID, sSWIFTAdressDebitAccount, False, "", "")
            End If
        End If

        sDebitCountryCode = Mid$(sSWIFTAdressDebitAccount, 5, 2)

        ' 22.04.2016 - Find I or Euro payments (Gothenburg)

        oPayment.BANK_SWIFTCode = Trim(oPayment.BANK_SWIFTCode)


        ' The invoice currency must be EUR, and the transfer currency must also be EUR unless it
        ' is empty. Both the debit country and the account's country must be SEPA countries. The
        ' account's country is taken from the first two characters of E_Account whenever
        ' IsIBANNumber does not return TristateFalse.
        If bNewTypeOfCheck Then

            Dim bIsSepa As Boolean
            bIsSepa = True

            'Invoice currency has to be EUR
            If Trim(oPayment.MON_InvoiceCurrency) <> "EUR" Then bIsSepa = False

            If EmptyString(oPayment.MON_TransferCurrency) = False Then
                'Transfer currency has to be EUR
                If Trim(oPayment.MON_TransferCurrency) <> "EUR" Then bIsSepa = False
            End If

            ' The debit country has to be a SEPA country
            If sDebitCountryCode.Length = 2 Then
                If IsSEPACountry(sDebitCountryCode) = False Then bIsSepa = False
            Else
                bIsSepa = False
            End If

            'The creditor country has to be a SEPA country
            Dim isIBAN As Scripting.Tristate
            sE_CountryCode = ""
            isIBAN = vb_utils.IsIBANNumber(oPayment.E_Account, False, False, "")
            If isIBAN <> Scripting.Tristate.TristateFalse Then
                sE_CountryCode = oPayment.E_Account.Substring(0, 2)
            End If

            If sE_CountryCode.Length = 2 Then
                If IsSEPACountry(sE_CountryCode) = False Then bIsSepa = False
            Else
                bIsSepa = False
            End If

            IsSEPAPayment = bIsSepa

        Else
            ' This might seem to be strange to call for every payment;
            ' I want to see if we really need to go on with the check further down
            If IsSEPACountry(sDebitCountryCode) = False Then Return False

            Dim isIBAN As Scripting.Tristate
            ' Which occasions can be Sepa even if IsIBANNumer = false;
            isIBAN = vb_utils.IsIBANNumber(Trim(oPayment.E_Account), False, True, "")
            If isIBAN = Scripting.Tristate.TristateFalse Then
                'Changed 06.03.2007 - IF NOT IBAN, then not SEPA
                Return False
            End If

            If IsSEPACountry(Left$(oPayment.E_Account, 2)) = False Then Return False

            ' An empty transfer currency falls back to the invoice currency. When the transfer
            ' currency is set, the invoice currency is not checked on this path.
            If EmptyString(oPayment.MON_TransferCurrency) Then
                If Trim(oPayment.MON_InvoiceCurrency) <> "EUR" Then
                    ' if blank, defaults to invoice;
                    Return False
                End If
            End If
            If EmptyString(oPayment.MON_TransferCurrency) = False Then
                If Trim(oPayment.MON_TransferCurrency) <> "EUR" Then
                    Return False
                End If
            End If
            ' With bCheckCharges the payment must carry domestic charges and no abroad charges.
            ' Without it, those flags are set on the payment instead, and this only happens once
            ' every other rule has passed.
            If bCheckCharges Then
                ' Changed 19.04.2007, force for Valvoro;
                If oPayment.MON_ChargeMeDomestic = False Then Return False
            Else
                oPayment.MON_ChargeMeDomestic = True
            End If

            If bCheckCharges Then
                ' Changed 08.06.2007, force for Valvoro;
                If oPayment.MON_ChargeMeAbroad Then Return False
            Else
                oPayment.MON_ChargeMeAbroad = False
            End If

            Return True
        End If

    End Function
    ''' <summary>
    ''' Only incoming payments (PayType "I") can qualify. Both the debit account's country and the
    ''' country of an IBAN in E_Account must be SEPA countries. The charge checks apply afterwards
    ''' and can only turn the result to False. Unlike in IsSEPAPayment, they never change the
    ''' payment.
    ''' </summary>
    Public Function IsEU_EEAPayment(oPayment As Payment, Optional ByVal sSWIFTAdressDebitAccount As String = "", Optional bCheckCharges As Boolean = True) As Boolean
        'This function controls if an Inpayment is an incoming EURO-payment
        Dim sDebitCountryCode As String
        Dim bReturnValue As Boolean
        Dim sE_CountryCode As String
        Dim bFound As Boolean = True
        Dim bBankFound As Boolean

        sE_CountryCode = ""

        If EmptyString(sSWIFTAdressDebitAccount) Then
            ' First find relevant SWIFTAddress
            ' From 23.08.2019; run via central Function FindAccSWIFTAddr;
            If Not oPayment.VB_Profile Is Nothing Then
                bBankFound = FindAccSWIFTAddr(oPayment.I_Account, oPayment.VB_Profile, oPayment.VB_FilenameOut_ID, sSWIFTAdressDebitAccount, False, "", "")
            End If
        End If

        sDebitCountryCode = Mid$(sSWIFTAdressDebitAccount, 5, 2)

        oPayment.BANK_SWIFTCode = Trim(oPayment.BANK_SWIFTCode)

        ' For inpayment only. Outpayments can never be incoming EU EEA paymentss
        If oPayment.PayType = "I" Then

            If Not IsSEPACountry(sDebitCountryCode) Then bFound = False

            ' The creditor country has to be a SEPA country 
            Dim isIBAN As Scripting.Tristate

            isIBAN = vb_utils.IsIBANNumber(oPayment.E_Account, False, False, "")
            If isIBAN <> Scripting.Tristate.TristateFalse Then
                sE_CountryCode = oPayment.E_Account.Substring(0, 2)
            Else
                ' sE_CountryCode then stays empty. The SEPA country test below cannot change the
                ' outcome, because bFound is already False.
                bFound = False
            End If

            If Not IsSEPACountry(sE_CountryCode) Then bFound = False

            bReturnValue = bFound

        Else

            bReturnValue = False

        End If
        If bCheckCharges Then
            ' Changed 19.04.2007, force for Valvoro;
            If oPayment.MON_ChargeMeDomestic = False Then
                bReturnValue = False
            End If
        End If

        If bCheckCharges Then
            ' Changed 08.06.2007, force for Valvoro;
            If oPayment.MON_ChargeMeAbroad Then
                bReturnValue = False
            End If
        End If

        IsEU_EEAPayment = bReturnValue

    End Function
    ''' <summary>
    ''' Returns a 16 x n array. The first index is the column (0 Name to 15 Dim10) and the second is
    ''' the row, because ReDim Preserve can only grow the last dimension. Rows keep the SortOrder,
    ''' Name order. Returns Nothing when no row qualifies.
    ''' </summary>
    Public Function GetQuickPostingAccounts(ByRef iCompanyID As Short, ByRef iClientID As Short, Optional ByRef bOnlyObservationAccount As Boolean = False) As String(,)
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim aAccounts As String(,) = Nothing
        Dim bOK As Boolean
        Dim iResultBasedOnReader As Integer = -1

        Try

            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB

            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            ' PURPOSE: this function will find all accounts set in the table MATCH_DiffAccounts
            ' IN THE ORDER THEY SHOULD BE APPLIED;

            sMySQL = "SELECT * FROM MATCH_DiffAccounts WHERE Company_ID = " & iCompanyID.ToString & " And Client_ID = " & iClientID.ToString & " ORDER BY SortOrder, Name"

            oMyDal.SQL = sMySQL

            If oMyDal.Reader_Execute(-1) Then
                Do While oMyDal.Reader_ReadRecord

                    ' Observation mode keeps only rows whose Function is NOMATCH. Otherwise every
                    ' row is kept except Type 5. Type is read through Val, so a non-numeric type
                    ' counts as 0.
                    If bOnlyObservationAccount Then
                        If oMyDal.Reader_GetString("Function", True) = "NOMATCH" Then
                            bOK = True
                        Else
                            bOK = False
                        End If
                    Else
                        If Val(oMyDal.Reader_GetString("Type", True)) = 5 Then
                            bOK = False
                        Else
                            bOK = True
                        End If
                    End If

                    If bOK Then
                        iResultBasedOnReader = iResultBasedOnReader + 1
                        ReDim Preserve aAccounts(15, iResultBasedOnReader)
                        aAccounts(0, iResultBasedOnReader) = oMyDal.Reader_GetString("Name", True)
                        aAccounts(1, iResultBasedOnReader) = oMyDal.Reader_GetString("Pattern", True)
                        aAccounts(2, iResultBasedOnReader) = oMyDal.Reader_GetString("Type", True)
                        aAccounts(3, iResultBasedOnReader) = oMyDal.Reader_GetString("Txt", True)
                        aAccounts(4, iResultBasedOnReader) = oMyDal.Reader_GetString("Function", True)
                        aAccounts(5, iResultBasedOnReader) = oMyDal.Reader_GetString("VATCode", True)
                        aAccounts(6, iResultBasedOnReader) = oMyDal.Reader_GetString("Dim1", True)
                        aAccounts(7, iResultBasedOnReader) = oMyDal.Reader_GetString("Dim2", True)
                        aAccounts(8, iResultBasedOnReader) = oMyDal.Reader_GetString("Dim3", True)
                        aAccounts(9, iResultBasedOnReader) = oMyDal.Reader_GetString("Dim4", True)
                        aAccounts(10, iResultBasedOnReader) = oMyDal.Reader_GetString("Dim5", True)
                        aAccounts(11, iResultBasedOnReader) = oMyDal.Reader_GetString("Dim6", True)
                        aAccounts(12, iResultBasedOnReader) = oMyDal.Reader_GetString("Dim7", True)
                        aAccounts(13, iResultBasedOnReader) = oMyDal.Reader_GetString("Dim8", True)
                        aAccounts(14, iResultBasedOnReader) = oMyDal.Reader_GetString("Dim9", True)
                        aAccounts(15, iResultBasedOnReader) = oMyDal.Reader_GetString("Dim10", True)

                    End If
                Loop ' reader
            Else
                Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If


        Catch ex As Exception
            ' The connection is closed on both the error path and the normal path.
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New Exception("Function: GetQuickPostingsAccounts" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        GetQuickPostingAccounts = aAccounts

    End Function
    ''' <summary>
    ''' Placeholders are matched case-insensitively. sString is ByRef, so the caller's string is
    ''' replaced as well. Any error, such as a DATE_Value that CDate cannot convert, is re-raised
    ''' with ReplaceTextString as its source.
    ''' </summary>
    Public Function ReplaceTextString(ByRef sString As String, ByRef oBatch As Batch, ByRef oPayment As Payment) As String
        On Error GoTo ERR_ReplaceTextString

        If InStr(1, sString, "BB_NAME", vbTextCompare) > 0 Then
            sString = Replace(sString, "BB_NAME", Trim(oPayment.E_Name), , , vbTextCompare)
        End If

        If InStr(1, sString, "BB_BATCHREFERENCE", vbTextCompare) > 0 Then
            ' BB_BATCHREFERENCE uses REF_Bank1 and falls back to REF_Bank2 when it is empty.
            ' BB_REFERENCE comes from the batch, not the payment.
            If Not EmptyString(oPayment.REF_Bank1) Then
                sString = Replace(sString, "BB_BATCHREFERENCE", Trim(oPayment.REF_Bank1), , , vbTextCompare)
            Else
                sString = Replace(sString, "BB_BATCHREFERENCE", Trim(oPayment.REF_Bank2), , , vbTextCompare)
            End If
        End If

        If InStr(1, sString, "BB_REFERENCE", vbTextCompare) > 0 Then
            sString = Replace(sString, "BB_REFERENCE", Trim(oBatch.REF_Bank), , , vbTextCompare)
        End If

        If InStr(1, sString, "BB_DATE", vbTextCompare) > 0 Then
            sString = Replace(sString, "BB_DATE", DateToString(CDate(oPayment.DATE_Value)), , , vbTextCompare)
        End If

        ReplaceTextString = sString

        On Error GoTo 0
        Exit Function

ERR_ReplaceTextString:

        Err.Raise(Err.Number, "ReplaceTextString", Err.Description)

    End Function

End Module
