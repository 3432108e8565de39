' Splits and validates FI payment strings into kortart code, payer identification and creditor
' number, checks numeric payment references against a weighted check digit, and looks up accounts
' in a Profile's file setups by currency or account number. ValidateFI calls SplitFI to cut the
' string into its pieces, then checks their lengths and passes them to IsModulus10 and
' IsModulus11. ValidateFI and ValidateReference report problems through a ByRef error string and a
' Boolean result, while FindAccSWIFTAddr raises errors instead. Option Compare Text makes every
' string comparison here case-insensitive, including the Select Case tests and the account
' lookups. The module is compiled only when bPayment is defined.
Option Compare Text
#If bPayment Then
Option Strict Off
Option Explicit On

Imports valdeNia.DB

Partial Module bb_utils

    ''' <summary>
    ''' Returns True only for the two-letter codes in the list; any other value, including an empty
    ''' string, gives False. Because of Option Compare Text, lower-case input such as "de" also
    ''' matches.
    ''' </summary>
    Public Function IsEUCountry(ByVal sCountryCode As String) As Boolean

        Dim bReturnValue As Boolean = False

        Select Case sCountryCode
            Case "AT", "BE", "BG", "HR", "CY", "CZ", "DK", "EE", "FI", "FR", "GF", "DE", "GI", "GR", "GP", "HU", "IE", "IT", "LV", "LT", "LU", "MT", "MQ", "YT", "MC", "NL", "PL", "PT", "RE", "RO", "BL", "MF", "PM", "SK", "SI", "ES", "SE", "GB", "GG", "JE", "IM"
                bReturnValue = True
        End Select

        Return bReturnValue

    End Function
    ''' <summary>
    ''' Neither argument is changed, despite being ByRef. iElementNo 1 returns the creditor number,
    ''' and any other value returns the payer part. The returned payer part still carries the
    ''' two-digit prefix, which ValidateFI removes with Mid(..., 3).
    ''' </summary>
    Public Function SplitFI(ByRef sInputString As String, ByRef iElementNo As Short) As String

        ' Splits a FI-string into Kreditornr and/or Betalerident
        ' Validation of input string should be done outside this function
        ' Will handle FI-01, FI-04, FI-15, FI-71, FI-73 and FI-75

        Select Case iElementNo

            Case 1 ' Return kreditornr
                ' A 27-character string is split by position alone, whatever its prefix.
                ' Characters 20 to 27 form the creditor number.
                If Len(sInputString) = 27 Then
                    Return Mid(sInputString, 20, 8)
                Else
                    Select Case Left(sInputString, 2)

                        ' Mid(..., 3, 7) takes characters 3 to 9, so when a 10-character FI-01
                        ' string is given, its last character is not returned.
                        Case "01"
                            ' FI-01 (=leveringsfil for postgiro)
                            Return Mid(sInputString, 3, 7)

                        Case "04"
                            ' FI-04 (=Kontoføringsrutine)
                            Return Mid(sInputString, 19)

                        Case "15"
                            ' FI-15 (=Tilbakemeldingssystem)
                            Return Mid(sInputString, 19)

                        ' For the 25-character FI-71 form, characters 18 to 25 are the 8-digit
                        ' creditor number.
                        Case "71"
                            ' FI-71 (=Innbetalingsblankett; avtalegiro via elektronisk avregning)
                            Return Mid(sInputString, 18, 8)

                        Case "73"
                            ' FI-73 (=Innbetalingsblankett)
                            Return Mid(sInputString, 3, 8)

                        ' For the 26-character FI-75 form, characters 19 to 26 are the 8-digit
                        ' creditor number.
                        Case "75"
                            ' FI-75 (=Innbetalingsblankett; avtalegiro via elektronisk avregning)
                            Return Mid(sInputString, 19, 8)

                        ' An unknown prefix gives an empty creditor number.
                        Case Else
                            Return ""
                    End Select
                End If

            ' Any iElementNo other than 1 lands here, including 0 and negative values.
            Case Else ' Return BetalerIdentifikasjon

                If Len(sInputString) = 27 Then
                    Return Left(sInputString, 19)
                Else
                    Select Case Left(sInputString, 2)

                        Case "01"
                            ' FI-01 holds no betalerident, only the kreditornr
                            Return ""

                        Case "04"
                            Return Left(sInputString, 18)

                        Case "15"
                            Return Left(sInputString, 18)

                        Case "71"
                            ' Must keep the zero in Betnr, so return 1 more character
                            Return Left(sInputString, 17)

                        ' FI-73 has no payer part, so the prefix itself is returned rather than a
                        ' substring.
                        Case "73"
                            Return "73"

                        Case "75"
                            Return Left(sInputString, 18)

                        ' An unknown prefix returns the first 19 characters unchanged.
                        Case Else
                            Return Left(sInputString, 19)

                    End Select
                End If

        End Select

    End Function ' SplitFI

    ''' <summary>
    ''' Fills sKortartKode, sBetalerIdent and sKreditorNo through ByRef and returns False on the
    ''' first rule broken. Each branch assigns the outputs before checking length, so the caller
    ''' gets them even when validation fails. Only the failing check's message is left in
    ''' sErrorString, and a passing string does not clear any message the caller passed in.
    ''' </summary>
    Public Function ValidateFI(ByVal sFIString As String, ByRef sKortartKode As String, ByRef sBetalerIdent As String, ByRef sKreditorNo As String, ByRef eFormat As BabelFiles.FileType, ByRef sErrorString As String, Optional ByRef bReplaceHyphen As Boolean = False) As Boolean

        ' Validates elements in a FI-string (Kreditornr, KID etc.)

        Dim bReturnValue As Boolean = True

        ' sFIString is ByVal, so hyphens are removed only from the local copy; the caller's string
        ' is left unchanged.
        If bReplaceHyphen Then
            sFIString = Replace(sFIString, "-", "")
        End If

        ' After a failed character check, processing continues, so a later branch may overwrite
        ' this message. For a 27-character string the message stays set even though the result can
        ' remain True, so callers should rely on the return value.
        If Not vbIsNumeric(sFIString, "0123456789") Then
            sErrorString = LRSCommon(20006) & LRSCommon(20007) & sFIString
            ' The 27-position form keeps its separators and is split by position below.
            If Len(sFIString) <> 27 Then bReturnValue = False
        End If

        ' TBIXML never accepts the 27-character form. Other formats accept it without any length
        ' or checksum test.
        If Len(sFIString) = 27 Then

            If eFormat = BabelFiles.FileType.TBIXML Then
                sErrorString = LRSCommon(20006) & LRSCommon(20007) & sFIString
                bReturnValue = False
            Else

                ' Characters 2 and 3 are not copied. For example, the payer ident is characters 4
                ' to 19 (16 characters) and the creditor number is characters 20 to 27.
                sKortartKode = Left(sFIString, 1)
                sBetalerIdent = Mid(sFIString, 4, 16)
                sKreditorNo = Mid(sFIString, 20)

            End If

        Else

            ' The prefix decides both how the string is split and which length and checksum rules
            ' apply.
            Select Case Left(sFIString, 2)

                Case "01"
                    ' FI-01 (=leveringsfil for postgiro m.m.)
                    sKortartKode = "01"
                    ' FI-01 is checked for length only; no checksum test is applied.
                    sKreditorNo = SplitFI(sFIString, 1)
                    sBetalerIdent = ""

                    ' Check length
                    If Len(sFIString) <> 9 And Len(sFIString) <> 10 Then
                        sErrorString = LRSCommon(20008, "01", " 9 / 10") & LRSCommon(20007) & sFIString
                        bReturnValue = False
                    End If

                Case "04"
                    ' FI-04 (=Kontoføringsrutine)
                    sKortartKode = "04"
                    sKreditorNo = SplitFI(sFIString, 1)
                    ' With a length of 24 to 26, SplitFI's 18-character payer part minus the
                    ' prefix leaves 16 characters. The remaining 6 to 8 characters become the
                    ' creditor number.
                    sBetalerIdent = Mid(SplitFI(sFIString, 2), 3)

                    If Len(sFIString) <> 24 And Len(sFIString) <> 25 And Len(sFIString) <> 26 Then
                        sErrorString = LRSCommon(20008, "04", "either 24 or 25 or 26") & LRSCommon(20007) & sFIString
                        bReturnValue = False
                    Else
                        ' For FI-04 only the payer ident goes through a checksum test; the
                        ' creditor number is not tested.
                        If Not IsModulus10(sBetalerIdent) Then
                            sErrorString = LRSCommon(20009, "Betaleridentifikation") & sBetalerIdent
                            bReturnValue = False
                        End If
                    End If


                ' FI-15 clears both numbers and has no length rule. It is accepted for every
                ' format except TBIXML.
                Case "15"

                    ' FI-15 (=Tilbakemeldingssystem)
                    sKortartKode = "15"
                    sKreditorNo = ""
                    sBetalerIdent = ""
                    If eFormat = BabelFiles.FileType.TBIXML Then
                        sErrorString = LRSCommon(20010, GetEnumFileType(eFormat)) & Left(sFIString, 2)
                        bReturnValue = False
                    End If

                Case "71"
                    ' FI-71 (=Innbetalingsblankett; avtalegiro via elektronisk avregning)
                    sKortartKode = "71"
                    sKreditorNo = SplitFI(sFIString, 1)
                    sBetalerIdent = Mid(SplitFI(sFIString, 2), 3)

                    ' A 25-character string yields a 15-character payer ident and an 8-character
                    ' creditor number. The checks run in order: payer checksum, creditor checksum,
                    ' then first digit.
                    If Len(sFIString) <> 25 Then
                        sErrorString = LRSCommon(20008, "71", "25") & LRSCommon(20007) & sFIString
                        bReturnValue = False
                    Else
                        If Not IsModulus10(sBetalerIdent) Then
                            sErrorString = LRSCommon(20009, "Betaleridentifikation") & sBetalerIdent
                            bReturnValue = False
                        Else
                            If Not IsModulus11(sKreditorNo) Then
                                sErrorString = LRSCommon(20009, "Kreditornummer") & sKreditorNo
                                bReturnValue = False
                            Else

                                ' AvtaleGirosystemet gjelder ikke Kreditorer
                                ' som har startsiffer < 7
                                If Val(Left(sKreditorNo, 1)) < 7 Then
                                    ' Val of the first creditor digit decides this check. For
                                    ' example, "6..." gives 6 and is rejected, while "7..." gives
                                    ' 7 and passes.
                                    sErrorString = LRSCommon(20015, "Kreditornummer") & sKreditorNo
                                    bReturnValue = False
                                End If
                            End If
                        End If
                    End If

                Case "73"
                    ' FI-73 (=Innbetalingsblankett)
                    sKortartKode = "73"
                    sKreditorNo = SplitFI(sFIString, 1)
                    sBetalerIdent = ""

                    ' With exactly 10 characters, the creditor number is characters 3 to 10 (8
                    ' digits). FI-73 has no payer ident to test.
                    If Len(sFIString) <> 10 Then
                        sErrorString = LRSCommon(20008, "73", "10") & LRSCommon(20007) & sFIString
                        bReturnValue = False
                    Else
                        If Not IsModulus11(sKreditorNo) Then
                            sErrorString = LRSCommon(20009, "Kreditornummer") & sKreditorNo
                            bReturnValue = False
                        Else

                            ' AvtaleGirosystemet gjelder ikke Kreditorer
                            ' som har startsiffer < 7
                            If Val(Left(sKreditorNo, 1)) < 7 Then
                                sErrorString = LRSCommon(20015, "Kreditornummer") & sKreditorNo
                                bReturnValue = False
                            End If
                        End If
                    End If


                Case "75"
                    ' FI-75 (=Innbetalingsblankett; avtalegiro via elektronisk avregning)
                    sKortartKode = "75"
                    sKreditorNo = SplitFI(sFIString, 1)
                    sBetalerIdent = Mid(SplitFI(sFIString, 2), 3)

                    ' A 26-character string yields a 16-character payer ident and an 8-character
                    ' creditor number. These are tested in the same order as FI-71.
                    If Len(sFIString) <> 26 Then
                        sErrorString = LRSCommon(20008, "75", "26") & LRSCommon(20007) & sFIString
                        bReturnValue = False
                    Else
                        If Not IsModulus10(sBetalerIdent) Then
                            sErrorString = LRSCommon(20009, "Betaleridentifikation") & sBetalerIdent
                            bReturnValue = False
                        Else
                            If Not IsModulus11(sKreditorNo) Then
                                sErrorString = LRSCommon(20009, "Kreditornummer") & sKreditorNo
                                bReturnValue = False
                            Else

                                ' AvtaleGirosystemet gjelder ikke Kreditorer
                                ' som har startsiffer < 7
                                If Val(Left(sKreditorNo, 1)) < 7 Then
                                    sErrorString = LRSCommon(20015, "Kreditornummer") & sKreditorNo
                                    bReturnValue = False
                                End If
                            End If
                        End If
                    End If


                ' An unknown prefix clears all three outputs. The message names the current format
                ' and the two-character prefix.
                Case Else
                    ' Unknown FI-type
                    sKortartKode = ""
                    sKreditorNo = ""
                    sBetalerIdent = ""
                    sErrorString = LRSCommon(20010, GetEnumFileType(eFormat)) & Left(sFIString, 2)
                    bReturnValue = False

            End Select

        End If

        ValidateFI = bReturnValue

    End Function ' ValidateFI
    ''' <summary>
    ''' sReference is trimmed in place, so the caller gets the trimmed value back. The reference
    ''' must be all digits, 4 to 20 characters long, and end in a check digit computed from the
    ''' preceding digits with repeating weights 7, 3, 1.
    ''' </summary>
    Public Function ValidateReference(ByRef sReference As String, ByRef sErrorString As String) As Boolean

        Dim bReferenceOK As Boolean

        On Error GoTo ErrValidateReference

        sReference = Trim(sReference)

        ' 1 Check if numeric
        If Not vbIsNumeric(sReference, "0123456789") Then
            ValidateReference = False
            sErrorString = LRSCommon(20039) & LRSCommon(20007) & sReference
            Exit Function
        End If

        ' 2 - Check length >= 4
        If Len(sReference) < 4 Then
            ValidateReference = False
            sErrorString = LRSCommon(20020, "Reference", "4") & sReference
            Exit Function
        End If

        ' 3 - Check length <= 20
        If Len(sReference) > 20 Then
            ValidateReference = False
            sErrorString = LRSCommon(20021, "Reference", "20") & sReference
            Exit Function
        End If

        ' 4 - Check modulus 10
        Dim iSubStringNo As Short
        Dim iReferenceSum, iCounter As Integer
        Dim iDigit As Short

        ' Weighting starts at the second-to-last character and moves left. The weight cycles 7, 3,
        ' 1, 7, and so on.
        iSubStringNo = 7
        iReferenceSum = 0

        For iCounter = Len(sReference) - 1 To 1 Step -1
            iReferenceSum = iReferenceSum + Val(Mid(sReference, iCounter, 1)) * iSubStringNo

            ' Set next weight
            Select Case iSubStringNo
                Case 7
                    iSubStringNo = 3
                Case 3
                    iSubStringNo = 1
                Case 1
                    iSubStringNo = 7
            End Select

        Next iCounter
        ' The check digit is 10 minus the sum's last digit, with 10 turned into 0. For "1232",
        ' digits 3, 2, 1 are weighted 7, 3, 1, giving 21 + 6 + 1 = 28. The last digit is 8, and 10
        ' - 8 = 2 matches the final digit.
        iDigit = 10 - Val(Right(Trim(Str(iReferenceSum)), 1))
        If iDigit = 10 Then iDigit = 0

        If Val(Right(Trim(sReference), 1)) = iDigit Then
            bReferenceOK = True
        Else
            sErrorString = LRSCommon(20009, "Reference") & sReference
            bReferenceOK = False
        End If

        ValidateReference = bReferenceOK
        Exit Function

' On a runtime error, the error text is returned in sErrorString. The function result is never
' assigned on this path, so it stays at its default of False.
ErrValidateReference:
        sErrorString = Err.Description

    End Function
    ''' <summary>
    ''' Walks file setups, then clients, then accounts, and returns the account number of the first
    ''' account whose currency code matches, ignoring case. It returns an empty string if nothing
    ''' matches.
    ''' </summary>
    Public Function FindAccountFromCurrencyCode(ByVal sCurrency As String, ByVal oProfile As Profile) As String
        Dim sReturnValue As String
        Dim oFilesetup As FileSetup
        Dim oClient As Client = Nothing
        Dim oAccount As Account
        Dim bFound As Boolean

        sReturnValue = ""
        bFound = False
        For Each oFilesetup In oProfile.FileSetups
            For Each oClient In oFilesetup.Clients
                For Each oAccount In oClient.Accounts
                    If oAccount.CurrencyCode = sCurrency Then
                        sReturnValue = oAccount.Account
                        bFound = True
                        Exit For
                    End If
                Next oAccount
                ' Exit For leaves only the innermost loop, so bFound carries the match outward to
                ' stop the outer two loops.
                If bFound Then
                    Exit For
                End If
            Next oClient
            If bFound Then
                Exit For
            End If
        Next oFilesetup

        FindAccountFromCurrencyCode = sReturnValue

    End Function
    ''' <summary>
    ''' Searches only the file setup whose FileSetup_ID equals iFilesetupOut. It matches the account
    ''' by its trimmed Account or ConvertedAccount value. Most failures raise errors rather than
    ''' returning False. On success, sSWIFTAddr, sDebitAccountCountryCode and
    ''' sDebitAccountCurrencyCode are filled through ByRef.
    ''' </summary>
    Public Function FindAccSWIFTAddr(ByVal sAccount As String, ByVal oProfile As Profile, ByVal iFilesetupOut As Integer, ByRef sSWIFTAddr As String, Optional ByVal bThisIsTBIXML As Boolean = True, Optional ByRef sDebitAccountCountryCode As String = "", Optional ByRef sDebitAccountCurrencyCode As String = "") As Boolean

        ' Find the SWIFT address of the debit account
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oAccount As Account
        Dim lCounter As Long
        Dim bFound As Boolean = False
        Dim lAsc As Long
        Dim bSWACISO_Account As Boolean

        For Each oFilesetup In oProfile.FileSetups
            If oFilesetup.FileSetup_ID = iFilesetupOut Then
                For Each oClient In oFilesetup.Clients
                    For Each oAccount In oClient.Accounts
                        ' The loops do not stop at a match. If several accounts match, a later one
                        ' overwrites the outputs, or raises if it has no SWIFT address.
                        If Trim(oAccount.Account) = Trim(sAccount) Or Trim(oAccount.ConvertedAccount) = Trim(sAccount) Then
                            If Len(oAccount.SWIFTAddress) > 0 Then
                                sSWIFTAddr = Trim(oAccount.SWIFTAddress)
                                sDebitAccountCountryCode = oAccount.DebitAccountCountryCode
                                ' When the account has no country code, the code uses characters 5
                                ' and 6 of the SWIFT address. For example, "AAAABBCCDDD" gives
                                ' "BB".
                                If EmptyString(sDebitAccountCountryCode) And Len(sSWIFTAddr) > 5 Then
                                    sDebitAccountCountryCode = Mid(sSWIFTAddr, 5, 2)
                                End If
                                sDebitAccountCurrencyCode = Trim(oAccount.CurrencyCode)
                                bFound = True
                            Else
                                ' For TBIXML, every matched account must carry a SWIFT address. If
                                ' it does not, error 20014 names the accounts file.
                                If bThisIsTBIXML Then
                                    Err.Raise(20014, , LRSCommon(20014, sAccount) & vbCrLf & LRSCommon(20011, oProfile.AccountsFile) & vbCrLf)
                                Else
                                    ' For other formats, only these Enum_ID and Bank_ID
                                    ' combinations require a SWIFT address.
                                    If (oFilesetup.Enum_ID = 502 And (oFilesetup.Bank_ID = 47007 Or oFilesetup.Bank_ID = 45001)) Or (oFilesetup.Enum_ID = 88 And (oFilesetup.Bank_ID = 47006 Or oFilesetup.Bank_ID = 46003 Or oFilesetup.Bank_ID = 45005)) Then
                                        Err.Raise(20014, , LRSCommon(20014, sAccount) & vbCrLf & LRSCommon(20019) & vbCrLf)
                                    Else
                                        ' The account counts as found without a SWIFT address, so
                                        ' sSWIFTAddr keeps whatever value the caller passed in.
                                        bFound = True
                                        bSWACISO_Account = True
                                        'Don't check for ordinary accounts when format is not TBIXML
                                    End If
                                End If
                            End If
                        End If
                    Next oAccount
                Next oClient
            End If
        Next oFilesetup
        ' No matching account in the chosen file setup raises error 20012. The message text
        ' depends on bThisIsTBIXML.
        If Not bFound Then
            If bThisIsTBIXML Then
                Err.Raise(20012, , LRSCommon(20012, sAccount) & vbCrLf & LRSCommon(20011, oProfile.AccountsFile) & vbCrLf)
            Else
                Err.Raise(20012, , LRSCommon(20012, sAccount) & vbCrLf & LRSCommon(20019) & vbCrLf)
            End If
        Else
            ' The SWIFT address must be 8 or 11 characters long and contain only ASCII letters and
            ' digits. Any other length or character clears bFound.
            If Len(sSWIFTAddr) = 8 Or Len(sSWIFTAddr) = 11 Then
                For lCounter = 1 To Len(sSWIFTAddr)
                    lAsc = Asc(Mid(sSWIFTAddr, lCounter, 1))
                    If (lAsc >= 48 And lAsc <= 57) Or (lAsc >= 65 And lAsc <= 90) Or (lAsc >= 97 And lAsc <= 122) Then
                        ' OK character, number 0 - 9, Characters A-Z and a-z
                    Else
                        ' Not allowed character in SWIFT address
                        bFound = False
                        Exit For
                    End If
                Next lCounter
            Else
                bFound = False
            End If
        End If
        If Not bFound Then
            If bThisIsTBIXML Then
                Err.Raise(20013, , LRSCommon(20013, sSWIFTAddr, sAccount) & vbCrLf & LRSCommon(20011, oProfile.AccountsFile) & vbCrLf)
            Else
                ' This is the only path that returns False without raising. It happens when a
                ' non-TBIXML account was accepted without a SWIFT address and the current
                ' sSWIFTAddr fails the format check.
                If Not bSWACISO_Account Then
                    Err.Raise(20013, , LRSCommon(20013, sSWIFTAddr, sAccount) & vbCrLf & LRSCommon(20019) & vbCrLf)
                End If
            End If
        End If

        oFilesetup = Nothing
        oClient = Nothing
        oAccount = Nothing

        FindAccSWIFTAddr = bFound
    End Function


End Module
#End If
