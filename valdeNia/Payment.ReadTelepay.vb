' Parses one Telepay payment from fixed-width text records into this Payment and its invoices,
' taking the record type from positions 41 to 48. The caller must already have loaded the
' payment's first record into sImportLineBuffer. Each pass of the loop handles the current record:
' header records (BETFOR01, 21, 22) fill payment fields and may read follow-up records, and
' invoice records are passed to Invoice.Import, which returns the next unconsumed line. The loop
' ends at a header that follows an added invoice, at BETFOR99, at an unrecognised type or at end
' of stream. Invoice totals are then pushed between payment and invoices.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment

    ''' <summary>
    ''' Returns the first record this payment did not consume, so the caller can start the next
    ''' payment or the end record from it.
    ''' </summary>
    Private Function ReadTelepayFile() As String

        Dim oInvoice As Invoice
        ' True when this pass parsed a payment header, which makes the loop look up
        ' iFilenameOut_ID through CheckAccountNo.
        Dim bTeleBetfor02Found As Boolean
        ' When set, one more record is read after the Select so that the invoice is built from the
        ' line after the header block instead of from the header itself.
        Dim bReadNextBuffer As Boolean
        ' Set after any invoice is added, whatever record it came from; from then on a BETFOR01,
        ' 21 or 22 closes this payment instead of overwriting it.
        Dim bAddedInvoiceFromBETFOR04 As Boolean
        Dim bAddInvoiceObject As Boolean
        Dim bReturnValue As Boolean
        Dim iReadError As Short
        Dim bA_Level As Boolean

        bA_Level = False

        ' The local currency is fixed to NOK on every call, whatever the file contains.
        sMON_LocalCurrency = "NOK"
        bAddedInvoiceFromBETFOR04 = False

        ' The loop has no condition of its own; it ends only through the Exit Do statements.
        Do While True

            ' These three flags are cleared at the start of every pass, so a case that does not
            ' set them neither reads ahead nor adds an invoice.
            bReadNextBuffer = False
            bAddInvoiceObject = False
            bTeleBetfor02Found = False

            Select Case Mid(sImportLineBuffer, 41, 8)
                Case "BETFOR01"

                    ' An invoice already belongs to this payment, so this BETFOR01 starts the next
                    ' one and is left in the buffer for the caller.
                    If bAddedInvoiceFromBETFOR04 Then Exit Do
                    sStatusCode = Mid(sImportLineBuffer, 4, 2)
                    sPayCode = "150"

                    iReadError = Val(sStatusCode)
                    ' A status above 2 marks the whole cargo as having rejects. The same status
                    ' later decides which amounts are copied to the invoices.
                    If Val(sStatusCode) > 2 Then
                        oCargo.RejectsExists = True
                    End If
                    If Mid(sImportLineBuffer, 264, 1) = "S" Then bCancel = True

                    ' The date is stored as YYMMDD at position 81, and the century is always taken
                    ' as 20, so the year digits yy become 20yy.
                    dDate_Payment = DateSerial(CInt("20" & Mid(sImportLineBuffer, 81, 2)), CInt(Mid(sImportLineBuffer, 83, 2)), CInt(Mid(sImportLineBuffer, 85, 2)))
                    If sStatusCode = "02" Then
                        nMON_TransferredAmount = Val(Mid(sImportLineBuffer, 231, 16))
                        bAmountSetTransferred = True
                    End If
                    ' A blank transfer currency at 117 falls back to the invoice currency field at
                    ' 120.
                    If Mid(sImportLineBuffer, 117, 3) <> "   " Then
                        sMON_TransferCurrency = Mid(sImportLineBuffer, 117, 3)
                    Else
                        sMON_TransferCurrency = Mid(sImportLineBuffer, 120, 3)
                    End If
                    sREF_Own = Trim(Mid(sImportLineBuffer, 87, 30))
                    sPayment_ID = Mid(sImportLineBuffer, 75, 6)
                    sREF_Bank1 = Mid(sImportLineBuffer, 75, 6)
                    sFormatType = "TELEPAY"
                    ' The value date is parsed only when the field is neither all zeros nor blank
                    ' in its first five characters; otherwise dDATE_Value keeps its earlier value.
                    If Mid(sImportLineBuffer, 266, 6) <> "000000" And Mid(sImportLineBuffer, 266, 5) <> Space(5) Then
                        dDATE_Value = DateSerial(CInt("20" & Mid(sImportLineBuffer, 266, 2)), CInt(Mid(sImportLineBuffer, 268, 2)), CInt(Mid(sImportLineBuffer, 270, 2)))
                    End If
                    If Mid(sImportLineBuffer, 159, 1) = "J" Then
                        bPriority = True
                        sPayCode = "175"
                    End If
                    sI_Client = Mid(sImportLineBuffer, 247, 5)

                    Select Case Mid(sImportLineBuffer, 182, 1)
                        Case " "
                            eCheque = BabelFiles.ChequeType.noCheque
                        Case "0"
                            eCheque = BabelFiles.ChequeType.SendToPayer
                        Case "1"
                            eCheque = BabelFiles.ChequeType.SendToReceiver
                        Case Else
                            eCheque = BabelFiles.ChequeType.noCheque
                    End Select
                    sPayType = "I"
                    ' Format 8 does not take the debit account from this record; the BETFOR02
                    ' branch below fills it from 245 or 260 instead.
                    If (iImportFormat <> 8) Then
                        sI_Account = Mid(sImportLineBuffer, 60, 11)
                    End If
                    sREF_Bank2 = Mid(sImportLineBuffer, 252, 6)
                    nMON_AccountAmount = Val(Mid(sImportLineBuffer, 215, 16))
                    sMON_InvoiceCurrency = Mid(sImportLineBuffer, 120, 3)
                    ' Rates are stored as 4 integer digits plus 8 decimals, so "0009" and
                    ' "12345678" become Val("0009.12345678") = 9.12345678.
                    nMON_AccountExchRate = Val(Mid(sImportLineBuffer, 191, 4) & "." & Mid(sImportLineBuffer, 195, 8))
                    nMON_LocalExchRate = Val(Mid(sImportLineBuffer, 281, 4) & "." & Mid(sImportLineBuffer, 285, 8))
                    If nMON_AccountExchRate = 0 Then
                    End If
                    If nMON_LocalExchRate = 0 Then
                    End If
                    ' Equal account and local rates, including both being zero, count as no usable
                    ' account rate for a foreign transfer. The account rate is then looked up by
                    ' currency and the account currency becomes the transfer currency.
                    If nMON_AccountExchRate = nMON_LocalExchRate And sMON_TransferCurrency <> "NOK" Then
                        nMON_AccountExchRate = FindValutaUnit(sMON_TransferCurrency, 1)
                        sMON_AccountCurrency = sMON_TransferCurrency
                    End If
                    nMON_ChargesAmount = Val(Mid(sImportLineBuffer, 272, 9))
                    ' Only "BEN" and "OUR" change the charge flags; any other code leaves their
                    ' existing values.
                    If Mid(sImportLineBuffer, 126, 3) = "BEN" Then
                        bMON_ChargeMeDomestic = False
                    End If
                    If Mid(sImportLineBuffer, 123, 3) = "OUR" Then
                        bMON_ChargeMeAbroad = True
                    End If
                    nERA_ExchRateAgreed = Val(Mid(sImportLineBuffer, 160, 4) & "." & Mid(sImportLineBuffer, 164, 4))
                    sERA_DealMadeWith = Mid(sImportLineBuffer, 258, 6)
                    nFRW_ForwardContractRate = Val(Mid(sImportLineBuffer, 174, 4) & "." & Mid(sImportLineBuffer, 178, 4))
                    sFRW_ForwardContractNo = Mid(sImportLineBuffer, 168, 6)

                    ' Positions 129 to 158 hold an optional notification. A PHONE, TELEX or OTHER
                    ' prefix is cut off and the 25 characters after it are kept. An unknown prefix
                    ' keeps the whole field from 129 as a message with an empty type.
                    If Trim(Mid(sImportLineBuffer, 129, 30)) = "" Then
                        'No notification party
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
                                sNOTI_NotificationType = ""
                                sNOTI_NotificationMessageToBank = Mid(sImportLineBuffer, 129, 25)
                        End Select
                        ' This party count starts at 2 here, and a telex or fax instruction in
                        ' BETFOR03 adds one to it.
                        iNOTI_NotificationParty = 2
                    End If

                    ' Every read in this function picks the RALNOTIX reader the same way. Keep
                    ' these choices in step.
                    If oCargo.Special = "RALNOTIX" Then
                        sImportLineBuffer = ReadTelepayRalnotixRecord(oFile, False)
                    Else
                        sImportLineBuffer = ReadTelepayRecord(oFile, False)
                    End If

                    ' For ZenmeTro with a status above 2, a BETFOR01 straight after this one skips the
                    ' BETFOR02/03 block. No invoice is added, so the next pass parses that
                    ' BETFOR01 into this same payment.
                    If Not (Val(StatusCode) > 2 And oCargo.Bank = BabelFiles.Bank.ZenmeTro And Mid(sImportLineBuffer, 41, 8) = "BETFOR01") Then
                        ' If the record after BETFOR01 is not BETFOR02, no bank fields are set,
                        ' but the code below still reads one more record.
                        If Mid(sImportLineBuffer, 41, 8) = "BETFOR02" Then
                            If iImportFormat = 8 Then
                                ' For format 8 the account sits at 245 for the OBBEREN and
                                ' LORNEVIA specials and at 260 otherwise. Format 990 never takes
                                ' it from here, and other formats only when positions 6 to 9 read
                                ' TBIO.
                                If InStr(oCargo.Special, "OBBEREN") > 0 Or InStr(oCargo.Special, "LORNEVIA") > 0 Then
                                    sI_Account = Trim(Mid(sImportLineBuffer, 245, 35))
                                Else
                                    sI_Account = Trim(Mid(sImportLineBuffer, 260, 35))
                                End If
                            ElseIf iImportFormat <> 990 Then
                                ' Substring is zero-based, so index 5 is the same position as Mid
                                ' position 6.
                                If sImportLineBuffer.Substring(5, 4) = "TBIO" Then
                                    sI_Account = Trim(Mid(sImportLineBuffer, 260, 35))
                                End If
                            End If

                            sBANK_SWIFTCode = Trim(Mid(sImportLineBuffer, 81, 11))
                            If Not EmptyString(sBANK_SWIFTCode) Then
                                eBANK_BranchType = BabelFiles.BankBranchType.SWIFT
                            End If
                            ' Position 92 also starts the bank name. A name that begins with "//"
                            ' therefore carries a branch number of up to 33 characters.
                            If Mid(sImportLineBuffer, 92, 2) = "//" Then
                                sBANK_BranchNo = Trim(Mid(sImportLineBuffer, 94, 33))
                            Else
                                sBANK_BranchNo = ""
                            End If
                            ' A non-blank value at 245 to 259 takes priority over the "//" branch
                            ' number.
                            If Trim(Mid(sImportLineBuffer, 245, 15)) <> "" Then
                                sBANK_BranchNo = Trim(Mid(sImportLineBuffer, 245, 15))
                            End If
                            If Len(sBANK_BranchNo) > 0 Then
                                ' A known two-letter prefix sets the branch type and is cut off,
                                ' so "FW123456789" becomes Fedwire "123456789". Without a prefix,
                                ' the type is inferred from the SWIFT country and the bank country
                                ' below.
                                Select Case Left(sBANK_BranchNo, 2)
                                    Case "FW"
                                        eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                                        sBANK_BranchNo = Mid(sBANK_BranchNo, 3)
                                    Case "SC"
                                        eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                                        sBANK_BranchNo = Mid(sBANK_BranchNo, 3)
                                    Case "BL"
                                        sBANK_BranchNo = Mid(sBANK_BranchNo, 3)
                                        eBANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl
                                    Case "CH"
                                        sBANK_BranchNo = Mid(sBANK_BranchNo, 3)
                                        eBANK_BranchType = BabelFiles.BankBranchType.Chips
                                    Case "CC"
                                        sBANK_BranchNo = Mid(sBANK_BranchNo, 3)
                                        eBANK_BranchType = BabelFiles.BankBranchType.CC
                                    Case Else
                                        If Len(sBANK_SWIFTCode) > 6 Then
                                            'Get the country code for Payers bank from SWIFT code. Position 5 and 6 in SWIFT code.
                                            Select Case Mid(sBANK_SWIFTCode, 5, 2)
                                                Case "GB"
                                                    'If sWIFT is GB, and eBANK_BranchNo is numeric, then it is most likely a sortcode
                                                    If vbIsNumeric(Left(sBANK_BranchNo, 6), "") Then
                                                        eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                                                        sBANK_BranchNo = Left(sBANK_BranchNo, 6)
                                                    End If
                                                Case Else
                                            End Select
                                        Else
                                        End If
                                        ' These country tests run after the SWIFT test and win
                                        ' over it; a GB bank country gives SortCode even when the
                                        ' branch number is not numeric and was not cut.
                                        sBANK_CountryCode = Mid(sImportLineBuffer, 243, 2)
                                        ' added next if-test 18.03.2011:
                                        If sBANK_CountryCode = "US" Then
                                            eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                                        End If
                                        If sBANK_CountryCode = "GB" Then
                                            eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                                        End If
                                End Select
                            End If

                            sBANK_Name = Trim(Mid(sImportLineBuffer, 92, 35))
                            sBANK_Adr1 = Trim(Mid(sImportLineBuffer, 127, 35))
                            sBANK_Adr2 = Trim(Mid(sImportLineBuffer, 162, 35))
                            sBANK_Adr3 = Trim(Mid(sImportLineBuffer, 197, 35))
                            ' The bank country is set again here for every BETFOR02, including
                            ' records with no branch number.
                            sBANK_CountryCode = Mid(sImportLineBuffer, 243, 2)
                            sBANK_SWIFTCodeCorrBank = Trim(Mid(sImportLineBuffer, 232, 11))

                        Else
                        End If

                        ' This read takes the record after BETFOR02, or, when BETFOR02 was absent,
                        ' the record after the one just skipped. The same RALNOTIX choice as above
                        ' applies.
                        If oCargo.Special = "RALNOTIX" Then
                            sImportLineBuffer = ReadTelepayRalnotixRecord(oFile, False)
                        Else
                            sImportLineBuffer = ReadTelepayRecord(oFile, False)
                        End If

                        If Mid(sImportLineBuffer, 41, 8) = "BETFOR03" Then

                            sE_Account = Trim(Mid(sImportLineBuffer, 81, 35))
                            ' A leading slash is dropped, so "/12345" becomes "12345".
                            If Left(sE_Account, 1) = "/" Then
                                sE_Account = Mid(sE_Account, 2)
                            End If
                            sE_Name = Trim(Mid(sImportLineBuffer, 116, 35))
                            sE_Adr1 = Trim(Mid(sImportLineBuffer, 151, 35))
                            sE_Adr2 = Trim(Mid(sImportLineBuffer, 186, 35))
                            sE_Adr3 = Trim(Mid(sImportLineBuffer, 221, 35))
                            sE_CountryCode = Mid(sImportLineBuffer, 256, 2)
                            ' Some are using the num customer ID from BBS in this field, therefor shift if clause
                            If oCargo.Special = "EVTAFENTBI" Or oCargo.Special = "RALNOTIX" Then
                                ' When the country field is shifted one place, e.g. " NO" at 256
                                ' to 258, the trimmed first two characters are one letter long.
                                ' The code code then reads 257 to 258, giving "NO". A result that
                                ' is not two characters is cleared, and it also fills a bank
                                ' country that is not two characters long.
                                If Len(Trim(sE_CountryCode)) = 1 Then
                                    sE_CountryCode = Mid(sImportLineBuffer, 257, 2)
                                    If Not Len(Trim(sE_CountryCode)) = 2 Then
                                        sE_CountryCode = vbNullString
                                    End If
                                    If Not Len(Trim(sBANK_CountryCode)) = 2 Then
                                        sBANK_CountryCode = sE_CountryCode
                                    End If
                                End If
                            End If

                            If Mid(sImportLineBuffer, 258, 1) <> " " Then
                                Select Case Mid(sImportLineBuffer, 258, 1)
                                    Case "T"
                                        sNOTI_NotificationType = "TELEX"
                                        ' For telex the ident joins a 2-character part at 259 and
                                        ' 18 characters at 261; fax uses only the 18 characters.
                                        ' Both read the attention line from 279.
                                        sNOTI_NotificationIdent = Mid(sImportLineBuffer, 259, 2) & Mid(sImportLineBuffer, 261, 18)
                                        sNOTI_NotificationAttention = Mid(sImportLineBuffer, 279, 20)
                                        iNOTI_NotificationParty = iNOTI_NotificationParty + 1
                                    Case "F"
                                        sNOTI_NotificationType = "FAX"
                                        sNOTI_NotificationIdent = Mid(sImportLineBuffer, 261, 18)
                                        sNOTI_NotificationAttention = Mid(sImportLineBuffer, 279, 20)
                                        iNOTI_NotificationParty = iNOTI_NotificationParty + 1
                                    Case Else
                                End Select
                            End If

                        Else
                        End If

                        ' After the BETFOR01 block the invoice comes from the record after the
                        ' last header record read, so these flags make the code read one more
                        ' record before adding it.
                        bTeleBetfor02Found = True
                        bReadNextBuffer = True
                        bAddInvoiceObject = True
                    End If

                Case "BETFOR04"
                    ' A BETFOR04 acts only once an invoice has already been added for this
                    ' payment; the invoice is then built from this same line, so nothing is read
                    ' ahead.
                    If bAddedInvoiceFromBETFOR04 Then
                        If Mid(sImportLineBuffer, 233, 1) = "J" Then
                            bToOwnAccount = True
                        End If
                        bReadNextBuffer = False
                        bAddInvoiceObject = True
                    Else
                    End If

                Case "BETFOR21" 'VISA frå ZenmeTro NOR
                    ' Domestic payment header: positions and lengths differ from BETFOR01, and
                    ' both currencies are fixed to NOK.
                    If bAddedInvoiceFromBETFOR04 Then Exit Do
                    sStatusCode = Mid(sImportLineBuffer, 4, 2)

                    iReadError = Val(sStatusCode)
                    If Val(sStatusCode) > 2 Then
                        oCargo.RejectsExists = True
                    End If
                    If Mid(sImportLineBuffer, 268, 1) = "S" Then bCancel = True

                    dDate_Payment = DateSerial(CInt("20" & Mid(sImportLineBuffer, 81, 2)), CInt(Mid(sImportLineBuffer, 83, 2)), CInt(Mid(sImportLineBuffer, 85, 2)))
                    If sStatusCode = "02" Then
                        nMON_TransferredAmount = Val(Mid(sImportLineBuffer, 269, 15))
                        bAmountSetTransferred = True
                    End If
                    sMON_TransferCurrency = "NOK"
                    sMON_InvoiceCurrency = "NOK"
                    sREF_Own = Trim(Mid(sImportLineBuffer, 87, 30))
                    sPayment_ID = Mid(sImportLineBuffer, 75, 6)
                    sREF_Bank1 = Mid(sImportLineBuffer, 75, 6)
                    sFormatType = "TELEPAY"

                    sE_Account = Mid(sImportLineBuffer, 118, 11)
                    sE_Name = Trim(Mid(sImportLineBuffer, 129, 30))
                    sE_Adr1 = Trim(Mid(sImportLineBuffer, 159, 30))
                    sE_Adr2 = Trim(Mid(sImportLineBuffer, 189, 30))
                    sE_Adr3 = ""
                    sE_Zip = Mid(sImportLineBuffer, 219, 4)
                    sE_City = Trim(Mid(sImportLineBuffer, 223, 26))
                    sE_CountryCode = "NO"
                    If Mid(sImportLineBuffer, 289, 6) <> "000000" And Mid(sImportLineBuffer, 289, 6) <> "      " Then
                        dDATE_Value = DateSerial(CInt("20" & Mid(sImportLineBuffer, 289, 2)), CInt(Mid(sImportLineBuffer, 291, 2)), CInt(Mid(sImportLineBuffer, 293, 2)))
                    End If

                    sI_Client = Mid(sImportLineBuffer, 284, 5)

                    ' "E" at 267 marks an own-account transfer. The invoice is then imported from
                    ' this BETFOR21 line itself, without a read-ahead.
                    If Mid(sImportLineBuffer, 267, 1) = "E" Then
                        bToOwnAccount = True
                    Else
                        bToOwnAccount = False
                    End If
                    sPayType = "D"
                    ' The pay code is derived from the three characters at 264 together with the
                    ' pay type "D" and format "TELEPAY".
                    sPayCode = bbSetPayCode(Mid(sImportLineBuffer, 264, 3), sPayType, sFormatType, True, "", "", BabelFiles.CountryName.Unknown, "", BabelFiles.Bank.No_Bank_Specified)
                    sI_Account = Mid(sImportLineBuffer, 60, 11)

                    If Mid(sImportLineBuffer, 267, 1) = "E" Then
                        bReadNextBuffer = False
                        bAddInvoiceObject = True
                    Else
                        bReadNextBuffer = True
                        bAddInvoiceObject = True
                    End If
                    bTeleBetfor02Found = True
                    ' For types "M" and "L" the next record is read here. bReadNextBuffer is then
                    ' cleared so it is not read a second time after the Select.
                    If Mid(sImportLineBuffer, 267, 1) = "M" Or Mid(sImportLineBuffer, 267, 1) = "L" Then
                        If Mid(sImportLineBuffer, 267, 1) = "L" Then
                            sPayType = "S"
                        Else
                            sPayType = "M"
                        End If
                        ' With pay code 221 the own reference is also used as the receiver's
                        ' statement text.
                        If sPayCode = "221" Then
                            sText_E_Statement = sREF_Own
                        End If

                        If oCargo.Special = "RALNOTIX" Then
                            sImportLineBuffer = ReadTelepayRalnotixRecord(oFile, False)
                        Else
                            sImportLineBuffer = ReadTelepayRecord(oFile, False)
                        End If

                        ' A following BETFOR22 overrides the debit and credit accounts, the
                        ' receiver name and, for status 02, the transferred amount. The invoice is
                        ' then built from that BETFOR22 line.
                        If Mid(sImportLineBuffer, 41, 8) = "BETFOR22" Then
                            sStatusCode = Mid(sImportLineBuffer, 4, 2)

                            If Val(sStatusCode) > 2 Then
                                oCargo.RejectsExists = True
                            End If

                            If sStatusCode = "02" Then
                                nMON_TransferredAmount = Val(Mid(sImportLineBuffer, 122, 15))
                            End If
                            sI_Account = Mid(sImportLineBuffer, 60, 11)
                            sE_Account = Mid(sImportLineBuffer, 81, 11)
                            sE_Name = Mid(sImportLineBuffer, 92, 30)
                            sFormatType = "TELEPAY"

                            bTeleBetfor02Found = True
                            bReadNextBuffer = False
                            bAddInvoiceObject = True
                        Else
                            ' Without a BETFOR22 the pay type goes back to "D", and the record
                            ' just read is passed to the invoice import.
                            sPayType = "D"
                            bTeleBetfor02Found = True
                            bReadNextBuffer = False
                            bAddInvoiceObject = True
                        End If
                    End If

                Case "BETFOR22"
                    ' A BETFOR22 after an added invoice belongs to the next payment; the reset at
                    ' the read-ahead below lets one through into this payment.
                    If bAddedInvoiceFromBETFOR04 Then
                        Exit Do
                    End If
                    sStatusCode = Mid(sImportLineBuffer, 4, 2)
                    If Val(sStatusCode) > 2 Then
                        oCargo.RejectsExists = True
                    End If

                    sPayment_ID = Mid(sImportLineBuffer, 75, 6)

                    If sStatusCode = "02" Then
                        nMON_TransferredAmount = Val(Mid(sImportLineBuffer, 122, 15))
                    End If
                    sI_Account = Mid(sImportLineBuffer, 60, 11)
                    sE_Account = Mid(sImportLineBuffer, 81, 11)
                    sE_Name = Mid(sImportLineBuffer, 92, 30)
                    sMON_TransferCurrency = "NOK"
                    sMON_InvoiceCurrency = "NOK"
                    sFormatType = "TELEPAY"
                    bReadNextBuffer = False
                    bAddInvoiceObject = True
                    bTeleBetfor02Found = True

                ' BETFOR23 always adds an invoice from the current line, with no check on whether
                ' one was added before.
                Case "BETFOR23"
                    bReadNextBuffer = False
                    bAddInvoiceObject = True

                Case "BETFOR99"
                    Exit Do
                Case Else
                    If Val(StatusCode) > 2 And oCargo.Bank = BabelFiles.Bank.ZenmeTro Then
                        If Mid(sImportLineBuffer, 41, 8) = "BETFOR01" Then
                            bReadNextBuffer = False
                        End If
                    End If
                    ' Any unrecognised record type is reported with code 10010-003 and ends this
                    ' payment, with that record left in the buffer.
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-003", "", "", "", 0)
                    Exit Do
            End Select

            ' This test comes before the pending invoice is added, so a pass whose record is the
            ' last one in the stream adds no invoice.
            If oFile.AtEndOfStream = True Then Exit Do

            If Me.oCargo.Special = "VELRETEC" Then
                ' For VELRETEC the debit account is recomputed on every pass, and the payment date
                ' is replaced by today's date without a time part.
                Me.sI_ACCOUNT = TreatLormemexAutomotive(Me.oProfile, Me.sMON_InvoiceCurrency, Me.sBANK_BranchNo, Me.eBank_BranchType)
                dDate_Payment = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.DateAndTime.Day(Now))
            End If

            If bTeleBetfor02Found Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(Me.I_Account, Me.sREF_Own, Me.oProfile, False)
                End If
            End If
            ' This read-ahead uses the same RALNOTIX choice as every other read in the loop.
            If bReadNextBuffer Then
                If oCargo.Special = "RALNOTIX" Then
                    sImportLineBuffer = ReadTelepayRalnotixRecord(oFile, False)
                Else
                    sImportLineBuffer = ReadTelepayRecord(oFile, False)
                End If
                ' Pay code 203 followed by BETFOR22 keeps the BETFOR22 for the next pass.
                ' Resetting the flag stops its case from closing the payment, so it is parsed into
                ' this payment as type "S".
                If sPayCode = "203" And sPayType = "D" And Mid(sImportLineBuffer, 41, 8) = "BETFOR22" Then
                    sPayType = "S"
                    bAddInvoiceObject = False 'This record is not suppose to create an invoice.
                    bAddedInvoiceFromBETFOR04 = False
                End If
            End If
            If bAddInvoiceObject Then
                oInvoice = oInvoices.Add("")

                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.REF_Bank = sREF_Bank1
                If bCancel Then
                    oInvoice.Cancel = bCancel
                    ' At this point the buffer holds the invoice line. For a cancelled payment
                    ' whose line is BETFOR21 or BETFOR99, the payment's amounts are copied onto
                    ' the invoice.
                    If Mid$(sImportLineBuffer, 41, 8) = "BETFOR21" Or Mid$(sImportLineBuffer, 41, 8) = "BETFOR99" Then
                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                        If sStatusCode = "02" Then
                            oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                        End If
                    End If
                End If
                ' Zero-based index 292 is position 293, and the check is case-insensitive.
                ' Substring raises an exception if the record is shorter than 293 characters.
                If sImportLineBuffer.Substring(292, 1).ToUpper = "K" Then
                    bA_Level = True
                Else
                    bA_Level = False
                End If
                ' Import consumes the invoice records and returns the next line, which the next
                ' pass of the loop then handles.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

                ' A K-marked invoice that received a unique id switches the payment to pay type
                ' "D" with pay code 301.
                If Not EmptyString(oInvoice.Unique_Id) And bA_Level Then
                    ' Autoposting
                    sPayType = "D"
                    sPayCode = "301"
                End If

                bAddedInvoiceFromBETFOR04 = True
            End If

        Loop

        ' These run once after the loop, so all invoices must already be added. Amounts added
        ' afterwards are not included.
        bReturnValue = AddInvoiceAmountOnPayment()
        ' Under Option Strict Off the string "02" is converted to the number 2, so the test
        ' matches a status of "02" or " 2".
        If Val(sStatusCode) = "02" Then
            bReturnValue = AddTransferedAmountOnInvoice()
        End If

        ' Any status above 1 copies account amounts to the invoices, status 2 included.
        If Val(sStatusCode) > 1 Then
            bReturnValue = AddAccountAmountOnInvoice()
        End If

        Return sImportLineBuffer

    End Function

End Class
