' Splits MT940 structured narrative text into subfields, splits a string into a text part and a
' trailing number, and classifies payments as structured, domestic or SEPA. FindNextSubfieldMT940
' reads the subfield code and the limits that apply to it, then passes them to
' LocalFindNextSubfieldMT940, which counts the separators in a window of the text.
' IsPaymentDomestic and IsSEPAPayment both take the debit-side country from characters 5-6 of the
' debit BIC when no other country is known. Both also change the Payment they are given, for
' example by trimming BANK_SWIFTCode. Option Compare Text makes every string "=" and "<>"
' comparison here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports valdeNia.BabelFiles
Imports System.Xml.XPath
Imports Scripting
Imports Microsoft.VisualBasic.Compatibility
Imports valdeNia.DataAccess
Imports System.DBNull
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime

Partial Module bb_utils

    ''' <summary>
    ''' Reads the two-character subfield code at the start of sTxt, picks the maximum content length
    ''' and the one or two codes that may follow, and passes them to LocalFindNextSubfieldMT940.
    ''' Because sTxt is ByRef, trimming a '#' also changes the caller's string. The result is the
    ''' number of content characters before the next subfield marker, or -1 when no marker is found
    ''' or an error occurs. A code outside 20-34 returns 0, because the Select Case has no Else
    ''' branch.
    ''' </summary>
    Public Function FindNextSubfieldMT940(ByRef sTxt As String, ByRef iPos As Short) As Short
        ' Return first possible position for a subfield in MT940

        On Error GoTo ERR_FindNextSubfieldMT940

        Dim lPos As Short
        Dim sSubfieldCode As String
        Dim sFirstPossibleSubfield As String
        Dim sSecondPossibleSubfield As String

        ' Only one of the two trims is applied, so '#20ABC' is examined as '20ABC'.
        If Left(sTxt, 1) = "#" Then
            ' New function, test after subfield
            sTxt = Mid(sTxt, 2)
        Else
            If Mid(sTxt, 2, 1) = "#" Then
                ' Remove second # inside the subfield code (due to wrong LIBERO files)
                sTxt = Left(sTxt, 1) & Mid(sTxt, 3)
            End If

        End If

        sSubfieldCode = Left(sTxt, 2)
        ' Codes 20-28 allow 27 content characters and may be followed by the next code or by 30,
        ' and 29 by 30 only. Code 30 allows 15 characters and 31 allows 20. Codes 32 and 33 lead
        ' to 33 or 34, and 34 runs to the end of the text.
        Select Case sSubfieldCode

            Case "20"
                lPos = 27
                ' The search only runs when the text is longer than the code plus the limit, that
                ' is more than 28 characters for a limit of 27. Otherwise -1 is returned. Example:
                ' '20PAYMENT REF 123 21MORE TEXT' has 29 characters and returns 15, the length of
                ' 'PAYMENT REF 123'.
                If Len(sTxt) > lPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, lPos, " 21", " 30")
                Else
                    FindNextSubfieldMT940 = -1
                End If

            Case "21"
                lPos = 27
                If Len(sTxt) > lPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, lPos, " 22", " 30")
                Else
                    FindNextSubfieldMT940 = -1
                End If

            Case "22"
                lPos = 27
                If Len(sTxt) > lPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, lPos, " 23", " 30")
                Else
                    FindNextSubfieldMT940 = -1
                End If

            Case "23"
                lPos = 27
                If Len(sTxt) > lPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, lPos, " 24", " 30")
                Else
                    FindNextSubfieldMT940 = -1
                End If

            Case "24"
                lPos = 27
                If Len(sTxt) > lPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, lPos, " 25", " 30")
                Else
                    FindNextSubfieldMT940 = -1
                End If

            Case "25"
                lPos = 27
                If Len(sTxt) > lPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, lPos, " 26", " 30")
                Else
                    FindNextSubfieldMT940 = -1
                End If

            Case "26"
                lPos = 27
                If Len(sTxt) > lPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, lPos, " 27", " 30")
                Else
                    FindNextSubfieldMT940 = -1
                End If

            Case "27"
                lPos = 27
                If Len(sTxt) > lPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, lPos, " 28", " 30")
                Else
                    FindNextSubfieldMT940 = -1
                End If

            Case "28"
                lPos = 27
                If Len(sTxt) > lPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, lPos, " 29", " 30")
                Else
                    FindNextSubfieldMT940 = -1
                End If

            Case "29"
                lPos = 27
                If Len(sTxt) > lPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, lPos, " 30", "")
                Else
                    FindNextSubfieldMT940 = -1
                End If

            Case "30"
                lPos = 15
                If Len(sTxt) > lPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, lPos, " 31", "")
                Else
                    FindNextSubfieldMT940 = -1
                End If

            Case "31"
                lPos = 20
                If Len(sTxt) > lPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, lPos, " 32", "")
                Else
                    ' Unlike 20-30, code 31 still searches a short text: the limit is widened to
                    ' the whole text length, so a successor anywhere in it is found. Only a text
                    ' of two characters or fewer gives -1.
                    If Len(sTxt) > 2 Then
                        lPos = Len(sTxt)
                        FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, lPos, " 32", "")
                    Else
                        FindNextSubfieldMT940 = -1
                    End If
                End If

            Case "32"
                lPos = 27
                If Len(sTxt) > lPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, lPos, " 33", " 34")
                Else
                    If Len(sTxt) > 2 Then
                        lPos = Len(sTxt)
                        FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, lPos, " 33", " 34")
                    Else
                        FindNextSubfieldMT940 = -1
                    End If
                End If
            Case "33"
                lPos = 27
                If Len(sTxt) > lPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, lPos, " 34", "")
                Else
                    If Len(sTxt) > 2 Then
                        lPos = Len(sTxt)
                        ' The short-text path of 33 searches for 33 or 34, while the long-text
                        ' path searches for 34 only.
                        FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, lPos, " 33", " 34")
                    Else
                        FindNextSubfieldMT940 = -1
                    End If
                End If
            Case "34"
                ' Code 34 is taken as the last subfield, so the full length of the remaining text,
                ' code included, is returned without a search.
                FindNextSubfieldMT940 = Len(sTxt)
        End Select

        Exit Function

ERR_FindNextSubfieldMT940:
        FindNextSubfieldMT940 = -1

    End Function
    ''' <summary>
    ''' Returns the content length before the next separator only when exactly one match was seen. A
    ''' separator may be written as ' 21' (space and code) or as '#21', and each occurrence adds 3
    ''' to the tally, so a total of 3 means a single hit. Returns -1 when neither candidate occurs
    ''' or an error occurs. Other totals, such as the same code found twice, leave the default 0.
    ''' </summary>
    Private Function LocalFindNextSubfieldMT940(ByRef sTxt As String, ByRef iMaxLength As Short, ByRef sFirstPossibleSubfield As String, Optional ByRef sSecondPossibleSubfield As String = "") As Short

        On Error GoTo ERR_LocalFindNextSubfieldMT940

        Dim iPosFirst As Short
        Dim iPosSecond As Short
        Dim iFirstCount As Short
        Dim iSecondCount As Short
        Dim sTmp As String

        ' With the callers' length checks, this branch is always the one taken. The window starts
        ' after the two-character code and spans the limit plus 3, room for the allowed content
        ' and a three-character separator. It is widened by one character per '#' so markers don't
        ' eat into the content. Example: a limit of 27 gives 30 characters, or 32 if two '#' fall
        ' inside them.
        If Len(sTxt) + 3 > iMaxLength Then
            sTmp = Mid(sTxt, 3, iMaxLength + 3)
            Dim iExtraChars As Short
            iExtraChars = Len(sTmp) - Len(Replace(sTmp, "#", "", 1, , vbTextCompare))
            sTmp = Mid(sTxt, 3, iMaxLength + 3 + iExtraChars)
        Else
            sTmp = sTxt
        End If

        ' Removing '#21' shortens the window by 3 per occurrence, so this count is three times the
        ' number of '#'-form separators.
        iFirstCount = Len(sTmp) - Len(Replace(sTmp, "#" & Mid(sFirstPossibleSubfield, 2), "", 1, , vbTextCompare))
        If Len(sSecondPossibleSubfield) > 0 Then
            iSecondCount = Len(sTmp) - Len(Replace(sTmp, "#" & Mid(sSecondPossibleSubfield, 2), "", 1, , vbTextCompare))
        End If
        ' After every '#' is dropped, the space form is counted the same way and added to the '#'
        ' count. A separator written ' #21' is therefore counted in both forms and gives 6.
        sTmp = Replace(sTmp, "#", "", 1, , vbTextCompare)
        iPosFirst = iFirstCount + (Len(sTmp) - Len(Replace(sTmp, sFirstPossibleSubfield, "", 1, , vbTextCompare)))
        iPosSecond = iSecondCount + (Len(sTmp) - Len(Replace(sTmp, sSecondPossibleSubfield, "", 1, , vbTextCompare)))

        If iPosFirst + iPosSecond = 0 Then
            LocalFindNextSubfieldMT940 = -1
        Else
            '-----------if only one of first and second is found, use the one found
            If iPosFirst + iPosSecond = 3 Then
                ' Subtracting 3 from the 1-based position in sTxt removes the two code characters
                ' and turns a position into a count. Example: with 'ABC' after the code and ' 21'
                ' at position 6, the result is 3.
                If iPosFirst = 3 Then
                    If iFirstCount = 3 Then
                        LocalFindNextSubfieldMT940 = InStr(sTxt, "#" & Mid(sFirstPossibleSubfield, 2), vbTextCompare) - 3
                    Else
                        LocalFindNextSubfieldMT940 = InStr(sTxt, sFirstPossibleSubfield, vbTextCompare) - 3
                        ' InStr gives 0 when the space form only exists after '#' is stripped,
                        ' which makes -3 here. The search is then repeated in the stripped window,
                        ' which already excludes the code, so only 1 is subtracted.
                        If LocalFindNextSubfieldMT940 = -3 Then
                            LocalFindNextSubfieldMT940 = InStr(sTmp, sFirstPossibleSubfield, vbTextCompare) - 1
                        End If
                    End If
                Else
                    If iPosSecond = 3 Then
                        If iSecondCount = 3 Then
                            LocalFindNextSubfieldMT940 = InStr(sTxt, "#" & Mid(sSecondPossibleSubfield, 2), vbTextCompare) - 3
                        Else
                            LocalFindNextSubfieldMT940 = InStr(sTxt, sSecondPossibleSubfield, vbTextCompare) - 3
                            If LocalFindNextSubfieldMT940 = -3 Then
                                LocalFindNextSubfieldMT940 = InStr(sTmp, sSecondPossibleSubfield, vbTextCompare) - 1
                            End If
                        End If
                    Else
                        LocalFindNextSubfieldMT940 = -1
                    End If
                End If

            Else
                ' With one hit of each candidate, the first wins only when its second character is
                ' '2', which holds for every call made for codes 20-28. Otherwise the result stays
                ' 0.
                If iPosFirst + iPosSecond = 6 Then
                    If iPosFirst = 3 Then
                        If Mid(sFirstPossibleSubfield, 2, 1) = "2" Then
                            LocalFindNextSubfieldMT940 = InStr(sTxt, sFirstPossibleSubfield, vbTextCompare) - 3
                        End If
                    End If
                End If
            End If
        End If

        Exit Function

ERR_LocalFindNextSubfieldMT940:
        LocalFindNextSubfieldMT940 = -1

    End Function
    ''' <summary>
    ''' Scans backwards from the last character while IsNumeric accepts single characters, then
    ''' splits the string at that point. Example: 'INV00123' gives sAlphaPart 'INV' and nSequenceNo
    ''' 123; '12AB' gives '12AB' and 0, since Val of an empty string is 0; '4711' gives '' and 4711.
    ''' Returns True on success, and failures are raised rather than returned.
    ''' </summary>
    Public Function FindNumericPartOfString(ByRef sInString As String, ByRef nSequenceNo As Double, ByRef sAlphaPart As String) As Boolean

        ' Startsout with a letter(x), followed by numbers (nnn...);
        ' e.g. xnnnnn
        ' x) must be real string
        ' nnnn): the numeric part will start at the beginning of a numeric expression

        Dim i As Short
        Dim iStartC As Integer
        Dim iCalcLength As Integer
        Dim sCalc As String

        On Error GoTo StartWithAnyLetter_Err

        ' An empty input raises 20018, but the active On Error handler catches that raise, so the
        ' caller receives error 20017 instead.
        If Len(sInString) > 0 Then

            iStartC = 0

            ' New logic. Startsout with any number of letter(x) characters, followed by numbers (nnn...);
            sAlphaPart = ""
            For i = Len(sInString) To 1 Step -1
                If IsNumeric(Mid(sInString, i, 1)) Then
                    iStartC = iStartC + 1
                Else
                    Exit For
                End If
            Next i

            ' Alphapart
            sAlphaPart = Left(sInString, Len(sInString) - iStartC)

            ' NumericPart
            nSequenceNo = Val(Right(sInString, iStartC))


        Else
            ' blank string!
            Err.Raise(20018, "FindNumericPartOfString", LRSCommon(20018, Nothing, Nothing, Nothing))

        End If

        ' Returning here keeps the success path from running into the handler below.
        Return True 'Ok

StartWithAnyLetter_Err:
        ' Any failure, including the empty-input case, reaches the caller as error 20017 with the
        ' input text passed to the message lookup.
        Err.Raise(20017, "FindNumericPartOfString", LRSCommon(20017, sInString, Nothing, Nothing))
        Return False 'Not Ok

    End Function
    ''' <summary>
    ''' A payment is structured unless some invoice has neither a Unique_Id nor an InvoiceNo, and
    ''' the first such invoice ends the scan. A payment with no invoices returns True.
    ''' </summary>
    Public Function IsPaymentStructured(ByVal oPayment As Payment) As Boolean

        Dim i As Double
        Dim oInvoice As Invoice

        IsPaymentStructured = True
        For Each oInvoice In oPayment.Invoices
            With oInvoice
                If EmptyString(.Unique_Id) And EmptyString(.InvoiceNo) Then
                    IsPaymentStructured = False
                    Exit For
                End If
            End With
        Next oInvoice

    End Function
    ''' <summary>
    ''' Decides whether a payment stays within the debit account's country. A pay type set during
    ''' import decides alone, with 'I' meaning not domestic. Otherwise the creditor side is judged
    ''' by IBAN prefix, BIC country, branch-type country and currency pairs, or country codes,
    ''' followed by optional currency checks and a Norway priority rule. Side effects:
    ''' BANK_SWIFTCode is trimmed, a blank I_CountryCode is filled, and bValidateOnE_CountryCode can
    ''' be set to False in the caller's variable because it is ByRef.
    ''' </summary>
    Public Function IsPaymentDomestic(ByRef oPayment As Payment, _
        Optional ByRef sSWIFTAdressDebitAccount As String = "", _
        Optional ByRef bValidateOnE_CountryCode As Boolean = True, _
        Optional ByRef bValidateOnE_BankCountryCode As Boolean = True, _
        Optional ByRef bMustBeDomesticCurrency As Boolean = False, _
        Optional ByRef sDebetAccountCurrency As String = "") As Boolean
        Dim bReturnValue As Boolean

        Dim bContinue As Boolean
        Dim sDebitAccountCountryCode As String
        Dim bAccountFound As Boolean
        Dim bDebitAccountFound As Boolean
        Dim sEAccountIBAN As String
        Dim bIsIBAN As Boolean
        Dim sRETURNRuleName As String
        Dim iLenIBAN As Short

        '09.02.2017: Added to be able to use this function without setting sSWIFTAddressDebitAccount
        '                   Consultants must add to their profile
        '                   or we must add in the LetterString for BBPayments.dll without being able to test

        bReturnValue = False
        bAccountFound = False
        ' Under Option Compare Text, 'i' also matches. In this branch none of the later side
        ' effects happen.
        If oPayment.PayTypeSetInImport Then
            If oPayment.PayType = "I" Then
                bReturnValue = False
            Else
                bReturnValue = True
            End If
        Else
            ' FindAccSWIFTAddr is only consulted when no BIC was passed and a profile is attached.
            ' The BIC and country variables are passed ByRef so it can fill them.
            If EmptyString(sSWIFTAdressDebitAccount) Then
                If Not oPayment.VB_Profile Is Nothing Then
                    bDebitAccountFound = FindAccSWIFTAddr(oPayment.I_Account, oPayment.VB_Profile, oPayment.VB_FilenameOut_ID, sSWIFTAdressDebitAccount, False, sDebitAccountCountryCode, "")
                End If
            End If
            ' Characters 5-6 of a BIC are its country code, so 'ABCDNOKK' gives 'NO'.
            If EmptyString(sDebitAccountCountryCode) Then
                sDebitAccountCountryCode = Mid$(sSWIFTAdressDebitAccount, 5, 2)
            End If

            oPayment.BANK_SWIFTCode = Trim$(oPayment.BANK_SWIFTCode)

            sEAccountIBAN = Trim$(oPayment.E_Account)
            ' For an IBAN creditor account, the first two characters give its country, so domestic
            ' means the same country as the debit account.
            If IsIBANNumber(sEAccountIBAN, False, True, "") Then

                If sDebitAccountCountryCode = Trim$(Left(oPayment.E_Account, 2)) Then
                    bReturnValue = True
                Else
                    bReturnValue = False
                End If
                ' A Swedish debit account paying to an account with the prefix 'BG' or 'PG' counts
                ' as domestic when that account text is shorter than 12 characters.
                If sDebitAccountCountryCode = "SE" And (Trim$(Left(oPayment.E_Account, 2)) = "BG" Or Trim$(Left(oPayment.E_Account, 2)) = "PG") Then
                    'Bankgiro
                    If Len(Trim$(oPayment.E_Account)) < 12 Then
                        bReturnValue = True
                    End If
                End If

            Else
                Select Case oPayment.BANK_BranchType
                    Case BabelFiles.BankBranchType.SWIFT
                        ' A BIC field of 'BANKGIRO' on import format 8 or 33 is domestic only when
                        ' the debit country is SE.
                        If (oPayment.ImportFormat = 8 Or oPayment.ImportFormat = 33) And oPayment.BANK_SWIFTCode = "BANKGIRO" Then
                            If sDebitAccountCountryCode = "SE" Then
                                bReturnValue = True
                            Else
                                bReturnValue = False
                            End If
                        ElseIf Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11 Then
                            If sDebitAccountCountryCode = Mid$(oPayment.BANK_SWIFTCode, 5, 2) Then
                                bReturnValue = True
                            Else
                                bReturnValue = False
                            End If
                        Else
                            'Check if Currency is from a domestic country
                            If oPayment.I_CountryCode.Length > 0 Then
                                If FindDomesticCurrency(Trim$(oPayment.I_CountryCode), False).IndexOf(oPayment.MON_TransferCurrency) = -1 Then
                                    bReturnValue = False
                                Else
                                    bReturnValue = True
                                End If
                            ElseIf sDebitAccountCountryCode.Length > 0 Then
                                If FindDomesticCurrency(Trim$(sDebitAccountCountryCode), False).IndexOf(oPayment.MON_TransferCurrency) = -1 Then
                                    bReturnValue = False
                                Else
                                    bReturnValue = True
                                End If
                            End If
                        End If

                    Case BabelFiles.BankBranchType.NoBranchType
                        'Must check BankCountryCode
                        If bValidateOnE_BankCountryCode Then
                            If Len(Trim$(oPayment.BANK_CountryCode)) = 2 Then
                                If oPayment.BANK_CountryCode = sDebitAccountCountryCode Then
                                    bReturnValue = True
                                Else
                                    bReturnValue = False
                                End If
                                bValidateOnE_CountryCode = False
                                bAccountFound = True
                            Else
                                bReturnValue = True
                            End If
                        End If

                        ' The creditor country code is only used when the bank country did not
                        ' decide. A code that isn't two characters is treated as domestic, as is
                        ' skipping both checks.
                        If bValidateOnE_CountryCode = True And Not bAccountFound Then
                            If Len(Trim$(oPayment.E_CountryCode)) = 2 Then
                                If oPayment.E_CountryCode = sDebitAccountCountryCode Then
                                    bReturnValue = True
                                Else
                                    bReturnValue = False
                                End If
                            Else
                                bReturnValue = True
                            End If
                        Else
                            If Not bAccountFound Then
                                bReturnValue = True
                            End If
                        End If

                    ' Each clearing-code branch type is domestic only for its country and currency
                    ' pairs, and anything else leaves False. Example: Fedwire also accepts a CA
                    ' debit in USD or CAD, and BSB accepts an SG or AU debit in AUD.
                    Case BabelFiles.BankBranchType.Bankleitzahl
                        If sDebitAccountCountryCode = "DE" Then
                            If oPayment.MON_TransferCurrency = "EUR" Then
                                bReturnValue = True
                            End If
                        End If

                    Case BabelFiles.BankBranchType.Bankleitzahl_Austria
                        If sDebitAccountCountryCode = "AT" Then
                            If oPayment.MON_TransferCurrency = "EUR" Then
                                bReturnValue = True
                            End If
                        End If

                    Case BabelFiles.BankBranchType.Chips
                        If sDebitAccountCountryCode = "US" Then
                            If oPayment.MON_TransferCurrency = "USD" Then
                                bReturnValue = True
                            End If
                        End If

                    Case BabelFiles.BankBranchType.Fedwire
                        If sDebitAccountCountryCode = "US" Then
                            If oPayment.MON_TransferCurrency = "USD" Then
                                bReturnValue = True
                            End If
                        End If
                        If sDebitAccountCountryCode = "CA" Then
                            If oPayment.MON_TransferCurrency = "USD" Or oPayment.MON_TransferCurrency = "CAD" Then
                                bReturnValue = True
                            End If
                        End If

                    Case BabelFiles.BankBranchType.SortCode
                        If sDebitAccountCountryCode = "GB" Then
                            If oPayment.MON_TransferCurrency = "GBP" Then
                                bReturnValue = True
                            End If
                        End If

                    Case BabelFiles.BankBranchType.MEPS
                        If sDebitAccountCountryCode = "SG" Then
                            If oPayment.MON_TransferCurrency = "SGD" Then
                                bReturnValue = True
                            End If
                        End If

                    Case BabelFiles.BankBranchType.BSB
                        If sDebitAccountCountryCode = "SG" Or sDebitAccountCountryCode = "AU" Then
                            If oPayment.MON_TransferCurrency = "AUD" Then
                                bReturnValue = True
                            End If
                        End If

                    Case BabelFiles.BankBranchType.CC
                        If sDebitAccountCountryCode = "US" Or sDebitAccountCountryCode = "CA" Then
                            If oPayment.MON_TransferCurrency = "CAD" Or oPayment.MON_TransferCurrency = "USD" Then
                                bReturnValue = True
                            End If
                        End If

                    ' Branch types not listed above are treated as domestic.
                    Case Else
                        bReturnValue = True

                End Select

            End If
            ' The payer country is filled in first because the currency check and the Norway rule
            ' both read it.
            If Len(Trim$(oPayment.I_CountryCode)) = 0 Then
                oPayment.I_CountryCode = sDebitAccountCountryCode
            End If

            If bReturnValue Then
                ' The transfer currency must appear in the payer country's domestic currencies
                ' and, when given, equal the debit account currency. Example: I_CountryCode 'NO'
                ' with 'EUR' becomes False unless 'EUR' occurs in the text FindDomesticCurrency
                ' returns for 'NO'.
                If bMustBeDomesticCurrency Then
                    If FindDomesticCurrency(Trim$(oPayment.I_CountryCode), False).IndexOf(oPayment.MON_TransferCurrency) = -1 Then
                        bReturnValue = False
                    End If
                    If Not EmptyString(sDebetAccountCurrency) Then
                        If oPayment.MON_TransferCurrency <> sDebetAccountCurrency Then
                            bReturnValue = False
                        End If
                    End If
                End If
            End If

            ' This check runs last, so it overrides every earlier True.
            If bReturnValue And oPayment.I_CountryCode = "NO" Then
                ' Special Norway rule; Do not treat priority payments as domestic payments
                If oPayment.Priority Then bReturnValue = False
            End If

        End If

        IsPaymentDomestic = bReturnValue

    End Function
    ''' <summary>
    ''' Priority payments are never SEPA. The debtor country comes from characters 5-6 of the debit
    ''' BIC, which is looked up through the profile when not passed. bNewTypeOfCheck selects a rule
    ''' set that checks every condition and ignores charges. The other path stops at the first
    ''' failure and, depending on bCheckCharges, either requires the charge flags or overwrites
    ''' them.
    ''' </summary>
    Public Function IsSEPAPayment(ByVal oPayment As Payment, Optional ByVal sSWIFTAdressDebitAccount As String = "", Optional ByVal bCheckCharges As Boolean = True, Optional ByVal bNewTypeOfCheck As Boolean = False) As Boolean
        Dim sEAccountIBAN As String
        Dim sDebtorCountry As String
        Dim sCreditorCountry As String = ""
        Dim bAccountFound As Boolean
        Dim bIsSEPA As Boolean
        Dim bIsIBAN As Boolean
        Dim sRETURNRuleName As String
        Dim s As String
        ' NEW 03.04.2019
        Dim tmpPayment As Payment
        IsSEPAPayment = True
        ' If Priority, then IsSEPAPayment = False;
        ' Non Euro Payments: IsSEPAPayment set to False

        If oPayment.Priority Then
            IsSEPAPayment = False
        Else
            ' Check if sSWIFTAdressDebitAccount is fixed before in payment - 05.03.2013
            If EmptyString(sSWIFTAdressDebitAccount) Then
                If Not oPayment.VB_Profile Is Nothing Then
                    'Check SWIFTADRESS
                    bAccountFound = FindAccSWIFTAddr(oPayment.I_Account, oPayment.VB_Profile, oPayment.VB_FilenameOut_ID, sSWIFTAdressDebitAccount, False, "", "")
                End If
            End If
            sDebtorCountry = Mid$(sSWIFTAdressDebitAccount, 5, 2)
            ' Trims the creditor BIC on the payment object itself.
            oPayment.BANK_SWIFTCode = Trim$(oPayment.BANK_SWIFTCode)
            ' new test 03.04.2019
            If bNewTypeOfCheck Then
                ' Each failed condition clears bIsSEPA without stopping. The result is True only
                ' when the invoice currency is EUR, the transfer currency is EUR or empty, the
                ' debtor country is a two-letter SEPA country, and the creditor IBAN starts with a
                ' SEPA country. A creditor account that isn't an IBAN leaves sCreditorCountry
                ' empty and fails.
                bIsSEPA = True
                If Trim$(oPayment.MON_InvoiceCurrency) <> "EUR" Then
                    bIsSEPA = False
                End If
                If Not EmptyString(oPayment.MON_TransferCurrency) Then
                    If Trim$(oPayment.MON_TransferCurrency) <> "EUR" Then
                        bIsSEPA = False
                    End If
                End If
                If sDebtorCountry.Length = 2 Then
                    If IsSEPACountry(sDebtorCountry) = False Then
                        bIsSEPA = False
                    End If
                Else
                    bIsSEPA = False
                End If
                If IsIBANNumber(oPayment.E_Account, False, False, "") Then
                    sCreditorCountry = oPayment.E_Account.Substring(0, 2)
                End If
                If sCreditorCountry.Length = 2 Then
                    If IsSEPACountry(sCreditorCountry) = False Then
                        bIsSEPA = False
                    End If
                Else
                    bIsSEPA = False
                End If
                IsSEPAPayment = bIsSEPA
            Else
                If Not IsSEPACountry(sDebtorCountry) Then
                    IsSEPAPayment = False
                Else
                    sEAccountIBAN = Trim$(oPayment.E_Account)
                    ' Under Option Strict Off, IsIBANNumber's result is compared with 0 (False).
                    ' The creditor country is then read from the untrimmed account.
                    If IsIBANNumber(sEAccountIBAN, False, True, "") = 0 Then
                        IsSEPAPayment = False
                    Else
                        If Not IsSEPACountry(Left(oPayment.E_Account, 2)) Then
                            IsSEPAPayment = False
                        Else
                            ' An empty transfer currency falls back to the invoice currency.
                            ' Either way, a currency other than EUR returns False at once.
                            If EmptyString(oPayment.MON_TransferCurrency) Then
                                If Trim$(oPayment.MON_InvoiceCurrency) <> "EUR" Then
                                    IsSEPAPayment = False
                                    Exit Function
                                End If
                            End If
                            If Not EmptyString(oPayment.MON_TransferCurrency) Then
                                If Trim$(oPayment.MON_TransferCurrency) <> "EUR" Then
                                    IsSEPAPayment = False
                                    Exit Function
                                End If
                            End If
                            ' With charge checking, a payment stays SEPA only if it is charged
                            ' domestically and not abroad. Without it, every payment that reaches
                            ' this point has its charge flags forced to domestic-only. Example:
                            ' bCheckCharges False with MON_ChargeMeAbroad True returns True and
                            ' sets MON_ChargeMeAbroad to False.
                            If bCheckCharges Then
                                If Not oPayment.MON_ChargeMeDomestic Then
                                    IsSEPAPayment = False
                                ElseIf oPayment.MON_ChargeMeAbroad Then
                                    IsSEPAPayment = False
                                End If
                            Else
                                oPayment.MON_ChargeMeDomestic = True
                                oPayment.MON_ChargeMeAbroad = False
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Function

End Module
