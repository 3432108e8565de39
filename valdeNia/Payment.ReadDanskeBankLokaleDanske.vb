' Reads one payment record from the import line in sImportLineBuffer, fills this Payment's fields
' from it, then hands the line to a new Invoice that reads its own lines and returns the next
' unread one. Field 1, fetched with xDelim using a comma and a double quote, selects the layout:
' CMBO, CMNI or CMSI for the domestic-style records (Danish, Norwegian or Swedish defaults), or
' CMUO, CMUONO or CMUOSE for the international records. The loop parses the header once, creates
' one invoice and then exits, so each call yields at most one invoice. The Text compare mode makes
' every string test case-insensitive, so "cmbo" and "Check…" also match.
Option Compare Text
Option Strict Off
Option Explicit On


Partial Public Class Payment

#Region "Read"

    ''' <summary>
    ''' Returns the line that follows everything this payment consumed, as handed back by
    ''' Invoice.Import, or "ERROR" when an unsupported CMBO currency stops the import; the caller
    ''' reads the next payment from that value.
    ''' </summary>
    Private Function ReadDanskeBankLokaleDanske() As String
        ' Exchange File, based on the danskebank.fio file used in pre 2.7
        ' 260701 - Support for layout without E-account on OCBO
        ' 040901 - Support also for Foreign transfer (layout like Norwegian)
        ' 280303 - Based on earlier work 040901
        ' Support also different Cargo/SpecialOption
        ' 161109 - Charge By Debtor
        ' ---------------------------------
        Dim bAmountSet As Boolean
        ' Holds the invoice created on the first pass, and is then reused as the loop variable
        ' when the Invoices collection is scanned for a Unique_Id.
        Dim oInvoice As Invoice
        ' Set once the header has been parsed and the invoice added; on the next pass the loop
        ' sees it and exits, which is what limits each call to one invoice.
        Dim bFirstIsRead As Boolean = False
        Dim bInvExists As Boolean
        Dim bContinue As Boolean
        Dim sTxt As String

        ' On the second pass the loop leaves at the bFirstIsRead test, on the ERROR path it leaves
        ' at once, and at end of stream with an empty buffer it leaves at the bottom.
        Do While True
            bInvExists = False

            ' Everything down to the matching Else runs only on the first pass; sPayType, sPayCode
            ' and sFormatType set in each branch are defaults that the later Select Case blocks
            ' may override.
            If Not bFirstIsRead Then

                ' Different types of import files
                If xDelim(sImportLineBuffer, ",", 1, Chr(34), "", "") = "CMBO" _
                Or xDelim(sImportLineBuffer, ",", 1, Chr(34), "", "") = "CMNI" _
                Or xDelim(sImportLineBuffer, ",", 1, Chr(34), "", "") = "CMSI" Then

                    'To identify that this client delivers the file, some special options HAS to
                    'be chosen. THIS IS NOT CHECKED HERE!!!
                    sPayType = "D"
                    sPayCode = "150"
                    sFormatType = "DanskeBankLokaleDanske"
                    ' Field 2 is the debit account and field 3 the receiver account for all three
                    ' domestic layouts; the receiver account may be changed again below by an "IK"
                    ' or "CHECK" prefix or a foreign-cheque code.
                    sI_Account = xDelim(sImportLineBuffer, ",", 2, Chr(34), "", "")
                    sE_Account = xDelim(sImportLineBuffer, ",", 3, Chr(34), "", "")

                    ' The date accepts three forms: empty gives today's date, eight characters are
                    ' read as day (chars 1–2), month (3–4) and four-digit year (last 4), and any
                    ' other length takes the year from the last two characters. A non-numeric part
                    ' makes CInt throw.
                    sTxt = xDelim(sImportLineBuffer, ",", 5, Chr(34), "", "")
                    If Len(sTxt) = 0 Then
                        dDate_Payment = DateSerial(Year(Now), Month(Now), DateAndTime.Day(Now))
                    ElseIf Len(sTxt) = 8 Then
                        dDate_Payment = DateSerial(CInt(Right(sTxt, 4)), CInt(Mid(sTxt, 3, 2)), CInt(Left(sTxt, 2)))
                    Else
                        dDate_Payment = DateSerial(CInt(Right(sTxt, 2)), CInt(Mid(sTxt, 3, 2)), CInt(Left(sTxt, 2)))
                    End If
                    ' Upper-casing the currency field keeps the later "DKK"/"EUR" tests and the
                    ' stored value consistent, while an empty field is replaced by a default that
                    ' depends on the layout.
                    sMON_InvoiceCurrency = UCase(xDelim(sImportLineBuffer, ",", 6, Chr(34), "", ""))

                    If xDelim(sImportLineBuffer, ",", 1, Chr(34), "", "") = "CMBO" Then

                        ' Set default currency
                        If sMON_InvoiceCurrency = "" Then
                            sMON_InvoiceCurrency = "DKK"
                        End If

                        ' Only DKK and EUR are accepted for CMBO; any other code shows a message
                        ' with the receiver name (field 16), the account and the currency. Raising
                        ' bAmountSet then makes the rest of the file be skipped.
                        If sMON_InvoiceCurrency <> "DKK" And sMON_InvoiceCurrency <> "EUR" Then
                            MsgBox(LRS(15130, Nothing, Nothing, Nothing) & " EUR/DKK" & vbCrLf & xDelim(sImportLineBuffer, ",", 16, Chr(34), "", "") & vbCrLf & LRS(35031, Nothing, Nothing, Nothing) & " " & sE_Account & vbCrLf & LRS(40007, Nothing, Nothing, Nothing) & " " & sMON_InvoiceCurrency & vbCrLf & LRS(10015, Nothing, Nothing, Nothing), MsgBoxStyle.OkOnly, LRS(60066, Nothing, Nothing, Nothing))
                            bAmountSet = True
                        End If

                        'LOKALEDANSKER
                        'TRANSAKTIONSART4050 = Ordinær overførsel
                        '500=DK-Check,110=DK-OrdinærOverfrs.,410=IntlOverf.,110=DK-Overføring sikring
                        '090=DK-Bankoverf.,030=Acceptgiro,120=DK-Udbetaling med kort,444=Solidaroverf.
                        'Følgende koder må der arbejdes videre med:
                        '030=Acceptgiro (DK-Giro) B genfindes i TRANSAKTIONER4050
                        '110=Giro Indbetaling (DK-Giro) G1 ????????? genfindes ikke i TRANSAKTIONER4050
                        '401=Overførsel til udland S genfindes i TRANSAKTIONER4050
                        '404=Check K genfindes i TRANSAKTIONER4050

                        ' New 280510
                        sTxt = Trim(xDelim(sImportLineBuffer, ",", 8, Chr(34), "", ""))
                        ' Field 8 refines the default "150": "U" and "M" give "404", "J" and "S"
                        ' keep "150", and "N" or empty gives "250". Any other letter leaves "150"
                        ' as it is.
                        Select Case sTxt

                            Case "U" ' 1=Udenlandsoverførsel
                                sPayCode = "404"

                            Case "J", "S" ' 5= Kæmpegiro / Acceptgiro
                                sPayCode = "150"

                            Case "N", "" ' 6 = Pengeinstitutoverførsel
                                sPayCode = "250"

                            Case "M", "" ' 8 = Check
                                sPayCode = "404"

                        End Select

                        ' The account prefix is checked after the field-8 mapping, so it has the
                        ' last word for CMBO. For example, "IK12345678" becomes pay code "301"
                        ' with account "12345678", and that "301" later triggers the Unique_Id
                        ' lookup.
                        If Left(sE_Account, 2) = "IK" Then
                            ' Inland Check
                            sPayCode = "301"
                            sE_Account = Mid(sE_Account, 3)
                        ElseIf Left(sE_Account, 5) = "CHECK" Then
                            sPayCode = "160"
                            sE_Account = ""
                            eCheque = BabelFiles.ChequeType.SendToReceiver
                        End If

                    ElseIf xDelim(sImportLineBuffer, ",", 1, Chr(34), "", "") = "CMNI" Then
                        ' NORTHERN INVOICE

                        ' Set default currency
                        If sMON_InvoiceCurrency = "" Then
                            sMON_InvoiceCurrency = "NOK"
                        End If

                        sTxt = Trim(xDelim(sImportLineBuffer, ",", 7, Chr(34), "", ""))
                        ' For CMNI, field 7 first sets both the pay code and the pay type, with
                        ' "M" types for the check, advice and domestic variants and "D" for the
                        ' rest. Unknown letters keep "150"/"D".
                        Select Case sTxt

                            Case "F", "" ' 01 = Foreign
                                sPayCode = "150"
                                sPayType = "D"
                            Case "L" ' 03 = Check
                                sPayCode = "203"
                                sPayType = "M"
                            Case "A" ' 05 Credit Advice
                                sPayCode = "205"
                                sPayType = "M"
                            Case "P" ' 01 = Foreign
                                sPayCode = "201"
                                sPayType = "M"
                            Case "H" ' 04 = Domestic Payments
                                sPayCode = "204"
                                sPayType = "M"
                            Case "K" '= Foreign Cheque
                                sE_Account = ""
                                ' Generelle Fremmedcheck!!!
                                sPayCode = "160"
                                sPayType = "D"
                        End Select

                        'sPayType is set a lot of places, earlier in this function
                        sTxt = Trim(xDelim(sImportLineBuffer, ",", 8, Chr(34), "", ""))
                        ' Field 8 is applied after field 7 and overrides it in most cases. For
                        ' example, field 7 "H" with an empty field 8 ends as "250"/"D", so field
                        ' 7's result survives only when field 8 holds a letter other than R, M, U,
                        ' N or empty.
                        Select Case sTxt

                            ' Moved from paytype below
                            Case "R"
                                sPayCode = "301"
                                sPayType = "D"

                            Case "M"
                                ' The result depends on the type chosen from field 7. For example,
                                ' field 7 "L" (type "M") with field 8 "M" gives "222", while field
                                ' 7 "F" (type "D") with field 8 "M" gives "404".
                                If sPayType = "M" Then
                                    sPayCode = "222"
                                Else
                                    sPayCode = "404" '401
                                End If

                            Case "U"
                                sPayCode = "150"
                                sPayType = "D"
                            Case "N", ""
                                ' New 140103
                                sPayCode = "250"
                                sPayType = "D"
                        End Select
                        ' Norwegian records are tagged "NO" here, and the Swedish branch sets "SE"
                        ' in the same way; CMBO records set no country at this point.
                        BANK_CountryCode = "NO"
                        'Modified 150704
                    ElseIf xDelim(sImportLineBuffer, ",", 1, Chr(34), "", "") = "CMSI" Then
                        'Modified 20070302
                        ' New code 20070301 for Cargo SE
                        ' Set default currency
                        If sMON_InvoiceCurrency = "" Then
                            sMON_InvoiceCurrency = "SEK"
                        End If

                        sTxt = Trim(xDelim(sImportLineBuffer, ",", 7, Chr(34), "", ""))
                        ' For CMSI, field 7 chooses between foreign ("G"), Postgiro ("P", code
                        ' "190"), Bankgiro ("K") and foreign cheque ("U", which clears the
                        ' account). All of these use pay type "D".
                        Select Case sTxt

                            Case "G" '  = Foreign Payments
                                sPayCode = "150"
                                sPayType = "D"
                            Case "P" '  = E_Account = Pg
                                sPayCode = "190"
                                sPayType = "D"
                            Case "K" '= Bg
                                sPayCode = "150"
                                sPayType = "D"
                            Case "U" '= Foreign Cheque
                                sE_Account = ""
                                sPayCode = "160"
                                sPayType = "D"
                        End Select

                        ' The POSTGIRO special forces code "190" whatever field 7 held. A field 8
                        ' of "U", "N" or empty still replaces it in the next Select, while "M"
                        ' keeps it.
                        If oCargo.Special = "POSTGIRO" Then
                            ' Added 20080508 due to telprobs about Postgiro
                            sPayCode = "190"
                            sPayType = "D"
                        End If

                        'sPayType is set a lot of places, earlier in this function
                        sTxt = Trim(xDelim(sImportLineBuffer, ",", 8, Chr(34), "", ""))
                        Select Case sTxt

                            ' Moved from paytype below
                            Case "R"
                                ' "R" only forces type "D" here; unlike the Norwegian branch, the
                                ' pay code from field 7 is kept.
                                sPayType = "D"

                            Case "M"
                                If sPayType = "M" Then
                                    sPayCode = "222"
                                ElseIf sPayCode <> "190" Then
                                    ' Not Postgiro
                                    sPayCode = "404" '401
                                End If

                            Case "U"
                                sPayCode = "150"
                                sPayType = "D"
                            Case "N", ""
                                sPayCode = "250"
                                sPayType = "D"
                        End Select
                        BANK_CountryCode = "SE"

                    End If

                    ' All three domestic layouts transfer in the invoice currency; there is no
                    ' separate transfer-currency field for them.
                    sMON_TransferCurrency = sMON_InvoiceCurrency
                    sE_Name = xDelim(sImportLineBuffer, ",", 16, Chr(34), "", "")
                    ' The name falls back from field 16 to field 21 (FENDAREN, trimmed) or field
                    ' 20, then to "Unknown", so it is never empty.
                    If EmptyString(sE_Name) Then
                        ' 05.08.2014 Added special
                        If oCargo.Special = "FENDAREN" Then
                            sE_Name = Trim(xDelim(sImportLineBuffer, ",", 21, Chr(34), "", ""))

                        Else
                            sE_Name = xDelim(sImportLineBuffer, ",", 20, Chr(34), "", "")
                        End If
                        If EmptyString(sE_Name) Then
                            sE_Name = "Unknown"
                        End If
                    End If
                    sE_Adr1 = xDelim(sImportLineBuffer, ",", 17, Chr(34), "", "")
                    sE_Adr2 = xDelim(sImportLineBuffer, ",", 18, Chr(34), "", "")
                    sE_Adr3 = xDelim(sImportLineBuffer, ",", 19, Chr(34), "", "")

                    If Len(sE_Adr3) > 0 Then
                        If IsNumeric(Left(sE_Adr3, 4)) Then
                            ' For example, "1234 Town" gives zip Trim("1234 ") = "1234" and city
                            ' Trim(" Town") = "Town". When the first four characters are not
                            ' numeric, zip and city are left unchanged.
                            sE_Zip = Trim(Left(sE_Adr3, 5))
                            sE_City = Trim(Mid(sE_Adr3, 5))
                        End If
                    Else
                        ' 120110 Added last If due to problems with a special case
                        ' Also "normal" adr 2 CITY ???
                        If IsNumeric(Left(sE_Adr2, 4)) Then
                            sE_Zip = Trim(Left(sE_Adr2, 5))
                            sE_City = Trim(Mid(sE_Adr2, 5))
                        End If
                    End If

                    If xDelim(sImportLineBuffer, ",", 1, Chr(34), "", "") = "CMBO" Then
                        ' For CMBO, the receiver's statement text comes from field 22.
                        sText_E_Statement = xDelim(sImportLineBuffer, ",", 22, Chr(34), "", "")
                        ' The own reference comes from field 20, else field 14. For
                        ' DK_VALROBEX_CMBO, a non-empty field 82 overrides both.
                        sREF_Own = xDelim(sImportLineBuffer, ",", 20, Chr(34), "", "")
                        If EmptyString(sREF_Own) Then
                            sREF_Own = xDelim(sImportLineBuffer, ",", 14, Chr(34), "", "")
                        End If

                        ' Added 240409
                        If oCargo.Special = "DK_VALROBEX_CMBO" Then
                            ' Rewritten 280515
                            sTxt = ""
                            sTxt = xDelim(sImportLineBuffer, ",", 82, Chr(34), "", "")
                            If Not EmptyString(sTxt) Then
                                Me.sREF_Own = sTxt.Trim
                            End If
                        End If

                        sText_I_Statement = xDelim(sImportLineBuffer, ",", 20, Chr(34), "", "")
                        ' When field 20 is empty, fields 14 and 15 are joined with no separator,
                        ' so a maintainer adding a space must check what consumes this text.
                        If sText_I_Statement = "" Then
                            'Concatenate several fields
                            sText_I_Statement = xDelim(sImportLineBuffer, ",", 14, Chr(34), "", "") _
                                & xDelim(sImportLineBuffer, ",", 15, Chr(34), "", "")
                        End If
                    ElseIf xDelim(sImportLineBuffer, ",", 1, Chr(34), "", "") = "CMNI" Then
                        ' For CMNI and CMSI, field 20 serves as both the own reference and the
                        ' internal statement text, with no fallback when it is empty.
                        sText_I_Statement = xDelim(sImportLineBuffer, ",", 20, Chr(34), "", "")
                        sREF_Own = xDelim(sImportLineBuffer, ",", 20, Chr(34), "", "")
                        sText_E_Statement = xDelim(sImportLineBuffer, ",", 22, Chr(34), "", "")
                    ElseIf xDelim(sImportLineBuffer, ",", 1, Chr(34), "", "") = "CMSI" Then
                        sText_I_Statement = xDelim(sImportLineBuffer, ",", 20, Chr(34), "", "")
                        sREF_Own = xDelim(sImportLineBuffer, ",", 20, Chr(34), "", "")
                        sText_E_Statement = xDelim(sImportLineBuffer, ",", 22, Chr(34), "", "")
                    End If

                ElseIf xDelim(sImportLineBuffer, ",", 1, Chr(34), "", "") = "CMUO" _
                    Or xDelim(sImportLineBuffer, ",", 1, Chr(34), "", "") = "CMUONO" _
                    Or xDelim(sImportLineBuffer, ",", 1, Chr(34), "", "") = "CMUOSE" Then

                    ' UDL OUT!!!

                    sPayType = "I"
                    sPayCode = "150"
                    sFormatType = "DanskeBankLokaleDanske"

                    ' The international records set type "I" and take the account country from the
                    ' record type: "CMUONO" gives NO, "CMUOSE" gives SE, and plain "CMUO" gives
                    ' DK.
                    If xDelim(sImportLineBuffer, ",", 1, Chr(34), "", "") = "CMUONO" Then
                        sBANK_AccountCountryCode = "NO"
                    ElseIf xDelim(sImportLineBuffer, ",", 1, Chr(34), "", "") = "CMUOSE" Then
                        sBANK_AccountCountryCode = "SE"
                    Else
                        sBANK_AccountCountryCode = "DK"
                    End If
                    sI_Account = xDelim(sImportLineBuffer, ",", 2, Chr(34), "", "")
                    sE_Account = xDelim(sImportLineBuffer, ",", 3, Chr(34), "", "")
                    ' The "CHECK" prefix is tested right after reading the account, so a later
                    ' empty field 8 also yields a cheque by another route.
                    If Left(sE_Account, 5) = "CHECK" Then
                        sPayCode = "160"
                        sE_Account = ""
                        eCheque = BabelFiles.ChequeType.SendToReceiver
                    End If
                    ' In this layout the currency is field 4 and the date field 7, parsed with the
                    ' same three rules as the domestic records; there is no default currency here.
                    sMON_InvoiceCurrency = UCase(xDelim(sImportLineBuffer, ",", 4, Chr(34), "", ""))
                    sMON_TransferCurrency = sMON_InvoiceCurrency
                    sTxt = xDelim(sImportLineBuffer, ",", 7, Chr(34), "", "")
                    If Len(sTxt) = 0 Then
                        dDate_Payment = DateSerial(Year(Now), Month(Now), DateAndTime.Day(Now))
                    ElseIf Len(sTxt) = 8 Then
                        dDate_Payment = DateSerial(CInt(Right(sTxt, 4)), CInt(Mid(sTxt, 3, 2)), CInt(Left(sTxt, 2)))
                    Else
                        dDate_Payment = DateSerial(CInt(Right(sTxt, 2)), CInt(Mid(sTxt, 3, 2)), CInt(Left(sTxt, 2)))
                    End If
                    'Modified the next lines 08.01.2014
                    '1 = RTGS-overførsel (Same Day)
                    '2 = Forsendelser (ikke i brug)
                    '3 = Hasteoverførsel (Straks)
                    '4 = Bank-til-bank overførsel
                    '5 = Overførsel (til egen konto)
                    sTxt = Trim(xDelim(sImportLineBuffer, ",", 8, Chr(34), "", ""))
                    ' Codes "1", "2" and "4" change nothing, "3" marks priority, "5" marks a
                    ' transfer to own account, and an empty code turns the payment into a cheque.
                    ' Any other value leaves all of these untouched.
                    Select Case sTxt
                        Case "1" ' 1=RTGS-overførsel (Same Day)
                        Case "2"
                            ' 2 = Forsendelser (ikke i brug)
                        Case "3"
                            'Hasteoverførsel (Straks)
                            bPriority = True
                        Case "4"
                            ' 4 = Bank-til-bank overførsel
                        Case "5"
                            ' 5 = Overførsel (til egen konto)
                            bToOwnAccount = True

                        Case ""
                            ' No code, assume cheque
                            sPayCode = "160"
                            sE_Account = ""
                            eCheque = BabelFiles.ChequeType.SendToReceiver
                    End Select

                    ' Fields 9–12 hold the receiver's name and address and fields 13–16 the
                    ' receiving bank's. Unlike the domestic layouts, the name has no fallback.
                    sE_Name = xDelim(sImportLineBuffer, ",", 9, Chr(34), "", "")
                    sE_Adr1 = xDelim(sImportLineBuffer, ",", 10, Chr(34), "", "")
                    sE_Adr2 = xDelim(sImportLineBuffer, ",", 11, Chr(34), "", "")
                    sE_Adr3 = xDelim(sImportLineBuffer, ",", 12, Chr(34), "", "")
                    sBANK_Name = xDelim(sImportLineBuffer, ",", 13, Chr(34), "", "")
                    sBANK_Adr1 = xDelim(sImportLineBuffer, ",", 14, Chr(34), "", "")
                    sBANK_Adr2 = xDelim(sImportLineBuffer, ",", 15, Chr(34), "", "")
                    sBANK_Adr3 = xDelim(sImportLineBuffer, ",", 16, Chr(34), "", "")

                    'Modified 080407
                    'Modified 110118 - adjusted for Cargo OUT
                    'Local expenses on debtor
                    sTxt = xDelim(sImportLineBuffer, ",", 17, Chr(34), "", "")
                    ' Field 17 sets the charge flags: "1" gives domestic true and abroad false,
                    ' "2" gives both true, and "3" gives both false. Any other value leaves the
                    ' flags as they were before this call.
                    Select Case sTxt
                        Case "1"  'The beneficiary shall bear all outgoing charges, SEB to apply "Charge me - domestic" on the transferring swift message.
                            bMON_ChargeMeDomestic = True
                            bMON_ChargeMeAbroad = False
                        Case "2" 'The originator shall bear all outgoing charges, SEB to apply "Charge me - abroad" in the transferring swift message.
                            bMON_ChargeMeDomestic = True
                            bMON_ChargeMeAbroad = True

                        Case "3" 'SEB to apply "no instructions" in the transferring swift message.
                            ' But: Technical solution does NOT permit that; therefor we use default SHA or BEN
                            bMON_ChargeMeDomestic = False
                            bMON_ChargeMeAbroad = False

                    End Select

                    ' make one notification message from 3-5 lines
                    sNOTI_NotificationMessageToBank = sNOTI_NotificationMessageToBank & " " & Trim(xDelim(sImportLineBuffer, ",", 22, Chr(34), "", ""))
                    sNOTI_NotificationMessageToBank = sNOTI_NotificationMessageToBank & " " & Trim(xDelim(sImportLineBuffer, ",", 23, Chr(34), "", ""))
                    sNOTI_NotificationMessageToBank = sNOTI_NotificationMessageToBank & " " & Trim(xDelim(sImportLineBuffer, ",", 24, Chr(34), "", ""))
                    ' Fields 22–24 are appended to any existing message with single spaces, and
                    ' the final Trim removes the leading space and any trailing blanks, so empty
                    ' fields add only interior spaces.
                    sNOTI_NotificationMessageToBank = Trim(sNOTI_NotificationMessageToBank)
                    ' Marks the notification as directed to the bank, which matches the message
                    ' field it fills.
                    iNOTI_NotificationParty = 1

                    sFRW_ForwardContractNo = xDelim(sImportLineBuffer, ",", 27, Chr(34), "", "")
                    ' When field 27 is empty, field 28 fills the same member.
                    If EmptyString(sFRW_ForwardContractNo) Then
                        ' Chequeno at position 28
                        sFRW_ForwardContractNo = xDelim(sImportLineBuffer, ",", 28, Chr(34), "", "")
                    End If
                    sE_CountryCode = xDelim(sImportLineBuffer, ",", 30, Chr(34), "", "")
                    ' Field 39 supplies both the own reference and the internal statement text;
                    ' the own reference is later passed to the profile lookup and copied onto the
                    ' invoice.
                    sREF_Own = xDelim(sImportLineBuffer, ",", 39, Chr(34), "", "")
                    sText_I_Statement = xDelim(sImportLineBuffer, ",", 39, Chr(34), "", "")

                    ' 080511 Added next IF
                    If sPayCode = "160" Then
                        ' Send to payee or receiver
                        sTxt = xDelim(sImportLineBuffer, ",", 43, Chr(34), "", "")
                        ' Only cheques reach this point. "1" and "2" send the cheque to the payer,
                        ' and "3" or empty send it to the receiver. Any other value keeps
                        ' SendToReceiver, which both cheque paths set earlier.
                        Select Case sTxt
                            Case "1"
                                eCheque = BabelFiles.ChequeType.SendToPayer
                            Case "2"
                                eCheque = BabelFiles.ChequeType.SendToPayer
                            Case "3", ""
                                eCheque = BabelFiles.ChequeType.SendToReceiver
                        End Select
                    End If

                    ' ADDED 131208
                    ' Mods for Cargo IN, and also for outgoing Foreign payments
                    sBANK_SWIFTCode = xDelim(sImportLineBuffer, ",", 51, Chr(34), "", "")
                    ' Field 52 is a clearing-code type: AT and BL map to Bankleitzahl, CP and CH
                    ' map to Chips, FW maps to Fedwire, SC maps to SortCode, and CC or anything
                    ' else maps to NoBranchType. The branch number itself is field 53.
                    sTxt = xDelim(sImportLineBuffer, ",", 52, Chr(34), "", "")
                    Select Case sTxt
                        Case "AT"  ' Austria
                            eBANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl
                        Case "BL" ' Deutch bank
                            eBANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl
                        Case "CC" ' Canada
                            eBANK_BranchType = BabelFiles.BankBranchType.NoBranchType
                        Case "CP" ' USA
                            eBANK_BranchType = BabelFiles.BankBranchType.Chips
                        Case "CH" ' USA
                            eBANK_BranchType = BabelFiles.BankBranchType.Chips
                        Case "FW" ' USA
                            eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                        Case "SC" ' UK
                            eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                        Case Else
                            eBANK_BranchType = BabelFiles.BankBranchType.NoBranchType
                    End Select
                    sBANK_BranchNo = xDelim(sImportLineBuffer, ",", 53, Chr(34), "", "")
                    sBANK_CountryCode = xDelim(sImportLineBuffer, ",", 54, Chr(34), "", "")
                    'Kode pr. 08072005
                    If Len(sE_CountryCode) = 0 Then
                        ' The receiver's country comes from field 30, falling back to field 56
                        ' only when field 30 is empty.
                        sE_CountryCode = xDelim(sImportLineBuffer, ",", 56, Chr(34), "", "")
                    End If

                End If

                ' These are set even when field 1 matches none of the six record types, so an
                ' invoice is still created for such a line, with payment fields left at their
                ' previous values.
                bContinue = True
                bInvExists = True

                ' In the unsupported-currency case, every remaining line of the file is skipped
                ' and "ERROR" is returned without creating an invoice, so the caller stops
                ' reading.
                If bAmountSet Then
                    ' Loop until the end of files

                    Do While Not oFile.AtEndOfStream
                        oFile.SkipLine()
                    Loop

                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If

            Else
                Exit Do
            End If

            If bContinue Then
                ' Profilemod
                '------------------------------------
                If bProfileInUse Then
                    ' With a profile active, the debit account and own reference select the output
                    ' file ID. This runs before the invoice is created, so it sees the header
                    ' values only.
                    iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If
                '------------------------------------
            End If

            If bInvExists Then

                ' The new invoice shares the open file, profile, import format and status code,
                ' because Import reads its own lines directly from oFile.
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode

                ' Import starts from the current header line and returns the first line it did not
                ' consume; that line becomes the buffer, and this method hands it back to its
                ' caller.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                ' Assigned after Import so that the payment's own reference overrides whatever the
                ' invoice read for itself.
                oInvoice.REF_Own = sREF_Own ' 11.01.2022

                bFirstIsRead = True
                bFirstIsRead = True

            End If

            ' Only a "301" pay code is refined, set by a CMBO "IK" account or a CMNI field 8 of
            ' "R". The first invoice whose Unique_Id is longer than three characters decides the
            ' code from its first two characters.
            If sPayCode = "301" Then
                ' Special for Norge
                ' Default for paytype D, means Inland check
                ' I will use remittance infoes to create unique ID, in order to join posts
                For Each oInvoice In Invoices
                    If Not EmptyString(oInvoice.Unique_Id) Then
                        ' For example, a Unique_Id starting "04" turns "301" into "304", and "73…"
                        ' turns it into "373"; an unlisted prefix keeps "301".
                        If oInvoice.Unique_Id.Length > 3 Then
                            '07.08.2020
                            Select Case oInvoice.Unique_Id.Substring(0, 2)
                                Case "04"
                                    sPayCode = "304" ' Barnetrygd
                                Case "01"
                                    sPayCode = "311" ' Lønn
                                Case "15" 'Added 20.04.2020
                                    sPayCode = "315" ' Honorar
                                Case "71"
                                    sPayCode = "371" ' Bidrag
                                Case "73"
                                    sPayCode = "373" ' Husleie
                                Case "75"
                                    sPayCode = "375" ' Salær
                                Case Else
                                    'nope; leave sPayCode as is
                            End Select

                            ' The loop stops at the first qualifying Unique_Id even when its
                            ' prefix matched nothing, so later invoices are never consulted.
                            Exit For
                        End If
                    End If
                Next oInvoice

            End If
            ' This exit applies only when the file is finished and no line is left in the buffer;
            ' otherwise the next pass leaves through the bFirstIsRead branch.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then
                    Exit Do
                End If
            End If
        Loop
        ' This runs on every exit path, including the "ERROR" path, where no invoice was added.
        Call AddInvoiceAmountOnPayment() 'Have to be called because we have overwritten MON_InvoiceAmount

        ' Either the next unread line, "ERROR", or an empty string at end of file.
        Return sImportLineBuffer

    End Function


#End Region
End Class
