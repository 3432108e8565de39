' Builds EDIFACT payment segments: FII for beneficiary, ordering and intermediary bank
' identification, FTX for free text, LIN for line numbers and MOA for amounts. The FII builders
' read the current payment from the shared oPayment field and the target bank from eReceivingBank,
' and escape free values with CheckForSeperators. Each builder passes its finished text to
' WriteSegment, except WriteFIISegmentCrossBorderStandard, which returns its segment for the
' caller to write. Bank identification is built element by element, and flags record whether a
' SWIFT code or branch code has already opened the current composite, so later parts know how many
' separators to pad. Option Compare Text makes string comparisons here, such as the country code
' tests, case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports valdeNia.BabelFiles

Partial Public Class CAppAdmExport

#Region "Private functions for Writing to file"

    ''' <summary>
    ''' Builds the beneficiary or ordering bank FII segment from oPayment and returns it without
    ''' writing it. Only iTypeOfInformation 0 adds content; any other value returns just "FII+". The
    ''' result depends on eReceivingBank for the SWIFT suffix and for the branch code qualifiers.
    ''' The bank name and address are always appended when present. ErrorWritingEDI is called when
    ''' the payment has no IBAN-like account, no SWIFT code and no bank name.
    ''' </summary>
    Private Function WriteFIISegmentCrossBorderStandard(ByVal iTypeOfInformation As Integer, ByVal bOutgoingPayment As Boolean, ByVal sCountryCode As String, Optional ByVal bDanskeBankOverforselFraKontoIUtland As Boolean = False, Optional ByVal bMandatory As Boolean = False, Optional ByVal bWriteCountryCode As Boolean = True) As String
        ' Paying bank belongs to the code
        ' The sCountryCode is in CrossBorderPayment the receivingcountry,
        '  for Norwegian receiving accounts the countrycode is "NO", and for Swedish "SE".
        ' For GIRO getaccounts the sCountryCode is empty

        Dim sSegment As String
        Dim sPartOfSegment As String
        Dim bBankCodesStated As Boolean
        Dim bBankCodesTruncStated As Boolean
        Dim bNoBankCodesStated As Boolean
        Dim bCountryCodeStated As Boolean
        Dim sNameAddressCombined As String
        Dim sAddressLine2 As String

        bBankCodesStated = False
        bBankCodesTruncStated = False
        bNoBankCodesStated = False
        sPartOfSegment = vbNullString
        bCountryCodeStated = False

        sSegment = "FII+"

        If iTypeOfInformation = 0 Then
            ' - Identifying information of the beneficiary bank
            'FII+BF+12345678901+NO:25:17+SKANAT2SOSLO+NO:155:99465120:SKANAT2SOSLO

            If bOutgoingPayment Then
                'Send to
                sSegment = sSegment & "BF+"
                'E_Account
            Else
                'Get from
                sSegment = sSegment & "OR+"
                'I_Account
            End If

            ' The account is escaped and placed directly after the party qualifier, so it becomes
            ' the first data element, as in "FII+BF+12345678901".
            If Not EmptyString(oPayment.E_Account) Then
                sSegment = sSegment & CheckForSeperators(oPayment.E_Account)
                bCountryCodeStated = True
            End If

            ' A TristateUseDefault result from IsIBANNumber counts as enough bank identification
            ' on its own, so the final check passes without a SWIFT code. DnBNOR_INPS is excluded
            ' and still needs a SWIFT code or a bank name.
            If IsIBANNumber(oPayment.E_Account, False, True, "") = Scripting.Tristate.TristateUseDefault Then
                If eReceivingBank <> BabelFiles.Bank.DnBNOR_INPS Then
                    bNoBankCodesStated = True
                End If
            End If

            ' The SWIFT code starts a new element with its qualifier suffix. Setting
            ' bBankCodesStated makes the branch number and the bank name continue this composite
            ' instead of opening a new one.
            If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                If eReceivingBank <> BabelFiles.Bank.DnBNOR_INPS Then
                    sSegment = sSegment & "+" & oPayment.BANK_SWIFTCode & ":25:17"
                Else
                    ' 25.07.2018 - New for DnBNOR_INPS -> always MEID + :25:5
                    sSegment = sSegment & "+" & oPayment.BANK_SWIFTCode & ":25:5"
                End If
                bBankCodesStated = True
                bNoBankCodesStated = True
            End If

            ' When a SWIFT code was written, the branch number continues the same composite.
            ' Otherwise a new element opens with three empty components. Example for ZenmeTro and
            ' Bankleitzahl: "+AAAABBCC:25:17:12345678:25:131" with a SWIFT code,
            ' "+:::12345678:25:131" without.
            If Not EmptyString(oPayment.BANK_BranchNo) Then
                If bBankCodesStated Then
                    'New 06.10.2011
                    sPartOfSegment = ":" & CheckForSeperators(oPayment.BANK_BranchNo) & ":"
                Else
                    'New 06.10.2011:
                    sPartOfSegment = "+:::" & CheckForSeperators(oPayment.BANK_BranchNo) & ":"
                End If
                ' The qualifier appended after the branch number depends on both the receiving
                ' bank and the branch type. Every case that sets bBankCodesTruncStated leaves the
                ' composite open, so the bank name that follows is joined with a single ":".
                Select Case eReceivingBank

                    Case BabelFiles.Bank.DnBNOR_INPS
                        Select Case oPayment.BANK_BranchType
                            Case BabelFiles.BankBranchType.Bankleitzahl
                                sSegment = sSegment & sPartOfSegment & "25:131"    'Suggested by Citibank
                                bBankCodesTruncStated = True
                            Case BabelFiles.BankBranchType.Bankleitzahl_Austria
                                sSegment = sSegment & sPartOfSegment & "25:137"    'Not certain
                                bBankCodesTruncStated = True
                            Case BabelFiles.BankBranchType.Chips
                                sSegment = sSegment & sPartOfSegment & "44:114"    'Suggested by Citibank
                                bBankCodesTruncStated = True
                            Case BabelFiles.BankBranchType.Fedwire
                                sSegment = sSegment & sPartOfSegment & "25:19"    'Suggested by ZenmeTro
                                bBankCodesTruncStated = True
                            Case BabelFiles.BankBranchType.US_ABA
                                sSegment = sSegment & sPartOfSegment & "25:114"    'Suggested by ZenmeTro
                                bBankCodesTruncStated = True
                            Case BabelFiles.BankBranchType.SortCode
                                sSegment = sSegment & sPartOfSegment & "154:133"        'Not suggested, not tested
                                bBankCodesTruncStated = True
                            ' For an unknown branch type, ":::" is appended without
                            ' sPartOfSegment, so the branch number itself is not written. The flag
                            ' is still set, so the bank name that follows starts with one ":".
                            Case Else
                                'Changed 06.11.2014
                                sSegment = sSegment & ":::"
                                bBankCodesTruncStated = True
                        End Select

                    ' ZenmeTro has no Case Else and no Chips entry, so other branch types add nothing
                    ' and leave bBankCodesTruncStated False.
                    Case BabelFiles.Bank.ZenmeTro
                        Select Case oPayment.BANK_BranchType
                            Case BabelFiles.BankBranchType.Bankleitzahl
                                sSegment = sSegment & sPartOfSegment & "25:131"    'Suggested by Citibank
                                bBankCodesTruncStated = True
                            Case BabelFiles.BankBranchType.Bankleitzahl_Austria
                                sSegment = sSegment & sPartOfSegment & "25:137"    'Not certain
                                bBankCodesTruncStated = True
                            Case BabelFiles.BankBranchType.Fedwire
                                sSegment = sSegment & sPartOfSegment & "25:19"    'Suggested by ZenmeTro
                                bBankCodesTruncStated = True
                            Case BabelFiles.BankBranchType.SortCode
                                sSegment = sSegment & sPartOfSegment & "154:133"        'Not suggested, not tested
                                bBankCodesTruncStated = True
                            Case BabelFiles.BankBranchType.US_ABA
                                sSegment = sSegment & sPartOfSegment & "25:114"    'Suggested by Citibank
                                bBankCodesTruncStated = True
                        End Select

                    Case Else
                        Select Case oPayment.BANK_BranchType
                            Case BabelFiles.BankBranchType.Bankleitzahl
                                sSegment = sSegment & sPartOfSegment & "BL:130"
                                bBankCodesTruncStated = True
                            Case BabelFiles.BankBranchType.Bankleitzahl_Austria
                                sSegment = sSegment & sPartOfSegment & "AT:130"
                                bBankCodesTruncStated = True
                            Case BabelFiles.BankBranchType.Chips
                                sSegment = sSegment & sPartOfSegment & "CP:130"
                                bBankCodesTruncStated = True
                            Case BabelFiles.BankBranchType.Fedwire
                                sSegment = sSegment & sPartOfSegment & "FW:130"
                                bBankCodesTruncStated = True
                            Case BabelFiles.BankBranchType.SortCode
                                sSegment = sSegment & sPartOfSegment & "SC:130"
                                bBankCodesTruncStated = True
                            Case Else
                                'Changed 06.11.2014
                                sSegment = sSegment & ":::"
                                bBankCodesTruncStated = True
                        End Select
                End Select
            End If

            ' The bank name block is reached even when an IBAN or SWIFT code was given. The
            ' separator prefix pads the composite to the name position. With a branch code it only
            ' needs ":". With only a SWIFT code it needs "::::". With neither, it opens a new
            ' element with "+::::".
            If Not EmptyString(oPayment.BANK_Name) Then
                ' FOR cross border direkte, name and address of the receiving bank sometimes must be included
                'Then the fifth Part of the FII-segment must be added
                'ex: " FII+BF+1441.13.121970+:156:5:+DAKONODE+12345678901:31:NO03ENEBAKK:PB 1601:FORUS:4846+NO"

                sPartOfSegment = vbNullString
                ' Example: after "+AAAABBCC:25:17" with no branch code, "::::" is appended, giving
                ' "+AAAABBCC:25:17::::BANKNAME ...".
                If bBankCodesTruncStated Then
                    sPartOfSegment = ":"
                ElseIf bBankCodesStated Then
                    sPartOfSegment = "::::"
                Else
                    sPartOfSegment = "+::::"
                End If

                'Fixed 06.11.2020: page 791
                sNameAddressCombined = CheckForSeperators(oPayment.BANK_Name) & " " & Trim$(CheckForSeperators(oPayment.BANK_Adr1)) & " " & Trim$(CheckForSeperators(oPayment.BANK_Adr2)) & " " & Trim$(CheckForSeperators(oPayment.BANK_Adr3))

                ' Name and the three address lines are joined with single spaces, so empty address
                ' parts leave runs of spaces; only the ends are trimmed. The text is split at 70
                ' characters. For a combined length of 100, characters 1 to 70 form the first part
                ' and 71 to 100 the second. For lengths over 140, only characters 71 to 140 are
                ' kept as the second part.
                If Len(sNameAddressCombined) > 70 Then
                    If Len(sNameAddressCombined) > 140 Then
                        sAddressLine2 = Trim$(Mid(sNameAddressCombined, 71, 70))
                    Else
                        sAddressLine2 = Trim$(Mid(sNameAddressCombined, 71))
                    End If

                    sNameAddressCombined = Trim$(Left$(sNameAddressCombined, 70))
                Else
                    sNameAddressCombined = Trim$(sNameAddressCombined)
                End If

                'Write: BankName, BankAdr1, BankAdr2, BankAdr3,
                sSegment = sSegment & sPartOfSegment & sNameAddressCombined
                ' The second part is a further component of the same composite, separated by ":".
                ' sAddressLine2 is assigned only when the combined text exceeds 70 characters.
                If Len(sAddressLine2) > 0 Then
                    sSegment = sSegment & ":" & sAddressLine2
                End If

                'F.EKS. OVERFØRSEL FRA SVERIGE TIL INDIA
                'FII+BF+SORT_KODE:SE:SAA0 KONTONUMMER: AVS

                If Not Len(oPayment.BANK_CountryCode) = 2 Or Not bWriteCountryCode Then
                    ' The country code is skipped unless BANK_CountryCode is exactly two
                    ' characters and bWriteCountryCode is True. The skip is silent only when an
                    ' IBAN-like account or a SWIFT code was already found; otherwise
                    ' ErrorWritingEDI reports it.
                    If bNoBankCodesStated Then
                        ' Always write country code when noBank codes stated

                    Else
                        'New error 02.02.2011 - The country code is mandatory for FII-segment when no bank codes are stated.
                        Call ErrorWritingEDI(1, "WriteFIISegment", "The banks countrycode is mandatory " & vbCrLf & "when no bankcodes are supplied." & vbCrLf & vbCrLf & "Contact Your dealer.")
                    End If
                Else
                    sSegment = sSegment & "+" & oPayment.BANK_CountryCode
                End If
                ' A bank name counts as sufficient identification, so the check below passes
                ' whenever BANK_Name is filled, even if the country code was missing.
                bNoBankCodesStated = True

            End If

            ' This is reached only with iTypeOfInformation 0. It fails when the account is not
            ' IBAN-like (or the bank is DnBNOR_INPS), and there is no SWIFT code and no bank name.
            ' A branch number alone never satisfies it.
            If Not bNoBankCodesStated Then
                'New error 02.02.2011
                Call ErrorWritingEDI(1, "WriteFIISegment", "There is not stated enough bankinformation in this payment." & vbCrLf & vbCrLf & "Contact Your dealer.")
            Else
                bCountryCodeStated = True
            End If

        End If

        ' The segment is returned unwritten. Because the flags are local, it must be written by
        ' the caller, and this result is the only output.
        Return sSegment

    End Function
    ''' <summary>
    ''' Builds and writes an FII segment for the beneficiary or ordering bank (iTypeOfInformation
    ''' 0), the customer's own account bank (1) or the intermediary bank (2), using the SWIFT
    ''' qualifier ":25:5" throughout. Unlike the standard variant, the segment is written here, and
    ''' whether it is written at all depends on bCountryCodeStated and bMandatory at the end. No
    ''' value is assigned to the Boolean result.
    ''' </summary>
    Private Function WriteFIISegmentSEB(ByRef iTypeOfInformation As Short, ByRef bOutgoingPayment As Boolean, ByRef sCountryCode As String, Optional ByRef bMandatory As Boolean = False, Optional ByRef bWriteCountryCode As Boolean = True) As Boolean

        Dim sSegment As String
        Dim bBankCodesStated, bNoBankCodesStated, bBankCodesTruncStated As Boolean, sPartOfSegment As String
        Dim bCountryCodeStated As Boolean
        Dim sNameAddressCombined As String
        Dim sAddressLine2 As String

        bBankCodesStated = False
        bBankCodesTruncStated = False
        bNoBankCodesStated = False
        sNameAddressCombined = ""
        sAddressLine2 = ""
        sPartOfSegment = ""
        bCountryCodeStated = False

        'IF NO BANKCODE STATED, WE WILL ONLY WRITE THE COUNTRYCODE.
        'VERY SELDOM, MAYBE NEVER, IN USE (THERE ARE NO OTHER COUNTRYCODES AVAILABLE)

        sSegment = "FII+"

        ' Type 0 has two paths. PayType "I" takes branch codes from BANK_BranchType and can add
        ' the bank name. Any other PayType derives branch qualifiers from the sCountryCode
        ' argument and never adds a name or raises an error.
        If iTypeOfInformation = 0 Then
            ' - Identifying information of the beneficiary bank
            'FII+BF+12345678901+NO:25:17+SKANAT2SOSLO+NO:155:99465120:SKANAT2SOSLO

            If bOutgoingPayment Then
                'Send to
                sSegment = sSegment & "BF+"
                'E_Account
            Else
                'Get from
                sSegment = sSegment & "OR+"
                'I_Account
            End If
            ' A non-empty E_Account alone is enough to have the segment written at the end,
            ' whatever bank codes follow.
            If Not EmptyString((oPayment.E_Account)) Then
                sSegment = sSegment & CheckForSeperators((oPayment.E_Account))
                bCountryCodeStated = True
            End If

            ' The "I" path accepts an IBAN-like account or a SWIFT code as enough identification.
            ' Branch types other than the five listed append nothing, including the branch number.
            If oPayment.PayType = "I" Then
                If IsIBANNumber((oPayment.E_Account), False, True, "") = Scripting.Tristate.TristateUseDefault Then
                    bNoBankCodesStated = True
                End If

                'Different from before 20.02.2014
                If Not EmptyString((oPayment.BANK_SWIFTCode)) Then
                    sSegment = sSegment & "+" & oPayment.BANK_SWIFTCode & ":25:5"
                    bBankCodesStated = True
                    bNoBankCodesStated = True
                End If

                ' Uses the same composite rule as the other FII builders: a branch number after a
                ' SWIFT code continues with ":", and without one it opens "+:::". The qualifiers
                ' here differ from the standard variant; for example, SortCode uses "25:133".
                If Not EmptyString((oPayment.BANK_BranchNo)) Then
                    If bBankCodesStated Then
                        sPartOfSegment = ":" & CheckForSeperators((oPayment.BANK_BranchNo)) & ":"
                    Else
                        sPartOfSegment = "+:::" & CheckForSeperators((oPayment.BANK_BranchNo)) & ":"
                    End If
                    Select Case oPayment.BANK_BranchType
                        Case BabelFiles.BankBranchType.Fedwire
                            sSegment = sSegment & sPartOfSegment & "25:114"
                            bBankCodesTruncStated = True
                        Case BabelFiles.BankBranchType.Chips
                            sSegment = sSegment & sPartOfSegment & "43:114"
                            bBankCodesTruncStated = True
                        Case BabelFiles.BankBranchType.Bankleitzahl
                            sSegment = sSegment & sPartOfSegment & "25:131"    'Added 24.03.2014 - Tested 08.11.2013
                            bBankCodesTruncStated = True
                        Case BabelFiles.BankBranchType.SortCode
                            sSegment = sSegment & sPartOfSegment & "25:133"    'Added 24.03.2014 - Tested 08.11.2013
                            bBankCodesTruncStated = True
                        Case BabelFiles.BankBranchType.Bankleitzahl_Austria
                            sSegment = sSegment & sPartOfSegment & "25:137"    'Added 24.03.2014 - Tested 08.11.2013
                            bBankCodesTruncStated = True
                    End Select
                End If
                ' The name block runs only when there is neither an IBAN-like account nor a SWIFT
                ' code. This differs from WriteFIISegmentCrossBorderStandard, where the name is
                ' added whenever present. The padding is six colons instead of four.
                If Not bNoBankCodesStated Then
                    If Not EmptyString((oPayment.BANK_Name)) Then

                        'FOR cross border standard, name and address of the receiving bank must be included always
                        'Then the fifth Part of the FII-segment must be added
                        'ex: " FII+BF+1441.13.121970+:156:5:+DAKONODE+12345678901:31:NO03ENEBAKK:PB 1601:FORUS:4846+NO"

                        sPartOfSegment = ""
                        ' With a branch code, one ":" continues the composite. Otherwise "+::::::"
                        ' opens a new element padded to the name position.
                        If bBankCodesTruncStated Then
                            sPartOfSegment = ":"
                        ElseIf bBankCodesStated Then
                            sPartOfSegment = "::::::"
                        Else
                            sPartOfSegment = "+::::::"
                        End If

                        'Write: BankName, BankAdr1, BankAdr2, BankAdr3,
                        sNameAddressCombined = CheckForSeperators((oPayment.BANK_Name)) & " " & Trim$(CheckForSeperators((oPayment.BANK_Adr1))) & " " & _
                                Trim$(CheckForSeperators((oPayment.BANK_Adr2))) & " " & Trim$(CheckForSeperators((oPayment.BANK_Adr3)))
                        ' Uses the same 70-character split as the standard variant. For example, a
                        ' 150-character combination yields characters 1 to 70 and 71 to 140, and
                        ' the last 10 are dropped.
                        If Len(sNameAddressCombined) > 70 Then
                            If Len(sNameAddressCombined) > 140 Then
                                sAddressLine2 = Trim$(Mid(sNameAddressCombined, 71, 70))
                            Else
                                sAddressLine2 = Trim$(Mid(sNameAddressCombined, 71))
                            End If

                            sNameAddressCombined = Trim$(Left$(sNameAddressCombined, 70))
                        Else
                            sNameAddressCombined = Trim$(sNameAddressCombined)
                        End If
                        sSegment = sSegment & sPartOfSegment & sNameAddressCombined
                        If Len(sAddressLine2) > 0 Then
                            sSegment = sSegment & ":" & sAddressLine2
                        End If
                        'F.EKS. OVERFØRSEL FRA SVERIGE TIL INDIA
                        'FII+BF+SORT_KODE:SE:SAA0 KONTONUMMER: AVS
                        If Not Len(oPayment.BANK_CountryCode) = 2 Or Not bWriteCountryCode Then
                            ' This block is entered only when bNoBankCodesStated was False, so
                            ' this test is always False here. A missing or unwanted country code
                            ' therefore always raises the ErrorWritingEDI message.
                            If bNoBankCodesStated Then
                                ' Always write country code when noBank codes stated
                            Else
                                Call ErrorWritingEDI(1, "WriteFIISegment", "The banks countrycode is mandatory " & vbCrLf & "when no bankcodes are supplied." & vbCrLf & vbCrLf & "Contact Your dealer.")

                            End If
                        Else
                            sSegment = sSegment & "+" & oPayment.BANK_CountryCode
                        End If
                        bNoBankCodesStated = True
                    End If
                End If
                ' Marks the segment for writing only when identification was found. If E_Account
                ' was empty and the check failed, the segment is written only when bMandatory is
                ' set.
                If Not bNoBankCodesStated Then
                    Call ErrorWritingEDI(1, "WriteFIISegment", "There is not stated enough bankinformation in this payment." & vbCrLf & vbCrLf & "Contact Your dealer.")
                Else
                    bCountryCodeStated = True
                End If
            Else
                ' In the non-"I" path the IBAN result is recorded, but no error follows from a
                ' lack of bank information.
                If IsIBANNumber((oPayment.E_Account), False, True, "") = Scripting.Tristate.TristateUseDefault Then
                    bNoBankCodesStated = True
                End If

                'Different from before 20.02.2014 - In accordance with information from Targo Commerzbank
                If Not EmptyString((oPayment.BANK_SWIFTCode)) Then    'Changed 20.02.2014
                    sSegment = sSegment & "+" & oPayment.BANK_SWIFTCode & ":25:5"
                    bBankCodesStated = True
                    bNoBankCodesStated = True
                End If

                ' Branch numbers are used only for these four receiving countries, and the
                ' qualifier comes from the country rather than the branch type. Because Option
                ' Compare Text is set, "de" matches as well.
                If sCountryCode = "DE" Or sCountryCode = "GB" Or sCountryCode = "US" Or sCountryCode = "AT" Then
                    If Not EmptyString((oPayment.BANK_BranchNo)) Then
                        If bBankCodesStated Then
                            sPartOfSegment = ":" & CheckForSeperators((oPayment.BANK_BranchNo)) & ":"
                        Else
                            sPartOfSegment = "+:::" & CheckForSeperators((oPayment.BANK_BranchNo)) & ":"
                        End If

                    ' For "US", only Fedwire and Chips append anything. Any other branch type
                    ' computes sPartOfSegment but leaves the segment unchanged.
                    Select Case sCountryCode
                        Case "DE"
                            sSegment = sSegment & sPartOfSegment & "25:131"
                            bBankCodesTruncStated = True
                        Case "GB"
                            sSegment = sSegment & sPartOfSegment & "25:133"
                            bBankCodesTruncStated = True
                        Case "US"
                            Select Case oPayment.BANK_BranchType
                                Case BabelFiles.BankBranchType.Fedwire
                                    sSegment = sSegment & sPartOfSegment & "25:114"
                                    bBankCodesTruncStated = True
                                Case BabelFiles.BankBranchType.Chips
                                    sSegment = sSegment & sPartOfSegment & "43:114"
                                    bBankCodesTruncStated = True
                            End Select
                        Case "AT"
                            sSegment = sSegment & sPartOfSegment & "25:137"
                            bBankCodesTruncStated = True
                        Case Else
                    End Select
                    End If

                Else
                    ' Other countries get fixed code components with no branch number taken from
                    ' the payment. After a SWIFT code they continue the composite; otherwise they
                    ' open a new element with padding. Example for SE without SWIFT:
                    ' "FII+BF+123+:::9900:157:118".
                    Select Case sCountryCode
                        Case "SE"
                            If bBankCodesStated Then
                                sSegment = sSegment & ":9900:157:118"
                            Else
                                sSegment = sSegment & "+:::9900:157:118"
                            End If
                            bBankCodesTruncStated = True
                        ' For "NO" nothing is appended, and the flag is set only for consistency
                        ' with the other cases.
                        Case "NO"
                            bBankCodesTruncStated = True
                        Case "FI"
                            If bBankCodesStated Then
                                sSegment = sSegment & "::157:125"
                            Else
                                sSegment = sSegment & "+::::157:125"
                            End If
                            bBankCodesTruncStated = True
                        Case "DK"
                            If bBankCodesStated Then
                                sSegment = sSegment & "::157:130"
                            Else
                                sSegment = sSegment & "+::::157:130"
                            End If
                            bBankCodesTruncStated = True
                    End Select
                End If
            End If

        ElseIf iTypeOfInformation = 1 Then
            ' - Paying customers Bank
            'BF+12345471:130'
            If bOutgoingPayment Then
                ' Paying Bank
                sSegment = sSegment & "OR+"
            Else
                ' Receiving Bank
                sSegment = sSegment & "BF+"
            End If
            ' The customer's account is appended without CheckForSeperators. A non-empty account
            ' guarantees that the segment is written.
            If Not EmptyString((oPayment.I_Account)) Then
                sSegment = sSegment & oPayment.I_Account
                bCountryCodeStated = True
            End If
            ' The "++" leaves an empty element between the account and the country. Example:
            ' account "12345" and country "NO" give "FII+OR+12345++NO". A country code alone does
            ' not set bCountryCodeStated.
            If Len(sCountryCode) > 0 And bWriteCountryCode Then
                sSegment = sSegment & "++" & sCountryCode
            End If
        ElseIf iTypeOfInformation = 2 Then

            'Different FII-code by Miderel for ITL, should be included also.
            'Not seen before 11.08.2006

            ' - Intermediary Bank
            If bOutgoingPayment Then
                ' The intermediary bank uses "I1" for both directions.
                sSegment = sSegment & "I1+"
            Else
                sSegment = sSegment & "I1+"
            End If
            ' No account is written for the intermediary, so the SWIFT code lands in the third
            ' element after an empty second one: "FII+I1++AAAABBCC:25:5".
            If Not EmptyString((oPayment.BANK_SWIFTCodeCorrBank)) Then
                sSegment = sSegment & "+" & oPayment.BANK_SWIFTCodeCorrBank & ":25:5"
                bBankCodesStated = True
                bNoBankCodesStated = True
            End If
            If Not EmptyString((oPayment.BANK_BranchNoCorrBank)) Then
                If bBankCodesStated Then
                    sPartOfSegment = ":" & CheckForSeperators((oPayment.BANK_BranchNoCorrBank)) & ":"
                Else
                    sPartOfSegment = "+:::" & CheckForSeperators((oPayment.BANK_BranchNoCorrBank)) & ":"
                End If
                Select Case oPayment.BANK_BranchTypeCorrBank
                    Case BabelFiles.BankBranchType.Fedwire
                        sSegment = sSegment & sPartOfSegment & "25:114"
                        bBankCodesTruncStated = True
                    Case BabelFiles.BankBranchType.Chips
                        sSegment = sSegment & sPartOfSegment & "43:114"
                        bBankCodesTruncStated = True

                    Case BabelFiles.BankBranchType.Bankleitzahl
                        sSegment = sSegment & sPartOfSegment & "25:131"    'Added 24.03.2014 - Tested 08.11.2013
                        bBankCodesTruncStated = True
                    Case BabelFiles.BankBranchType.SortCode
                        sSegment = sSegment & sPartOfSegment & "25:133"    'Added 24.03.2014 - Tested 08.11.2013
                        bBankCodesTruncStated = True
                    Case BabelFiles.BankBranchType.Bankleitzahl_Austria
                        sSegment = sSegment & sPartOfSegment & "25:137"    'Added 24.03.2014 - Tested 08.11.2013
                        bBankCodesTruncStated = True
                End Select
            End If
            If Not bNoBankCodesStated Then
                If Not EmptyString((oPayment.BANK_NameAddressCorrBank1)) Then
                    sPartOfSegment = ""
                    If bBankCodesTruncStated Then
                        sPartOfSegment = ":"
                    ElseIf bBankCodesStated Then
                        sPartOfSegment = "::::::"
                    Else
                        sPartOfSegment = "+::::::"
                    End If

                    'Write BankName, BankAdr1, BankAdr2, BankAdr3,
                    sNameAddressCombined = CheckForSeperators((oPayment.BANK_NameAddressCorrBank1)) & " " & Trim$(CheckForSeperators((oPayment.BANK_NameAddressCorrBank2))) & " " & _
                                Trim$(CheckForSeperators((oPayment.BANK_NameAddressCorrBank3))) & " " & Trim$(CheckForSeperators((oPayment.BANK_NameAddressCorrBank4)))
                    ' Uses the same split as type 0: up to 70 characters in the first component,
                    ' and characters 71 to 140 in a second component after ":".
                    If Len(sNameAddressCombined) > 70 Then
                        If Len(sNameAddressCombined) > 140 Then
                            sAddressLine2 = Trim$(Mid(sNameAddressCombined, 71, 70))
                        Else
                            sAddressLine2 = Trim$(Mid(sNameAddressCombined, 71))
                        End If

                        sNameAddressCombined = Trim$(Left$(sNameAddressCombined, 70))
                    Else
                        sNameAddressCombined = Trim$(sNameAddressCombined)
                    End If
                    'Write: BankName, BankAdr1, BankAdr2, BankAdr3,
                    sSegment = sSegment & sPartOfSegment & sNameAddressCombined
                    If Len(sAddressLine2) > 0 Then
                        sSegment = sSegment & ":" & sAddressLine2
                    End If

                    'F.EKS. OVERFØRSEL FRA SVERIGE TIL INDIA
                    'FII+BF+SORT_KODE:SE:SAA0 KONTONUMMER: AVS
                    If Not Len(oPayment.BANK_CountryCode) = 2 Or Not bWriteCountryCode Then
                        ' For the intermediary bank, a missing country code is skipped silently in
                        ' both branches, with no error, unlike type 0.
                        If bNoBankCodesStated Then
                            ' Always write country code when noBank codes stated
                        Else

                        End If
                    Else
                        sSegment = sSegment & "+" & oPayment.BANK_CountryCode
                    End If
                    bNoBankCodesStated = True
                End If
            End If
            ' Both branches set the flag, so a type 2 segment is always written, even if it holds
            ' only "FII+I1+".
            If Not bNoBankCodesStated Then
                bCountryCodeStated = True
            Else
                bCountryCodeStated = True
            End If
        End If

        ' The segment is written when bCountryCodeStated is True. Otherwise it is written only
        ' when bMandatory is set, after trailing separators have been removed.
        If bCountryCodeStated Then
            ' FII-segment shall always be written
            WriteSegment(sSegment, False)
        Else
            If bMandatory Then
                ' Strips trailing "+" and ":" until a data character ends the segment. Example:
                ' type 1 with no account and no country gives "FII+OR+", which becomes "FII+OR".
                ' The loop stops at the latest at "FII", so it never empties the string.
                Do Until Right(sSegment, 1) <> "+" And Right(sSegment, 1) <> ":"
                    sSegment = Mid(sSegment, 1, Len(sSegment) - 1)
                Loop
                WriteSegment(sSegment, False)
            End If
        End If

    End Function
    ''' <summary>
    ''' Splits sText into pieces of iTextLength characters (default 70) and writes them as FTX
    ''' segments of up to five colon-separated text components each, all carrying the same qualifier
    ''' and code. At most five segments are produced; any text beyond 25 pieces is not written. For
    ''' DnBNOR_INPS, each piece is right-trimmed after escaping.
    ''' </summary>
    Private Function WriteFTXSegment(ByVal sQualifier As String, ByVal sText As String, Optional ByVal sCode As String = Nothing, Optional ByVal iTextLength As Integer = 70) As Boolean
        Dim sSegment As String
        Dim iLoopCounter, iSegmentCounter As Long

        'iLoopCounter says how many text elements are written to the current segment

        iSegmentCounter = 0
        iLoopCounter = 0

        ' Each pass consumes one piece of sText. When a piece is shorter than iTextLength, sText
        ' is cleared and the loop ends.
        Do While Len(sText) > 0 And Not EmptyString(sText)
            If iLoopCounter = 0 Then
                'First round in a segment
                sSegment = "FTX+" & sQualifier & "++" & Trim$(sCode) & "+"

                ' The first piece opens a segment "FTX+qualifier++code+text". An empty element
                ' sits between the qualifier and the code, and a code of Nothing trims to an empty
                ' string, giving "FTX+AAA+++text".
                If Len(sText) > iTextLength Then
                    If eReceivingBank = BabelFiles.Bank.DnBNOR_INPS Then
                        ' 06.08.2018 - Right trimmed
                        sSegment = sSegment & RTrim$(CheckForSeperators(Left$(sText, iTextLength)))
                    Else
                        sSegment = sSegment & CheckForSeperators(Left$(sText, iTextLength))
                    End If
                    ' Pieces are cut from the raw text before escaping. With a length of 70, a
                    ' 400-character text yields pieces of 70, 70, 70, 70, 70 and 50.
                    sText = Mid(sText, iTextLength + 1)
                Else
                    If eReceivingBank = BabelFiles.Bank.DnBNOR_INPS Then
                        ' 06.08.2018
                        sSegment = sSegment & RTrim$(CheckForSeperators(sText))
                    Else
                        sSegment = sSegment & CheckForSeperators(sText)
                    End If
                    sText = vbNullString
                End If

                iLoopCounter = 1
            Else
                If Len(sText) > iTextLength Then
                    If eReceivingBank = BabelFiles.Bank.DnBNOR_INPS Then
                        ' 06.08.2018
                        sSegment = sSegment & ":" & RTrim$(CheckForSeperators(Left$(sText, iTextLength)))
                    Else
                        sSegment = sSegment & ":" & CheckForSeperators(Left$(sText, iTextLength))
                    End If
                    sText = Mid(sText, iTextLength + 1)
                Else
                    If eReceivingBank = BabelFiles.Bank.DnBNOR_INPS Then
                        ' 06.08.2018
                        sSegment = sSegment & ":" & RTrim$(CheckForSeperators(sText))
                    Else
                        sSegment = sSegment & ":" & CheckForSeperators(sText)
                    End If
                    sText = vbNullString
                End If
                iLoopCounter = iLoopCounter + 1
                ' On the fifth component the segment is full. Tracing 400 characters: the first
                ' five pieces (350 characters) are written here, and the last 50 start a new
                ' segment that is written after the loop.
                If iLoopCounter = 5 Then
                    'Up to 5 text-elements, string seperated from :
                    If iSegmentCounter = 4 Then
                        ' The fifth full segment (iSegmentCounter 4) ends the loop. The post-loop
                        ' write below sends it, and any remaining text is discarded.
                        Exit Do
                    Else
                        'Write segment
                        WriteSegment(sSegment, False)
                        'Set counting variables to 0 again
                        sSegment = vbNullString
                        iSegmentCounter = iSegmentCounter + 1
                        ' Clearing sSegment stops the final write from sending the segment again.
                        ' For example, exactly 350 characters produce one segment written here and
                        ' nothing after the loop.
                        iLoopCounter = 0
                    End If
                Else
                    'Concatenate data in this sSegment
                End If
            End If
        Loop

        ' Writes the last partly filled segment, which holds fewer than five components, or the
        ' fifth full segment when the loop exits at the limit.
        If Not EmptyString(sSegment) Then
            WriteSegment(sSegment, False)
        End If

    End Function
    ''' <summary>
    ''' Writes the next LIN segment, numbered from the shared lLINCounter field, so line numbers
    ''' keep rising across calls until something else resets the counter.
    ''' </summary>
    Private Function WriteLINSegment() As Boolean

        Dim sSegment As String
        ' The counter is incremented before use, so a counter at 0 produces "LIN+1". Trim$ removes
        ' the leading space that Str$ puts before positive numbers.
        lLINCounter = lLINCounter + 1

        sSegment = "LIN+" & Trim$(Str$(lLINCounter))

        WriteSegment(sSegment, False)

    End Function
    ''' <summary>
    ''' Writes "MOA+qualifier:amount", with ":currency" added when sCurrency is not empty. The
    ''' amount text comes from ConvertFromAmountToString using the class decimal separator
    ''' sDecimalSep.
    ''' </summary>
    Private Function WriteMOASegment(ByRef sQualifier As String, ByRef nAmount As Double, ByRef sCurrency As String, Optional ByRef bTruncateDecimals As Boolean = False) As Boolean
        Dim sSegment As String
        Dim sAmount As String

        sSegment = "MOA+" & sQualifier & ":"

        ' The amount is formatted with the export's decimal separator, so the truncation checks
        ' below compare against sDecimalSep rather than a fixed character.
        sAmount = ConvertFromAmountToString(nAmount, "", sDecimalSep)

        ' Trim of decimals if .00
        ' Changed 20.10.2022
        If bTruncateDecimals Then
            ' With truncation, a whole amount loses its decimals: "1234,00" becomes "1234". A
            ' single trailing zero is dropped: "1234,50" becomes "1234,5". Only one zero is
            ' removed per call.
            If Right(sAmount, 3) = sDecimalSep & "00" Then
                sAmount = Left(sAmount, Len(sAmount) - 3)
            ElseIf Right(sAmount, 1) = "0" Then
                sAmount = Left(sAmount, Len(sAmount) - 1)
            End If
        End If

        sSegment = sSegment & sAmount
        ' The currency is an optional second component. For example, sQualifier "9", an amount of
        ' 1234,5 and "NOK" give "MOA+9:1234,5:NOK".
        If Len(sCurrency) > 0 Then
            sSegment = sSegment & ":" & sCurrency
        End If
        WriteSegment(sSegment, False)

    End Function

#End Region

End Class
