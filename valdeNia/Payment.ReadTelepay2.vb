' Reads one payment from a Telepay or Telepay+ payment file, starting from the record already held
' in sImportLineBuffer and returning the first record that belongs to the next payment. Header
' records fill the payment's own fields: BETFOR01 with its BETFOR02 and BETFOR03 follow-ups for
' international payments, and BETFOR21 or BETFOR22 for domestic ones. Each invoice record goes to
' a new Invoice from oInvoices, and that Invoice's Import returns the next unread line. Three
' flags, reset on every pass, steer the loop: bNewPayment runs the profile account check,
' bReadNextRecord pulls one more record, and bNewInvoice creates and imports an invoice. oCargo
' carries shared values such as RejectsExists, REF and the payer account, and Option Compare Text
' makes every string comparison here case-insensitive, including record types and flag letters.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles
Imports System.Linq
Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Export.Pdf
Imports System.IO

Partial Public Class Payment

    ''' <summary>
    ''' TelepayType "+" selects the Telepay+ layout and ReadTelepayPlusRecord; Nothing or any other
    ''' value means TELEPAY2. In VB string comparisons a Nothing string equals "", so TelepayType
    ''' &lt;&gt; "+" is True for the default. The returned string is the buffer left after this
    ''' payment, and the caller uses it as the first record of the next payment.
    ''' </summary>
    Private Function ReadTelepay2File(Optional ByVal TelepayType As String = Nothing) As String
        Dim oInvoice As Invoice

        ' bNewPayment, bNewInvoice and bReadNextRecord are cleared at the top of every pass. Each
        ' Case sets them so that the common tail of the loop knows whether to check the account,
        ' read ahead, or import an invoice.
        Dim bNewPayment As Boolean
        Dim bNewInvoice As Boolean
        Dim bFirstInvoice As Boolean
        Dim bReadNextRecord As Boolean
        Dim x As String
        Dim nStatusCode As Integer
        ' Set per invoice from the record being imported; when True after import it downgrades the
        ' payment to pay type D with pay code 301.
        Dim bWriteManual As Boolean = False

        '22.06.05 changed treatment of currency for ZenmeTro 6019-version
        sMON_LocalCurrency = "NOK"

        ' While this is False, header records (BETFOR01, 21, 22) are read as this payment's
        ' header. Once an invoice has been imported it becomes True, and the next header ends the
        ' loop so that header is left in the buffer for the following call.
        bFirstInvoice = False
        If TelepayType = "+" Then
            sFormatType = "TELEPAY+"
        Else
            sFormatType = "TELEPAY2"
        End If


        ' The loop ends only through Exit Do: on a header after the first invoice, on BETFOR99, on
        ' an unrecognised record, or when the stream is exhausted.
        Do While True
            bNewPayment = False
            bNewInvoice = False
            bReadNextRecord = False
            ' Mid is 1-based, so the record type sits in characters 41 to 48 of every record.
            Select Case Mid(sImportLineBuffer, 41, 8)

                Case "BETFOR01"
                    If bFirstInvoice Then
                        Exit Do
                    End If

                    ' Status is two characters at 4-5; "00" with an "R" at position 8 is promoted
                    ' to "01". For example, "00" plus "R" gives sStatusCode "01" and nStatusCode
                    ' 1, while "05" gives 5 and marks rejects below.
                    sStatusCode = Mid(sImportLineBuffer, 4, 2)
                    If sStatusCode = "00" Then
                        If Mid(sImportLineBuffer, 8, 1) = "R" Then
                            sStatusCode = "01"
                        End If
                    End If
                    nStatusCode = CInt(Val(sStatusCode))

                    'Setting sPayCode to 150 means "EgenBetaling"
                    'Setting sPayCode to 175 means "EgenBetaling med valuteringsdato"
                    sPayCode = CStr(150)

                    ' Any status above 2 flags oCargo.RejectsExists; it is cleared again only in
                    ' the BETFOR02/03 branches when StatusCode is 0.
                    If Val(sStatusCode) > 2 Then
                        oCargo.RejectsExists = True
                    End If
                    '04.12.2009 - new test, same for ZenmeTro 80 and ZenmeTro 90-files
                    If Mid(sImportLineBuffer, 264, 1) = "S" Then
                        ' bCancel is never reset inside this method, so once set it applies to
                        ' every invoice created for the rest of this call.
                        bCancel = True
                    End If
                    ' The payment date is YYMMDD at 81-86 with "20" prefixed to the year, so year
                    ' digits "XX" become 20XX. CInt throws if these positions are not numeric.
                    dDate_Payment = DateSerial(CInt("20" & Mid(sImportLineBuffer, 81, 2)), CInt(Mid(sImportLineBuffer, 83, 2)), CInt(Mid(sImportLineBuffer, 85, 2)))
                    If sStatusCode = "02" Then
                        ' The transferred amount is only known for status 02, and it is read as
                        ' given from 16 characters at 231.
                        nMON_TransferredAmount = Val(Mid(sImportLineBuffer, 231, 16))
                        bAmountSetTransferred = True
                    End If
                    ' Transfer currency comes from 117-119, falling back to 120-122 when blank;
                    ' invoice currency below always comes from 120-122.
                    If Mid(sImportLineBuffer, 117, 3) <> "   " Then
                        sMON_TransferCurrency = Mid(sImportLineBuffer, 117, 3)
                    Else
                        sMON_TransferCurrency = Mid(sImportLineBuffer, 120, 3)
                    End If
                    sREF_Own = Mid(sImportLineBuffer, 87, 30)
                    ' The payment ID and the first bank reference are both the same six characters
                    ' at 75-80.
                    sPayment_ID = Mid(sImportLineBuffer, 75, 6)
                    sREF_Bank1 = Mid(sImportLineBuffer, 75, 6)
                    ' The value date is taken only when the field is neither "000000" nor five
                    ' leading spaces; otherwise dDATE_Value keeps whatever it held before.
                    If Mid(sImportLineBuffer, 266, 6) <> "000000" And Mid(sImportLineBuffer, 266, 5) <> Space(5) Then
                        dDATE_Value = DateSerial(CInt("20" & Mid(sImportLineBuffer, 266, 2)), CInt(Mid(sImportLineBuffer, 268, 2)), CInt(Mid(sImportLineBuffer, 270, 2)))
                    End If
                    ' A "J" at position 159 marks priority and replaces the default pay code 150
                    ' with 175.
                    If Mid(sImportLineBuffer, 159, 1) = "J" Then
                        bPriority = True
                        sPayCode = CStr(175)
                    End If
                    sI_Client = Mid(sImportLineBuffer, 247, 5)

                    ' Cheque flag at 182: "1" sends to the receiver, "2" to the payer, and blank
                    ' or any other value means no cheque.
                    Select Case Mid(sImportLineBuffer, 182, 1)
                        Case " "
                            eCheque = BabelFiles.ChequeType.noCheque
                        Case "2"
                            eCheque = BabelFiles.ChequeType.SendToPayer
                        Case "1"
                            eCheque = BabelFiles.ChequeType.SendToReceiver
                        Case Else
                            eCheque = BabelFiles.ChequeType.noCheque
                    End Select

                    sPayType = "I"

                    '03.08.06 - Added next IF-test
                    If Mid(sImportLineBuffer, 6, 4) = "TBIO" Then
                        bPayTypeSetInImport = False
                    Else
                        bPayTypeSetInImport = True
                    End If

                    'If Telepay+, take accounts later !!!
                    If (TelepayType <> "+" And iImportFormat <> valdeNia.BabelFiles.FileType.Telepay2) Then
                        sI_Account = Trim$(Mid$(sImportLineBuffer, 60, 11))
                    End If
                    sREF_Bank2 = Mid(sImportLineBuffer, 252, 6)

                    nMON_AccountAmount = Val(Mid(sImportLineBuffer, 215, 16))

                    sMON_InvoiceCurrency = Mid(sImportLineBuffer, 120, 3)

                    ' Rates are built as "integer part.decimal part" before Val. For example
                    ' "0008" at 191 and "12345678" at 195 give 8.12345678.
                    nMON_AccountExchRate = Val(Mid(sImportLineBuffer, 191, 4) & "." & Mid(sImportLineBuffer, 195, 8))
                    nMON_LocalExchRate = Val(Mid(sImportLineBuffer, 281, 4) & "." & Mid(sImportLineBuffer, 285, 8))
                    ' When both rates come out equal and the transfer currency is not NOK, the
                    ' account rate is replaced by FindValutaUnit for that currency and the account
                    ' currency is set to the transfer currency.
                    If nMON_AccountExchRate = nMON_LocalExchRate And sMON_TransferCurrency <> "NOK" Then
                        nMON_AccountExchRate = FindValutaUnit(sMON_TransferCurrency, 1)
                        sMON_AccountCurrency = sMON_TransferCurrency
                    End If
                    nMON_ChargesAmount = Val(Mid(sImportLineBuffer, 272, 9))
                    ' These charge flags are only ever moved in one direction here: BEN clears
                    ' ChargeMeDomestic and OUR sets ChargeMeAbroad, and other values leave the
                    ' previous setting.
                    If Mid(sImportLineBuffer, 126, 3) = "BEN" Then
                        bMON_ChargeMeDomestic = False
                    End If
                    If Mid(sImportLineBuffer, 123, 3) = "OUR" Then
                        bMON_ChargeMeAbroad = True
                    End If
                    ' The agreed rate uses 4+4 digits, so "0010" and "5000" give 10.5; the forward
                    ' rate at 174 and 178 is built the same way.
                    nERA_ExchRateAgreed = Val(Mid(sImportLineBuffer, 160, 4) & "." & Mid(sImportLineBuffer, 164, 4))
                    sERA_DealMadeWith = Mid(sImportLineBuffer, 258, 6)
                    nFRW_ForwardContractRate = Val(Mid(sImportLineBuffer, 174, 4) & "." & Mid(sImportLineBuffer, 178, 4))
                    sFRW_ForwardContractNo = Mid(sImportLineBuffer, 168, 6)
                    ' A blank 30-character notification field leaves all notification members
                    ' untouched. Otherwise a PHONE, TELEX or OTHER prefix picks the type and the
                    ' following 25 characters, and free text is kept as a message to the bank.
                    If Trim$(Mid$(sImportLineBuffer, 129, 30)) = vbNullString Then
                        'Do nothing
                    Else
                        Select Case Mid(sImportLineBuffer, 129, 5)
                            Case "PHONE"
                                sNOTI_NotificationType = "PHONE"
                                sNOTI_NotificationIdent = Mid(sImportLineBuffer, 134, 25)
                            Case "TELEX"
                                sNOTI_NotificationType = "TELEX"
                                sNOTI_NotificationIdent = Mid(sImportLineBuffer, 134, 25)
                            Case "OTHER"
                                sNOTI_NotificationType = "OTHER"
                                sNOTI_NotificationMessageToBank = Mid(sImportLineBuffer, 134, 25)
                            Case Else
                                sNOTI_NotificationType = vbNullString
                                sNOTI_NotificationMessageToBank = Mid(sImportLineBuffer, 129, 25)
                                '/REC/KONCERN is used to inform that it's an internal deposit or
                                '   transfer of money. It is OKAY for a Company to make internal
                                '   payments to own bank account
                                If Trim(sNOTI_NotificationMessageToBank) = "/REC/KONCERN" Then
                                    bToOwnAccount = True
                                End If
                        End Select
                        ' The notification party starts at 2 only when a notification was present;
                        ' a telex or fax advice in BETFOR03 then adds one to it.
                        iNOTI_NotificationParty = 2
                    End If

                    ' Telepay+ records carry extra fields from position 336 onward. The payer
                    ' account from 347 is assigned even when blank, and the own reference falls
                    ' back to 604 only if 87-116 was empty.
                    If TelepayType = "+" Then

                        '15.12.2009 - Corrected length of swiftcode from 8 to 11
                        sBANK_I_SWIFTCode = Mid$(sImportLineBuffer, 336, 11)
                        sI_Account = Trim$(Mid$(sImportLineBuffer, 347, 35))
                        If EmptyString(sI_Account) Then
                        End If
                        sUltimateI_Name = Mid$(sImportLineBuffer, 400, 35)
                        sREF_EndToEnd = Mid$(sImportLineBuffer, 532, 35)

                        oCargo.REF = Mid(sImportLineBuffer, 567, 35)
                        If EmptyString(sREF_Own) Then
                            sREF_Own = Mid$(sImportLineBuffer, 604, 35)
                        End If

                        sCategoryPurposeCode = Mid$(sImportLineBuffer, 642, 4)
                        sPurposeCode = Mid$(sImportLineBuffer, 646, 4)

                    End If

                    'READ NEXT RECORD NOW - BETFOR02 - payee and bank information
                    If oCargo.Special = "LINE80" Then
                        sImportLineBuffer = ReadTelepayRecord(oFile, True)
                    Else
                        If TelepayType = "+" Then
                            sImportLineBuffer = ReadTelepayPlusRecord(oFile)
                        Else
                            sImportLineBuffer = ReadTelepayRecord(oFile, False)
                        End If
                    End If

                    'The next IF test is to AVOID reading an EXTRA record, IF we are reading RETURNfiles
                    If Not (Val(StatusCode) > 2 And oCargo.Bank = BabelFiles.Bank.ZenmeTro And Mid(sImportLineBuffer, 41, 8) = "BETFOR01") Then

                        If Mid$(sImportLineBuffer, 41, 8) = "BETFOR02" Then

                            ' StatusCode, unlike sStatusCode, is not assigned in this method. When
                            ' it is 0 the status is taken from this record and the reject flag is
                            ' cleared; the same step recurs for BETFOR03.
                            If Val(StatusCode) = 0 Then
                                ' Status code delivered in BETFOR01-line
                                sStatusCode = Mid$(sImportLineBuffer, 4, 2)
                                oCargo.RejectsExists = False
                            End If

                            'Alternative payer account number
                            x = Trim(Mid(sImportLineBuffer, 260, 35))
                            ' The alternative payer account at 260 replaces sI_Account only when
                            ' its trimmed length exceeds 5 characters.
                            If Len(x) > 5 Then
                                sI_Account = x
                            End If

                            ' For RALNOFEN a TBIO record takes the account from 245, which
                            ' overrides the one from 260.
                            If oCargo.Special = "RALNOFEN" Then

                                'Reads the correct account number in BETFOR02
                                If Mid(sImportLineBuffer, 6, 4) = "TBIO" Then
                                    sI_Account = Trim$(Mid$(sImportLineBuffer, 245, 35))
                                End If

                            End If

                            ' Any non-blank beneficiary bank SWIFT code sets the branch type to
                            ' SWIFT; a branch-number prefix below can then override that type.
                            sBANK_SWIFTCode = Trim$(Mid$(sImportLineBuffer, 81, 11))
                            If Not EmptyString(sBANK_SWIFTCode) Then
                                eBANK_BranchType = BabelFiles.BankBranchType.SWIFT
                            End If

                            ' The branch number comes from 245-259 with all slashes removed. If
                            ' that is empty and the bank name field starts with "//", the branch
                            ' number is read from 94 instead.
                            sBANK_BranchNo = Trim$(Mid$(sImportLineBuffer, 245, 15))
                            sBANK_BranchNo = Replace(sBANK_BranchNo, "/", "")
                            sBANK_CountryCode = Mid$(sImportLineBuffer, 243, 2)
                            If Len(sBANK_BranchNo) = 0 And Mid$(sImportLineBuffer, 92, 2) = "//" Then
                                sBANK_BranchNo = Trim$(Mid$(sImportLineBuffer, 94, 33))
                            ElseIf oCargo.Special = "RALNOFEN" Then
                                ' For this oCargo.Special value, a "BLZ" bank field with a DE
                                ' SWIFT code (country at characters 5-6) is prefixed "BL" so that
                                ' the classification below strips the prefix and sets
                                ' Bankleitzahl.
                                If Mid$(sImportLineBuffer, 92, 3) = "BLZ" Then
                                    If Mid(sBANK_SWIFTCode, 5, 2) = "DE" Then
                                        'Bankleitzahl for German banks
                                        sBANK_BranchNo = "BL" & Trim(Mid$(sImportLineBuffer, 95, 32))
                                    End If
                                End If
                            End If

                            ' A two-letter prefix picks the branch type and is stripped:
                            ' "SC123456" becomes SortCode "123456", and "FW123456789" becomes
                            ' Fedwire "123456789".
                            If Len(sBANK_BranchNo) > 0 Then
                                Select Case Left$(sBANK_BranchNo, 2)
                                    Case "FW"
                                        eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                                        sBANK_BranchNo = Mid$(sBANK_BranchNo, 3)
                                    Case "SC"
                                        eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                                        sBANK_BranchNo = Mid$(sBANK_BranchNo, 3)
                                    Case "BL"
                                        sBANK_BranchNo = Mid$(sBANK_BranchNo, 3)
                                        eBANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl
                                    Case "CH"
                                        sBANK_BranchNo = Mid$(sBANK_BranchNo, 3)
                                        eBANK_BranchType = BabelFiles.BankBranchType.Chips
                                    Case "CC"
                                        'New 02.02.2018
                                        sBANK_BranchNo = Mid$(sBANK_BranchNo, 3)
                                        eBANK_BranchType = BabelFiles.BankBranchType.CC
                                    Case "AT"
                                        ' An "AT" prefix means Austrian Bankleitzahl only when the
                                        ' bank country is AT; with any other country it is treated
                                        ' as MEPS. The prefix is stripped in both cases.
                                        If sBANK_CountryCode = "AT" Then
                                            sBANK_BranchNo = Mid$(sBANK_BranchNo, 3)
                                            eBANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl_Austria
                                        Else
                                            sBANK_BranchNo = Mid$(sBANK_BranchNo, 3)
                                            eBANK_BranchType = BabelFiles.BankBranchType.MEPS
                                        End If
                                    Case "ZA"
                                        eBANK_BranchType = BabelFiles.BankBranchType.ZASortCode
                                        sBANK_BranchNo = Mid$(sBANK_BranchNo, 3)
                                    Case "AU"
                                        eBANK_BranchType = BabelFiles.BankBranchType.BSB
                                        sBANK_BranchNo = Mid$(sBANK_BranchNo, 3)
                                    ' Without a known prefix the number is kept whole and typed by
                                    ' bank country (US Fedwire, GB SortCode, AU CC). Other
                                    ' countries keep the type set from the SWIFT step, or none.
                                    Case Else
                                        If sBANK_CountryCode = "US" Then
                                            eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                                        End If
                                        If sBANK_CountryCode = "GB" Then
                                            eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                                        End If
                                        If sBANK_CountryCode = "AU" Then
                                            eBANK_BranchType = BabelFiles.BankBranchType.CC
                                        End If

                                End Select

                            Else
                                ' An empty branch number is normalised to vbNullString so later
                                ' EmptyString tests behave alike.
                                sBANK_BranchNo = vbNullString
                            End If
                            sBANK_Name = Trim$(Mid$(sImportLineBuffer, 92, 35))
                            sBANK_Adr1 = Trim$(Mid$(sImportLineBuffer, 127, 35))
                            sBANK_Adr2 = Trim$(Mid$(sImportLineBuffer, 162, 35))
                            sBANK_Adr3 = Trim$(Mid$(sImportLineBuffer, 197, 35))
                            ' The correspondent bank type is SWIFT when its 11-character SWIFT
                            ' field is non-blank, and NoBranchType otherwise.
                            sBANK_SWIFTCodeCorrBank = Trim$(Mid$(sImportLineBuffer, 232, 11))
                            If Not EmptyString(sBANK_SWIFTCodeCorrBank) Then
                                eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.SWIFT
                            Else
                                eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.NoBranchType
                            End If
                            ' The Telepay+ BETFOR02 adds four correspondent-bank name and address
                            ' lines, a branch number and a country. It also replaces the
                            ' notification message to the bank with 140 characters from 484.
                            If TelepayType = "+" Then
                                sBANK_NameAddressCorrBank1 = Trim(Mid(sImportLineBuffer, 321, 35))
                                sBANK_NameAddressCorrBank2 = Trim(Mid(sImportLineBuffer, 356, 35))
                                sBANK_NameAddressCorrBank3 = Trim(Mid(sImportLineBuffer, 391, 35))
                                sBANK_NameAddressCorrBank4 = Trim(Mid(sImportLineBuffer, 426, 35))
                                sBANK_BranchNoCorrBank = Trim(Mid(sImportLineBuffer, 461, 23))
                                sNOTI_NotificationMessageToBank = Mid(sImportLineBuffer, 484, 140)

                                sBANK_CountryCodeCorrBank = Mid(sImportLineBuffer, 624, 2)
                            End If
                        Else
                            'Will we ever get here?
                        End If

                        'READ NEXT RECORD NOW - BETFOR03
                        If oCargo.Special = "LINE80" Then
                            sImportLineBuffer = ReadTelepayRecord(oFile, True)
                        Else
                            If TelepayType = "+" Then
                                sImportLineBuffer = ReadTelepayPlusRecord(oFile)
                            Else
                                sImportLineBuffer = ReadTelepayRecord(oFile, False)
                            End If
                        End If

                        ' If the next record is not BETFOR03, no beneficiary fields are set, but
                        ' the flags at the end of this branch are still raised.
                        If Mid(sImportLineBuffer, 41, 8) = "BETFOR03" Then

                            If Val(StatusCode) = 0 Then
                                ' Status code delivered in BETFOR01-line
                                sStatusCode = Mid$(sImportLineBuffer, 4, 2)
                                oCargo.RejectsExists = False
                            End If

                            'BETFOR03-line contains Beneficiaries account and name
                            sE_Account = Trim(Mid(sImportLineBuffer, 81, 35))
                            ' A leading slash on the beneficiary account is removed, so "/12345"
                            ' is stored as "12345".
                            If Left(sE_Account, 1) = "/" Then
                                sE_Account = Mid(sE_Account, 2)
                            End If
                            sE_Name = Trim$(Mid(sImportLineBuffer, 116, 35))
                            'BETFOR03-line may contain Beneficiaries address
                            sE_Adr1 = Trim$(Mid(sImportLineBuffer, 151, 35))
                            sE_Adr2 = Trim$(Mid(sImportLineBuffer, 186, 35))
                            sE_Adr3 = Trim$(Mid(sImportLineBuffer, 221, 35))
                            sE_CountryCode = Trim$(Mid(sImportLineBuffer, 256, 2))


                            ' Telex or fax to be used for advice
                            If Mid$(sImportLineBuffer, 258, 1) <> " " Then
                                ' T means telex and F means fax advice; any other letter is
                                ' ignored. The telex ident joins 259-260 with 261-278, while the
                                ' fax ident uses only 261-278.
                                Select Case Mid$(sImportLineBuffer, 258, 1)
                                    Case "T"
                                        sNOTI_NotificationType = "TELEX"
                                        sNOTI_NotificationIdent = Mid$(sImportLineBuffer, 259, 2) & Mid$(sImportLineBuffer, 261, 18)
                                        sNOTI_NotificationAttention = Mid$(sImportLineBuffer, 279, 20)
                                        iNOTI_NotificationParty = iNOTI_NotificationParty + 1
                                    Case "F"
                                        sNOTI_NotificationType = "FAX"
                                        sNOTI_NotificationIdent = Mid$(sImportLineBuffer, 261, 18)
                                        sNOTI_NotificationAttention = Mid$(sImportLineBuffer, 279, 20)
                                        iNOTI_NotificationParty = iNOTI_NotificationParty + 1
                                End Select
                            End If

                            ' Telepay+ puts the ultimate beneficiary at 321. Non-blank
                            ' 140-character fields at 453 and 593 override the beneficiary name
                            ' and the ultimate name.
                            If TelepayType = "+" Then
                                sUltimateE_Name = Mid$(sImportLineBuffer, 321, 35)
                                If Trim$(Mid$(sImportLineBuffer, 453, 140)) <> "" Then
                                    'Changed from 35 positions to 140
                                    sE_Name = Trim$(Mid(sImportLineBuffer, 453, 140))
                                End If
                                If Trim$(Mid$(sImportLineBuffer, 593, 140)) <> "" Then
                                    sUltimateE_Name = Trim$(Mid(sImportLineBuffer, 593, 140))
                                End If
                            End If

                        Else
                            'Will we ever get here?
                        End If

                        ' After the header trio, the next record is read (the first invoice line)
                        ' and then imported as an invoice in the common tail of the loop.
                        bNewPayment = True
                        bReadNextRecord = True
                        bNewInvoice = True

                    End If

                ' BETFOR04 is acted on only after an invoice exists; it is not re-read, so this
                ' BETFOR04 line itself is passed to oInvoice.Import.
                Case "BETFOR04"
                    If bFirstInvoice Then
                        If Val(Mid(sImportLineBuffer, 4, 2)) > 2 Then
                            'Reject often occurs, because payments are in foreign currencies
                            '  or payments are rejected from the bank
                        End If

                        ' A "J" at 233 marks payment to own account; the invoice step repeats this
                        ' test on the buffer it imports.
                        If Mid$(sImportLineBuffer, 233, 1) = "J" Then
                            bToOwnAccount = True
                        End If
                        bReadNextRecord = False
                        bNewInvoice = True

                    End If

                ' BETFOR21 is the domestic payment header, with the same status promotion and
                ' reject flag as BETFOR01 but at different positions.
                Case "BETFOR21"
                    If bFirstInvoice Then
                        Exit Do
                    End If

                    sStatusCode = Mid$(sImportLineBuffer, 4, 2)
                    If sStatusCode = "00" Then
                        If Mid$(sImportLineBuffer, 8, 1) = "R" Then
                            sStatusCode = "01"
                        End If
                    End If
                    nStatusCode = CInt(Val(sStatusCode))
                    If Val(sStatusCode) > 2 Then
                        oCargo.RejectsExists = True
                    End If

                    ' Cancel flag at 268, payment date at 81-86 as in BETFOR01, and the
                    ' transferred amount is 15 characters at 269 for status 02.
                    If Mid$(sImportLineBuffer, 268, 1) = "S" Then
                        bCancel = True
                    End If
                    dDate_Payment = DateSerial(CInt("20" & Mid(sImportLineBuffer, 81, 2)), CInt(Mid(sImportLineBuffer, 83, 2)), CInt(Mid(sImportLineBuffer, 85, 2)))
                    If sStatusCode = "02" Then
                        nMON_TransferredAmount = Val(Mid$(sImportLineBuffer, 269, 15))
                        bAmountSetTransferred = True
                    End If
                    ' Domestic payments default to NOK in both currencies; Telepay+ (position 444)
                    ' and the Singapore special case below override this.
                    sMON_TransferCurrency = "NOK"
                    sMON_InvoiceCurrency = "NOK"
                    sREF_Own = Mid(sImportLineBuffer, 87, 30)
                    sPayment_ID = Mid$(sImportLineBuffer, 75, 6)
                    sREF_Bank1 = Mid(sImportLineBuffer, 75, 6)

                    ' Telepay+ reads a 35-character beneficiary account at 393, and a blank
                    ' account switches to a cheque sent to the payer.
                    If TelepayType = "+" Then
                        sE_Account = Trim$(Mid(sImportLineBuffer, 393, 35))
                        If EmptyString(sE_Account) Then
                            eCheque = BabelFiles.ChequeType.SendToPayer
                        End If
                    Else
                        sE_Account = Trim$(Mid(sImportLineBuffer, 118, 11))
                    End If
                    sE_Name = Trim$(Mid(sImportLineBuffer, 129, 30))

                    sE_Adr1 = Trim$(Mid(sImportLineBuffer, 159, 30))
                    sE_Adr2 = Trim$(Mid(sImportLineBuffer, 189, 30))
                    sE_Adr3 = vbNullString
                    sE_Zip = Mid$(sImportLineBuffer, 219, 4)
                    sE_City = Trim$(Mid(sImportLineBuffer, 223, 26))

                    ' Country defaults to NO. The value date at 289-294 is used unless it is all
                    ' zeros or six spaces.
                    sE_CountryCode = "NO"
                    If Mid$(sImportLineBuffer, 289, 6) <> "000000" And Mid$(sImportLineBuffer, 289, 6) <> "      " Then
                        dDATE_Value = DateSerial(CInt("20" & Mid(sImportLineBuffer, 289, 2)), CInt(Mid(sImportLineBuffer, 291, 2)), CInt(Mid(sImportLineBuffer, 293, 2)))
                    End If

                    sI_Client = Mid(sImportLineBuffer, 284, 5)

                    ' An "E" at 267 means transfer to own account; it also makes the BETFOR21 line
                    ' itself the invoice record further down.
                    If Mid$(sImportLineBuffer, 267, 1) = "E" Then
                        bToOwnAccount = True
                    Else
                        bToOwnAccount = False
                    End If

                    ' For this oCargo.Special value the payer bank code is taken from 302-309
                    ' without dashes, and currencies and bank country are fixed to Singapore
                    ' values.
                    If oCargo.Special = "ACERGYSG" Then
                        ' Payer bankcode
                        sBANK_BranchNo = Trim$(Replace(Mid$(sImportLineBuffer, 302, 8), "-", ""))
                        sMON_InvoiceCurrency = "SGD"
                        sMON_TransferCurrency = "SGD"
                        ' Countrycode fixed to Singapore
                        sBANK_CountryCode = "SG"
                    End If

                    sPayType = "D"
                    bPayTypeSetInImport = True
                    ' The pay code is derived by bbSetPayCode from the three characters at
                    ' 264-266, with pay type "D" and the format type chosen at the start.
                    sPayCode = bbSetPayCode(Mid$(sImportLineBuffer, 264, 3), sPayType, sFormatType, True, "", "", BabelFiles.CountryName.Unknown, "", BabelFiles.Bank.No_Bank_Specified)

                    ' Telepay+ takes the payer account from 347, falls back to 60-70, and strips a
                    ' leading "021". It is stored on oCargo.I_Account because BETFOR22 payments
                    ' under Telepay+ copy it from there.
                    If TelepayType = "+" Then
                        sI_Account = Trim$(Mid(sImportLineBuffer, 347, 35))
                        If EmptyString(sI_Account) Then
                            sI_Account = Mid(sImportLineBuffer, 60, 11)
                        End If
                        If Left(sI_Account, 3) = "021" Then
                            sI_Account = Mid(sI_Account, 4)
                        End If
                        oCargo.I_Account = sI_Account
                    Else
                        sI_Account = Mid$(sImportLineBuffer, 60, 11)
                    End If

                    ' Routing: an own-account payment imports this line as its invoice, one
                    ' special setting keeps the amount on the payment without any invoice, and
                    ' every other payment reads ahead.
                    If Mid$(sImportLineBuffer, 267, 1) = "E" Then
                        ' Pay on Own Account in our bank
                        bReadNextRecord = False
                        bNewInvoice = True
                    Else
                        ' For this special setting the invoice amount comes from 249 and the
                        ' payment is marked own-account. The profile account check runs here at
                        ' once, and no invoice is created.
                        If oCargo.Special = "BASISBETALINGER" Then
                            nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 249, 15))
                            bToOwnAccount = True
                            iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                            bReadNextRecord = False
                            bNewInvoice = False
                        Else
                            bReadNextRecord = True
                            ' Telepay+ does not create an invoice on this pass. The record read
                            ' ahead returns to the Select on the next pass, where its own Case
                            ' decides.
                            If TelepayType <> "+" Then
                                bNewInvoice = True
                            End If
                        End If
                    End If

                    bNewPayment = True
                    ' Telepay+ BETFOR21 fields: payer and beneficiary SWIFT, currency at 444,
                    ' priority code, zip, references and a bank code with purpose codes.
                    If TelepayType = "+" Then

                        sBANK_I_SWIFTCode = Trim$(Mid(sImportLineBuffer, 336, 11))

                        sBANK_SWIFTCode = Trim$(Mid(sImportLineBuffer, 382, 11))

                        ' The currency at 444 sets invoice and transfer currency and is kept on
                        ' oCargo.MONCurrency.
                        sMON_InvoiceCurrency = Mid(sImportLineBuffer, 444, 3)
                        sMON_TransferCurrency = sMON_InvoiceCurrency
                        oCargo.MONCurrency = sMON_InvoiceCurrency

                        ' The code "71" at 447 marks priority, as does a "J" at 725 further down.
                        If Mid(sImportLineBuffer, 447, 2) = "71" Then
                            bPriority = True
                        End If
                        sE_Zip = Trim(Mid(sImportLineBuffer, 449, 9))


                        ' KID number follows in next position for payment type M and L
                        If Mid$(sImportLineBuffer, 267, 1) = "M" Or Mid$(sImportLineBuffer, 267, 1) = "L" Then
                            If EmptyString(sREF_Own) Then
                                sREF_Own = Trim(Mid(sImportLineBuffer, 458, 35))
                            End If
                        Else
                            oCargo.REF = Trim(Mid(sImportLineBuffer, 458, 35))
                        End If

                        sE_CountryCode = Mid(sImportLineBuffer, 493, 2)
                        sBANK_CountryCode = Mid(sImportLineBuffer, 493, 2)

                        sREF_EndToEnd = Trim(Mid$(sImportLineBuffer, 627, 35))
                        ' The own reference falls back to 664 when neither 87-116 nor the M/L
                        ' field gave one.
                        If EmptyString(sREF_Own) Then
                            sREF_Own = Trim(Mid(sImportLineBuffer, 664, 35))
                        End If

                        '20.09.2016 - Start treatment of all bankcodes, domestic and abroad
                        sBANK_BranchNo = Trim$(Mid$(sImportLineBuffer, 699, 15))
                        ' Bank codes are typed by beneficiary country and length. GB: "SC" plus 6
                        ' digits or 6 bare digits; US: 11 with CC or FW, or 9 bare as Fedwire; CA:
                        ' 11 with CC or 9 bare; DE: 10 with BL; ZA: 8 with ZA or 6 bare.
                        If sE_CountryCode = "GB" Then
                            If Len(sBANK_BranchNo) = 8 And Left$(sBANK_BranchNo, 2) = "SC" Then
                                sBANK_BranchNo = Mid$(sBANK_BranchNo, 3)
                                eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                            ElseIf Len(sBANK_BranchNo) = 6 Then
                                'Sometimes SORTCODE without prefix SC
                                eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                            End If
                        ElseIf sE_CountryCode = "US" Then
                            If Len(sBANK_BranchNo) = 11 And Left$(sBANK_BranchNo, 2) = "CC" Then
                                sBANK_BranchNo = Mid$(sBANK_BranchNo, 3)
                                eBANK_BranchType = BabelFiles.BankBranchType.CC
                            Else
                                If Len(sBANK_BranchNo) = 11 And Left$(sBANK_BranchNo, 2) = "FW" Then
                                    'Fedwire payments
                                    sBANK_BranchNo = Mid$(sBANK_BranchNo, 3)
                                    eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                                ElseIf Len(sBANK_BranchNo) = 9 Then
                                    'ABA-number without prefix FW
                                    eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                                End If
                            End If
                        ElseIf sE_CountryCode = "CA" Then
                            If Len(sBANK_BranchNo) = 11 And Left$(sBANK_BranchNo, 2) = "CC" Then
                                sBANK_BranchNo = Mid$(sBANK_BranchNo, 3)
                                eBANK_BranchType = BabelFiles.BankBranchType.CC
                            ElseIf Len(sBANK_BranchNo) = 9 Then
                                'Canada, only 9-digit banknumber
                                eBANK_BranchType = BabelFiles.BankBranchType.CC
                            End If
                        ElseIf sE_CountryCode = "DE" Then
                            If Len(sBANK_BranchNo) = 10 And Left$(sBANK_BranchNo, 2) = "BL" Then
                                sBANK_BranchNo = Mid$(sBANK_BranchNo, 3)
                                eBANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl
                            End If
                        ElseIf sE_CountryCode = "ZA" Then
                            If Len(sBANK_BranchNo) = 8 And Left$(sBANK_BranchNo, 2) = "ZA" Then
                                sBANK_BranchNo = Mid$(sBANK_BranchNo, 3)
                                eBANK_BranchType = BabelFiles.BankBranchType.ZASortCode
                            ElseIf Len(sBANK_BranchNo) = 6 Then
                                'Some times only the sortcode for ZA
                                eBANK_BranchType = BabelFiles.BankBranchType.ZASortCode
                            End If

                        End If

                        If Mid$(sImportLineBuffer, 725, 1) = "J" Then
                            bPriority = True
                        End If
                        sCategoryPurposeCode = Trim$(Mid$(sImportLineBuffer, 726, 4))
                        sPurposeCode = Trim(Mid$(sImportLineBuffer, 730, 4))

                    End If

                    ' Types M and L pay by payment ID; L is stored as pay type S and M as M. The
                    ' following record is read at once to see what completes the payment.
                    If Mid$(sImportLineBuffer, 267, 1) = "M" Or Mid$(sImportLineBuffer, 267, 1) = "L" Then
                        'Pay by Payment ID number

                        If Mid$(sImportLineBuffer, 267, 1) = "L" Then
                            sPayType = "S"
                        Else
                            sPayType = "M"
                        End If

                        bPayTypeSetInImport = True
                        ' With pay code 221 the own reference doubles as the beneficiary statement
                        ' text.
                        If sPayCode = "221" Then
                            sText_E_Statement = sREF_Own
                        End If

                        'Read next record
                        If oCargo.Special = "LINE80" Then
                            sImportLineBuffer = ReadTelepayRecord(oFile, True)
                        Else
                            If TelepayType = "+" Then
                                sImportLineBuffer = ReadTelepayPlusRecord(oFile)
                            Else
                                sImportLineBuffer = ReadTelepayRecord(oFile, False)
                            End If
                        End If

                        ' A BETFOR22 here is parsed as in its own Case below, except that the zip
                        ' is cleared first and the bFirstInvoice check is not applied. The line is
                        ' then imported as the invoice without reading further.
                        If Mid$(sImportLineBuffer, 41, 8) = "BETFOR22" Then
                            sE_Zip = ""
                            sStatusCode = Mid$(sImportLineBuffer, 4, 2)
                            If Val(sStatusCode) > 2 Then
                                oCargo.RejectsExists = True
                            End If
                            If sStatusCode = "02" Then
                                nMON_TransferredAmount = Val(Mid$(sImportLineBuffer, 122, 15))
                            End If

                            If TelepayType <> "+" Then
                                sI_Account = Mid$(sImportLineBuffer, 60, 11)
                            Else
                                sI_Account = oCargo.I_Account
                            End If

                            sE_Account = Mid$(sImportLineBuffer, 81, 11)
                            sE_Name = Mid$(sImportLineBuffer, 92, 30)
                            If Mid$(sImportLineBuffer, 137, 1) = "S" Then
                                bCancel = True
                            End If

                            If sFormatType = "TELEPAY+" Then
                                sPurposeCode = Trim$(Mid$(sImportLineBuffer, 323, 4))

                                sBANK_SWIFTCode = Trim$(Mid(sImportLineBuffer, 327, 11))
                                If Not EmptyString(Mid(sImportLineBuffer, 338, 35)) Then
                                    sE_Account = Trim$(Mid(sImportLineBuffer, 338, 35))
                                End If
                                sREF_EndToEnd = Trim$(Mid(sImportLineBuffer, 374, 35))

                                sE_Adr1 = Trim$(Mid(sImportLineBuffer, 561, 35))
                                sE_Adr2 = Trim$(Mid(sImportLineBuffer, 596, 16))
                                sE_City = Trim$(Mid(sImportLineBuffer, 612, 35))
                                sE_Zip = Trim$(Mid(sImportLineBuffer, 647, 9))
                                sE_CountryCode = Mid$(sImportLineBuffer, 656, 2)
                                ' A GB sort code may arrive in the SWIFT field. "SC123456" is cut
                                ' to "123456", and any 6-character value is moved to the branch
                                ' number with type SortCode and the SWIFT code cleared.
                                If sE_CountryCode = "GB" Then
                                    If Len(sBANK_SWIFTCode) = 8 And Left$(sBANK_SWIFTCode, 2) = "SC" Then
                                        sBANK_SWIFTCode = Mid$(sBANK_SWIFTCode, 3)
                                    End If
                                    If Len(sBANK_SWIFTCode) = 6 Then
                                        eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                                        sBANK_BranchNo = sBANK_SWIFTCode
                                        sBANK_SWIFTCode = vbNullString
                                    End If
                                End If

                                ' For SG, a 7-character value in the SWIFT field is a MEPS bank
                                ' code and is moved to the branch number.
                                If sE_CountryCode = "SG" Then
                                    If Len(sBANK_SWIFTCode) = 7 Then
                                        eBANK_BranchType = BabelFiles.BankBranchType.MEPS
                                        sBANK_BranchNo = sBANK_SWIFTCode
                                        sBANK_SWIFTCode = vbNullString
                                    End If
                                End If
                            Else
                                ' Not Format TELEPAY+
                            End If

                            bNewPayment = True
                            bReadNextRecord = False
                            bNewInvoice = True

                        ElseIf Mid$(sImportLineBuffer, 41, 8) = "BETFOR35" Then
                            ' BETFOR35 after an M/L payment supplies ultimate payer and
                            ' beneficiary names, with a 140-character override at 593. No invoice
                            ' is created and the following record is read.
                            sUltimateI_Name = Trim$(Mid(sImportLineBuffer, 81, 35))
                            sUltimateE_Name = Trim$(Mid(sImportLineBuffer, 321, 35))
                            If Len(Trim$(Mid(sImportLineBuffer, 593, 140))) > 0 Then
                                sUltimateE_Name = Trim$(Mid(sImportLineBuffer, 593, 140))
                            End If

                            bReadNextRecord = True
                            bNewInvoice = False

                        ElseIf Mid$(sImportLineBuffer, 41, 8) = "BETFOR42" Then
                            'The beneficiaryname is up to 140 characters in BETFOR42
                            sE_Name = Mid(sImportLineBuffer, 81, 140)
                            sUltimateE_Name = Mid(sImportLineBuffer, 321, 140)

                            bReadNextRecord = True
                            bNewInvoice = False

                        Else
                            ' Any other record after an M/L payment resets the pay type to D and
                            ' becomes the invoice record itself.
                            sPayType = "D"
                            bPayTypeSetInImport = True
                            bNewPayment = True
                            bReadNextRecord = False
                            bNewInvoice = True
                        End If

                    End If


                ' A standalone BETFOR22 is a complete domestic payment in one record: the same
                ' line provides the payment fields and is passed to Import as its invoice.
                Case "BETFOR22"
                    If bFirstInvoice Then
                        Exit Do
                    End If
                    sStatusCode = Mid(sImportLineBuffer, 4, 2)
                    If Val(sStatusCode) > 2 Then
                        oCargo.RejectsExists = True
                    End If
                    sPayment_ID = Mid$(sImportLineBuffer, 75, 6)
                    If sStatusCode = "02" Then
                        nMON_TransferredAmount = Val(Mid$(sImportLineBuffer, 122, 15))
                    End If

                    ' Plain Telepay takes the payer account from this record; Telepay+ reuses the
                    ' account saved on oCargo by the last BETFOR21.
                    If TelepayType <> "+" Then
                        sI_Account = Mid$(sImportLineBuffer, 60, 11)
                    Else
                        'TelePay+
                        sI_Account = oCargo.I_Account
                    End If

                    sE_Account = Mid$(sImportLineBuffer, 81, 11)
                    sE_Name = Mid$(sImportLineBuffer, 92, 30)
                    If Mid$(sImportLineBuffer, 137, 1) = "S" Then
                        bCancel = True
                    End If

                    If sFormatType = "TELEPAY+" Then
                        sPurposeCode = Trim$(Mid$(sImportLineBuffer, 323, 4))
                        sBANK_SWIFTCode = Trim$(Mid$(sImportLineBuffer, 327, 11))
                        If Not EmptyString(Mid$(sImportLineBuffer, 338, 35)) Then
                            sE_Account = Trim$(Mid$(sImportLineBuffer, 338, 35))
                        End If
                        sREF_EndToEnd = Trim$(Mid$(sImportLineBuffer, 374, 35))
                        sE_Adr1 = Trim$(Mid$(sImportLineBuffer, 561, 35))
                        sE_Adr2 = Trim$(Mid$(sImportLineBuffer, 596, 16))
                        sE_City = Trim$(Mid$(sImportLineBuffer, 612, 35))
                        sE_Zip = Trim$(Mid$(sImportLineBuffer, 647, 9))
                        sE_CountryCode = Mid$(sImportLineBuffer, 656, 2)
                        If sE_CountryCode = "GB" Then
                            If Len(sBANK_SWIFTCode) = 8 And Left$(sBANK_SWIFTCode, 2) = "SC" Then
                                sBANK_SWIFTCode = Mid$(sBANK_SWIFTCode, 3)
                            End If
                            If Len(sBANK_SWIFTCode) = 6 Then
                                eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                                sBANK_BranchNo = sBANK_SWIFTCode
                                sBANK_SWIFTCode = vbNullString
                            End If
                        End If
                        If sE_CountryCode = "SG" Then
                            If Len(sBANK_SWIFTCode) = 7 Then
                                eBANK_BranchType = BabelFiles.BankBranchType.MEPS
                                sBANK_BranchNo = sBANK_SWIFTCode
                                sBANK_SWIFTCode = vbNullString
                            End If
                        End If
                        ' Telepay+ BETFOR22 also carries the ultimate beneficiary name at 658.
                        sUltimateE_Name = Mid$(sImportLineBuffer, 658, 35)
                    End If
                    bReadNextRecord = False
                    bNewInvoice = True
                    bNewPayment = True

                ' BETFOR23 is an invoice record and is imported as is. It starts a new payment
                ' only when no payer account has been set yet.
                Case "BETFOR23"
                    bReadNextRecord = False
                    bNewInvoice = True

                    If EmptyString(sI_Account) Then
                        If TelepayType <> "+" Then
                            sI_Account = Mid$(sImportLineBuffer, 60, 11)
                        End If
                        bNewPayment = True
                    End If

                    If Val(Mid$(sImportLineBuffer, 4, 2)) > 2 Then
                        oCargo.RejectsExists = True
                    End If

                    ' A rejection letter at 297 maps to internal status codes, B=70, D=71, F=72,
                    ' K=73, O=74, S=75, and zeroes the transferred amount; other letters change
                    ' nothing.
                    Select Case Mid$(sImportLineBuffer, 297, 1)
                        Case "B" 'NotValidAccountNo
                            oCargo.RejectsExists = True
                            sStatusCode = "70"
                            ' The invoice not paid
                            nMON_TransferredAmount = 0
                        Case "D"
                            oCargo.RejectsExists = True
                            sStatusCode = "71"
                            ' The invoice not paid
                            nMON_TransferredAmount = 0
                        Case "F"
                            oCargo.RejectsExists = True
                            sStatusCode = "72"
                            ' The invoice not paid
                            nMON_TransferredAmount = 0
                        Case "K"
                            oCargo.RejectsExists = True
                            sStatusCode = "73"
                            ' The invoice not paid
                            nMON_TransferredAmount = 0
                        Case "O"
                            oCargo.RejectsExists = True
                            sStatusCode = "74"
                            ' The invoice not paid
                            nMON_TransferredAmount = 0
                        Case "S"
                            oCargo.RejectsExists = True
                            sStatusCode = "75"
                            ' The invoice not paid
                            nMON_TransferredAmount = 0
                    End Select

                ' BETFOR35, 37 and 11 are skipped here: the next record is read and no invoice is
                ' created.
                Case "BETFOR35"
                    bReadNextRecord = True
                    bNewInvoice = False
                ' BETFOR36 overwrites beneficiary bank name, address lines and country only where
                ' its fields are non-blank, then sets correspondent bank and charge details.
                Case "BETFOR36"
                    bReadNextRecord = True
                    bNewInvoice = False

                    If Len(Trim$(Mid$(sImportLineBuffer, 81, 35))) > 0 Then
                        sBANK_Name = Trim$(Mid$(sImportLineBuffer, 81, 35))
                    End If
                    If Len(Trim$(Mid$(sImportLineBuffer, 116, 35))) > 0 Then
                        sBANK_Adr1 = Trim$(Mid$(sImportLineBuffer, 116, 35))
                    End If
                    If Len(Trim$(Mid$(sImportLineBuffer, 151, 35))) > 0 Then
                        sBANK_Adr2 = Trim$(Mid$(sImportLineBuffer, 151, 35))
                    End If
                    If Len(Trim$(Mid$(sImportLineBuffer, 186, 35))) > 0 Then
                        sBANK_Adr3 = Trim$(Mid$(sImportLineBuffer, 186, 35))
                    End If
                    If Len(Trim$(Mid$(sImportLineBuffer, 221, 2))) > 0 Then
                        sBANK_CountryCode = Mid$(sImportLineBuffer, 221, 2)
                    End If

                    'Correspondent bank
                    sBANK_NameAddressCorrBank1 = Trim(Mid(sImportLineBuffer, 223, 35))
                    sBANK_NameAddressCorrBank2 = Trim(Mid(sImportLineBuffer, 258, 35))
                    sBANK_NameAddressCorrBank3 = Trim(Mid(sImportLineBuffer, 293, 35))
                    sBANK_NameAddressCorrBank4 = Trim(Mid(sImportLineBuffer, 328, 35))

                    sBANK_BranchNoCorrBank = Trim(Mid(sImportLineBuffer, 363, 23))
                    sBANK_SWIFTCodeCorrBank = Trim(Mid(sImportLineBuffer, 386, 11))

                    ' Characters 5-6 of the correspondent SWIFT code give its country, which
                    ' decides how the correspondent branch number is typed, by the same length and
                    ' prefix rules as the beneficiary bank.
                    x = Mid$(sBANK_SWIFTCodeCorrBank, 5, 2)

                    If Not EmptyString(sBANK_BranchNoCorrBank) Then
                        If x = "GB" Then
                            If Len(sBANK_BranchNoCorrBank) = 8 And Left$(sBANK_BranchNoCorrBank, 2) = "SC" Then
                                sBANK_BranchNoCorrBank = Mid$(sBANK_BranchNoCorrBank, 3)
                                eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.SortCode
                            ElseIf Len(sBANK_BranchNoCorrBank) = 6 Then
                                'Some times only the sortcode is given
                                eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.SortCode
                            End If

                        ElseIf x = "US" Then
                            If Len(sBANK_BranchNoCorrBank) = 11 And Left$(sBANK_BranchNoCorrBank, 2) = "CC" Then
                                sBANK_BranchNoCorrBank = Mid$(sBANK_BranchNoCorrBank, 3)
                                eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.CC

                            ElseIf Len(sBANK_BranchNoCorrBank) = 11 And Left$(sBANK_BranchNoCorrBank, 2) = "FW" Then
                                sBANK_BranchNoCorrBank = Mid$(sBANK_BranchNoCorrBank, 3)
                                eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.Fedwire 'FED ABA number = Fedwire
                            ElseIf Len(sBANK_BranchNoCorrBank) = 9 Then
                                eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.Fedwire 'FED ABA number = Fedwire
                            End If
                        ElseIf x = "CA" Then
                            If Len(sBANK_BranchNoCorrBank) = 11 And Left$(sBANK_BranchNoCorrBank, 2) = "CC" Then
                                sBANK_BranchNoCorrBank = Mid$(sBANK_BranchNoCorrBank, 3)
                                eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.CC
                            ElseIf Len(sBANK_BranchNoCorrBank) = 9 Then
                                'Domestic payments in Canada
                                eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.CC
                            End If
                        ElseIf x = "ZA" Then
                            If Len(sBANK_BranchNoCorrBank) = 8 And Left$(sBANK_BranchNoCorrBank, 2) = "ZA" Then
                                sBANK_BranchNoCorrBank = Mid$(sBANK_BranchNoCorrBank, 3)
                                eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.ZASortCode
                            ElseIf Len(sBANK_BranchNoCorrBank) = 6 Then
                                'Some times only the sortcode for ZA
                                eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.ZASortCode
                            End If

                        End If
                    Else
                        ' Without a correspondent branch number the correspondent type is SWIFT,
                        ' even when its SWIFT field is blank too.
                        sBANK_BranchNoCorrBank = vbNullString
                        eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.SWIFT
                    End If
                    If Mid$(sImportLineBuffer, 397, 3) = "BEN" Then
                        bMON_ChargeMeDomestic = False
                    End If
                    If Mid$(sImportLineBuffer, 400, 3) = "OUR" Then
                        bMON_ChargeMeAbroad = True
                    End If
                    sERA_DealMadeWith = Mid$(sImportLineBuffer, 403, 35)
                    nERA_ExchRateAgreed = Val(Mid$(sImportLineBuffer, 438, 4) & "." & Mid$(sImportLineBuffer, 442, 4))
                    sFRW_ForwardContractNo = Mid$(sImportLineBuffer, 446, 20)

                    ' The notification type starts as the single character at 466. A PHONE, TELEX
                    ' or OTHER marker at 707 then replaces it, and otherwise 30 characters from
                    ' 707 become the ident.
                    sNOTI_NotificationType = Mid$(sImportLineBuffer, 466, 1)
                    sNOTI_NotificationAttention = Mid$(sImportLineBuffer, 467, 100)
                    sNOTI_NotificationMessageToBank = Mid$(sImportLineBuffer, 567, 140)

                    iNOTI_NotificationParty = 2
                    Select Case Mid$(sImportLineBuffer, 707, 5)
                        Case "PHONE"
                            sNOTI_NotificationType = "PHONE"
                            sNOTI_NotificationIdent = Mid$(sImportLineBuffer, 712, 25)
                        Case "TELEX"
                            sNOTI_NotificationType = "TELEX"
                            sNOTI_NotificationIdent = Mid$(sImportLineBuffer, 712, 25)
                        Case "OTHER"
                            sNOTI_NotificationType = "OTHER"
                            sNOTI_NotificationIdent = Mid$(sImportLineBuffer, 712, 25)
                        Case Else
                            sNOTI_NotificationIdent = Mid$(sImportLineBuffer, 707, 30)
                    End Select

                    sBANK_CountryCodeCorrBank = Mid(sImportLineBuffer, 737, 2)

                Case "BETFOR42"
                    'The beneficiaryname is up to 140 characters in BETFOR42
                    sE_Name = Mid(sImportLineBuffer, 81, 140)
                    sUltimateE_Name = Mid(sImportLineBuffer, 321, 140)

                    bReadNextRecord = True
                    bNewInvoice = False
                Case "BETFOR37"
                    bReadNextRecord = True
                    bNewInvoice = False

                Case "BETFOR11"
                    'IBAN-account numbers
                    bReadNextRecord = True
                    bNewInvoice = False

                ' BETFOR99 ends the loop, leaving it in the buffer for the caller.
                Case "BETFOR99"
                    Exit Do
                Case Else
                    ' An unrecognised record type is reported through BabelImportError with code
                    ' 10010-003 and stops reading this payment.
                    If Val(StatusCode) > 2 And oCargo.Bank = BabelFiles.Bank.ZenmeTro Then
                        If Mid(sImportLineBuffer, 41, 8) = "BETFOR01" Then
                            bReadNextRecord = False
                        End If
                    End If
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-003", "", "", "", 0)
                    Exit Do
            End Select

            ' Once the stream is exhausted the loop stops before the account check, any further
            ' read, or importing an invoice on this pass.
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            ' The profile account check runs only when a Case opened a new payment and a profile
            ' is in use; its result chooses the output file.
            If bNewPayment Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            ' When reading ahead under Telepay+, a BETFOR35 cancels invoice creation, so that
            ' record returns to the Select and its own Case reads past it.
            If bReadNextRecord Then
                'Read from the file until new invoice found or EOF
                If oCargo.Special = "LINE80" Then
                    sImportLineBuffer = ReadTelepayRecord(oFile, True)
                Else
                    If TelepayType = "+" Then
                        sImportLineBuffer = ReadTelepayPlusRecord(oFile)
                        If Mid$(sImportLineBuffer, 41, 8) = "BETFOR35" Then
                            bNewInvoice = False
                        End If
                    Else
                        sImportLineBuffer = ReadTelepayRecord(oFile, False)
                    End If
                End If
            End If
            ' Each new invoice gets the file, profile, import format and first bank reference;
            ' Import then consumes the current buffer and any lines that belong to it.
            If bNewInvoice Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.REF_Bank = sREF_Bank1

                ' For cancelled payments the amounts are copied to the invoice only when the
                ' current buffer is a BETFOR21 or BETFOR99 line; the transferred amount is copied
                ' only for status 02.
                If bCancel Then
                    oInvoice.Cancel = bCancel
                    If Mid(sImportLineBuffer, 41, 8) = "BETFOR21" Or Mid(sImportLineBuffer, 41, 8) = "BETFOR99" Then
                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                        If sStatusCode = "02" Then
                            oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                        End If
                    End If
                End If


                If Mid$(sImportLineBuffer, 41, 8) = "BETFOR04" And Mid$(sImportLineBuffer, 233, 1) = "J" Then
                    bToOwnAccount = True
                End If

                'The bank marks a manual debit with K
                If sImportLineBuffer.Substring(292, 1).ToUpper = "K" Then
                    bWriteManual = True
                Else
                    bWriteManual = False
                End If

                ' Import returns the next unread line, which becomes the buffer for the following
                ' pass and may be the next payment's header.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

                If Not EmptyString(oInvoice.Unique_Id) And bWriteManual Then
                    ' A manual debit that produced an invoice ID switches non-"I" payments to pay
                    ' type D and pay code 301; "I" payments keep their codes.
                    If sPayType <> "I" Then 'Not Online. Online will always try to autodebit
                        sPayType = "D"
                        'Set sPayCode = "301", the interface builder will send it MANUAL.
                        sPayCode = "301"
                    End If
                End If

                ' From here on, any header record seen in the Select ends the loop instead of
                ' being parsed.
                bFirstInvoice = True
            End If
        Loop

        ' Totals are built from the imported invoices once the loop has ended, so the payment
        ' amount reflects every invoice created in this call.
        AddInvoiceAmountOnPayment()
        ' With Option Strict Off the string "02" is converted to the number 2, so transferred
        ' amounts are summed when the status is 2.
        If Val(sStatusCode) = "02" Then
            'Add all transferred amounts for invoices
            AddTransferedAmountOnInvoice()
        End If

        ' Account amounts are added onto the invoices for any status above 1.
        If Val(sStatusCode) > 1 Then
            AddAccountAmountOnInvoice()
        End If

        ' A payment of a type other than "I" that has no account amount takes the invoice amount
        ' instead.
        If sPayType <> "I" And nMON_AccountAmount = 0 Then
            nMON_AccountAmount = nMON_InvoiceAmount
        End If

        ' The buffer returned holds the record that stopped the loop, which the caller processes
        ' next.
        ReadTelepay2File = sImportLineBuffer

        oInvoice = Nothing

        oInvoice = Nothing

    End Function
End Class
