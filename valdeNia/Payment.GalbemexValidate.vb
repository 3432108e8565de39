' Checks a payment's fields against format rules shared by all bank formats, plus rules tied to
' file type, country and payment type. Each finding is recorded as an error or warning entry on
' the payment's invoices rather than through the return value. The file type comes from
' oCargo.Temp and selects the Dirrem, Telepay2, currency and amount checks. Along the way the
' method writes back to the payment: it may fill the bank country code from the SWIFT code,
' reclassify US and Canadian branch numbers as Fedwire, and raise the value date to the payment
' date. Option Compare Text makes every string comparison here case-insensitive, so "i" counts as
' an international pay type.
Option Compare Text
Option Strict Off
Option Explicit On
Imports valdeNia.BabelFiles
Partial Public Class Payment

    ''' <summary>
    ''' Runs its checks in a fixed top-to-bottom order. The country code derived from the SWIFT code
    ''' must be set before the later international country-code check reads it. Payment-level
    ''' findings are copied onto every invoice with CollectionLevel "Payment", so a payment with no
    ''' invoices records nothing for them.
    ''' </summary>
    Friend Function Galbemex_Validate() As Boolean
        'Here we will do some formatvalidation for the payment that will be the
        '   same for all bank formats
        '-----------------------------------------------------------------------

        On Error GoTo Galbemex_Validate_Err
        Dim oInvoice As Invoice
        Dim sError As String
        Dim eFiletype As BabelFiles.FileType
        Dim oErr As ErrorObject
        ' The file type that selects the format-specific checks further down is taken from
        ' oCargo.Temp.
        eFiletype = oCargo.Temp
        ' No line in this method sets the result to False. Callers therefore learn of problems
        ' only by reading the invoices' ErrorObjects, and a runtime failure reaches them as a
        ' raised error instead.
        Galbemex_Validate = True

        If sPayType = "I" Then
            ' International payments in a Dirrem file are flagged as an error on each invoice,
            ' whatever the rest of their content.
            If eFiletype = BabelFiles.FileType.Dirrem Then
                For Each oInvoice In oInvoices
                    oErr = oInvoice.ErrorObjects.Add("")
                    oErr.PropertyName = "Format"
                    oErr.PropertyValue = ""
                    oErr.ErrorMessage = LRS(36024) ' "Beskjed om forskuddsbetaling må sendes separat"
                    oErr.CollectionLevel = "Payment"
                    oErr.ErrorType = "Error"
                Next oInvoice
            End If
        End If

        ' A missing payer name is an error on every invoice. Pain001 files add a warning for the
        ' same condition further down.
        If EmptyString(sE_Name) Then
            For Each oInvoice In oInvoices
                oErr = oInvoice.ErrorObjects.Add("")
                oErr.PropertyName = "E_Name"
                oErr.PropertyValue = ""
                oErr.ErrorMessage = LRS(36001) ' "Betaler mangler på én av fakturaene"
                oErr.CollectionLevel = "Payment"
                oErr.ErrorType = "Error"
            Next oInvoice
        End If

        If EmptyString(sE_Account) Then
            ' An address is required only when there is no payer account, and the finding is made
            ' only when all four address parts are blank, so one filled part is enough to pass.
            If EmptyString(sE_Adr1) And EmptyString(sE_Adr2) And EmptyString(sE_Zip) And EmptyString(sE_City) Then
                For Each oInvoice In oInvoices
                    ' One entry per invoice is recorded, naming the first empty field in the order
                    ' Adr1, Adr2, Zip, City.
                    oErr = oInvoice.ErrorObjects.Add("")
                    oErr.CollectionLevel = "Payment"
                    oErr.ErrorType = "Error"
                    If EmptyString(sE_Adr1) Then
                        oErr.PropertyName = "E_Adr1"
                        oErr.PropertyValue = ""
                        oErr.ErrorMessage = LRS(36002) '"Betalerts adresse mangler på én av fakturaene"
                    ElseIf EmptyString(sE_Adr2) Then
                        oErr.PropertyName = "E_Adr2"
                        oErr.PropertyValue = ""
                        oErr.ErrorMessage = LRS(36002) '"Betalerts adresse mangler på én av fakturaene"
                    ElseIf EmptyString(sE_Zip) Then
                        oErr.PropertyName = "E_Zip"
                        oErr.PropertyValue = ""
                        oErr.ErrorMessage = LRS(36003) '"Betalerts post nr. mangler på én av fakturaene"
                    ElseIf EmptyString(sE_City) Then
                        oErr.PropertyName = "E_City"
                        oErr.PropertyValue = ""
                        oErr.ErrorMessage = LRS(36004) '"Betalerts poststed mangler på én av fakturaene"
                    End If
                Next oInvoice
            End If
        Else

        End If

        If Not EmptyString(sE_Account) Then

            ' A short account is only a warning, and the checks below still run on it. For
            ' example, "123" gets this warning and then goes to the country check, because "12" is
            ' numeric.
            If Len(sE_Account) < 4 Then
                'sE_Account is too small
                For Each oInvoice In oInvoices
                    oErr = oInvoice.ErrorObjects.Add("")
                    oErr.PropertyName = "E_Account"
                    oErr.PropertyValue = sE_Account
                    oErr.ErrorMessage = LRS(36069) 'Warning, "Debet Kontonummer fyller ikke 4 positioner"
                    oErr.CollectionLevel = "Payment"
                    oErr.ErrorType = "Warning"
                Next oInvoice
            End If

            ' If the first two characters are not read as a number, the account goes to IBAN
            ' validation. An account starting "NO" takes the IBAN path, while one starting "12" is
            ' checked by bank country below.
            If Not IsNumeric(Left(sE_Account, 2)) Then
                'IBAN

                If Not ValidateIBAN(sE_Account, False) Then
                    For Each oInvoice In oInvoices
                        oErr = oInvoice.ErrorObjects.Add("")
                        oErr.PropertyName = "E_Account"
                        oErr.PropertyValue = sE_Account
                        ' A failed IBAN check is recorded only as a warning.
                        oErr.ErrorMessage = LRS(36005)
                        oErr.CollectionLevel = "Payment"
                        oErr.ErrorType = "Warning"
                    Next oInvoice
                End If

            Else

                ' Only Norwegian bank accounts are checked further here. SE, DK and any other
                ' country pass without a check.
                Select Case sBANK_CountryCode

                    Case "NO"
                        ' Validate only if domestic payment
                        If sI_CountryCode = "NO" Then
                            ' The modulus-11 test applies only when sI_CountryCode is also NO, so
                            ' a Norwegian account on a cross-border payment skips it.
                            If Not IsModulus11(sE_Account) Then
                                For Each oInvoice In oInvoices
                                    oErr = oInvoice.ErrorObjects.Add("")
                                    oErr.PropertyName = "E_Account"
                                    oErr.PropertyValue = sE_Account
                                    oErr.ErrorMessage = LRS(36006)
                                    oErr.CollectionLevel = "Payment"
                                    oErr.ErrorType = "Error"
                                Next oInvoice
                            End If
                        End If
                    Case "SE" '33 009 - Bankkonto
                    Case "DK"
                End Select

            End If
        End If

        'BANK_SWIFTCode
        'If the account is an non-IBAN account, we validate SWIFT
        If sPayType = "I" And Not EmptyString(sE_Account) Then
            ' A warning is added only when SWIFT validation fails and the SWIFT code is blank. A
            ' non-blank code that fails ValidateBankID records nothing here.
            If Not ValidateBankID(BabelFiles.BankBranchType.SWIFT, sBANK_SWIFTCode, False, sError) Then

                If EmptyString(sBANK_SWIFTCode) Then
                    For Each oInvoice In oInvoices
                        oErr = oInvoice.ErrorObjects.Add("")
                        oErr.PropertyName = "BANK_SwiftCode"
                        oErr.PropertyValue = BANK_SWIFTCode
                        oErr.ErrorMessage = LRS(36007) 'Warning
                        oErr.CollectionLevel = "Payment"
                        oErr.ErrorType = "Warning"
                    Next oInvoice
                End If
            End If
        End If

        'New check on the SWIFT-code if we do Credit transfer
        If sPayType = "I" Then


            'If we have a SEPA Cd-payment we must validate the SWIFT
            If IsSEPAPayment(Me, sBANK_SWIFTCode, False, False) Then

                ' For SEPA payments a missing SWIFT code is an error. This is stricter than the
                ' warning above, so a blank code on a SEPA payment can carry both entries.
                If EmptyString(sBANK_SWIFTCode) Then
                    For Each oInvoice In oInvoices
                        oErr = oInvoice.ErrorObjects.Add("")
                        oErr.PropertyName = "BANK_SwiftCode"
                        oErr.PropertyValue = sBANK_SWIFTCode
                        oErr.ErrorMessage = LRS(36008) 'Error
                        oErr.CollectionLevel = "Payment"
                        oErr.ErrorType = "Error"
                    Next oInvoice
                End If
                ' An account starting with a digit is treated as non-IBAN, so SEPA payments must
                ' carry an IBAN-style account. An empty account passes this test, because
                ' IsNumeric of an empty string is False.
                If IsNumeric(Left$(sE_Account, 1)) Or IsNumeric(Left$(sE_Account, 2)) Then
                    For Each oInvoice In oInvoices
                        oErr = oInvoice.ErrorObjects.Add("")
                        oErr.PropertyName = "E_Account"
                        oErr.PropertyValue = sE_Account
                        oErr.ErrorMessage = LRS(36009)
                        oErr.CollectionLevel = "Payment"
                        oErr.ErrorType = "Error"
                    Next oInvoice
                End If
            Else

                'Added 03.08.2021 for payments where the bank identifier is not a SwiftCode (typical Miderel /RIX/12345)
                If sBANK_CountryCode = "" Then
                    ' A bank identifier of at least 8 characters is read as a SWIFT/BIC code,
                    ' whose characters 5 and 6 hold the country. For example, "ABCDUS33" gives
                    ' "US". Shorter identifiers leave the country code empty, and the derived
                    ' value is kept on the payment.
                    If Len(sBANK_SWIFTCode) > 7 Then
                        sBANK_CountryCode = Mid$(sBANK_SWIFTCode, 5, 2)
                    End If
                End If
                ' Only US and CA get branch handling. This writes eBANK_BranchType and may shorten
                ' sBANK_BranchNo.
                Select Case sBANK_CountryCode

                    Case "US" 'USA
                        ' A 9-character branch number is taken as a Fedwire routing number.
                        If Len(sBANK_BranchNo) = 9 Then
                            eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                        ElseIf Len(sBANK_BranchNo) = 11 And Left$(sBANK_BranchNo, 2) = "FW" Then
                            ' An 11-character value prefixed "FW" is cut to its remaining 9
                            ' characters, so "FW123456789" becomes "123456789" and later code sees
                            ' the plain routing number. Any other US branch number is left
                            ' unchanged with no finding.
                            sBANK_BranchNo = Mid$(sBANK_BranchNo, 3)
                            eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                        Else
                        End If
                    Case "CA"
                        If Len(sBANK_BranchNo) = 9 Then
                            eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                        ElseIf Len(sBANK_BranchNo) = 11 And Left$(sBANK_BranchNo, 2) = "FW" Then
                            sBANK_BranchNo = Mid$(sBANK_BranchNo, 3)
                            eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                        Else
                            ' Unlike the US case, a Canadian branch number that fits neither form
                            ' gets a warning.
                            For Each oInvoice In oInvoices
                                oErr = oInvoice.ErrorObjects.Add("")
                                oErr.PropertyName = "Bank_BranchNo"
                                oErr.PropertyValue = sBANK_BranchNo
                                oErr.ErrorMessage = LRS(36058)
                                oErr.CollectionLevel = "Payment"
                                oErr.ErrorType = "Warning"
                            Next oInvoice
                        End If
                End Select

            End If
        End If

        If sPayType = "I" Then
            ' The trimmed code must be exactly 2 characters. This check runs after the derivation
            ' above, so a SWIFT-derived code can satisfy it, while SEPA payments get no derivation
            ' and need the code already set.
            If Not Len(Trim(sBANK_CountryCode)) = 2 Then
                For Each oInvoice In oInvoices
                    oErr = oInvoice.ErrorObjects.Add("")
                    oErr.PropertyName = "sBank_CountryCode"
                    oErr.PropertyValue = sBANK_CountryCode
                    oErr.ErrorMessage = LRS(36010)
                    oErr.CollectionLevel = "Payment"
                    oErr.ErrorType = "Error"
                Next oInvoice
            End If
        End If

        Select Case eFiletype

            Case BabelFiles.FileType.Telepay2

                ' For Telepay2 the I_Account checks run only when bBANK_I_Domestic is False. Both
                ' checks can fire, so a 10-digit account that also fails modulus 11 gets two
                ' entries.
                If Not bBANK_I_Domestic Then
                    If Not IsModulus11(sI_Account) Then
                        For Each oInvoice In oInvoices
                            oErr = oInvoice.ErrorObjects.Add("")
                            oErr.PropertyName = "I_Account"
                            oErr.PropertyValue = sI_Account
                            oErr.ErrorMessage = LRS(36011)
                            oErr.CollectionLevel = "Payment"
                            oErr.ErrorType = "Error"
                        Next oInvoice
                    End If

                    If Len(sI_Account) <> 11 Then
                        For Each oInvoice In oInvoices
                            oErr = oInvoice.ErrorObjects.Add("")
                            oErr.PropertyName = "I_Account"
                            oErr.PropertyValue = sI_Account
                            oErr.ErrorMessage = LRS(36055)
                            oErr.CollectionLevel = "Payment"
                            oErr.ErrorType = "Error"
                        Next oInvoice
                    End If
                End If
        End Select

        ' XNET 19.03.2010 added next line to remove check on STATEBANK for Danish payments
        If PayType = "I" Then
            ' XNET 19.03.2010 added next If to remove check on STATEBANK for Danish payments
            If Not sI_CountryCode = "DK" Then

                ' STATEBANK checks are made per invoice, and entries go only to invoices missing a
                ' code or text. A code of "0" counts as missing.
                For Each oInvoice In oInvoices
                    If Len(oInvoice.STATEBANK_Code) = 0 Or oInvoice.STATEBANK_Code = "0" Then
                        oErr = oInvoice.ErrorObjects.Add("")
                        oErr.PropertyName = "STATEBANK_Code"
                        oErr.PropertyValue = oInvoice.STATEBANK_Code
                        oErr.ErrorMessage = LRS(36015) 'STATEBANK without code blocks the payment
                        oErr.CollectionLevel = "Payment"
                        oErr.ErrorType = "Error"
                    End If
                    If Len(oInvoice.STATEBANK_Text) = 0 Then
                        oErr = oInvoice.ErrorObjects.Add("")
                        oErr.PropertyName = "STATEBANK_Text"
                        oErr.PropertyValue = oInvoice.STATEBANK_Text
                        oErr.ErrorMessage = LRS(36020) 'STATEBANK without text blocks the payment
                        oErr.CollectionLevel = "Payment"
                        oErr.ErrorType = "Error"
                    End If
                Next oInvoice
            End If
        End If


        'MON_InvoiceCurrency
        If Not Len(Trim(sMON_InvoiceCurrency)) = 3 Then
            ' The currency must be three characters after trimming: "NOK " passes and "NO" fails.
            ' The letters themselves are not checked against any list.
            For Each oInvoice In oInvoices
                oErr = oInvoice.ErrorObjects.Add("")
                oErr.PropertyName = "MON_InvoiceCurrency"
                oErr.PropertyValue = sMON_InvoiceCurrency
                oErr.ErrorMessage = LRS(36016)
                oErr.CollectionLevel = "Payment"
                oErr.ErrorType = "Error"
            Next oInvoice
        End If

        ' 23.01.2019 Added if-test so no check if filetype=Nordeakorpfilepayments
        If eFiletype <> BabelFiles.FileType.MiderelCorporateFilePayments Then
            'MON_TransferCurrency
            If Trim$(sMON_InvoiceCurrency) <> Trim$(sMON_TransferCurrency) Then
                ' The comparison trims both values and, under Option Compare Text, ignores case,
                ' so "eur" matches "EUR".
                For Each oInvoice In oInvoices
                    oErr = oInvoice.ErrorObjects.Add("")
                    oErr.PropertyName = "MON_TransferCurrency"
                    oErr.PropertyValue = sMON_TransferCurrency
                    oErr.ErrorMessage = LRS(36052) 'Feilaktig valutadefinert
                    oErr.CollectionLevel = "Payment"
                    oErr.ErrorType = "Error"
                Next oInvoice
            End If
        End If

        '25.04.2018 - If no DATE_Value, set this = dDate_Payment.
        If dDATE_Value < dDate_Payment Then dDATE_Value = dDate_Payment

        'DATE_Payment
        'PayType
        Select Case sPayType
            Case "D" 'Domestic payment
                Select Case sBANK_AccountCountryCode
                    Case "NO"

                        ' Each invoice with a Unique_Id must pass modulus 10 or modulus 11, and
                        ' passing either one is enough. An empty Unique_Id is skipped, and the
                        ' finding is recorded at Invoice level.
                        For Each oInvoice In oInvoices
                            If Len(oInvoice.Unique_Id) > 0 Then
                                If Not IsModulus10(oInvoice.Unique_Id) And Not IsModulus11(oInvoice.Unique_Id) Then
                                    oErr = oInvoice.ErrorObjects.Add("")
                                    oErr.PropertyName = "Unique_Id"
                                    oErr.PropertyValue = oInvoice.Unique_Id
                                    oErr.ErrorMessage = LRS(36019)
                                    oErr.CollectionLevel = "Invoice"
                                    oErr.ErrorType = "Error"
                                End If
                            End If
                        Next oInvoice
                    ' SE and DK domestic payments, and all international payments, get no
                    ' reference check here.
                    Case "SE" ' 50 001 - Autogiro, 33 024 - Bankgiro
                    Case "DK"
                End Select
            Case "I"
        End Select

        Select Case eFiletype
            Case BabelFiles.FileType.Telepay2
                ' For domestic Telepay2 payments both currencies must be NOK, and either one
                ' differing raises the error. For example, originally paid NOK with account
                ' currency EUR still fails, and the entry always names MON_OriginallyPaidCurrency.
                If sPayType = "D" And (sMON_OriginallyPaidCurrency <> "NOK" Or sMON_AccountCurrency <> "NOK") Then 'Domestic payment
                    For Each oInvoice In oInvoices
                        oErr = oInvoice.ErrorObjects.Add("")
                        oErr.PropertyName = "MON_OriginallyPaidCurrency"
                        oErr.PropertyValue = sMON_OriginallyPaidCurrency
                        oErr.ErrorMessage = LRS(36054)
                        oErr.CollectionLevel = "Payment"
                        oErr.ErrorType = "Error"
                    Next oInvoice
                End If

            Case BabelFiles.FileType.Leverantorsbetalningar
                ' Must take out check on PlusGiro account, if account is a BG-account
                '  then the payment can be from -1 to (PG)+ 999 999,99
                If eE_AccountType = AccountType.SE_PlusGiro Then
                    ' Negative amounts are checked per invoice, and only when the payee account
                    ' type is SE_PlusGiro.
                    For Each oInvoice In oInvoices
                        If oInvoice.MON_InvoiceAmount < 0 Then
                            oErr = oInvoice.ErrorObjects.Add("")
                            oErr.PropertyName = "MON_InvoiceAmount"
                            oErr.PropertyValue = CStr(oInvoice.MON_InvoiceAmount)
                            oErr.ErrorMessage = LRS(36064)
                            oErr.CollectionLevel = "Invoice"
                            oErr.ErrorType = "Error"
                        End If
                    Next oInvoice
                End If

                If sPayType = "D" Then 'Domestic payment
                    ' Domestic payments in this format accept only SEK or EUR as the invoice
                    ' currency.
                    If sMON_InvoiceCurrency <> "SEK" _
                        And sMON_InvoiceCurrency <> "EUR" Then
                        For Each oInvoice In oInvoices
                            oErr = oInvoice.ErrorObjects.Add("")
                            oErr.PropertyName = "MON_OriginallyPaidCurrency"
                            oErr.PropertyValue = sMON_OriginallyPaidCurrency
                            oErr.ErrorMessage = LRS(36054)
                            oErr.CollectionLevel = "Payment"
                            oErr.ErrorType = "Error"
                        Next oInvoice
                    End If
                End If

            Case BabelFiles.FileType.Miderel_SE_Plusgirot_FakturabetalningService
                If sPayType = "D" Then 'Domestic payment
                    ' Applies the same SEK-or-EUR rule as Leverantorsbetalningar for domestic
                    ' payments.
                    If sMON_InvoiceCurrency <> "SEK" _
                        And sMON_InvoiceCurrency <> "EUR" Then
                        For Each oInvoice In oInvoices
                            oErr = oInvoice.ErrorObjects.Add("")
                            oErr.PropertyName = "MON_OriginallyPaidCurrency"
                            oErr.PropertyValue = sMON_OriginallyPaidCurrency
                            oErr.ErrorMessage = LRS(36054)
                            oErr.CollectionLevel = "Payment"
                            oErr.ErrorType = "Error"
                        Next oInvoice
                    End If
                End If

            Case BabelFiles.FileType.Pain001
                ' Sjekk på at MON_InvoiceAmount ikke er negativ
                '24.02.2017 - Changed from MON to nMON
                If nMON_InvoiceAmount < 0 Then
                    ' The test reads the payment-level total, not each invoice, and a negative
                    ' total is only a warning copied to every invoice.
                    For Each oInvoice In oInvoices
                        oErr = oInvoice.ErrorObjects.Add("")
                        oErr.PropertyName = "MON_InvoiceAmount"
                        oErr.PropertyValue = CStr(nMON_InvoiceAmount)
                        oErr.ErrorMessage = LRS(36050)
                        oErr.CollectionLevel = "Payment"
                        oErr.ErrorType = "Warning"
                    Next oInvoice
                End If

                ' New XNET 01.06.2011
                If EmptyString(sE_Name) Then
                    ' This warning comes on top of the E_Name error recorded earlier, so a Pain001
                    ' payment without a name gets both entries on each invoice.
                    For Each oInvoice In oInvoices
                        oErr = oInvoice.ErrorObjects.Add("")
                        oErr.PropertyName = "E_Name"
                        oErr.PropertyValue = sE_Name
                        oErr.ErrorMessage = LRS(36068) ' Warning
                        oErr.CollectionLevel = "Payment"
                        oErr.ErrorType = "Warning"
                    Next oInvoice
                End If

        End Select

        ' Leaves before the handler label, so the normal path never re-raises.
        Exit Function

Galbemex_Validate_Err:

        ' Keeps the original error number and description but sets the source to this method.
        ' Entries already added to invoices before the failure remain in place.
        Err.Raise(Err.Number, "Galbemex_Validate - Payment", Err.Description)

    End Function

End Class
