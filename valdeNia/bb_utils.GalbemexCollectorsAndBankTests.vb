' Validates and prepares the postings of a reconciled payment, and holds small bank and country
' lookup helpers. Validate_GalbemexCollectorsPostingPayment checks the final, matched postings of
' one payment against the posting rules. It fills in missing client and customer numbers on GL
' postings from the invoice and customer postings. It reports any broken rule through one
' exception path, using CreateStandardErrorText for the details.
' GalbemexCollectors_AddCurrencyAmounts spreads the originally paid amount over the invoice and
' customer postings when the paid currency differs from the invoice currency. The other functions
' are standalone helpers: a SELECT column list, code translations and bank or country group tests.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Reflection
Imports System.IO

Partial Module bb_utils

    ''' <summary>
    ''' Returns True when all postings pass. Each broken rule throws inside the Try, so the first
    ''' failure stops the check. If bShowErrormessage is True, the message is thrown again with the
    ''' function name in front. Otherwise it is shown in a message box and False is returned. The
    ''' function writes MATCH_ClientNo and CustomerNo on GL postings, so the payment can change even
    ''' when a later rule fails.
    ''' </summary>
    Public Function Validate_GalbemexCollectorsPostingPayment(ByVal oPayment As Payment, ByVal bShowErrormessage As Boolean, Optional ByVal bCalledFromExport As Boolean = False) As Boolean
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sClientNo As String
        Dim bClientEmpty As Boolean
        Dim sCustomerNo As String
        Dim bCustomerEmpty As Boolean
        Dim sErrorString As String
        Dim sMyAccount As String
        Dim sFreeText As String
        Dim bReturnValue As Boolean = True
        Dim bInkassoFound As Boolean = False
        Dim bOnlyInkasso As Boolean = True

        Try

            sClientNo = ""
            bClientEmpty = False
            sCustomerNo = ""
            bCustomerEmpty = False
            bInkassoFound = False
            bOnlyInkasso = True

            ' No postings can be made unless the following holds:
            ' 1 Postings against an invoice must have an invoice number.
            ' 2 All postings against invoices or customers must have the same client number.
            ' 3 A-konto postings can not be negative.
            ' 4 GL postings without client or customer number get them from the other postings.
            ' 5 Returns (RET) must have a valid receiver account, a message text and currency NOK.
            ' 6 If anything is transferred to collection (INK), the whole paid amount must be transferred.

            For Each oInvoice In oPayment.Invoices
                ' Postings that are not final, or not matched, are skipped by every rule,
                ' including the INK and RET checks.
                If oInvoice.MATCH_Final Then
                    If oInvoice.MATCH_Matched Then
                        ' Because of Option Compare Text, the "RET", "INK" and "NOK" comparisons
                        ' ignore case. RET postings never change bInkassoFound or bOnlyInkasso, so
                        ' a payment with only INK and RET postings passes the collection rule.
                        If oInvoice.MATCH_ID <> "RET" Then
                            If oInvoice.MATCH_ID = "INK" Then
                                bInkassoFound = True
                            Else
                                bOnlyInkasso = False
                            End If

                            ' Only postings matched on an invoice need an invoice number; customer
                            ' (a-konto) and GL postings may leave it empty.
                            If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                ' Sjekk om faktura-betaling har fakturanummer
                                ' ------------------------
                                If EmptyString(oInvoice.InvoiceNo) Then
                                    sErrorString = CreateStandardErrorText(oPayment, oInvoice)
                                    sErrorString = "Du kan ikke postere en post som ikke har et fakturanummer." & vbCrLf & vbCrLf & sErrorString
                                    Throw New Exception(sErrorString)
                                End If
                            End If

                            ' The first invoice or customer posting sets the reference client. An
                            ' empty string equals vbNullString, so an empty MATCH_ClientNo on the
                            ' first posting is not kept as a reference. The next posting's client
                            ' then becomes the reference. Example: clients "", "7", "8" gives
                            ' reference "7", then an error on "8".
                            If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Or oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer Then
                                ' Sjekk om klientnumret er det samme for alle kryssede posteringer
                                If sClientNo = vbNullString Then
                                    ' Skrive ned klientnummeret
                                    sClientNo = oInvoice.MATCH_ClientNo
                                    ' The customer number is taken only from the posting that set
                                    ' the reference client, and later postings never change it.
                                    sCustomerNo = oInvoice.CustomerNo
                                Else
                                    ' Any later invoice or customer posting with a different
                                    ' client number fails. This includes an empty client number
                                    ' once a reference exists.
                                    If sClientNo = oInvoice.MATCH_ClientNo Then
                                        ' OK like klientnumre
                                    Else
                                        sErrorString = CreateStandardErrorText(oPayment, oInvoice)
                                        sErrorString = "Innbetalingen er krysset mot to forskjellige klienter. Det er ikke en gyldig føring." & vbCrLf & "Klient 1: " & sClientNo & vbCrLf & "Klient 2: " & oInvoice.MATCH_ClientNo & vbCrLf & vbCrLf & sErrorString
                                        Throw New Exception(sErrorString)
                                    End If
                                End If
                                ' Applies only to customer (a-konto) postings; a negative amount
                                ' on a posting matched on an invoice is allowed here.
                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer Then
                                    If oInvoice.MON_InvoiceAmount < 0 Then
                                        sErrorString = CreateStandardErrorText(oPayment, oInvoice)
                                        sErrorString = "Det er ikke mulig å postere en negative aKonto føring." & vbCrLf & vbCrLf & sErrorString
                                        Throw New Exception(sErrorString)
                                    End If
                                End If

                            ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                ' Sjekk om hovebokspostering
                                ' --------------------------
                                If EmptyString(oInvoice.MATCH_ClientNo) Then
                                    ' A GL posting can only borrow a client from an invoice or
                                    ' customer posting that comes before it in the collection.
                                    ' Otherwise it is flagged, and the second pass after the loop
                                    ' fills it in.
                                    If sClientNo = vbNullString Then
                                        ' Ingen kryssede posteringer ennå, så kan ikke sette opp klientnr.
                                        bClientEmpty = True
                                    Else
                                        ' Overwrites the posting itself, so later code sees the
                                        ' borrowed client number.
                                        oInvoice.MATCH_ClientNo = sClientNo
                                    End If
                                End If
                                ' Handled the same way as the client number, but a missing
                                ' customer number is never an error (see the second customer
                                ' pass).
                                If EmptyString(oInvoice.CustomerNo) Then
                                    If sCustomerNo = vbNullString Then
                                        ' Ingen kryssede posteringer ennå, så kan ikke sette opp kundenr.
                                        bCustomerEmpty = True
                                    Else
                                        oInvoice.CustomerNo = sCustomerNo
                                    End If
                                End If
                            End If

                        Else
                            ' Return (RET)
                            ' Ved betaling tilbake til kunde, må mottakers konto og meldingstekst være angitt.
                            If oInvoice.MON_InvoiceAmount < 0 Then
                                ' negative amounts
                                sErrorString = CreateStandardErrorText(oPayment, oInvoice)
                                sErrorString = "Det er ikke mulig å utbetale en negativ betaling." & vbCrLf & vbCrLf & sErrorString
                                Throw New Exception(sErrorString)
                            End If
                            sMyAccount = ""
                            ' The receiver account comes from the posting's MyField when that is
                            ' filled, otherwise from the payment's E_Account. The value is trimmed
                            ' before its length is checked.
                            If Not EmptyString(oInvoice.MyField) Then
                                sMyAccount = Trim$(oInvoice.MyField)
                            Else
                                sMyAccount = Trim$(oPayment.E_Account)
                            End If
                            ' The account must be exactly 11 characters, its 5th character must
                            ' not be "9", and CheckAccountNoNOR must accept it. Example: a
                            ' 10-digit account fails on length before the other checks matter.
                            If Len(sMyAccount) <> 11 Or Mid(sMyAccount, 5, 1) = "9" Or Not CheckAccountNoNOR(sMyAccount) Then
                                ' Må være 11 posisjoner, 5. posisjon ulik 9 og gyldig kontrollsiffer
                                sErrorString = CreateStandardErrorText(oPayment, oInvoice)
                                sErrorString = "Mottakers kontonummer som er angitt er ikke gyldig." & vbCrLf & "Nummeret må være 11 posisjoner langt, 5. posisjon ulik 9 og med gydig kontrollsiffer." & vbCrLf & vbCrLf & sErrorString
                                Throw New Exception(sErrorString)
                            End If

                            ' check freetext
                            sFreeText = ""
                            ' Only freetexts with qualifier 4 count as the message. Their trimmed
                            ' texts are joined with no separator, so several short lines become
                            ' one string.
                            For Each oFreetext In oInvoice.Freetexts
                                If oFreetext.Qualifier = 4 Then
                                    sFreeText = sFreeText & Trim(oFreetext.Text)
                                End If
                            Next oFreetext
                            ' Trenger at det er tekst fra kunden.
                            If EmptyString(sFreeText) Then
                                sErrorString = CreateStandardErrorText(oPayment, oInvoice)
                                sErrorString = "Det er ikke angitt noen meldingstekst på tilbakebetalingen." & vbCrLf & vbCrLf & sErrorString
                                Throw New Exception(sErrorString)
                            End If
                            ' The currency is checked on the payment, not on the posting, so one
                            ' non-NOK payment rejects every RET posting in it.
                            If oPayment.MON_InvoiceCurrency <> "NOK" Then
                                sErrorString = CreateStandardErrorText(oPayment, oInvoice)
                                sErrorString = "Ved tilbakebetaling må valutakoden være NOK." & vbCrLf & vbCrLf & sErrorString
                                Throw New Exception(sErrorString)
                            End If
                        End If
                    End If
                End If
            Next oInvoice

            ' Collection (INK) and ordinary postings may not be mixed. Example: one INK and one
            ' invoice posting makes bInkassoFound True and bOnlyInkasso False, which raises the
            ' error.
            If bInkassoFound Then
                If bOnlyInkasso Then
                    ' bare inkasso
                Else
                    ' Both ordinary postings and postings transferred to collection
                    sErrorString = CreateStandardErrorText(oPayment)
                    sErrorString = "Det finnes minst en postering mot en 'vanlig' faktura og minst en merket som 'Overføres til inkasso'." & vbCrLf & "Ved overføring til inkasso må hele det betalte beløpet overføres." & vbCrLf & vbCrLf & sErrorString
                    Throw New Exception(sErrorString)
                End If
            End If

            ' Hovedboksposteringer uten klient tildeles klienten fra de kryssede posteringene
            If bClientEmpty Then
                ' Second pass for GL postings placed before any invoice or customer posting. By
                ' now sClientNo holds the final reference, and if there is none the payment is
                ' rejected.
                For Each oInvoice In oPayment.Invoices
                    If oInvoice.MATCH_Final Then
                        If oInvoice.MATCH_Matched Then
                            If oInvoice.MATCH_ID <> "RET" Then
                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                    If EmptyString(oInvoice.MATCH_ClientNo) Then
                                        If sClientNo = vbNullString Then
                                            sErrorString = CreateStandardErrorText(oPayment, oInvoice)
                                            sErrorString = "Finner ingen klient å føre hoveboksposteringen(e) på." & vbCrLf & vbCrLf & sErrorString
                                            Throw New Exception(sErrorString)
                                        Else
                                            oInvoice.MATCH_ClientNo = sClientNo
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next oInvoice
            End If
            ' Second pass for customer numbers. When no reference customer exists the GL posting
            ' keeps its empty customer number and no error is raised.
            If bCustomerEmpty Then
                ' Customers for GL-postings without customerno
                For Each oInvoice In oPayment.Invoices
                    If oInvoice.MATCH_Final Then
                        If oInvoice.MATCH_Matched Then
                            If oInvoice.MATCH_ID <> "RET" Then
                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                    If EmptyString(oInvoice.CustomerNo) Then
                                        If sCustomerNo = vbNullString Then
                                            ' OK, do nothing
                                        Else
                                            oInvoice.CustomerNo = sCustomerNo
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next oInvoice ' foreach invoice in payment
            End If

            ' Reached only when no rule threw an exception.
            Validate_GalbemexCollectorsPostingPayment = True

        Catch ex As Exception

            ' With bShowErrormessage True the error goes back to the caller as a new exception
            ' carrying only the message text; without it the user sees the text and the caller
            ' gets False.
            If bShowErrormessage Then
                Throw New Exception("Function: Validate_GalbemexCollectorsPostingPayment" & vbCrLf & ex.Message)
            Else
                MsgBox(ex.Message, MsgBoxStyle.Critical, "PelnoVik kan ikke avstemme betalingen!")
                Validate_GalbemexCollectorsPostingPayment = False
            End If

        End Try

    End Function

    ''' <summary>
    ''' Distributes MON_OriginallyPaidAmount over the final postings matched on invoice or customer
    ''' and stores each share in MON_TransferredAmount. Postings of other match types, and all
    ''' postings when the currencies are equal, keep their transferred amounts. The function never
    ''' assigns its own return value.
    ''' </summary>
    Friend Function GalbemexCollectors_AddCurrencyAmounts(ByRef oLocalPayment As Payment) As Boolean
        ' When the originally paid currency differs from the invoice currency, the originally paid amount
        ' is spread on the invoice- and customer-postings as transferred amount
        Dim oInvoice As Invoice
        Dim dSumAmount As Double, dTransferAmount As Double, dCorrection As Double
        Dim i As Integer

        dSumAmount = 0
        ' The counter i stays 0 unless the currencies differ and the paid currency has a
        ' 3-character code, so both conditions gate the whole distribution below.
        If oLocalPayment.MON_OriginallyPaidCurrency <> oLocalPayment.MON_InvoiceCurrency Then
            If oLocalPayment.MON_OriginallyPaidCurrency.Length = 3 Then
                i = 0
                dSumAmount = 0
                For Each oInvoice In oLocalPayment.Invoices
                    ' count and sum invoice- and customer-postings
                    If oInvoice.MATCH_Final Then
                        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Or oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer Then
                            i = i + 1
                            dSumAmount = dSumAmount + oInvoice.MON_InvoiceAmount
                        End If
                    End If
                Next oInvoice
            End If
        End If
        ' With a single qualifying posting, it receives the whole originally paid amount and no
        ' rounding is involved.
        If i = 1 Then
            For Each oInvoice In oLocalPayment.Invoices
                If oInvoice.MATCH_Final Then
                    If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Or oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer Then
                        oInvoice.MON_TransferredAmount = oLocalPayment.MON_OriginallyPaidAmount
                    End If
                End If
            Next oInvoice
        ElseIf i > 1 Then
            ' The ratio of paid amount to invoice sum is rounded to 4 decimals and each share to
            ' whole units. Example: paid 1000, postings 6000 and 4000 give ratio 0.1, so the
            ' shares are 600 and 400.
            dTransferAmount = 0
            dCorrection = System.Math.Round(oLocalPayment.MON_OriginallyPaidAmount / dSumAmount, 4)
            For Each oInvoice In oLocalPayment.Invoices
                If oInvoice.MATCH_Final Then
                    If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Or oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer Then
                        ' Math.Round with 0 decimals rounds midpoints to the even number. The
                        ' running total is kept so the rounding loss can be measured afterwards.
                        oInvoice.MON_TransferredAmount = Round(oInvoice.MON_InvoiceAmount * dCorrection, 0)
                        dTransferAmount = dTransferAmount + oInvoice.MON_TransferredAmount
                    End If
                End If
            Next oInvoice
            ' Example with a loss: paid 100, three postings of 100 give ratio 0.3333 and shares of
            ' 33 each, summing to 99. The missing 1 is added to the first posting, giving 34, 33
            ' and 33.
            If Not IsEqualAmount(oLocalPayment.MON_OriginallyPaidAmount, dTransferAmount) Then
                ' put the roundings on first
                For Each oInvoice In oLocalPayment.Invoices
                    If oInvoice.MATCH_Final Then
                        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Or oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer Then
                            ' Exit For ensures the whole difference lands on the first qualifying
                            ' posting only; a negative difference reduces it.
                            oInvoice.MON_TransferredAmount = oInvoice.MON_TransferredAmount + (oLocalPayment.MON_OriginallyPaidAmount - dTransferAmount)
                            Exit For
                        End If
                    End If
                Next oInvoice
            End If
        Else
            ' No invoice- or customer-postings, nothing to spread
        End If

    End Function

    ''' <summary>
    ''' Builds the payment details appended below each validation message: payee name, payee
    ''' account, currency and amount, and the payer account. When a posting is given, its amount
    ''' follows after a blank line.
    ''' </summary>
    Public Function CreateStandardErrorText(ByVal oPayment As Payment, Optional ByVal oInvoice As Invoice = Nothing) As String
        ' Create same error as before, with the invoice
        ' (for those errors, the invoicerecord is broken down, and by default we create error on invoicelevel
        Dim sErrorString As String

        ' The label texts come from LRSCommon, and the amounts are formatted by
        ' ConvertFromAmountToString with the separators passed in.
        sErrorString = LRSCommon(20053) & oPayment.E_Name & vbCrLf  ' Mottaker:
        sErrorString = sErrorString & LRSCommon(20054) & oPayment.E_Account & vbCrLf  ' Kontonr:
        sErrorString = sErrorString & LRSCommon(41021) & " " & oPayment.MON_InvoiceCurrency & " " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ",") & vbCrLf  ' Valuta / Beløp 
        sErrorString = sErrorString & LRSCommon(20055) & oPayment.I_Account  ' Oppdragsgivers kontonr:

        ' Callers pass no posting for errors about the payment as a whole, such as the collection
        ' rule, so no posting amount is shown.
        If Not oInvoice Is Nothing Then
            sErrorString = sErrorString & vbCrLf & vbCrLf & LRSCommon(20056) & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, ".", ",")  ' Fakturaens beløp:
        End If

        Return sErrorString

    End Function

    ''' <summary>
    ''' Returns only the SELECT clause with the payment column list. It has no FROM or WHERE, so the
    ''' caller must append the table and conditions. The trailing space after the last column lets
    ''' that text be joined directly.
    ''' </summary>
    Public Function SQLToRetrievePaymentFromDatabase() As String
        ' 24 April 2022
        Dim sSQL As String = "SELECT Payment_ID, StatusCode, StatusText, Cancel, DATE_Payment, MON_TransferredAmount, AmountSetInvoice, AmountSetTransferred, "
        sSQL = sSQL & "MON_TransferCurrency, MON_OriginallyPaidAmount, MON_OriginallyPaidCurrency, REF_Own, REF_Bank1, REF_Bank2, "
        sSQL = sSQL & "FormatType, E_Account, E_AccountPrefix, E_AccountSuffix, E_Name, E_Adr1, E_Adr2, E_Adr3, e_OrgNo, "
        sSQL = sSQL & "E_Zip, E_City, E_CountryCode, DATE_Value, Priority, I_Client, Text_E_Statement, Text_I_Statement, "
        sSQL = sSQL & "Cheque, ToOwnAccount, PayCode, PayType, I_Account, I_Name, I_Adr1, I_Adr2, I_Adr3, I_Zip, I_City, "
        sSQL = sSQL & "I_CountryCode, Structured, VB_ClientNo, ExtraD1, ExtraD2, ExtraD3, ExtraD4, ExtraD5, "
        sSQL = sSQL & "MON_LocalAmount, MON_LocalCurrency, MON_AccountAmount, MON_AccountCurrency, MON_InvoiceAmount, MON_InvoiceCurrency, "
        sSQL = sSQL & "MON_EuroAmount, MON_AccountExchRate, MON_LocalExchRate, MON_LocalExchRateSet, MON_EuroExchRate, MON_ChargesAmount, "
        sSQL = sSQL & "MON_ChargesCurrency, MON_ChargeMeDomestic, MON_ChargeMeAbroad, ERA_ExchRateAgreed, ERA_DealMadeWith, "
        sSQL = sSQL & "FRW_ForwardContractRate, FRW_ForwardContractNo, NOTI_NotificationMessageToBank, NOTI_NotificationType, "
        sSQL = sSQL & "NOTI_NotificationParty, NOTI_NotificationAttention, NOTI_NotificationIdent, BANK_SWIFTCode, BANK_BranchNo, "
        sSQL = sSQL & "BANK_Name, BANK_Adr1, BANK_Adr2, BANK_Adr3, BANK_CountryCode, BANK_SWIFTCodeCorrBank, "
        sSQL = sSQL & "ExtraI1, ExtraI2, ExtraI3, ImportFormat, FilenameOut_ID, StatusSplittedFreetext, "
        sSQL = sSQL & "Exported, VoucherNo, VoucherType, MATCH_Matched, Unique_PaymentID, Unique_ERPID, MATCH_MatchingIDAgainstObservationAccount, "
        sSQL = sSQL & "UserID, HowMatched, MATCH_UseoriginalAmountInMatching, SpecialMark, DoNotShow, BANK_BranchType, "
        sSQL = sSQL & "DnBNORTBIPayType, REF_EndToEnd, PurposeCode, UltimateE_Name, UltimateI_Name, CategoryPurposeCode, Match_Note, Ref_Own_PelnoVikGenerated, IsSEPA, ToSpecialReport, PaymentCounter, "
        sSQL = sSQL & "MON_ChargesAmountAbroad, DATE_Initiated, "
        sSQL = sSQL & "UltimateE_Adr1, UltimateE_Adr2, UltimateE_Adr3, UltimateE_City, UltimateE_Zip, UltimateE_CountryCode, "
        sSQL = sSQL & "UltimateI_Adr1, UltimateI_Adr2, UltimateI_Adr3, UltimateI_City, UltimateI_Zip, UltimateI_CountryCode, "
        sSQL = sSQL & "E_Social_Security_Number "

        Return sSQL


    End Function

    ''' <summary>
    ''' Converts a two-digit code to its three-digit counterpart. Three-character input is returned
    ''' unchanged. Any code not listed, of any other length, falls back to "101". Example: "29"
    ''' gives "122", and "55" gives "101". A Nothing argument throws on .Length.
    ''' </summary>
    Public Function TranslateFromNorgesBankCodesToRiksbankCodes(ByVal sNBCode As String) As String
        Dim sRBCode As String = "101"
        If sNBCode.Length = 3 Then
            ' already a Riksbank-code
            sRBCode = sNBCode
            Return sRBCode
        End If
        ' OK, if we get here, translate the NorgesBank-code
        Select Case sNBCode

            ' These three pairs must stay the exact inverse of those in
            ' TranslateFromRiksbankCodesToNorgesBankCodes for a round trip to return the starting
            ' code.
            Case "14"
                sRBCode = "101"

            Case "29"
                sRBCode = "122"

            Case "81"
                sRBCode = "470"

        End Select

        ' Also reached for unmatched codes, which then return the initial "101".
        Return sRBCode

    End Function
    ''' <summary>
    ''' Mirror of the function above. Two-character input is returned unchanged, "101", "122" and
    ''' "470" map back to "14", "29" and "81", and any other code falls back to "14".
    ''' </summary>
    Public Function TranslateFromRiksbankCodesToNorgesBankCodes(ByVal sRBCode As String) As String
        Dim sNBCode As String = "14"
        If sRBCode.Length = 2 Then
            ' already a NorgesBank-code
            sNBCode = sRBCode
            Return sNBCode
        End If
        ' OK, if we get here, translate the Riksbank-code
        Select Case sRBCode

            Case "101"
                sNBCode = "14"

            Case "122"
                sNBCode = "29"

            Case "470"
                sNBCode = "81"

        End Select

        ' Example round trip: "81" gives "470" above, and "470" gives "81" here; an unknown "999"
        ' gives "14".
        Return sNBCode

    End Function
    ''' <summary>
    ''' Returns True for the eight listed enum values. Each If is independent, so the order of tests
    ''' does not matter. Danske_Bank_dk is also in IsDanskeBank, so the groups overlap.
    ''' </summary>
    Public Function IsZenmeTro(ByVal eBank As BabelFiles.Bank) As Boolean
        Dim bReturnValue As Boolean = False

        If eBank = BabelFiles.Bank.ZenmeTro Then bReturnValue = True
        If eBank = BabelFiles.Bank.ZENMETRO_FI Then bReturnValue = True
        If eBank = BabelFiles.Bank.ZENMETRO_US Then bReturnValue = True
        If eBank = BabelFiles.Bank.DnBNOR_D Then bReturnValue = True
        If eBank = BabelFiles.Bank.DnBNOR_INPS Then bReturnValue = True
        If eBank = BabelFiles.Bank.DnBNOR_SE Then bReturnValue = True
        If eBank = BabelFiles.Bank.Danske_Bank_dk Then bReturnValue = True
        If eBank = BabelFiles.Bank.HSBC_UK Then bReturnValue = True

        Return bReturnValue
    End Function

    ''' <summary>
    ''' Exact match on "648" only; a code with spaces around it or any other value gives False.
    ''' </summary>
    Public Function IsCharges(ByVal sPayCode As String) As Boolean
        Dim bReturnValue As Boolean = False

        If sPayCode = "648" Then bReturnValue = True
        Return bReturnValue
    End Function
    ''' <summary>
    ''' Returns True for the five listed Danske Bank enum values; Danske_Bank_dk is also counted by
    ''' IsZenmeTro.
    ''' </summary>
    Public Function IsDanskeBank(ByVal eBank As BabelFiles.Bank) As Boolean
        Dim bReturnValue As Boolean = False

        If eBank = BabelFiles.Bank.Danske_Bank_NO Then bReturnValue = True
        If eBank = BabelFiles.Bank.Danske_Bank_dk Then bReturnValue = True
        If eBank = BabelFiles.Bank.Danske_Bank_SF Then bReturnValue = True
        If eBank = BabelFiles.Bank.DanskeBank_SE Then bReturnValue = True
        If eBank = BabelFiles.Bank.Danske_Bank_UK Then bReturnValue = True

        Return bReturnValue
    End Function
    ''' <summary>
    ''' True only for the single Valvoro value; Valvoro also appears in IsNorwegianBank.
    ''' </summary>
    Public Function IsValvoro(ByVal eBank As BabelFiles.Bank) As Boolean
        Dim bReturnValue As Boolean = False

        If eBank = BabelFiles.Bank.Valvoro Then bReturnValue = True

        Return bReturnValue
    End Function
    ''' <summary>
    ''' Returns True for the five listed Miderel values, of which only Miderel_NO is also in
    ''' IsNorwegianBank.
    ''' </summary>
    Public Function IsMiderel(ByVal eBank As BabelFiles.Bank) As Boolean
        Dim bReturnValue As Boolean = False

        If eBank = BabelFiles.Bank.Miderel_CorporateAccess Then bReturnValue = True
        If eBank = BabelFiles.Bank.Miderel_DK Then bReturnValue = True
        If eBank = BabelFiles.Bank.Miderel_FI Then bReturnValue = True
        If eBank = BabelFiles.Bank.Miderel_NO Then bReturnValue = True
        If eBank = BabelFiles.Bank.Miderel_SE Then bReturnValue = True


        Return bReturnValue
    End Function
    ''' <summary>
    ''' Returns True for the five enum values tested, all independent of each other.
    ''' </summary>
    Public Function IsSEB(ByVal eBank As BabelFiles.Bank) As Boolean
        Dim bReturnValue As Boolean = False

        If eBank = BabelFiles.Bank.JyskeBank Then bReturnValue = True
        If eBank = BabelFiles.Bank.SEB_Finland Then bReturnValue = True
        If eBank = BabelFiles.Bank.SEB_NO Then bReturnValue = True
        If eBank = BabelFiles.Bank.SEB_SE Then bReturnValue = True
        If eBank = BabelFiles.Bank.SEB_PL Then bReturnValue = True

        Return bReturnValue
    End Function

    ''' <summary>
    ''' Returns True for the ten listed values. Several of them, such as SEB_NO, Danske_Bank_NO,
    ''' Valvoro and Miderel_NO, also belong to other groups above.
    ''' </summary>
    Public Function IsNorwegianBank(ByVal eBank As BabelFiles.Bank) As Boolean
        Dim bReturnValue As Boolean = False

        If eBank = BabelFiles.Bank.ZenmeTro Then bReturnValue = True
        If eBank = BabelFiles.Bank.SEB_NO Then bReturnValue = True
        If eBank = BabelFiles.Bank.Danske_Bank_NO Then bReturnValue = True
        If eBank = BabelFiles.Bank.A_Norwegian_bank Then bReturnValue = True
        If eBank = BabelFiles.Bank.BBS Then bReturnValue = True
        If eBank = BabelFiles.Bank.Valvoro Then bReturnValue = True
        If eBank = BabelFiles.Bank.Miderel_NO Then bReturnValue = True
        If eBank = BabelFiles.Bank.Sparebank1 Then bReturnValue = True
        If eBank = BabelFiles.Bank.Sparebanken_Midt_Norge Then bReturnValue = True
        If eBank = BabelFiles.Bank.BITS_NorwegianStandard Then bReturnValue = True

        Return bReturnValue
    End Function

    ''' <summary>
    ''' Returns True for the four single-country values and for the combined Nordic value, so
    ''' callers cannot tell the aggregate apart from a specific country.
    ''' </summary>
    Public Function IsNordicCountry(ByVal eCountry As BabelFiles.CountryName) As Boolean
        Dim bReturnValue As Boolean = False

        If eCountry = BabelFiles.CountryName.Denmark Then bReturnValue = True
        If eCountry = BabelFiles.CountryName.Finland Then bReturnValue = True
        If eCountry = BabelFiles.CountryName.Norway Then bReturnValue = True
        If eCountry = BabelFiles.CountryName.Sweden Then bReturnValue = True
        If eCountry = BabelFiles.CountryName.Nordic Then bReturnValue = True

        Return bReturnValue
    End Function


End Module
