' Holds validation and lookup helpers used when posting matched payments.
' Validate_GalriNoPostingBabelFiles walks every payment in every batch of every file and hands
' each one to Validate_GalriNoPostingPayment. That function checks the payment's final, matched
' invoices, fills in missing client and customer numbers on unmatched ledger lines, and builds its
' messages through CreateStandardErrorText. GalriNo_AddCurrencyAmounts spreads a payment's
' originally paid amount over its qualifying invoices as MON_TransferredAmount. The remaining
' functions keep no state: a column list for loading payments, two-way translation between two
' sets of bank codes, and membership tests on Bank and CountryName values.
Option Strict Off
Option Explicit On

Imports System.Reflection
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports valdeNia

Partial Module bb_utils

    ''' <summary>
    ''' The Boolean result of the per-payment check is ignored. With bShowErrormessage True, the
    ''' first invalid payment throws and stops the whole walk. With False, each invalid payment
    ''' shows its own message box and the loop goes on to the next payment.
    ''' </summary>
    Public Sub Validate_GalriNoPostingBabelFiles(ByVal oBabelFiles As BabelFiles, ByVal bShowErrormessage As Boolean, Optional ByVal bCalledFromExport As Boolean = False)
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oBabelFile As BabelFile
        Try

            ' - Checks for GalriNo posting

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments

                        ' Payments are validated independently, because the per-payment function
                        ' resets its client, customer and mixing state on every call.
                        Call Validate_GalriNoPostingPayment(oPayment, bShowErrormessage, bCalledFromExport)

                    Next oPayment
                Next
            Next oBabelFile

        Catch ex As Exception

            ' Any exception is wrapped again, including one already prefixed by
            ' Validate_GalriNoPostingPayment, so the message carries both function names before
            ' the original text.
            Throw New System.Exception("Function: Validate_GalriNoPostingBabelFiles" & vbCrLf & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Returns True when every final, matched invoice on the payment passes; invoices that are not
    ''' final or not matched are skipped entirely. Besides checking, it writes MATCH_ClientNo and
    ''' CustomerNo onto unmatched ledger lines that lack them, and those writes stay even if a later
    ''' invoice throws. bShowErrormessage True rethrows the failure, while False shows it in a
    ''' message box and returns False.
    ''' </summary>
    Public Function Validate_GalriNoPostingPayment(ByVal oPayment As Payment, ByVal bShowErrormessage As Boolean, Optional ByVal bCalledFromExport As Boolean = False) As Boolean
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sClientNo As String
        Dim bClientUnknown As Boolean = False
        Dim sCustomerNo As String
        Dim bCustomerUnknown As Boolean = False
        Dim bYearEndBonus As Boolean = False
        Dim bAlwaysNormalInvoice As Boolean = True
        Dim sMyField As String
        Dim sText As String
        Dim sErrorString As String

        Try
            ' - Checks for GalriNo posting

            sClientNo = ""
            ' These are reset on each call. sClientNo and sCustomerNo are taken from the first
            ' invoice matched on invoice or on account, and from then on act as the payment's
            ' single client and customer.
            bClientUnknown = False
            sCustomerNo = ""
            bCustomerUnknown = False
            bYearEndBonus = False
            bAlwaysNormalInvoice = True

            For Each oInvoice In oPayment.Invoices
                ' 05.01.2021 lagt til if-test rundt hele Invoice-sjekken, for å få bort trøbbel med sjekken vedr faktura/inkasso
                If oInvoice.MATCH_Final Then
                    If oInvoice.MATCH_Matched Then
                        ' Invoices whose MATCH_ID is "RET" take the repayment branch further down;
                        ' every other ID goes through the client and customer checks. An "INK" ID
                        ' sets bYearEndBonus, any other non-RET ID clears bAlwaysNormalInvoice,
                        ' and the two flags are judged together after the loop.
                        If oInvoice.MATCH_ID <> "RET" Then
                            If oInvoice.MATCH_ID = "INK" Then
                                ' Det finnes minst en post som skal til inkasso
                                bYearEndBonus = True
                            Else
                                bAlwaysNormalInvoice = False
                            End If
                            If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                ' Only an invoice matched on an invoice must carry an InvoiceNo.
                                ' An empty one aborts validation with the standard payment and
                                ' invoice details appended.
                                If EmptyString(oInvoice.InvoiceNo) Then
                                    ' Still some problems with RET, so not check them here
                                    ' Do not accept posting of payments without given invoice_no
                                    sErrorString = CreateStandardErrorText(oPayment, oInvoice)
                                    sErrorString = "Du kan ikke postere en post som ikke har et fakturanummer." & vbCrLf & vbCrLf & sErrorString
                                    Throw New System.Exception(sErrorString)
                                End If
                            End If

                            If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Or oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnA_Account Then

                                ' The first qualifying invoice in collection order fixes both
                                ' numbers. A later invoice with a different MATCH_ClientNo throws,
                                ' but CustomerNo is never compared, so differing customer numbers
                                ' pass. Example: invoices for client 1 and then client 2 fail on
                                ' the second one, and the message names both client numbers.
                                If sClientNo = "" Then
                                    'First time we stretch across payment
                                    sClientNo = oInvoice.MATCH_ClientNo
                                    sCustomerNo = oInvoice.CustomerNo
                                Else
                                    ' test if different clients is stretched across
                                    ' Only one customer per Payment
                                    If sClientNo <> oInvoice.MATCH_ClientNo Then
                                        'Should not occur!
                                        sErrorString = CreateStandardErrorText(oPayment, oInvoice)
                                        sErrorString = "Innbetalingen er krysset mot to forskjellige klienter. Det er ikke en gyldig føring." & vbCrLf & "Klient 1: " & sClientNo & vbCrLf & "Klient 2: " & oInvoice.MATCH_ClientNo & vbCrLf & vbCrLf & sErrorString
                                        Throw New System.Exception(sErrorString)
                                    End If
                                End If

                                ' An acontofører må være innbetalinger
                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnA_Account Then
                                    ' An on-account line may not be negative. For example, -50 on
                                    ' account throws, while 0 passes because the test is strictly
                                    ' less than zero.
                                    If oInvoice.MON_InvoiceAmount < 0 Then
                                        sErrorString = CreateStandardErrorText(oPayment, oInvoice)
                                        sErrorString = "Det er ikke mulig å postere en negative aKonto føring." & vbCrLf & vbCrLf & sErrorString
                                        Throw New System.Exception(sErrorString)
                                    End If
                                End If

                            ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedNotMatched Then

                                ' An unmatched ledger line borrows the client and customer seen so
                                ' far. If none has been seen yet, only a flag is set, because a
                                ' later invoice in the same payment may still supply one; the
                                ' second pass below fills it in.
                                If EmptyString(oInvoice.MATCH_ClientNo) Then
                                    If sClientNo = "" Then
                                        bClientUnknown = True
                                    Else
                                        oInvoice.MATCH_ClientNo = sClientNo
                                    End If
                                End If
                                If EmptyString(oInvoice.CustomerNo) Then
                                    If sCustomerNo = "" Then
                                        bCustomerUnknown = True
                                    Else
                                        oInvoice.CustomerNo = sCustomerNo
                                    End If
                                End If
                            End If
                        Else
                            ' RET
                            If oInvoice.MON_InvoiceAmount < 0 Then
                                ' A negative repayment is rejected before the account, text or
                                ' currency checks run, so that error is reported first.
                                sErrorString = CreateStandardErrorText(oPayment, oInvoice)
                                sErrorString = "Det er ikke mulig å utbetale en negativ betaling." & vbCrLf & vbCrLf & sErrorString
                                Throw New System.Exception(sErrorString)
                            End If

                            ' For a repayment, the receiving account is MyField when it is filled
                            ' and otherwise the payment's E_Account, trimmed in both cases.
                            sMyField = String.Empty
                            If Not EmptyString(oInvoice.MyField) Then
                                sMyField = Trim$(oInvoice.MyField)
                            Else
                                sMyField = Trim$(oPayment.E_Account)
                            End If

                            ' The account must be exactly 11 characters, its fifth character must
                            ' not be "9", and CheckAccountNoNOR must accept it. Or does not
                            ' short-circuit, so CheckAccountNoNOR is called even when the length
                            ' test has already failed. Example: a 10-character account fails on
                            ' length alone.
                            If Len(sMyField) <> 11 Or Mid$(sMyField, 5, 1) = "9" Or Not CheckAccountNoNOR(sMyField) Then
                                'Should not occur!
                                sErrorString = CreateStandardErrorText(oPayment, oInvoice)
                                sErrorString = "Mottakers kontonummer som er angitt er ikke gyldig." & vbCrLf & "Nummeret må være 11 posisjoner langt, 5. posisjon ulik 9 og med gydig kontrollsiffer." & vbCrLf & vbCrLf & sErrorString
                                Throw New System.Exception(sErrorString)
                            Else
                                ' *************************************************************************************
                                ' Riktig lengde og kontrollsiffer. Vi sjekker også at 5. pos er ulik 9, også vet vi at vi nå bare har et norsk kontonr
                            End If

                            ' Check if freetext exists
                            sText = String.Empty
                            ' Only freetexts with Qualifier 4 count, each trimmed and joined
                            ' without separators. A repayment whose combined text is empty is
                            ' rejected.
                            For Each oFreetext In oInvoice.Freetexts
                                If oFreetext.Qualifier = 4 Then
                                    sText = sText & Trim$(oFreetext.Text)
                                End If
                            Next oFreetext
                            If EmptyString(sText) Then
                                ' throw errormessage
                                sErrorString = CreateStandardErrorText(oPayment, oInvoice)
                                sErrorString = "Det er ikke angitt noen meldingstekst på tilbakebetalingen." & vbCrLf & vbCrLf & sErrorString
                                Throw New System.Exception(sErrorString)
                            End If

                            ' The currency test uses the payment's MON_InvoiceCurrency, not the
                            ' invoice's. It compares exactly against "NOK", so "nok" or " NOK"
                            ' fail.
                            If oPayment.MON_InvoiceCurrency <> "NOK" Then
                                ' feil
                                sErrorString = CreateStandardErrorText(oPayment, oInvoice)
                                sErrorString = "Ved tilbakebetaling må valutakoden være NOK." & vbCrLf & vbCrLf & sErrorString
                                Throw New System.Exception(sErrorString)
                            End If
                        End If

                    End If
                End If
            Next oInvoice

            ' Mixing is judged over the whole payment: at least one INK line together with any
            ' other non-RET final matched line fails. A payment holding only INK lines, or INK
            ' lines plus RET lines, passes.
            If bYearEndBonus Then
                If bAlwaysNormalInvoice Then
                    'OK
                Else
                    ' Mixed some postings made towards invoices and some towards inkasso
                    sErrorString = CreateStandardErrorText(oPayment)
                    sErrorString = "Det finnes minst en postering mot en 'vanlig' faktura og minst en merket som 'Overføres til inkasso'." & vbCrLf & "Ved overføring til inkasso må hele det betalte beløpet overføres." & vbCrLf & vbCrLf & sErrorString
                    Throw New System.Exception(sErrorString)
                End If
            End If

            ' The second pass uses the same filters as the first. By now sClientNo holds the
            ' client of the first invoice matched on invoice or on account anywhere in the
            ' payment, so unmatched lines that came before that invoice get filled here. If no
            ' such invoice exists, the first unmatched line still lacking a client throws.
            If bClientUnknown Then
                For Each oInvoice In oPayment.Invoices
                    If oInvoice.MATCH_Final Then
                        If oInvoice.MATCH_Matched Then
                            If oInvoice.MATCH_ID <> "RET" Then

                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedNotMatched Then
                                    If EmptyString(oInvoice.MATCH_ClientNo) Then
                                        If sClientNo = "" Then
                                            ' throw errormessage
                                            sErrorString = CreateStandardErrorText(oPayment, oInvoice)
                                            sErrorString = "Finner ingen klient å føre hoveboksposteringen(e) på." & vbCrLf & vbCrLf & sErrorString
                                            Throw New System.Exception(sErrorString)
                                        Else
                                            oInvoice.MATCH_ClientNo = sClientNo
                                        End If
                                    End If
                                End If

                            End If
                        End If
                    End If
                Next
            End If

            ' This pass does the same for customer numbers, except that an unknown customer is not
            ' an error. When no customer number was found, the line keeps its empty CustomerNo.
            If bCustomerUnknown Then
                For Each oInvoice In oPayment.Invoices
                    If oInvoice.MATCH_Final Then
                        If oInvoice.MATCH_Matched Then
                            If oInvoice.MATCH_ID <> "RET" Then

                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedNotMatched Then
                                    If EmptyString(oInvoice.CustomerNo) Then
                                        If sCustomerNo = "" Then
                                        Else
                                            oInvoice.CustomerNo = sCustomerNo
                                        End If
                                    End If
                                End If

                            End If
                        End If
                    End If
                Next
            End If

            Validate_GalriNoPostingPayment = True

        Catch ex As Exception
            ' The rethrown message is prefixed with this function's name. The message-box path
            ' swallows the error, so the caller only sees False.
            If bShowErrormessage Then
                Throw New System.Exception("Function: Validate_GalriNoPostingPayment" & vbCrLf & ex.Message)
            Else
                MsgBox(ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "PelnoVik kan ikke avstemme betalingen!")
                Validate_GalriNoPostingPayment = False 'invalid payment to be posted to Visma
            End If
        End Try

    End Function
    ''' <summary>
    ''' Acts only when the payment's MON_OriginallyPaidCurrency differs from its
    ''' MON_InvoiceCurrency. Otherwise nNoOfInvoices stays 0 and no invoice is touched. Qualifying
    ''' invoices are the final ones matched on invoice or on account, whatever their MATCH_Matched
    ''' or MATCH_ID.
    ''' </summary>
    Friend Function GalriNo_AddCurrencyAmounts(ByRef oLocalPayment As Payment) As Boolean
        Dim bRetValue As Boolean
        Dim oLocalInvoice As Invoice
        Dim nTotalAmount As Double = 0
        Dim nTotalBeforeCorrections As Double
        Dim nDiffFactor As Double = 0
        Dim nNoOfInvoices As Integer = 0

        ' check if MON_OrginallyPaidCurrency = MON_InvoiceCurrency
        ' In that case, we have to add MON_OriginallyPaidAmount for all except RET-invoices
        ' In case RET's, MON_TransferredAmount is transferred "as is"
        ' If there are several invoices involved, we have to "share" the betalt amount for all invoices involved.
        ' Deviations due to rounding off, will be added to the last invoice.
        If oLocalPayment.MON_OriginallyPaidCurrency <> oLocalPayment.MON_InvoiceCurrency Then
            ' A paid currency that is not exactly three characters long also leaves the count at
            ' 0, so no amounts are spread.
            If oLocalPayment.MON_OriginallyPaidCurrency.Length = 3 Then
                ' First calculate the factor to use in conversions.
                nNoOfInvoices = 0
                nTotalAmount = 0
                For Each oLocalInvoice In oLocalPayment.Invoices
                    If oLocalInvoice.MATCH_Final Then
                        If oLocalInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Or oLocalInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnA_Account Then
                            nNoOfInvoices = nNoOfInvoices + 1
                            nTotalAmount = nTotalAmount + oLocalInvoice.MON_InvoiceAmount
                        End If
                    End If
                Next oLocalInvoice
            End If
        End If

        ' A single qualifying invoice receives the whole MON_OriginallyPaidAmount, unrounded.
        If nNoOfInvoices = 1 Then
            ' Easy way, just transfer OriginallyPaid to the invoice
            For Each oLocalInvoice In oLocalPayment.Invoices
                If oLocalInvoice.MATCH_Final Then
                    If oLocalInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Or oLocalInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnA_Account Then
                        oLocalInvoice.MON_TransferredAmount = oLocalPayment.MON_OriginallyPaidAmount
                    End If
                End If
            Next
        ElseIf nNoOfInvoices > 1 Then
            ' More complex way. We have to "share" the OriginalPaidAmount between the relevant invoices
            nTotalBeforeCorrections = 0
            ' With several invoices, each invoice amount is scaled by the paid amount divided by
            ' the invoice total. The factor is rounded to four decimals and each result to whole
            ' units. Example: 100 paid against three invoices of 1 each gives a factor of 33.3333,
            ' each line gets 33, and the sum is 99.
            nDiffFactor = System.Math.Round(oLocalPayment.MON_OriginallyPaidAmount / nTotalAmount, 4)

            For Each oLocalInvoice In oLocalPayment.Invoices
                If oLocalInvoice.MATCH_Final Then
                    If oLocalInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Or oLocalInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnA_Account Then
                        oLocalInvoice.MON_TransferredAmount = System.Math.Round(oLocalInvoice.MON_InvoiceAmount * nDiffFactor, 0)
                        nTotalBeforeCorrections = nTotalBeforeCorrections + oLocalInvoice.MON_TransferredAmount
                    End If
                End If
            Next oLocalInvoice
            ' The rounding residual, 100 minus 99 in the example, is added to the first qualifying
            ' invoice in collection order, which then gets 34. Exit For stops after that one
            ' invoice, so the transferred amounts add up to the paid amount whenever IsEqualAmount
            ' reports a difference.
            If Not IsEqualAmount(oLocalPayment.MON_OriginallyPaidAmount, nTotalBeforeCorrections) Then
                For Each oLocalInvoice In oLocalPayment.Invoices
                    If oLocalInvoice.MATCH_Final Then
                        If oLocalInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Or oLocalInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnA_Account Then
                            ' We have to sort for which invoice that will take a possible difference due to rounding off
                            oLocalInvoice.MON_TransferredAmount = oLocalInvoice.MON_TransferredAmount + (oLocalPayment.MON_OriginallyPaidAmount - nTotalBeforeCorrections)
                            Exit For
                        End If
                    End If
                Next oLocalInvoice
            End If
        Else
            ' no invoices (shouldn't happen, but just in case . ..)
        End If

        GalriNo_AddCurrencyAmounts = bRetValue

    End Function
    ''' <summary>
    ''' Builds the detail block appended to the validation messages. It has four label-and-value
    ''' lines from the payment: E_Name, E_Account, currency with MON_InvoiceAmount, and I_Account,
    ''' with each label fetched by number from LRSCommon.
    ''' </summary>
    Public Function CreateStandardErrorText(ByVal oPayment As Payment, Optional ByVal oInvoice As Invoice = Nothing) As String
        Dim sErrorText As String

        sErrorText = LRSCommon(20053) & oPayment.E_Name & vbCrLf
        sErrorText = sErrorText & LRSCommon(20054) & oPayment.E_Account & vbCrLf
        sErrorText = sErrorText & LRSCommon(41021) & " " & oPayment.MON_InvoiceCurrency & " " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ",") & vbCrLf
        sErrorText = sErrorText & LRSCommon(20055) & oPayment.I_Account

        ' Only show info re Invoice, if the oInvoice-object has been sendt to the retr. function.
        ' Otherwise, just show standard payment info.
        If Not oInvoice Is Nothing Then
            ' When an invoice is passed, a blank line and that invoice's MON_InvoiceAmount follow.
            ' The mixing check in the validator passes no invoice, so its block shows payment
            ' details only.
            sErrorText = sErrorText & vbCrLf & vbCrLf
            sErrorText = sErrorText & LRSCommon(20056) & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, ".", ",")
        End If

        CreateStandardErrorText = sErrorText

    End Function
    ''' <summary>
    ''' Returns only the SELECT clause with its column list and a trailing space, with no FROM or
    ''' WHERE. The caller appends the table and filter directly after it, and any column added here
    ''' must exist in whatever source the caller appends.
    ''' </summary>
    Public Function SQLToRetrievePaymentFromDatabase() As String
        Dim sSQL As String

        sSQL = "SELECT Payment_ID, StatusCode, StatusText, Cancel, DATE_Payment, MON_TransferredAmount, AmountSetInvoice, AmountSetTransferred, "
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

        SQLToRetrievePaymentFromDatabase = sSQL
    End Function
    ''' <summary>
    ''' Three-character input is returned unchanged. Otherwise "14", "29" and "81" map to "101",
    ''' "122" and "470", and any other value falls back to "101". Example: "29" gives "122" and "7"
    ''' gives "101". A Nothing argument throws on .Length.
    ''' </summary>
    Public Function TranslateFromNorgesBankCodesToRiksbankCodes(ByVal sNBCode As String) As String
        Dim sRBcode As String
        Dim sReturnString As String

        sReturnString = "101"

        If sNBCode.Length = 3 Then
            sReturnString = sNBCode
        Else

            Select Case sNBCode

                Case "14"

                    sReturnString = "101"

                Case "29"

                    sReturnString = "122"

                Case "81"

                    sReturnString = "470"

            End Select


        End If

        TranslateFromNorgesBankCodesToRiksbankCodes = sReturnString

    End Function
    ''' <summary>
    ''' Mirrors the translation above: two-character input passes through, "101", "122" and "470"
    ''' map back, and anything else becomes "14". Round trip: "81" goes to "470" and back to "81".
    ''' An unlisted two-character code such as "55" becomes "101" one way but stays "55" the other
    ''' way.
    ''' </summary>
    Public Function TranslateFromRiksbankCodesToNorgesBankCodes(ByVal sRBCode As String) As String
        Dim sNBcode As String
        Dim sReturnString As String

        sReturnString = "14"

        If sRBCode.Length = 2 Then
            sReturnString = sRBCode
        Else

            Select Case sRBCode

                Case "101"

                    sReturnString = "14"

                Case "122"

                    sReturnString = "29"

                Case "470"

                    sReturnString = "81"

            End Select

        End If

        TranslateFromRiksbankCodesToNorgesBankCodes = sReturnString

    End Function
    ''' <summary>
    ''' Only the listed members return True. Any other Bank value, including a newly added ZenmeTro
    ''' variant, returns False until it is listed here.
    ''' </summary>
    Public Function IsZenmeTro(ByVal eBank As valdeNia.BabelFiles.Bank) As Boolean
        Dim bReturnValue As Boolean

        ' This is a chain of equality tests. The result stays False unless eBank equals one of the
        ' listed members, and the order of the tests does not change the outcome.
        bReturnValue = False
        If eBank = BabelFiles.Bank.ZenmeTro Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.ZenmeTro_FI Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.ZenmeTro_US Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.DnBNOR_D Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.ZenmeTro Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.DnBNOR_SE Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.ZenmeTro_DK Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.ZENMETRO_GB Then
            bReturnValue = True
        End If

        IsZenmeTro = bReturnValue

    End Function
    ''' <summary>
    ''' Exact string match on "648". Padded forms such as " 648" or "0648" return False, so callers
    ''' should trim the code first.
    ''' </summary>
    Public Function IsCharges(ByVal sPayCode As String) As Boolean

        IsCharges = False

        If sPayCode = "648" Then
            IsCharges = True
        End If

    End Function

    ''' <summary>
    ''' True for five Danske Bank members, with suffixes NO, DK, SF, SE and UK; any other Bank value
    ''' returns False.
    ''' </summary>
    Public Function IsDanskeBank(ByVal eBank As valdeNia.BabelFiles.Bank) As Boolean
        Dim bReturnValue As Boolean

        bReturnValue = False
        If eBank = BabelFiles.Bank.Danske_Bank_NO Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.Danske_Bank_DK Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.Danske_Bank_SF Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.DanskeBank_SE Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.Danske_Bank_UK Then
            bReturnValue = True
        End If

        IsDanskeBank = bReturnValue

    End Function

    ''' <summary>
    ''' Only Valvoro_NO counts. Other Valvoro values return False.
    ''' </summary>
    Public Function IsValvoro(ByVal eBank As valdeNia.BabelFiles.Bank) As Boolean
        Dim bReturnValue As Boolean

        bReturnValue = False
        If eBank = BabelFiles.Bank.Valvoro Then
            bReturnValue = True
        End If

        IsValvoro = bReturnValue

    End Function


    ''' <summary>
    ''' True for the base Miderel member and its DK, FI, NO and SE variants, five values in all.
    ''' </summary>
    Public Function IsMiderel(ByVal eBank As valdeNia.BabelFiles.Bank) As Boolean
        Dim bReturnValue As Boolean

        bReturnValue = False
        If eBank = BabelFiles.Bank.Miderel Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.Miderel_DK Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.Miderel_FI Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.Miderel_NO Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.Miderel_SE Then
            bReturnValue = True
        End If
        IsMiderel = bReturnValue

    End Function

    ''' <summary>
    ''' True only for the five SEB members DK, Finland, NO, SE and PL; there is no base SEB member
    ''' in the test.
    ''' </summary>
    Public Function IsSEB(ByVal eBank As valdeNia.BabelFiles.Bank) As Boolean
        Dim bReturnValue As Boolean

        bReturnValue = False

        If eBank = BabelFiles.Bank.SEB_DK Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.SEB_Finland Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.SEB_NO Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.SEB_SE Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.SEB_PL Then
            bReturnValue = True
        End If
        IsSEB = bReturnValue

    End Function

    ''' <summary>
    ''' Ten members count as Norwegian. Of the ZenmeTro family only the base member is listed, so
    ''' ZenmeTro_FI and the other country variants return False here even though IsZenmeTro accepts
    ''' them.
    ''' </summary>
    Public Function IsNorwegianBank(ByVal eBank As valdeNia.BabelFiles.Bank) As Boolean
        Dim bReturnValue As Boolean

        bReturnValue = False
        If eBank = BabelFiles.Bank.ZenmeTro Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.SEB_NO Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.Danske_Bank_NO Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.DnV_NO Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.Fokus_Bank Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.Valvoro Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.Miderel_NO Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.SpareBank_NO Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.Andre_NO Then
            bReturnValue = True
        ElseIf eBank = BabelFiles.Bank.Unknown_Norway Then
            bReturnValue = True
        End If
        IsNorwegianBank = bReturnValue
    End Function
    ''' <summary>
    ''' True for Denmark, Sweden, Norway, Finland and Iceland; every other CountryName value returns
    ''' False.
    ''' </summary>
    Public Function IsNordicCountry(ByVal eCountry As valdeNia.BabelFiles.CountryName) As Boolean
        Dim bReturnValue As Boolean

        bReturnValue = False

        If eCountry = BabelFiles.CountryName.Denmark Then
            bReturnValue = True
        ElseIf eCountry = BabelFiles.CountryName.Sweden Then
            bReturnValue = True
        ElseIf eCountry = BabelFiles.CountryName.Norway Then
            bReturnValue = True
        ElseIf eCountry = BabelFiles.CountryName.Finland Then
            bReturnValue = True
        ElseIf eCountry = BabelFiles.CountryName.Iceland Then
            bReturnValue = True
        End If

        IsNordicCountry = bReturnValue

    End Function

End Module
