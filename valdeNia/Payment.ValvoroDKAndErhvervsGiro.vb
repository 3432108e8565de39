' Parses one payment from either of two bank import layouts into the fields of the shared Payment
' class, then hands the current import line to a new Invoice, which reads the following lines.
' ReadValvoro_DK_Domestic reads comma-separated, quote-aware fields from sImportLineBuffer.
' ReadErhvervsGiro reads fixed-width records that are keyed by a two-character record type. Both
' write into class-level fields such as sPayCode, sPayType, sE_Account and dDate_Payment. Both
' call AddInvoiceAmountOnPayment after the loop and return the line that is left unconsumed. The
' caller uses that returned line as the start of the next record.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment

    'Own implementation
    Private Function ReadValvoro_DK_Domestic() As String
        Dim sTmp As String 'Temp string
        Dim oInvoice As valdeNia.Invoice
        Dim bEOF As Boolean
        Dim bInvoice As Boolean
        Dim bCompany As Boolean
        Dim sVersion As String

        bEOF = False

        Do While True

            bCompany = False
            bInvoice = False

            If Not bEOF Then
                'First line in account

                sPayType = "D"
                sFormatType = "Valvoro_DK_Domestic"

                ' Field 1 is the transaction type and decides the base pay code; the name sTmp is
                ' reused for the date later, so ERH400 checks further down re-read field 1 instead
                ' of relying on sTmp.
                sTmp = xDelim(sImportLineBuffer, ",", 1, """", "", "")
                Select Case sTmp
                    Case "ERH350"
                        'Indbetaling.  Volks- og girokontoindbetaling
                        sPayCode = "150"
                    Case "ERH351"
                        'Lønoverførsel. Bruges til lønoverførsler
                        '   med 2 løn-/feriekonti udstedt af banken.
                        '   De efterfølgende poster udstedt med
                        '   Valvoros 3. løn-/feriekonto for
                        '   336 Hb betales også under denne overskrift
                        sPayCode = "371"
                    Case "ERH352"
                        'Online giro.  Bruges til transaktioner
                        '   mellem kunder, der ikke har Hb-Netbank.
                        sPayCode = "304"
                    Case "ERH354"
                        'Transaktioner i dollar
                        sPayCode = "311"
                    Case "ERH356"
                        'Transfereringspost
                        sPayCode = "150"
                    Case "ERH357"
                        'Lønoverførsel, Pensioner, Forskellige
                        'Brugt til lønoverførsler med asterisk
                        '   samt lønoverførsler til privatkunder.
                        '   Også til hævning fra checkkonto til
                        '   girokonto.
                        sPayCode = "373"
                    Case "ERH358"
                        'Lønoverførsel, Pensioner, Forskellige
                        'Også til hævning fra privatkonto.
                        sPayCode = "375"
                    Case "ERH400"
                        'Udbetalinger. En ERH400-transaktion
                        'refererer til en ERH350-transaktion.
                        sPayCode = "150"
                        sPayType = "I"
                    Case "ERH750"
                        'Overførsel
                        sPayCode = "150"
                    Case "ERH755"
                        'Betalinger
                        sPayCode = "150"
                    Case "ERH756"
                        'Kortgebyrer m.v.
                        sPayCode = "150"
                    Case Else
                        'Unknown type
                        Err.Raise(10032, "ReadValvoro_DK_Domestic", LRS(10032, sTmp, Nothing, Nothing))
                End Select

                sI_Account = xDelim(sImportLineBuffer, ",", 2, """", "", "") 'Team Payments Company Account
                sREF_Own = xDelim(sImportLineBuffer, ",", 3, """", "", "") 'Relationskode
                sE_Account = xDelim(sImportLineBuffer, ",", 4, """", "", "") 'Receiver account ' Errorfix 5071

                ' Only non-ERH400 accounts are stripped; vbTextCompare makes the match
                ' case-insensitive, so "fi 12345678" and "FI 12345678" both become "12345678"
                ' after Trim.
                If sTmp <> "ERH400" Then
                    sE_Account = Trim(Replace(Replace(sE_Account, "FI", "", 1, , vbTextCompare), "GIRO", "", 1, , vbTextCompare))
                End If

                sE_Name = xDelim(sImportLineBuffer, ",", 5, """", "", "")
                If sTmp = "ERH400" Then
                    'Reciever address is only possible in ERH400
                    sE_Adr1 = xDelim(sImportLineBuffer, ",", 6, """", "", "") 'Receiver address 
                    sE_Adr2 = xDelim(sImportLineBuffer, ",", 7, """", "", "") 'Receiver address
                    sE_Adr3 = xDelim(sImportLineBuffer, ",", 8, """", "", "") 'Receiver address 
                End If

                ' Field 10 is read as DDMMYY: "150324" gives day 15 and month 3, and the last two
                ' characters "24" are passed to DateSerial as the year; an empty field falls back
                ' to today's date with the time part dropped.
                sTmp = xDelim(sImportLineBuffer, ",", 10, """", "", "") ' Errorfix 5071
                If Len(sTmp) = 0 Then
                    dDate_Payment = DateSerial(Year(Now), Month(Now), Day(Now))
                Else
                    dDate_Payment = DateSerial(CInt(Right(sTmp, 2)), CInt(Mid(sTmp, 3, 2)), CInt(Left(sTmp, 2)))
                End If

                ' Field 11 is kept both as a version value for ERH350 subcodes and, for ERH400, as
                ' the SWIFT code read below.
                sVersion = xDelim(sImportLineBuffer, ",", 11, """", "", "")

                ' These version values override the pay code already chosen for ERH350, and for
                ' some of them the pay type too; any other version keeps pay code "150" and type
                ' "D".
                If xDelim(sImportLineBuffer, ",", 1, """", "", "") = "ERH350" Then
                    Select Case sVersion
                        Case "0027", "0035"
                            'Self set subcode to 203
                            sPayCode = "203"
                            sPayType = "S"
                        Case "0302"
                            'Manual self set subcode to 202
                            sPayCode = "202"
                            sPayType = "M"
                        Case "0329"
                            'Indbetalingspost. Tjekaftaler
                            sPayCode = "105"
                        Case "0515"
                            'Privatkunder Giro
                            sPayCode = "130"
                    End Select
                End If

                ' International details are only parsed for these types, and the branch type and
                ' country code are chosen from the bank fields.
                If xDelim(sImportLineBuffer, ",", 1, """", "", "") = "ERH400" Or xDelim(sImportLineBuffer, ",", 1, """", "", "") = "ERH500" Then
                    sBANK_SWIFTCode = xDelim(sImportLineBuffer, ",", 11, """", "", "")
                    sBANK_Name = Replace(Replace(xDelim(sImportLineBuffer, ",", 16, """", "", ""), "", "", 1, -1, vbTextCompare), "/", "", 1, -1, vbTextCompare)
                    sBANK_Adr1 = Replace(xDelim(sImportLineBuffer, ",", 17, """", "", ""), "", "", 1, -1, vbTextCompare)
                    sBANK_Adr2 = Replace(xDelim(sImportLineBuffer, ",", 18, """", "", ""), "", "", 1, -1, vbTextCompare)
                    sBANK_Adr3 = Replace(xDelim(sImportLineBuffer, ",", 19, """", "", ""), "", "", 1, -1, vbTextCompare)
                    sE_CountryCode = xDelim(sImportLineBuffer, ",", 38, """", "", "")
                    sBANK_BranchNo = Replace(xDelim(sImportLineBuffer, ",", 12, """", "", ""), "", "", 1, -1, vbTextCompare)
                    ' A bank name that starts with a Fedwire or sort-code prefix replaces the
                    ' branch number field, so the prefix check below sees it.
                    If Left(sBANK_Name, 2) = "FW" Or Left(sBANK_Name, 2) = "SC" Then
                        sBANK_BranchNo = sBANK_Name
                    End If

                    ' The first two characters of the branch number pick the clearing system;
                    ' empty or unknown prefixes are treated as SWIFT, and Fedwire and sort code
                    ' also force the receiver country.
                    Select Case Left$(sBANK_BranchNo, 2)
                        Case ""
                            eBANK_BranchType = BabelFiles.BankBranchType.SWIFT
                        Case "SW"
                            eBANK_BranchType = BabelFiles.BankBranchType.SWIFT
                        Case "FW"
                            eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                            ' Set CountryCode to US
                            sE_CountryCode = "US"
                        Case "SC"
                            eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                            ' Set CountryCode to UK
                            sE_CountryCode = "GB"
                        Case "BL"
                            eBANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl
                        Case "CH"
                            eBANK_BranchType = BabelFiles.BankBranchType.Chips
                        Case "ZA"
                            eBANK_BranchType = BabelFiles.BankBranchType.ZASortCode
                        Case Else
                            eBANK_BranchType = BabelFiles.BankBranchType.SWIFT
                    End Select
                    ' A non-numeric two-character prefix is cut off: "FW021000021" becomes
                    ' "021000021", while an all-digit branch number is left as it is.
                    If Not IsNumeric(Left(sBANK_BranchNo, 2)) Then
                        sBANK_BranchNo = Mid$(sBANK_BranchNo, 3)
                    End If
                    ' With no country in field 38, characters 5-6 of the SWIFT BIC are used as the
                    ' country, for example "DABADKKK" gives "DK".
                    If EmptyString(sE_CountryCode) Then
                        sE_CountryCode = Mid$(sBANK_SWIFTCode, 5, 2)
                    End If
                    ' Field 20 values "00" or "01" set bPriority; nothing in this method clears it
                    ' back to False.
                    If xDelim(sImportLineBuffer, ",", 20, """", "", "") = "00" Or xDelim(sImportLineBuffer, ",", 20, """", "", "") = "01" Then
                        bPriority = True
                    End If

                End If

                ' Only plain domestic items still on pay code "150" get the version field copied
                ' into the statement text; the ERH350 subcodes above change the code or type and
                ' skip this.
                If sPayCode = "150" And sPayType = "D" Then
                    'Full failtext myst be available for returned payments
                    sText_E_Statement = sVersion
                End If

                ' A blank currency field defaults to DKK, and the transfer currency always mirrors
                ' the invoice currency.
                sMON_InvoiceCurrency = Trim(xDelim(sImportLineBuffer, ",", 13, """", "", "")) 'Currency of the funds invoiced
                If sMON_InvoiceCurrency = "" Then
                    sMON_InvoiceCurrency = "DKK"
                End If
                sMON_TransferCurrency = sMON_InvoiceCurrency 'Payment currency

                'Debt/Ext/Cred
                Select Case xDelim(sImportLineBuffer, ",", 22, """", "", "")
                    Case "S"
                        bMON_ChargeMeDomestic = True
                        bMON_ChargeMeAbroad = False
                    Case "O"
                        bMON_ChargeMeDomestic = True
                        bMON_ChargeMeAbroad = True
                    Case "B"
                        bMON_ChargeMeDomestic = False
                        bMON_ChargeMeAbroad = False
                    Case Else
                        'Use default, SHA
                        bMON_ChargeMeDomestic = True
                        bMON_ChargeMeAbroad = False
                End Select

                sNOTI_NotificationMessageToBank = Trim(xDelim(sImportLineBuffer, ",", 26, """", "", ""))
                ' The two message fields are joined with a single space, so an empty second field
                ' still leaves a trailing space.
                sNOTI_NotificationMessageToBank = sNOTI_NotificationMessageToBank & " " & Trim(xDelim(sImportLineBuffer, ",", 27, """", "", ""))
                sI_Name = Trim(xDelim(sImportLineBuffer, ",", 28, """", "", "")) 'Name of sender
                sI_Adr1 = Trim(xDelim(sImportLineBuffer, ",", 29, """", "", "")) 'Adress of sender
                sI_Adr2 = Trim(xDelim(sImportLineBuffer, ",", 30, """", "", "")) 'Address of sender
                ' The third sender address line joins fields 31 and 32 with a space.
                sI_Adr3 = Trim(xDelim(sImportLineBuffer, ",", 31, """", "", "")) & " " & Trim(xDelim(sImportLineBuffer, ",", 32, """", "", ""))


                ' Setting both flags sends control to the account check and then to the invoice
                ' import below.
                bInvoice = True
                bCompany = True

            Else
                Exit Do
            End If

            ' When a profile is active, the sender account and own reference choose the output
            ' file id for this payment.
            If bCompany Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bInvoice Then
                ' The invoice is given the file, profile, format and status, then imports from the
                ' current line onward. It returns the first line it did not use, which becomes the
                ' buffer for the checks below and for the caller.
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode

                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

                ' Once an invoice has been read, the next pass through the loop takes the Else
                ' branch and exits, so each call produces one payment.
                bEOF = True
                bEOF = True
            End If

            ' At end of stream with nothing left in the buffer, the loop ends at once instead of
            ' making another pass.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then
                    Exit Do
                End If
            End If
        Loop

        'If we get this far, the payment cargoend will be errorfree
        Call AddInvoiceAmountOnPayment()

        ' The returned line is the first line not consumed by this payment, or empty at end of
        ' file.
        ReadValvoro_DK_Domestic = sImportLineBuffer

    End Function
    'Denne indlæser ErhvervsGiro. Kun manuelt behandlet betalinger.
    'Det egentlige Erhvervsgiro er DTAUS, og indlæses ved readDTAGeneric.
    Private Function ReadErhvervsGiro() As String
        Dim sTmp As String 'Temp string
        Dim oInvoice As valdeNia.Invoice
        Dim bEOF As Boolean
        Dim bInvoice As Boolean
        Dim bCompany As Boolean
        Dim bLastLine As Boolean


        bEOF = False

        Do While True

            bCompany = False
            bInvoice = False

            If Not bEOF Then
                'First line in account

                sPayType = "D"

                ' Characters 8-9 of each fixed-width record give its type. "20" holds receiver
                ' name and address, "30" holds account, amount and date, and other types match no
                ' case and change nothing here.
                sTmp = Mid$(sImportLineBuffer, 8, 2)

                Select Case sTmp
                    Case "20"
                        'Recv name and address
                        sE_Name = Mid$(sImportLineBuffer, 11, 30)
                        sE_Adr1 = Mid$(sImportLineBuffer, 41, 30)
                        sE_Adr2 = Mid$(sImportLineBuffer, 71, 30)
                        sE_Zip = Mid$(sImportLineBuffer, 101, 4)
                        sE_City = Mid$(sImportLineBuffer, 105, 25)

                        ' bLastLine makes the loop read the next record from the file before going
                        ' round again, so a "20" record is always followed by reading its "30"
                        ' record.
                        bLastLine = True
                        bInvoice = False
                    Case "30"
                        'Receiving bank account and amount
                        If EmptyString(sE_Name) Then
                            If oCargo.Special <> "NOCRLF" Then
                                'Use name from company part
                                sE_Name = Mid$(sImportLineBuffer, 104, 30)
                            End If
                        End If
                        ' The debit account comes from the cargo, not from the record.
                        sI_Account = oCargo.I_Account
                        sFormatType = "ErhvervsGiro" 'Format and ruleset in mapping file

                        sTmp = Mid$(sImportLineBuffer, 11, 3)
                        ' Characters 11-13 are the transaction code that selects the pay code;
                        ' unknown codes raise error 10032 and stop the import.
                        Select Case sTmp

                            Case "410"
                                'Manuelt gironummer
                                'Nogen manuel behandling kræves ved de differerende
                                '  typer af betalingerne
                                bPriority = True
                                sPayCode = "175"
                            Case "411"
                                'Udbetaling - gironummer
                                'Nogen manuel behandling kræves ved de differerende
                                '  typer af betalingerne
                                sPayCode = "180"

                                'Full failtext need to be returned for 411
                                'Reason: Sendingen er ikke til din kunde. Girokortet
                                'returneres til Dankort Service, som vil sørge for
                                'genudsendelse
                                sText_E_Statement = Mid$(sImportLineBuffer, 104, 20)
                            Case "605"

                                sPayCode = "203"
                                sPayType = "S"

                            Case "630"
                                'Check no need
                                sPayCode = "150"

                                'New 28.12.05
                                eCheque = BabelFiles.ChequeType.SendToReceiver
                            Case "910" '22.12.2006
                                sPayCode = "301"

                            Case Else
                                'Unknown type
                                Err.Raise(10032, "ReadErhvervsgiro", LRS(10032, sTmp, Nothing, Nothing))
                        End Select
                        ' The chosen pay code is also stored on the cargo, so it is kept after
                        ' this method returns.
                        oCargo.PayCode = sPayCode

                        ' Characters 16-29 become both the own reference and the statement text,
                        ' except for pay code "301", which leaves both as they were.
                        sTmp = Mid$(sImportLineBuffer, 16, 14)
                        If sPayCode <> "301" Then
                            sREF_Own = sTmp
                            sText_I_Statement = sTmp
                        End If

                        sTmp = Mid$(sImportLineBuffer, 34, 4) 'Girocentral, Bankkode, postkontor m.v.
                        ' A code of "0000" adds nothing, so the account is just the 10 characters
                        ' at 43; otherwise the 4-character code is placed first.
                        If sTmp = "0000" Then
                            sTmp = ""
                        End If
                        sE_Account = sTmp & Mid$(sImportLineBuffer, 43, 10)
                        ' For "301" only the last 8 characters are kept: "1234" & "0001234567"
                        ' gives "12340001234567", which becomes "01234567".
                        If sPayCode = "301" Then
                            'Trim to rightmost 8 digits
                            sE_Account = Right(sE_Account, 8)
                        End If
                        ' Characters 71-76 are read as YYMMDD with a fixed "20" century, so
                        ' "240315" becomes 15 March 2024; the length is zero only when the record
                        ' ends before position 71.
                        sTmp = Mid$(sImportLineBuffer, 71, 6)
                        If Len(sTmp) = 0 Then
                            dDate_Payment = DateSerial(Year(Now), Month(Now), Day(Now))
                        Else
                            dDate_Payment = DateSerial(CInt("20" & Left(sTmp, 2)), CInt(Mid(sTmp, 3, 2)), CInt(Right(sTmp, 2)))
                        End If
                        ' Currency comes from the cargo, since the record does not carry it.
                        sMON_InvoiceCurrency = oCargo.MONCurrency
                        bCompany = True
                        bInvoice = True

                End Select
            Else
                Exit Do
            End If

            If bCompany Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bInvoice Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode

                ' The invoice reads from the "30" record onward and returns the next unconsumed
                ' line. The loop then exits at once, so each call builds at most one payment.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

                bEOF = True
                Exit Do
            End If

            If bLastLine Then
                ' The next record is read through the shared record reader. It is passed the
                ' cargo's Special setting and a record length of 125.
                sImportLineBuffer = valdeNia.ReadRecords.ReadErhvervsgiroRecord(oFile, oCargo.Special, 125)

            End If


            ' The loop stops when the file is exhausted and no line is left in the buffer.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then
                    Exit Do
                End If
            End If

        Loop

        'If we get this far, the payment record will be errorfree
        Call AddInvoiceAmountOnPayment()

        ' The caller gets the line left over by the invoice import, or the last record read, and
        ' uses it as the start of the next payment.
        ReadErhvervsGiro = sImportLineBuffer

    End Function
End Class
