' Validates payment identification strings, payment references and bank branch codes, and looks up
' account data in a profile's setup tree. ValidateFI, ValidateReference and ValidateBankID return
' a Boolean and put the reason for a rejection in a ByRef error string built from LRSCommon
' messages. FindAccountFromCurrencyCode and FindAccSWIFTAddr walk the same Profile → FileSetups →
' Clients → Accounts hierarchy; the SWIFT lookup raises errors instead of returning a message. The
' two vb_Translate functions convert between BankBranchType values and their text names so a
' branch type can be stored as a string and read back. No state is shared between the functions.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Net.Mail

Partial Module bb_utils

    ''' <summary>
    ''' The split parts come back through the ByRef arguments and the result is False as soon as any
    ''' check fails. sErrorString is only written on failure, so on success it keeps whatever the
    ''' caller passed in. A 27-character string is split by position; every other length is routed
    ''' on its first two characters.
    ''' </summary>
    Public Function ValidateFI(ByVal sFIString As String, ByRef sKortartKode As String, ByRef sBetalerIdent As String, ByRef sKreditorNo As String, ByRef eFormat As valdeNia.BabelFiles.FileType, ByRef sErrorString As String, Optional ByRef bReplaceHyphen As Boolean = False) As Boolean

        'Validates the FI string and splits it into Kortartkode, Kreditornr and Betaleridentifikasjon

        Dim lLengde_FI_String As Integer
        Dim bReturnValue As Boolean
        Dim bNumeric As Boolean

        ' sFIString is ByVal, so removing hyphens changes only the local copy and the caller's
        ' string is left as it was.
        Select Case bReplaceHyphen
            Case True
                ' Remove hyphens from the FI string
                sFIString = Replace(sFIString, "-", "")
            Case Else
                ' default, do nothing
        End Select

        bReturnValue = True

        ' A non-digit string is rejected here unless it is exactly 27 characters long. The message
        ' is set before the length test, so a 27-character string with separators carries this
        ' text in sErrorString even when the function later returns True.
        bNumeric = vbIsNumeric(sFIString, "0123456789")
        If Not bNumeric Then
            sErrorString = LRSCommon(20006) & LRSCommon(20007) & sFIString
            ' The 27-position form keeps its separators and is split by position below.
            If Len(sFIString) <> 27 Then bReturnValue = False
        End If

        lLengde_FI_String = Len(sFIString)

        ' Split by position, e.g. for 27 characters: character 1 is the code, characters 2–3 are
        ' skipped, 4–19 (16 characters) are the payer identifier and 20–27 (8 characters) are the
        ' creditor number. The TicketMaster format does not accept this form.
        If lLengde_FI_String = 27 Then
            ' 27 positions
            If eFormat = valdeNia.BabelFiles.FileType.TicketMaster Then
                sErrorString = LRSCommon(20006) & LRSCommon(20007) & sFIString
                bReturnValue = False
            Else
                sKortartKode = Left(sFIString, 1)
                sBetalerIdent = Mid(sFIString, 4, 16)
                sKreditorNo = Mid(sFIString, 20)
            End If
        Else
            ' In each branch the outputs are assigned before the length and checksum tests, so the
            ' caller receives them even when the function returns False.
            Select Case Left(sFIString, 2)

                Case Is = "01"
                    sKortartKode = "01"
                    ' Code 01 carries only a creditor number (the first piece from SplitFI) and
                    ' must be 9 or 10 characters long in total.
                    sKreditorNo = SplitFI(sFIString, 1)
                    sBetalerIdent = ""
                    If Len(sFIString) <> 9 And Len(sFIString) <> 10 Then
                        sErrorString = LRSCommon(20008, "01", " 9 / 10") & LRSCommon(20007) & sFIString
                        bReturnValue = False
                    End If
                Case "04"

                    sKortartKode = "04"
                    sKreditorNo = SplitFI(sFIString, 1)
                    ' The payer identifier is the second piece from SplitFI without its first two
                    ' characters. The same slicing is used for codes 71 and 75.
                    sBetalerIdent = Mid(SplitFI(sFIString, 2), 3)
                    ' The modulus 10 check on the payer identifier runs only when the total length
                    ' is 24, 25 or 26.
                    If Len(sFIString) <> 24 And Len(sFIString) <> 25 And Len(sFIString) <> 26 Then
                        sErrorString = LRSCommon(20008, "04", "either 24 or 25 or 26") & LRSCommon(20007) & sFIString
                        bReturnValue = False
                    Else
                        If Not IsModulus10(sBetalerIdent) Then
                            sErrorString = LRSCommon(20009, "Betaleridentifikation") & sBetalerIdent
                            bReturnValue = False
                        End If
                    End If
                ' Code 15 carries neither a creditor number nor a payer identifier. It is accepted
                ' for every format except TicketMaster.
                Case "15"
                    sKortartKode = "15"
                    sKreditorNo = ""
                    sBetalerIdent = ""
                    If eFormat = valdeNia.BabelFiles.FileType.TicketMaster Then
                        sErrorString = LRSCommon(20010, GetEnumFileType(eFormat)) & Left(sFIString, 2)
                        bReturnValue = False
                    End If

                ' Code 71 checks are nested: length 25, then payer identifier modulus 10, then
                ' creditor number modulus 11, then first digit. Only the first failure's message
                ' is reported.
                Case Is = "71"
                    sKortartKode = "71"
                    sKreditorNo = SplitFI(sFIString, 1)
                    sBetalerIdent = Mid(SplitFI(sFIString, 2), 3)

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
                                ' Val on the first character must give 7 or more. For example,
                                ' "8…" passes and "6…" fails. A non-digit first character gives 0
                                ' and fails.
                                If Val(Left(sKreditorNo, 1)) < 7 Then
                                    sErrorString = LRSCommon(20015, "Kreditornummer") & sKreditorNo
                                    bReturnValue = False
                                End If
                            End If
                        End If
                    End If

                ' Code 73 has no payer identifier. It needs a total length of 10, and the creditor
                ' number must pass modulus 11 and start with 7 or higher, as for code 71.
                Case Is = "73"
                    sKortartKode = "73"
                    sKreditorNo = SplitFI(sFIString, 1)
                    sBetalerIdent = ""
                    If Len(sFIString) <> 10 Then
                        sErrorString = LRSCommon(20008, "73", "10") & LRSCommon(20007) & sFIString
                        bReturnValue = False
                    Else
                        If Not IsModulus11(sKreditorNo) Then
                            sErrorString = LRSCommon(20009, "Kreditornummer") & sKreditorNo
                            bReturnValue = False
                        Else
                            If Val(Left(sKreditorNo, 1)) < 7 Then
                                sErrorString = LRSCommon(20015, "Kreditornummer") & sKreditorNo
                                bReturnValue = False
                            End If
                        End If
                    End If

                ' Code 75 follows the same rules as code 71, except that the total length must be
                ' 26.
                Case Is = "75"
                    sKortartKode = "75"
                    sKreditorNo = SplitFI(sFIString, 1)
                    sBetalerIdent = Mid(SplitFI(sFIString, 2), 3)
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
                                If Val(Left(sKreditorNo, 1)) < 7 Then
                                    sErrorString = LRSCommon(20015, "Kreditornummer") & sKreditorNo
                                    bReturnValue = False
                                End If
                            End If
                        End If
                    End If

                ' Any other prefix is rejected. All outputs are cleared, and the message contains
                ' the file type name and the two-character prefix.
                Case Else
                    sKortartKode = ""
                    sKreditorNo = ""
                    sBetalerIdent = ""

                    sErrorString = LRSCommon(20010, GetEnumFileType(eFormat)) & Left(sFIString, 2)
                    bReturnValue = False
            End Select

        End If

        ValidateFI = bReturnValue

    End Function
    ''' <summary>
    ''' sReference is ByRef, so the caller's variable comes back trimmed. A reference must be 4 to
    ''' 20 digits long, and its last digit is the check digit.
    ''' </summary>
    Public Function ValidateReference(ByRef sReference As String, ByRef sErrorString As String) As Boolean
        'To check the Check digit we use Modulus 10 algorithm:
        'We use the following multiplicators to calculate the check-digit : 7, 3, 1, 7, 3, 1,
        '(multiply with multiplicator starting from right (except check digit) )
        'Sum all the results
        'Subtract from 10
        On Error GoTo errorValidate

        Dim iMultiplicator As Short
        Dim i As Integer
        Dim lSum As Integer
        Dim iCheckSum As Short

        ' Delete blanks in start and end of string before controlling the reference for validity
        sReference = Trim(sReference)

        ' Control that the reference contains only digits
        If Not vbIsNumeric(sReference, "0123456789") Then
            ValidateReference = False
            sErrorString = LRSCommon(20039) & LRSCommon(20007) & sReference
            Exit Function
        End If

        If Len(sReference) < 4 Then
            ValidateReference = False
            sErrorString = LRSCommon(20020, "Reference", "4") & sReference
            Exit Function
        End If
        If Len(sReference) > 20 Then
            ValidateReference = False
            sErrorString = LRSCommon(20021, "Reference", "20") & sReference
            Exit Function
        End If

        ' Weighting starts at 7 on the digit just left of the check digit and moves leftward
        ' through 7, 3, 1, 7, 3, 1 and so on. The loop ends at position 1, so the check digit
        ' itself is never weighted.
        iMultiplicator = 7
        lSum = 0
        For i = Len(sReference) - 1 To 1 Step -1

            lSum = lSum + Val(Mid(sReference, i, 1)) * iMultiplicator

            'The Multiplicator scrolls through the values 7 - 3 - 1
            Select Case iMultiplicator
                Case 1
                    iMultiplicator = 7
                Case 3
                    iMultiplicator = 1
                Case 7
                    iMultiplicator = 3
            End Select
        Next i
        ' Str gives a positive number a leading space, which Trim removes before the units digit
        ' is taken. Example "1232": 3×7 + 2×3 + 1×1 = 28, units digit 8, 10 − 8 = 2, which matches
        ' the last digit. A units digit of 0 would give 10, which the next line maps to 0.
        iCheckSum = 10 - Val(Right(Trim(Str(lSum)), 1))
        If iCheckSum = 10 Then iCheckSum = 0

        If Val(Right(Trim(sReference), 1)) = iCheckSum Then
            ValidateReference = True
        Else
            sErrorString = LRSCommon(20009, "Reference") & sReference
            ValidateReference = False
        End If
        Exit Function

' Any runtime error in the checks above lands here and returns False, with the system error text
' as the message.
errorValidate:

        sErrorString = Err.Description
        ValidateReference = False


    End Function
    ''' <summary>
    ''' Returns the first account in setup order whose CurrencyCode equals sCurrency, or "" when
    ''' none matches. Every file setup and client in the profile is searched.
    ''' </summary>
    Public Function FindAccountFromCurrencyCode(ByVal sCurrency As String, ByVal oProfile As valdeNia.Profile) As String
        'Finn sender account for valuta
        Dim sSender As String = ""
        Dim oFileSetup As valdeNia.FileSetup
        Dim oClient As valdeNia.Client = Nothing
        Dim oAccount As valdeNia.Account
        Dim bFound As Boolean = False

        bFound = False
        For Each oFileSetup In oProfile.FileSetups
            For Each oClient In oFileSetup.Clients
                For Each oAccount In oClient.Accounts
                    If oAccount.CurrencyCode = sCurrency Then
                        sSender = oAccount.Account
                        bFound = True
                        Exit For
                    End If
                Next oAccount
                ' Exit For leaves only the innermost loop, so the bFound flag is tested at each
                ' outer level to stop the whole search after the first match.
                If bFound Then
                    Exit For
                End If
            Next
            If bFound Then
                Exit For
            End If
        Next

        Return sSender

    End Function
    ''' <summary>
    ''' Only the file setup whose FileSetup_ID equals iFilesetupOut is searched. An account matches
    ''' on its trimmed Account or ConvertedAccount. The loops do not stop on a match, so when
    ''' several accounts match, the outputs come from the last one. A missing account or an invalid
    ''' address is reported by raising an error; the ByRef outputs carry the results.
    ''' </summary>
    Public Function FindAccSWIFTAddr(ByVal sAccount As String, ByVal oProfile As valdeNia.Profile, ByVal iFilesetupOut As Integer, ByRef sSWIFTAddr As String, Optional ByVal bThisIsTBIXML As Boolean = True, Optional ByRef sDebitAccountCountryCode As String = "", Optional ByRef sDebitAccountCurrencyCode As String = "") As Boolean
        'Purpose: Find the SWIFT-address for the account and validate it
        'Also finds countrycode and currencycode for the account

        Dim oFilesetup As valdeNia.FileSetup
        Dim oClient As valdeNia.Client
        Dim oaccount As valdeNia.Account
        Dim bReturnValue As Boolean
        Dim lCounter As Long
        Dim lByte As Long
        Dim bNoSWIFTInSetup As Boolean

        bReturnValue = False

        For Each oFilesetup In oProfile.FileSetups
            If oFilesetup.FileSetup_ID = iFilesetupOut Then
                For Each oClient In oFilesetup.Clients
                    For Each oaccount In oClient.Accounts
                        If Trim(oaccount.Account) = Trim(sAccount) Or Trim(oaccount.ConvertedAccount) = Trim(sAccount) Then
                            If Len(oaccount.SWIFTAddress) > 0 Then
                                sSWIFTAddr = Trim(oaccount.SWIFTAddress)
                                sDebitAccountCountryCode = oaccount.DebitAccountCountryCode
                                ' When the setup has no country code, it is taken from positions
                                ' 5–6 of the SWIFT address. For example, "AAAABBCC" gives "BB".
                                If EmptyString(sDebitAccountCountryCode) And Len(sSWIFTAddr) > 5 Then
                                    sDebitAccountCountryCode = Mid(sSWIFTAddr, 5, 2)
                                End If
                                sDebitAccountCurrencyCode = Trim(oaccount.CurrencyCode)
                                bReturnValue = True
                            Else
                                ' If a matched account has no SWIFT address, TBI XML always raises
                                ' error 20014. Other formats raise it only for the listed setups.
                                ' And binds tighter than Or, so the test reads (DnBNOR with bank
                                ' 47007 or 45001) or (Autogiro with bank 47006, 46003 or 45005).
                                ' All other setups accept the account and set bNoSWIFTInSetup.
                                If bThisIsTBIXML Then
                                    Err.Raise(20014, , LRSCommon(20014, sAccount) & vbCrLf & LRSCommon(20011, oProfile.AccountsFile) & vbCrLf)
                                Else
                                    ' ZENMETRO setups need a SWIFT-address in the Account-setup
                                    If oFilesetup.Enum_ID = valdeNia.BabelFiles.FileType.DnBNOR And (oFilesetup.Bank_ID = 47007 Or oFilesetup.Bank_ID = 45001) Or oFilesetup.Enum_ID = valdeNia.BabelFiles.FileType.Autogiro And (oFilesetup.Bank_ID = 47006 Or oFilesetup.Bank_ID = 46003 Or oFilesetup.Bank_ID = 45005) Then
                                        Err.Raise(20014, , LRSCommon(20014, sAccount) & vbCrLf & LRSCommon(20019) & vbCrLf)
                                    Else
                                        bReturnValue = True
                                        bNoSWIFTInSetup = True
                                    End If
                                End If
                            End If
                        End If
                    Next oaccount
                Next oClient
            End If
        Next oFilesetup

        ' No matching account in the chosen file setup gives error 20012. TBI XML names the
        ' accounts file in the message; other formats use a different message.
        If Not bReturnValue Then
            If bThisIsTBIXML Then
                Err.Raise(20012, , LRSCommon(20012, sAccount) & vbCrLf & LRSCommon(20011, oProfile.AccountsFile) & vbCrLf)
            Else
                Err.Raise(20012, , LRSCommon(20012, sAccount) & vbCrLf & LRSCommon(20019) & vbCrLf)
            End If
        Else
            'Validate SWIFT-address
            If Len(sSWIFTAddr) = 8 Or Len(sSWIFTAddr) = 11 Then
                ' The address must be 8 or 11 characters, each an ASCII digit (48–57), upper-case
                ' letter (65–90) or lower-case letter (97–122). Unlike ValidateBankID, no case or
                ' position rules apply here.
                For lCounter = 1 To Len(sSWIFTAddr)
                    lByte = Asc(Mid$(sSWIFTAddr, CInt(lCounter), 1))
                    If (lByte > 47 And lByte < 58) Or (lByte > 64 And lByte < 91) Or (lByte > 96 And lByte < 123) Then
                    Else
                        bReturnValue = False
                        Exit For
                    End If
                Next lCounter

            Else
                ' An account accepted without a SWIFT address arrives here with sSWIFTAddr as the
                ' caller passed it. If that value does not have a valid length, the result becomes
                ' False.
                bReturnValue = False
            End If
        End If

        ' The function has no error handler, so every Err.Raise here reaches the caller as an
        ' exception. The only False return without a raise is the non-TBI case where an account
        ' was accepted without a SWIFT address.
        If Not bReturnValue Then

            If bThisIsTBIXML Then
                Err.Raise(20013, , LRSCommon(20013, sSWIFTAddr, sAccount) & vbCrLf & LRSCommon(20011, oProfile.AccountsFile) & vbCrLf)
            Else
                If Not bNoSWIFTInSetup Then
                    ' no error when an account without SWIFT-address in the Account-setup was accepted
                    Err.Raise(20013, , LRSCommon(20013, sSWIFTAddr, sAccount) & vbCrLf & LRSCommon(20019) & vbCrLf)
                End If
            End If
        End If

        oFilesetup = Nothing
        oClient = Nothing
        oaccount = Nothing

        FindAccSWIFTAddr = bReturnValue

    End Function


    ''' <summary>
    ''' sCode is ByRef and upper-cased, so the caller's value changes. The result is True only when
    ''' the rules for eType pass. A type with no case here returns False and leaves sErrorString
    ''' untouched.
    ''' </summary>
    Public Function ValidateBankID(ByRef eType As valdeNia.BabelFiles.BankBranchType, ByRef sCode As String, ByRef bIntermediaryBank As Boolean, ByRef sErrorString As String) As Boolean

        On Error GoTo errorValidateBankID

        Dim bReturnValue As Boolean
        Dim iCounter As Integer
        Dim sChar As String

        bReturnValue = False

        sCode = UCase(sCode)

        Select Case eType

            ' NoBranchType is validated with the SWIFT rules.
            Case valdeNia.BabelFiles.BankBranchType.NoBranchType, valdeNia.BabelFiles.BankBranchType.SWIFT

                '    SWIFT-code is 8 or 11 characters
                '    first 6 characters are letters A-Z, 7'th is letters A-Z or numbers 2-9,
                '    8'th is letters A-Z except O or numbers 0-9,
                '    9,10,11 are letters, numbers or both
                bReturnValue = True
                ' Position rules, e.g. "ABCDEF2A" passes. "ABCDE12A" fails at position 6, which
                ' must be a letter. "ABCDEFGO" fails at position 8, where O is excluded. The
                ' message after the loop distinguishes a bad character from a bad length.
                If Len(sCode) = 8 Or Len(sCode) = 11 Then
                    For iCounter = 1 To Len(sCode)
                        sChar = Mid$(sCode, iCounter, 1)
                        If iCounter < 7 Then
                            'All characters between 1 - 6 should be letters
                            If InStr(1, "ABCDEFGHIJKLMNOPQRSTUVWXYZ", sChar) < 1 Then
                                bReturnValue = False
                                Exit For
                            End If
                        ElseIf iCounter = 7 Then
                            'Character 7 should be A-Z, 2-9
                            If InStr(1, "ABCDEFGHIJKLMNOPQRSTUVWXYZ23456789", sChar) < 1 Then
                                bReturnValue = False
                                Exit For
                            End If
                        ElseIf iCounter = 8 Then
                            'Character 8 should be A-Z, 0-9 except O
                            If InStr(1, "ABCDEFGHIJKLMNPQRSTUVWXYZ0123456789", sChar) < 1 Then
                                bReturnValue = False
                                Exit For
                            End If
                        Else
                            'All characters between 9-11 should be A-Z, 0-9
                            If InStr(1, "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789", sChar) < 1 Then
                                bReturnValue = False
                                Exit For
                            End If
                        End If
                    Next iCounter
                    If Not bReturnValue Then
                        sErrorString = LRSCommon(20001, "SWIFT-", sCode) & " " & LRSCommon(20002)
                    End If
                Else
                    sErrorString = LRSCommon(20001, "SWIFT-", sCode) & " " & LRSCommon(20003)
                End If

            ' IsNumeric accepts any text that converts to a number, not only digits. For example,
            ' "-123456.7" is 9 characters and passes. The same applies to the other numeric branch
            ' types below.
            Case valdeNia.BabelFiles.BankBranchType.FedWire

                '    Federal Wire (USA domestic) is 9 numbers
                If Len(sCode) = 9 Then
                    If IsNumeric(sCode) Then
                        bReturnValue = True
                    Else
                        sErrorString = LRSCommon(20001, "Federal Wire ", sCode) & " " & LRSCommon(20004)
                    End If
                Else
                    sErrorString = LRSCommon(20001, "Federal Wire ", sCode) & " " & LRSCommon(20005, "9")
                End If

            Case valdeNia.BabelFiles.BankBranchType.SortCode

                '    SortCode is 6 numbers
                If Len(sCode) = 6 Then
                    If IsNumeric(sCode) Then
                        bReturnValue = True
                    Else
                        sErrorString = LRSCommon(20001, "Sort ", sCode) & " " & LRSCommon(20004)
                    End If
                Else
                    sErrorString = LRSCommon(20001, "Sort ", sCode) & " " & LRSCommon(20005, "6")
                End If

            Case valdeNia.BabelFiles.BankBranchType.Bankleitzahl

                '    bankleitzahl is 8 numbers
                If Len(sCode) = 8 Then
                    If IsNumeric(sCode) Then
                        bReturnValue = True
                    Else
                        sErrorString = LRSCommon(20001, "Banklietzahl ", sCode) & " " & LRSCommon(20004)
                    End If
                Else
                    sErrorString = LRSCommon(20001, "Bankleitzahl ", sCode) & " " & LRSCommon(20005, "8")
                End If

            ' CHIPS codes must be 6 characters for the beneficiary's bank but 4 when
            ' bIntermediaryBank is True. Each case has its own message.
            Case valdeNia.BabelFiles.BankBranchType.CHIPS

                '    CHIPS is 6 numbers
                If Not bIntermediaryBank Then
                    If Len(sCode) = 6 Then
                        If IsNumeric(sCode) Then
                            bReturnValue = True
                        Else
                            sErrorString = LRSCommon(20001, "CHIPS-", sCode) & " " & LRSCommon(20004)
                        End If
                    Else
                        sErrorString = LRSCommon(20001, "CHIPS-", sCode) & " " & LRSCommon(20005, "6")
                    End If
                Else
                    'Intermediary banks CHIPS-number should be 4 figures
                    If Len(sCode) = 4 Then
                        If IsNumeric(sCode) Then
                            bReturnValue = True
                        Else
                            sErrorString = LRSCommon(20001, "intermediary banks CHIPS-", sCode) & " " & LRSCommon(20004)
                        End If
                    Else
                        sErrorString = LRSCommon(20001, "intermediary banks CHIPS-", sCode) & " " & LRSCommon(20005, "4")
                    End If
                End If

            Case valdeNia.BabelFiles.BankBranchType.MEPS

                '    MEPS is 7 numbers
                If Len(sCode) = 7 Then
                    If IsNumeric(sCode) Then
                        bReturnValue = True
                    Else
                        sErrorString = LRSCommon(20001, "MEPS ", sCode) & " " & LRSCommon(20004)
                    End If
                Else
                    sErrorString = LRSCommon(20001, "MEPS ", sCode) & " " & LRSCommon(20005, "7")
                End If

            Case valdeNia.BabelFiles.BankBranchType.BSB
                '    BSB is 6 numbers
                If Len(sCode) = 6 Then
                    If IsNumeric(sCode) Then
                        bReturnValue = True
                    Else
                        sErrorString = LRSCommon(20001, "BSB ", sCode) & " " & LRSCommon(20004)
                    End If
                Else
                    sErrorString = LRSCommon(20001, "BSB ", sCode) & " " & LRSCommon(20005, "6")
                End If
            Case valdeNia.BabelFiles.BankBranchType.CC
                ' CC is 9 numbers
                If Len(sCode) = 9 Then
                    If IsNumeric(sCode) Then
                        bReturnValue = True
                    Else
                        sErrorString = LRSCommon(20001, "CC - Canada Clearing ", sCode) & " " & LRSCommon(20004)
                    End If
                Else
                    sErrorString = LRSCommon(20001, "CC - Canada Clearing ", sCode) & " " & LRSCommon(20005, "9")
                End If
            ' Types with no rule here, such as ZASortCode or US_ABA, are rejected without an error
            ' message.
            Case Else
                bReturnValue = False
        End Select

        ValidateBankID = bReturnValue
        Exit Function

errorValidateBankID:

        bReturnValue = False

    End Function

    ''' <summary>
    ''' Converts a branch type to its stored text. NoBranchType and any unlisted value give "".
    ''' US_ABA and Bankleitzahl_Austria are not listed, so they also give "" and read back as
    ''' NoBranchType.
    ''' </summary>
    Public Function vb_Translate_BranchType(ByRef eBranchType As Short) As String
        Select Case eBranchType
            Case valdeNia.BabelFiles.BankBranchType.NoBranchType
                vb_Translate_BranchType = ""
            Case valdeNia.BabelFiles.BankBranchType.SWIFT
                vb_Translate_BranchType = "SWIFT"
            Case valdeNia.BabelFiles.BankBranchType.FedWire
                vb_Translate_BranchType = "FedWire"
            Case valdeNia.BabelFiles.BankBranchType.SortCode
                vb_Translate_BranchType = "SortCode"
            Case valdeNia.BabelFiles.BankBranchType.Bankleitzahl
                vb_Translate_BranchType = "Bankleitzahl"
            Case valdeNia.BabelFiles.BankBranchType.CHIPS
                vb_Translate_BranchType = "CHIPS"
            Case valdeNia.BabelFiles.BankBranchType.MEPS
                vb_Translate_BranchType = "MEPS"
            Case valdeNia.BabelFiles.BankBranchType.BSB
                vb_Translate_BranchType = "BSB"
            Case valdeNia.BabelFiles.BankBranchType.CC
                vb_Translate_BranchType = "CC"
            Case valdeNia.BabelFiles.BankBranchType.ZASortCode
                vb_Translate_BranchType = "ZA"
            Case Else
                vb_Translate_BranchType = ""
        End Select
    End Function
    ''' <summary>
    ''' Converts stored text back to a branch type by exact string match. Empty or unknown text
    ''' gives NoBranchType. Besides the names written by vb_Translate_BranchType, it also accepts
    ''' "US_ABA", "Bankleitzahl_Austria" and "AU".
    ''' </summary>
    Public Function vb_Translate_FromBranchType(ByRef sBranchType As String) As Short

        Select Case sBranchType
            Case ""
                vb_Translate_FromBranchType = valdeNia.BabelFiles.BankBranchType.NoBranchType
            Case "SWIFT"
                vb_Translate_FromBranchType = valdeNia.BabelFiles.BankBranchType.SWIFT
            Case "FedWire"
                vb_Translate_FromBranchType = valdeNia.BabelFiles.BankBranchType.FedWire
            Case "SortCode"
                vb_Translate_FromBranchType = valdeNia.BabelFiles.BankBranchType.SortCode
            Case "Bankleitzahl"
                vb_Translate_FromBranchType = valdeNia.BabelFiles.BankBranchType.Bankleitzahl
            Case "CHIPS"
                vb_Translate_FromBranchType = valdeNia.BabelFiles.BankBranchType.CHIPS
            Case "US_ABA"
                vb_Translate_FromBranchType = valdeNia.BabelFiles.BankBranchType.US_ABA
            Case "Bankleitzahl_Austria"
                vb_Translate_FromBranchType = valdeNia.BabelFiles.BankBranchType.Bankleitzahl_Austria
            Case "MEPS"
                vb_Translate_FromBranchType = valdeNia.BabelFiles.BankBranchType.MEPS

            ' "AU" is an extra name for BSB, so both strings give the same type. Writing BSB back
            ' out always produces "BSB".
            Case "BSB", "AU"
                vb_Translate_FromBranchType = valdeNia.BabelFiles.BankBranchType.BSB
            Case "CC"
                vb_Translate_FromBranchType = valdeNia.BabelFiles.BankBranchType.CC
            Case "ZA"
                vb_Translate_FromBranchType = valdeNia.BabelFiles.BankBranchType.ZASortCode
            Case Else
                vb_Translate_FromBranchType = valdeNia.BabelFiles.BankBranchType.NoBranchType
        End Select

    End Function
End Module
