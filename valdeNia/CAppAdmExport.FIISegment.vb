' Builds one EDIFACT-style FII segment for the payment held in oPayment and passes it to
' WriteSegment. Inside the segment, '+' separates data elements and ':' separates components.
' WriteFIISegment first branches on the foreign-account flag (fourth parameter) and on
' iTypeOfInformation. For the beneficiary it then branches on sCountryCode and on whether
' oPayment.PayType is "I", appending qualifier, account, BIC, branch code with a code-list suffix,
' bank name and address, and bank country code. Four beneficiary cases hand the whole segment text
' to WriteFIISegmentCrossBorderStandard instead. Two flags shared by all branches decide the
' outcome: bAccountWritten controls whether the segment is written, and bNoBank records that the
' bank is identified; missing data is reported through ErrorWritingEDI.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Imports valdeNia.BabelFiles
Imports valdeNia.DataAccess

Partial Public Class CAppAdmExport

    ''' <summary>
    ''' Besides its parameters it reads oPayment and eReceivingBank, which are not declared here.
    ''' Every parameter is ByRef, so the trimmed sQualificator goes back to a caller that passed a
    ''' variable. Two bank selectors coexist: the eBank parameter picks the branch code list in the
    ''' DE, GB/FI and instructing-bank code blocks. eReceivingBank drives the TristateMixed
    ''' exception, the DE domestic suffix, the GB domestic suffix and the SE priority rule.
    ''' bMandatory only matters when nothing marked the segment as written, and bWriteCountryCode
    ''' can suppress every trailing country code.
    ''' </summary>
    Private Function WriteFIISegment(ByRef iTypeOfInformation As Short, ByRef bOutgoingPayment As Boolean, ByRef sCountryCode As String, Optional ByRef bDanskeBankOverforselFraKontoIUtland As Boolean = False, Optional ByRef bMandatory As Boolean = False, Optional ByRef bWriteCountryCode As Boolean = True, Optional ByRef sQualificator As String = "", Optional ByRef eBank As BabelFiles.Bank = valdeNia.BabelFiles.Bank.No_Bank_Specified) As Boolean
        ' Accumulates the whole segment text, growing left to right; WriteSegment receives it only
        ' at the end.
        Dim sString As String
        ' iType, 0 = beneficary, 1 = Remitter, 2 = Instructing bank, 3 = Account with institution
        'Format of FII:

        'xxx, sender of message, account owners qualifier
        '3433 36 16,  CH, XX, F Bank country code ISO3166 1-ALPH-2
        '3434 35 35,  AN, XX, F Bank identifier code
        '3435 140 140,  AN, XX, F Branch identifier
        '3436 35 35,  AN, XX, F Branch location
        '3436 70 70,  AN, XX, F Branch location
        '3436 70 70,  AN, XX, F Branch location
        '3436 70 70,  AN, XX, F Branch location

        Dim bAccountWritten As Boolean
        ' Despite its name, True means the bank counts as identified, so no more bank data is
        ' required. That happens through a BIC, a branch code, a name, or an account for which
        ' IsIBANNumber returns TristateMixed. The validation checks report an error while it is
        ' still False.
        Dim bNoBank As Boolean
        ' First address component of at most 70 characters, cut from the joined bank name and
        ' address lines.
        Dim sAdress As String
        ' Second address component of at most 70 characters, taken from characters 71-140 of the
        ' same joined text.
        Dim sAdress2 As String
        ' Reused buffer: first it holds the separator prefix plus branch number awaiting its
        ' code-list suffix, later the separator run placed before the bank name.
        Dim sGiroText As String
        ' True once a BIC component has opened the bank data element, so later parts join with ':'
        ' instead of opening the element with '+:::'.
        Dim bFIIAdded As Boolean
        ' True once a branch number with its code-list suffix was appended, so the bank name then
        ' needs only one ':' to land in the next component.
        Dim bInternal As Boolean
        ' Holds the code-list suffix for the DE domestic Bankleitzahl, chosen by eReceivingBank.
        Dim sTemp As String

        bFIIAdded = False
        bInternal = False
        bNoBank = False
        sAdress = ""
        sAdress2 = ""
        sGiroText = ""
        bAccountWritten = False
        sTemp = ""

        ' Every path extends this prefix, which is why the trailing trim at the end can shrink an
        ' otherwise empty segment down to 'FII'.
        sString = "FII+"

    ' When the foreign-account flag is set, a separate, smaller rule set at the bottom runs
    ' instead. It defaults the beneficiary to BF and uses the letter branch codes regardless of
    ' bank.
    If Not bDanskeBankOverforselFraKontoIUtland Then
        ' Beneficiary: qualifier, then the beneficiary account, then country-specific bank
        ' identification.
        If iTypeOfInformation = 0 Then
            ' FIIQualifier
            sQualificator = Trim(sQualificator)
            ' added 26.10.07
            If Len(sQualificator) = 2 Then
                ' A two-character caller qualifier wins; any other length, including empty after
                ' trimming, falls back to the direction-based default.
                sString = sString & sQualificator & "+"
            Else
                ' An outgoing beneficiary defaults to BF and an incoming one to OR, the reverse of
                ' the remitter branch further down.
                If bOutgoingPayment Then
                    sString = sString & "BF+"
                Else
                    sString = sString & "OR+"
                End If
            End If

            ' may be empty for Automatgiro
            If Not EmptyString((oPayment.E_Account)) Then
                ' Only a non-empty account sets bAccountWritten here. With an empty account the
                ' segment stays unwritten unless a later bank check sets the flag or bMandatory is
                ' True.
                sString = sString & CheckForSeperators((oPayment.E_Account))
                bAccountWritten = True
            End If

            ' sCountryCode picks the rule set; a code not listed keeps just
            ' 'FII+qualifier+account'. "BBS" is handled in the same Select, so the value is not
            ' purely a country code.
            Select Case sCountryCode
            Case "DE"
                ' added 09.06.2010
                ' Stated national bankidentifier should result in FII+OR+ on both foreign and domestic transfer
                If oPayment.PayType = "I" Then
                    ' A TristateMixed result from IsIBANNumber marks the bank as identified
                    ' without further data. The exception is when eReceivingBank is the INPS bank
                    ' value, which still requires bank details.
                    If IsIBANNumber((oPayment.E_Account), False, True, "") = Scripting.Tristate.TristateMixed Then
                        If eReceivingBank <> valdeNia.BabelFiles.Bank.DnBNOR_INPS Then
                            bNoBank = True
                        Else
                            bNoBank = False
                        End If
                    End If

                    ' Example: a BIC gives 'FII+BF+<account>+<BIC>:25:17', filling the first three
                    ' components of the bank element and marking the bank identified.
                    If Not EmptyString((oPayment.BANK_SWIFTCode)) Then
                        sString = sString & "+" & oPayment.BANK_SWIFTCode & ":25:17"
                        bFIIAdded = True
                        bNoBank = True
                    End If

                    ' Brancheidentifikation
                    If Not EmptyString((oPayment.BANK_BranchNo)) Then
                        ' With a BIC already present, the branch follows after one ':' and becomes
                        ' the fourth component. Without one, '+:::' opens the element and leaves
                        ' the first three components empty, so the branch still lands fourth.
                        If bFIIAdded Then
                            sGiroText = ":" & CheckForSeperators((oPayment.BANK_BranchNo)) & ":"
                        Else
                            sGiroText = "+:::" & CheckForSeperators((oPayment.BANK_BranchNo)) & ":"
                        End If

                        ' Bank
                        Select Case eBank
                        Case valdeNia.BabelFiles.Bank.DnBNOR_INPS
                            ' National INPS
                            Select Case oPayment.BANK_BranchType

                            Case valdeNia.BabelFiles.BankBranchType.Bankleitzahl
                                ' sGiroText already ends with ':', so this yields for example
                                ' '+:::<branch>:25:131' when no BIC was written.
                                sString = sString & sGiroText & "25:131"
                                bInternal = True

                            Case BankBranchType.Bankleitzahl_Austria
                                sString = sString & sGiroText & "25:137"
                                bInternal = True

                            Case BankBranchType.Chips
                                sString = sString & sGiroText & "44:114"
                                bInternal = True

                            Case BankBranchType.Fedwire
                                sString = sString & sGiroText & "25:19"
                                bInternal = True

                            Case BankBranchType.SortCode
                                sString = sString & sGiroText & "154:133"
                                bInternal = True

                            Case BankBranchType.US_ABA
                                sString = sString & sGiroText & "25:114"
                                bInternal = True

                            End Select

                        ' In the letter-code list US_ABA has no case, so an ABA branch number adds
                        ' nothing for banks other than the INPS value.
                        Case Else
                            ' Orginalt
                            ' NOTE: IT IS NOT POSSIBLE TO SPECIFY BANKLEITZAHL WHEN USING "ÜBERWEISUNG"
                            Select Case oPayment.BANK_BranchType

                            Case valdeNia.BabelFiles.BankBranchType.Bankleitzahl
                                sString = sString & sGiroText & "BL:130"
                                bInternal = True

                            Case BankBranchType.Bankleitzahl_Austria
                                sString = sString & sGiroText & "AT:130"
                                bInternal = True

                            Case BankBranchType.Chips
                                sString = sString & sGiroText & "CP:130"
                                bInternal = True

                            Case BankBranchType.Fedwire
                                sString = sString & sGiroText & "FW:130"
                                bInternal = True

                            Case BankBranchType.SortCode
                                sString = sString & sGiroText & "SC:130"
                                bInternal = True

                            End Select
                        End Select
                    End If

                    ' Bank name and address
                    If Not bNoBank Then
                        ' Name and address are only added while the bank is still unidentified. In
                        ' this DE branch a BIC or a TristateMixed account therefore suppresses
                        ' them, while a branch code alone does not.
                        If Not EmptyString((oPayment.BANK_Name)) Then

                            ' Separator run before the name. After a branch code a single ':'
                            ' reaches the seventh component, e.g. '+:::<branch>:BL:130:<name>'.
                            ' With neither a BIC nor a branch code, '+::::::' leaves six empty
                            ' components, so the name also lands seventh.
                            sGiroText = ""
                            If bInternal Then
                                sGiroText = ":"
                            Else
                                If bFIIAdded Then
                                    sGiroText = "::::::"
                                Else
                                    sGiroText = "+::::::"
                                End If
                            End If

                            'The strange handling of addresses here
                            'should be controlled by the SWIFT MT103 documentation.
                            sAdress = CheckForSeperators((oPayment.BANK_Name)) & " " & Trim(CheckForSeperators((oPayment.BANK_Adr1))) & " " & Trim(CheckForSeperators((oPayment.BANK_Adr2))) & " " & Trim(CheckForSeperators((oPayment.BANK_Adr3)))

                            ' Worked example: a joined text of 150 characters gives a first part
                            ' of characters 1-70 and a second of 71-140, each trimmed, and
                            ' characters 141-150 are lost. At 100 characters the second part is
                            ' 71-100, and at 70 or fewer there is none. sAdress2 must be cut
                            ' before sAdress is shortened, and the cut is by position, so a word
                            ' can be split.
                            If VB.Len(sAdress) > 70 Then
                                If VB.Len(sAdress) > 140 Then
                                    sAdress2 = Trim(VB.Mid(sAdress, 71, 70))
                                Else
                                    sAdress2 = Trim(VB.Mid(sAdress, 71))
                                End If
                                sAdress = Trim(VB.Left(sAdress, 70))
                            Else
                                sAdress = Trim(sAdress)
                            End If
                            ' The second address part becomes the following component after ':'.
                            sString = sString & sGiroText & sAdress
                            If VB.Len(sAdress2) > 0 Then
                                sString = sString & ":" & sAdress2
                            End If
                            ' The country code is a separate data element after '+'. Inside this
                            ' block bNoBank is still False, so a missing or suppressed code
                            ' reports the error here.
                            If VB.Len(oPayment.BANK_CountryCode) = 2 And bWriteCountryCode Then
                                sString = sString & "+" & oPayment.BANK_CountryCode
                            Else
                                If Not bNoBank Then
                                    ErrorWritingEDI(1, "WriteFIISegment", "The banks countrycode is mandatory " & vbCrLf & "when no bankcodes are supplied." & vbCrLf & vbCrLf & "Contact Your dealer.")
                                End If
                            End If
                            ' Writing a name counts as identifying the bank, whether or not the
                            ' country code was present.
                            bNoBank = True
                        End If
                    End If

                    ' Check if we have written a valid FII-segment
                    If Not bNoBank Then
                        ErrorWritingEDI(1, "WriteFIISegment", "There is not stated enough bankinformation in this payment." & vbCrLf & vbCrLf & "Contact Your dealer.")
                    Else
                        bAccountWritten = True
                    End If

                Else
                    ' DE domestic transfer: same TristateMixed rule as for the international case.
                    If IsIBANNumber((oPayment.E_Account), False, True, "") = Scripting.Tristate.TristateMixed Then
                        If eReceivingBank <> valdeNia.BabelFiles.Bank.DnBNOR_INPS Then
                            bNoBank = True
                        Else
                            bNoBank = False
                        End If
                    End If
                    ' Here the BIC is only written for the INPS receiving bank, with suffix 25:5
                    ' instead of 25:17.
                    If Not EmptyString((oPayment.BANK_SWIFTCode)) And eReceivingBank = valdeNia.BabelFiles.Bank.DnBNOR_INPS Then
                        sString = sString & "+" & oPayment.BANK_SWIFTCode & ":25:5"
                        bFIIAdded = True
                        bNoBank = True
                    End If

                    ' Brancheidentifikation
                    If Not EmptyString(oPayment.BANK_BranchNo) Then
                        ' Only the Bankleitzahl branch type is used for domestic German payments.
                        ' Any other type is ignored and may trigger the check below.
                        If oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.Bankleitzahl Then
                            If eReceivingBank = valdeNia.BabelFiles.Bank.DnBNOR_INPS Then
                                sTemp = ":25:131"
                            Else
                                sTemp = ":BL:130"
                            End If
                            If bFIIAdded Then
                                sString = sString & ":" & CheckForSeperators(oPayment.BANK_BranchNo) & sTemp
                            Else
                                sString = sString & "+:::" & CheckForSeperators(oPayment.BANK_BranchNo) & sTemp
                            End If
                            bNoBank = True
                            bAccountWritten = True
                        End If
                    End If

                    ' Unlike the international DE path, the country code is appended whether or
                    ' not a name was given.
                    If VB.Len(oPayment.BANK_CountryCode) = 2 And bWriteCountryCode Then
                        sString = sString & "+" & oPayment.BANK_CountryCode
                    Else
                        If Not bNoBank Then
                            ErrorWritingEDI(1, "WriteFIISegment", "The banks countrycode is mandatory " & vbCrLf & "when no bankcodes are supplied." & vbCrLf & vbCrLf & "Contact Your dealer.")
                        End If
                    End If

                    ' Domestic German payments need a BIC, a TristateMixed account or a
                    ' Bankleitzahl; otherwise the user gets this error.
                    If Not bNoBank Then
                        ErrorWritingEDI(1, "WriteFIISegment", "Bankleitzahl is mandatory for domestic German payments." & vbCrLf & vbCrLf & "Contact Your dealer.")
                    End If
                End If

            Case "DK"
                If oPayment.PayType = "I" Then
                    ' The cross-border writer's result replaces everything built so far, including
                    ' qualifier and account. It is still written only if bAccountWritten is True,
                    ' meaning the account was non-empty, or if bMandatory is set.
                    sString = WriteFIISegmentCrossBorderStandard(iTypeOfInformation, bOutgoingPayment, sCountryCode, bDanskeBankOverforselFraKontoIUtland, bMandatory, bWriteCountryCode)
                    bFIIAdded = True
                    bNoBank = True
                Else
                End If

            ' GB and FI share international rules close to the DE ones, with two differences. A
            ' TristateMixed account counts regardless of eReceivingBank, and name and address are
            ' added even after a BIC.
            Case "GB", "FI"
                ' added 09.06.2010
                ' Stated national bankidentifier should result in FII+OR+ on both foreign and domestic transfer
                If oPayment.PayType = "I" Then
                    If IsIBANNumber((oPayment.E_Account), False, True, "") = Scripting.Tristate.TristateMixed Then
                        bNoBank = True
                    End If

                    If Not EmptyString((oPayment.BANK_SWIFTCode)) Then
                        sString = sString & "+" & oPayment.BANK_SWIFTCode & ":25:17"
                        bFIIAdded = True
                        bNoBank = True
                    End If

                    ' Brancheidentifikation
                    If Not EmptyString((oPayment.BANK_BranchNo)) Then
                        If bFIIAdded Then
                            sGiroText = ":" & CheckForSeperators((oPayment.BANK_BranchNo)) & ":"
                        Else
                            sGiroText = "+:::" & CheckForSeperators((oPayment.BANK_BranchNo)) & ":"
                        End If

                        ' Bank
                        Select Case eBank
                        Case valdeNia.BabelFiles.Bank.DnBNOR_INPS
                            ' National INPS
                            Select Case oPayment.BANK_BranchType

                            Case valdeNia.BabelFiles.BankBranchType.Bankleitzahl
                                sString = sString & sGiroText & "25:131"
                                bInternal = True

                            Case BankBranchType.Bankleitzahl_Austria
                                sString = sString & sGiroText & "25:137"
                                bInternal = True

                            Case BankBranchType.Chips
                                sString = sString & sGiroText & "44:114"
                                bInternal = True

                            Case BankBranchType.Fedwire
                                sString = sString & sGiroText & "25:19"
                                bInternal = True

                            Case BankBranchType.SortCode
                                sString = sString & sGiroText & "154:133"
                                bInternal = True

                            Case BankBranchType.US_ABA
                                sString = sString & sGiroText & "25:114"
                                bInternal = True

                            End Select

                        Case Else
                            ' Orginalt
                            ' NOTE: IT IS NOT POSSIBLE TO SPECIFY BANKLEITZAHL WHEN USING "ÜBERWEISUNG"
                            Select Case oPayment.BANK_BranchType

                            Case valdeNia.BabelFiles.BankBranchType.Bankleitzahl
                                sString = sString & sGiroText & "BL:130"
                                bInternal = True

                            Case BankBranchType.Bankleitzahl_Austria
                                sString = sString & sGiroText & "AT:130"
                                bInternal = True

                            Case BankBranchType.Chips
                                sString = sString & sGiroText & "CP:130"
                                bInternal = True

                            Case BankBranchType.Fedwire
                                sString = sString & sGiroText & "FW:130"
                                bInternal = True

                            Case BankBranchType.SortCode
                                sString = sString & sGiroText & "SC:130"
                                bInternal = True

                            End Select
                        End Select
                    End If

                    ' Bank name and address
                    If Not EmptyString((oPayment.BANK_Name)) Then

                        sGiroText = ""
                        If bInternal Then
                            sGiroText = ":"
                        Else
                            If bFIIAdded Then
                                ' After '<BIC>:25:17', four colons put the name in the seventh
                                ' component, the same position '+::::::' gives when nothing
                                ' precedes it.
                                sGiroText = "::::"
                            Else
                                sGiroText = "+::::::"
                            End If
                        End If

                        'The strange handling of addresses here
                        'should be controlled by the SWIFT MT103 documentation.
                        sAdress = CheckForSeperators((oPayment.BANK_Name)) & " " & Trim(CheckForSeperators((oPayment.BANK_Adr1))) & " " & Trim(CheckForSeperators((oPayment.BANK_Adr2))) & " " & Trim(CheckForSeperators((oPayment.BANK_Adr3)))

                        If VB.Len(sAdress) > 70 Then
                            If VB.Len(sAdress) > 140 Then
                                sAdress2 = Trim(VB.Mid(sAdress, 71, 70))
                            Else
                                sAdress2 = Trim(VB.Mid(sAdress, 71))
                            End If
                            sAdress = Trim(VB.Left(sAdress, 70))
                        Else
                            sAdress = Trim(sAdress)
                        End If
                        sString = sString & sGiroText & sAdress
                        If VB.Len(sAdress2) > 0 Then
                            sString = sString & ":" & sAdress2
                        End If
                        ' Unlike the DE branch, the name counts as bank identification only
                        ' together with a country code.
                        If VB.Len(oPayment.BANK_CountryCode) = 2 And bWriteCountryCode Then
                            bNoBank = True
                            sString = sString & "+" & oPayment.BANK_CountryCode
                        Else
                            If Not bNoBank Then
                                ErrorWritingEDI(1, "WriteFIISegment", "The banks countrycode is mandatory " & vbCrLf & "when no bankcodes are supplied." & vbCrLf & vbCrLf & "Contact Your dealer.")
                            End If
                        End If
                    End If

                    ' Check if we have written a valid FII-segment
                    If Not bNoBank Then
                        ErrorWritingEDI(1, "WriteFIISegment", "There is not stated enough bankinformation in this payment." & vbCrLf & vbCrLf & "Contact Your dealer.")
                    Else
                        bAccountWritten = True
                    End If

                Else
                    ' U.K

                    If sCountryCode = "GB" Then
                        ' GB domestic payments require a sort code. A missing branch number or
                        ' another branch type reports an error, but the segment is still written
                        ' when the account was present.
                        bFIIAdded = False

                        If Not EmptyString((oPayment.BANK_SWIFTCode)) Then
                            ' The suffix depends on eReceivingBank: 25:5 for the INPS value, 25:17
                            ' otherwise.
                            If eReceivingBank = valdeNia.BabelFiles.Bank.DnBNOR_INPS Then
                                ' For DnBNOR_INPS use 25:5
                                sString = sString & "+" & oPayment.BANK_SWIFTCode & ":25:5"
                            Else
                                sString = sString & "+" & oPayment.BANK_SWIFTCode & ":25:17"
                            End If
                            bFIIAdded = True
                            bNoBank = True
                        End If

                        ' Brancheidentifikation
                        If Not EmptyString((oPayment.BANK_BranchNo)) Then
                            If bFIIAdded Then
                                sGiroText = ":" & CheckForSeperators((oPayment.BANK_BranchNo)) & ":"
                            Else
                                sGiroText = "+:::" & CheckForSeperators((oPayment.BANK_BranchNo)) & ":"
                            End If

                            ' Only the SortCode branch type is accepted; its suffix again follows
                            ' eReceivingBank, numeric for the INPS value and letter code
                            ' otherwise.
                            If oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode Then
                                ' Sortcode is used within UK
                                If eReceivingBank = valdeNia.BabelFiles.Bank.DnBNOR_INPS Then
                                    sString = sString & sGiroText & "154:133"
                                Else
                                    sString = sString & sGiroText & "SC:130"
                                End If
                                bAccountWritten = True

                            Else
                                ErrorWritingEDI(1, "WriteFIISegment", "Sortcode is mandatory for BACS-payments." & vbCrLf & vbCrLf & "Contact Your dealer.")
                            End If
                        Else
                            ErrorWritingEDI(1, "WriteFIISegment", "Sortcode is mandatory for BACS-payments." & vbCrLf & vbCrLf & "Contact Your dealer.")
                        End If

                    Else
                        ' IBAN-accounts
                        If IsIBANNumber(oPayment.E_Account, False, True, "") = Scripting.Tristate.TristateMixed Then
                            ' Non-GB domestic, so FI here: only a TristateMixed account and a BIC
                            ' are considered, and no error is raised when both are absent.
                            bNoBank = True
                        End If
                        If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                            sString = sString & "+" & oPayment.BANK_SWIFTCode & ":25:17"
                            bFIIAdded = True
                            bNoBank = True
                        End If
                    End If

                End If

            Case "NO"
                ' added 09.06.2010
                ' Stated national bankidentifier should result in FII+OR+ on both foreign and domestic transfer
                If oPayment.PayType = "I" Then
                    ' NO international payments delegate to the cross-border writer; NO domestic
                    ' payments add nothing after the account.
                    sString = WriteFIISegmentCrossBorderStandard(iTypeOfInformation, bOutgoingPayment, sCountryCode, bDanskeBankOverforselFraKontoIUtland, bMandatory, bWriteCountryCode)
                    bFIIAdded = True
                    bNoBank = True
                Else
                End If

            Case "SE"
                ' added 09.06.2010
                ' Stated national bankidentifier should result in FII+OR+ on both foreign and domestic transfer
                If oPayment.PayType = "I" Then
                    sString = WriteFIISegmentCrossBorderStandard(iTypeOfInformation, bOutgoingPayment, sCountryCode, bDanskeBankOverforselFraKontoIUtland, bMandatory, bWriteCountryCode)
                    bFIIAdded = True
                    bNoBank = True
                Else
                    ' Domestic SE: the account type decides; account types not listed add nothing
                    ' after the account.
                    Select Case oPayment.E_AccountType

                    ' Bankgiro uses a fixed branch value instead of BANK_BranchNo.
                    Case valdeNia.BabelFiles.AccountType.SE_Bankgiro
                        'FII+BF+:::9900:157:118
                        sString = sString & "+:::9900:157:118"
                    Case valdeNia.BabelFiles.AccountType.SE_Bankaccount
                        ' Only domestic transfers here
                        If eReceivingBank = valdeNia.BabelFiles.Bank.DnBNOR_INPS And oPayment.Priority Then
                            ' Added next line 10.01.2011
                            If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                ' For the INPS receiving bank with oPayment.Priority set, a BIC
                                ' replaces the branch number; without a BIC the normal branch form
                                ' is used.
                                sString = sString & "+" & oPayment.BANK_SWIFTCode
                            Else
                                ' BANK_BranchNo goes in unescaped and may be empty, which yields
                                ' '+::::157:118'.
                                sString = sString & "+:::" & oPayment.BANK_BranchNo & ":157:118"
                            End If
                        Else
                            sString = sString & "+:::" & oPayment.BANK_BranchNo & ":157:118"
                        End If
                    Case valdeNia.BabelFiles.AccountType.SE_PlusGiro
                        'FII+BF+:::9700:157:118
                        sString = sString & "+:::" & oPayment.BANK_BranchNo & ":157:118"
                    End Select
                End If

            Case "US"
                bFIIAdded = False
                bInternal = False

                ' added 09.06.2010
                ' No domestic preference for account treatment specified for this country
                If oPayment.PayType = "I" Then
                    ' US international payments delegate to the cross-border writer like DK, NO
                    ' and SE.
                    sString = WriteFIISegmentCrossBorderStandard(iTypeOfInformation, bOutgoingPayment, sCountryCode, bDanskeBankOverforselFraKontoIUtland, bMandatory, bWriteCountryCode)
                    bFIIAdded = True
                    bNoBank = True
                Else
                    'Needed for US-Payments from IBAN-accounts
                    If IsIBANNumber((oPayment.E_Account), False, False, "") <> 0 Then
                        If Not EmptyString((oPayment.BANK_SWIFTCode)) Then
                            sString = sString & "+" & oPayment.BANK_SWIFTCode & ":25:5"
                        End If
                    Else
                        ' Swift
                        If Not EmptyString((oPayment.BANK_SWIFTCode)) Then
                            sString = sString & "+" & oPayment.BANK_SWIFTCode & ":25:5"
                            bFIIAdded = True
                        End If
                        ' National US routing: Fedwire, Chips and US_ABA branch numbers are
                        ' trimmed but not passed through CheckForSeperators. They mark the bank
                        ' identified and set bInternal, so the name follows after one ':'.
                        Select Case oPayment.BANK_BranchType
                        Case valdeNia.BabelFiles.BankBranchType.Fedwire
                            bInternal = True
                            bNoBank = True
                            If bFIIAdded Then
                                ' Example: '+:::<routing>:25:19' without a BIC, or
                                ' '+<BIC>:25:5:<routing>:25:19' with one.
                                sString = sString & ":" & Trim(oPayment.BANK_BranchNo) & ":25:19"
                            Else
                                sString = sString & "+:::" & Trim(oPayment.BANK_BranchNo) & ":25:19"
                            End If
                        Case BankBranchType.Chips
                            bInternal = True
                            bNoBank = True
                            If bFIIAdded Then
                                sString = sString & ":" & Trim(oPayment.BANK_BranchNo) & ":43:114"
                            Else
                                sString = sString & "+:::" & Trim(oPayment.BANK_BranchNo) & ":43:114"
                            End If
                        Case BankBranchType.US_ABA
                            bInternal = True
                            bNoBank = True
                            If bFIIAdded Then
                                sString = sString & ":" & Trim(oPayment.BANK_BranchNo) & ":25:114"
                            Else
                                sString = sString & "+:::" & Trim(oPayment.BANK_BranchNo) & ":25:114"
                            End If
                        End Select

                        If Not EmptyString((oPayment.BANK_Name)) Then

                            sGiroText = ""
                            If bInternal Then
                                sGiroText = ":"
                            Else
                                If bFIIAdded Then
                                    ' With a BIC but no routing code, four colons place the name
                                    ' in the seventh component.
                                    sGiroText = "::::"
                                Else
                                    sGiroText = "+::::::"
                                End If
                            End If

                            'The strange handling of addresses here
                            'should be controlled by the SWIFT MT103 documentation.
                            sAdress = CheckForSeperators((oPayment.BANK_Name)) & " " & Trim(CheckForSeperators((oPayment.BANK_Adr1))) & " " & Trim(CheckForSeperators((oPayment.BANK_Adr2))) & " " & Trim(CheckForSeperators((oPayment.BANK_Adr3)))

                            If VB.Len(sAdress) > 70 Then
                                If VB.Len(sAdress) > 140 Then
                                    sAdress2 = Trim(VB.Mid(sAdress, 71, 70))
                                Else
                                    sAdress2 = Trim(VB.Mid(sAdress, 71))
                                End If
                                sAdress = Trim(VB.Left(sAdress, 70))
                            Else
                                sAdress = Trim(sAdress)
                            End If
                            sString = sString & sGiroText & sAdress
                            If VB.Len(sAdress2) > 0 Then
                                sString = sString & ":" & sAdress2
                            End If
                            ' The bank counts as identified by name only when the country code is
                            ' also written.
                            If VB.Len(oPayment.BANK_CountryCode) = 2 And bWriteCountryCode Then
                                bNoBank = True
                                sString = sString & "+" & oPayment.BANK_CountryCode
                            Else
                                If Not bNoBank Then
                                    ErrorWritingEDI(1, "WriteFIISegment", "The banks countrycode is mandatory " & vbCrLf & "when no bankcodes are supplied." & vbCrLf & vbCrLf & "Contact Your dealer.")
                                End If
                            End If
                        End If
                    End If
                End If

            ' BBS appends into the account element. It writes the first non-empty of E_Name,
            ' E_Adr1 and E_Adr2, or an empty component, then 'zip city' when E_Zip is set.
            ' Example: 'FII+BF+<account>:<name>:<zip> <city>'.
            Case "BBS"

                If Not EmptyString((oPayment.E_Name)) Then
                    sString = sString & ":" & Trim(CheckForSeperators((oPayment.E_Name)))

                ElseIf Not EmptyString((oPayment.E_Adr1)) Then
                    sString = sString & ":" & Trim(CheckForSeperators((oPayment.E_Adr1)))

                ElseIf Not EmptyString((oPayment.E_Adr2)) Then
                    sString = sString & ":" & Trim(CheckForSeperators((oPayment.E_Adr2)))
                Else
                    sString = sString & ":"
                End If

                If Not EmptyString((oPayment.E_Zip)) Then
                    sString = sString & ":" & Trim(CheckForSeperators((oPayment.E_Zip))) & " " & Trim(CheckForSeperators((oPayment.E_City)))
                End If

            ' Other codes add nothing beyond qualifier and account.
            Case Else

            End Select

        ElseIf iTypeOfInformation = 1 Then
            ' Remitter

            ' FIIQualifier
            sQualificator = Trim(sQualificator)
            ' added 26.10.07
            If Len(sQualificator) = 2 Then
                ' Remitter: a two-character qualifier again overrides the direction default.
                sString = sString & sQualificator & "+"

            ElseIf bOutgoingPayment Then
                ' Remitter defaults are reversed: outgoing gives OR, incoming gives BF.
                sString = sString & "OR+"
            Else
                sString = sString & "BF+"
            End If

            ' may be empty for Automatgiro
            If Not EmptyString((oPayment.I_Account)) Then
                ' The remitter account is written unescaped, unlike the beneficiary account.
                sString = sString & oPayment.I_Account
                bAccountWritten = True
            End If

            ' Always write the country code
            If VB.Len(sCountryCode) > 0 And bWriteCountryCode Then
                ' '++' leaves the bank element empty so the country code lands in the next
                ' element, e.g. 'FII+OR+<account>++NO'. It uses the sCountryCode parameter, not
                ' the bank's country field.
                sString = sString & "++" & sCountryCode
            End If

        ElseIf iTypeOfInformation = 2 Then
            ' Instructing bank

            If bOutgoingPayment Then
                ' The instructing bank uses I1 in either direction.
                sString = sString & "I1+"
            Else
                sString = sString & "I1+"
            End If

            If Not EmptyString((oPayment.BANK_SWIFTCodeCorrBank)) Then
                ' Correspondent-bank fields are used throughout this branch, starting with its BIC
                ' with suffix 25:5.
                sString = sString & "+" & oPayment.BANK_SWIFTCodeCorrBank & ":25:5"
                bFIIAdded = True
                bNoBank = True
            End If

            ' Brancheidentifikation
            If Not EmptyString((oPayment.BANK_BranchNoCorrBank)) Then
                If bFIIAdded Then
                    sGiroText = ":" & CheckForSeperators((oPayment.BANK_BranchNoCorrBank)) & ":"
                Else
                    sGiroText = "+:::" & CheckForSeperators((oPayment.BANK_BranchNoCorrBank)) & ":"
                End If

                ' Bank
                Select Case eBank
                ' Branch codes are only appended for the ZenmeTro bank value; other eBank values
                ' add no branch component.
                Case valdeNia.BabelFiles.Bank.ZenmeTro    '12.07.2010
                    ' National INPS
                    Select Case oPayment.BANK_BranchTypeCorrBank

                    Case valdeNia.BabelFiles.BankBranchType.Bankleitzahl
                        sString = sString & sGiroText & "25:131"
                        bInternal = True

                    Case BankBranchType.Bankleitzahl_Austria
                        sString = sString & sGiroText & "25:137"
                        bInternal = True

                    Case BankBranchType.Fedwire
                        sString = sString & sGiroText & "25:19"
                        bInternal = True

                    Case BankBranchType.SortCode
                        sString = sString & sGiroText & "154:133"
                        bInternal = True

                    End Select
                End Select
            End If

            ' Bank name and address Corrbank
            If Not bNoBank Then
                If Not EmptyString((oPayment.BANK_NameAddressCorrBank1)) Then

                    sGiroText = ""
                    If bInternal Then
                        sGiroText = ":"
                    Else
                        If bFIIAdded Then
                            sGiroText = "::::::"
                        Else
                            sGiroText = "+::::::"
                        End If
                    End If

                    'The strange handling of addresses here
                    'should be controlled by the SWIFT MT103 documentation.
                    sAdress = CheckForSeperators((oPayment.BANK_NameAddressCorrBank1)) & " " & Trim(CheckForSeperators((oPayment.BANK_NameAddressCorrBank2))) & " " & Trim(CheckForSeperators((oPayment.BANK_NameAddressCorrBank3))) & " " & _
                    Trim(CheckForSeperators((oPayment.BANK_NameAddressCorrBank4)))

                    If VB.Len(sAdress) > 70 Then
                        If VB.Len(sAdress) > 140 Then
                            sAdress2 = Trim(VB.Mid(sAdress, 71, 70))
                        Else
                            sAdress2 = Trim(VB.Mid(sAdress, 71))
                        End If
                        sAdress = Trim(VB.Left(sAdress, 70))
                    Else
                        sAdress = Trim(sAdress)
                    End If
                    sString = sString & sGiroText & sAdress
                    If VB.Len(sAdress2) > 0 Then
                        sString = sString & ":" & sAdress2
                    End If
                    ' The country code comes from BANK_CountryCode, the beneficiary bank field,
                    ' and a missing one raises no error here.
                    If VB.Len(oPayment.BANK_CountryCode) = 2 And bWriteCountryCode Then
                        sString = sString & "+" & oPayment.BANK_CountryCode
                    End If
                    ' A written correspondent name marks the bank identified, as a correspondent
                    ' BIC does.
                    bNoBank = True
                End If
            End If

            ' Check if we have written a valid FII-segment
            If Not bNoBank Then
                ' Both outcomes set bAccountWritten, so the instructing-bank segment is written
                ' even when it holds only 'FII+I1+'.
                bAccountWritten = True
            Else
                bAccountWritten = True
            End If

        Else
            ' Any other iTypeOfInformation only produces content for BBS. This branch never sets
            ' bAccountWritten, so its text is written only when bMandatory is True, after trailing
            ' separators are trimmed.
            Select Case sCountryCode
            Case "BBS"
                ' Order: I2 qualifier, account, name, transfer currency, then the first non-empty
                ' of name, address 1 and address 2, then 'zip city' when E_Zip is set. These
                ' values are trimmed but not escaped.
                sString = sString & "I2+"
                sString = sString & Trim(oPayment.E_Account)
                sString = sString & ":" & Trim(oPayment.E_Name)
                sString = sString & ":" & oPayment.MON_TransferCurrency

                If Not EmptyString((oPayment.E_Name)) Then
                    sString = sString & ":" & Trim(oPayment.E_Name)

                ElseIf Not EmptyString((oPayment.E_Adr1)) Then
                    sString = sString & ":" & Trim(oPayment.E_Adr1)

                ElseIf Not EmptyString((oPayment.E_Adr2)) Then
                    sString = sString & ":" & Trim(oPayment.E_Adr2)
                Else
                    sString = sString & ":"
                End If

                If Not EmptyString((oPayment.E_Zip)) Then
                    sString = sString & ":" & Trim(oPayment.E_Zip) & " " & Trim(oPayment.E_City)
                End If

            End Select
        End If

    Else
        ' Special for foreign payments from accounts held in foreign countries
        If iTypeOfInformation = 0 Then
            ' Beneficiary

            ' FIIQualifier
            sQualificator = Trim(sQualificator)
            ' added 26.10.07
            If Len(sQualificator) = 2 Then
                ' Beneficiary under the foreign-account flag: a two-character qualifier still
                ' wins.
                sString = sString & sQualificator & "+"

            Else
                ' No direction test here: without a two-character qualifier the beneficiary is BF.
                sString = sString & "BF+"
            End If

            ' may be empty for Automatgiro
            If Not EmptyString((oPayment.E_Account)) Then
                sString = sString & CheckForSeperators((oPayment.E_Account))
                bAccountWritten = True
            End If

            ' Added 13.02.2013 - Mainly for foreign payments
            If oPayment.PayType = "I" Then
                ' Same international rules as GB/FI, but the branch code list does not depend on
                ' eBank.
                If IsIBANNumber((oPayment.E_Account), False, True, "") = Scripting.Tristate.TristateMixed Then
                    bNoBank = True
                End If
                If Not EmptyString((oPayment.BANK_SWIFTCode)) Then
                    sString = sString & "+" & oPayment.BANK_SWIFTCode & ":25:17"
                    bFIIAdded = True
                    bNoBank = True
                End If
                ' Brancheidentifikation
                If Not EmptyString((oPayment.BANK_BranchNo)) Then
                    If bFIIAdded Then
                        ' The same prefix rule as elsewhere: ':' after a BIC, '+:::' otherwise, so
                        ' the branch number lands in the fourth component.
                        sGiroText = ":" & CheckForSeperators((oPayment.BANK_BranchNo)) & ":"
                    Else
                        sGiroText = "+:::" & CheckForSeperators((oPayment.BANK_BranchNo)) & ":"
                    End If

                    ' Letter codes only; US_ABA and any other branch type add nothing.
                    Select Case oPayment.BANK_BranchType

                    Case valdeNia.BabelFiles.BankBranchType.Bankleitzahl
                        sString = sString & sGiroText & "BL:130"
                        bInternal = True

                    Case BankBranchType.Bankleitzahl_Austria
                        sString = sString & sGiroText & "AT:130"
                        bInternal = True

                    Case BankBranchType.Chips
                        sString = sString & sGiroText & "CP:130"
                        bInternal = True

                    Case BankBranchType.Fedwire
                        sString = sString & sGiroText & "FW:130"
                        bInternal = True

                    Case BankBranchType.SortCode
                        sString = sString & sGiroText & "SC:130"
                        bInternal = True

                    End Select
                End If

                ' Bank name and address
                If Not EmptyString((oPayment.BANK_Name)) Then

                    sGiroText = ""
                    If bInternal Then
                        sGiroText = ":"
                    Else
                        If bFIIAdded Then
                            sGiroText = "::::"
                        Else
                            sGiroText = "+::::::"
                        End If
                    End If

                    'The strange handling of addresses here
                    'should be controlled by the SWIFT MT103 documentation.
                    sAdress = CheckForSeperators((oPayment.BANK_Name)) & " " & Trim(CheckForSeperators((oPayment.BANK_Adr1))) & " " & Trim(CheckForSeperators((oPayment.BANK_Adr2))) & " " & Trim(CheckForSeperators((oPayment.BANK_Adr3)))

                    If VB.Len(sAdress) > 70 Then
                        If VB.Len(sAdress) > 140 Then
                            sAdress2 = Trim(VB.Mid(sAdress, 71, 70))
                        Else
                            sAdress2 = Trim(VB.Mid(sAdress, 71))
                        End If
                        sAdress = Trim(VB.Left(sAdress, 70))
                    Else
                        sAdress = Trim(sAdress)
                    End If
                    sString = sString & sGiroText & sAdress
                    If VB.Len(sAdress2) > 0 Then
                        sString = sString & ":" & sAdress2
                    End If
                    If VB.Len(oPayment.BANK_CountryCode) = 2 And bWriteCountryCode Then
                        ' As for GB/FI, a name identifies the bank only together with a country
                        ' code.
                        bNoBank = True
                        sString = sString & "+" & oPayment.BANK_CountryCode
                    Else
                        If Not bNoBank Then
                            ErrorWritingEDI(1, "WriteFIISegment", "The banks countrycode is mandatory " & vbCrLf & "when no bankcodes are supplied." & vbCrLf & vbCrLf & "Contact Your dealer.")
                        End If
                    End If
                End If

                ' Check if we have written a valid FII-segment
                If Not bNoBank Then
                    ErrorWritingEDI(1, "WriteFIISegment", "There is not stated enough bankinformation in this payment." & vbCrLf & vbCrLf & "Contact Your dealer.")
                Else
                    bAccountWritten = True
                End If
            Else
                ' Domestic payments under this flag only add bank data for GB, with a fixed SC:130
                ' suffix and the branch number unescaped. Other countries keep just qualifier and
                ' account.
                If sCountryCode = "GB" Then

                    If Not EmptyString((oPayment.BANK_BranchNo)) Then

                        ' Only the SortCode type is accepted; any other branch type reports an
                        ' error and leaves the segment as qualifier plus account.
                        If oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode Then
                            'UK uses Sortcode
                            sString = sString & "+:::" & oPayment.BANK_BranchNo & ":SC:130"
                            bAccountWritten = True
                        Else
                            ErrorWritingEDI(1, "WriteFIISegment", "Sortcode is mandatory for BACS-payments." & vbCrLf & vbCrLf & "Contact Your dealer.")
                        End If
                    Else
                        ErrorWritingEDI(1, "WriteFIISegment", "Sortcode is mandatory for BACS-payments." & vbCrLf & vbCrLf & "Contact Your dealer.")
                    End If

                End If
            End If
        End If
    End If

        ' The segment is written as built whenever an account or sufficient bank data set
        ' bAccountWritten.
        If bAccountWritten Then
            WriteSegment(sString, False)
        Else
            If bMandatory Then
                ' Otherwise a mandatory segment is still written after trailing '+' and ':' are
                ' stripped one character at a time. For example, 'FII+BF+' becomes 'FII+BF' and a
                ' bare 'FII+' becomes 'FII'. A non-mandatory unwritten segment is skipped.
                Do While Right(sString, 1) = "+" Or Right(sString, 1) = ":"
                    sString = Mid(sString, 1, Len(sString) - 1)
                Loop
                WriteSegment(sString, False)
            End If
        End If

    End Function

End Class
