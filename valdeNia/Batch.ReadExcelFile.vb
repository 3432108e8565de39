' Reads payment lines from a semicolon- or comma-delimited text export into this batch, starting
' with the line already held in sImportLineBuffer and shaping each pass by the customer layout
' named in oCargo.Special. Each pass of the main loop first runs a Special-specific step that
' skips header or empty lines, asks the user once for account, date or message, or ends the batch
' when a reference or pay type changes. Then a Payment is added, and its Import consumes the
' current line and hands back the next unread one in sImportLineBuffer. The flag bAccountAskedFor
' tells the first pass apart from later ones. Option Compare Text makes plain string comparisons,
' such as the one on oCargo.Special without UCase, case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Batch

#Region "Read functions"

    ''' <summary>
    ''' Returns the line left unread when the loop stops, so the caller can begin the next batch
    ''' with it; the return value is refreshed on every pass, after the Select step that may leave
    ''' the loop first.
    ''' </summary>
    Private Function ReadExcelFile() As String
        'Reads Excel files or other flat files that has semicolons as delimiter

        Dim ofs As New Scripting.FileSystemObject
        Dim oPayment As valdeNia.Payment
        Dim bOK As Boolean
        Dim sAccount, sAccountNo As String
        Dim sPayDay, sMonth, sYear As String
        Dim dAccountPayDate As Date
        Dim response As Integer
        Dim tmpXMLDoc As System.Xml.XmlDocument
        Dim tmpnode As System.Xml.XmlNode
        Dim sCountryCode As String
        Dim sSwiftCode As String
        Dim sBetvaluta As String
        Dim sTemp As String = ""
        ' Stays False until the first payment has been imported (or, for ZENMETRO_MELVARIO, until
        ' the balance line has been read), so prompts and header handling run only once per batch.
        Dim bAccountAskedFor As Boolean
        ' Set when the user cancels a prompt; after the loop it turns into a raised error instead
        ' of totalling the batch.
        Dim bExcelSkipRestOfFile As Boolean
        Dim bExcelDate As Boolean
        ' Only set in the ZENMETRO_MELVARIO branch, where it is also used again when deciding
        ' whether to add a payment.
        Dim sDelimeter As String
        Dim sChar As String

        bAccountAskedFor = False
        sFormatType = "Excel"
        bExcelSkipRestOfFile = False

        ' Each pass handles one current line; the loop ends only through the Exit Do statements in
        ' the Select cases or in the end-of-stream checks at the bottom.
        Do While True
            Select Case UCase(Me.oCargo.Special)

                Case "ZENMETRO_MELVARIO"

                    sDelimeter = ";"
                    sChar = ""
                    If bAccountAskedFor = False Then

                        ' On the first pass the current line is the account line: field 5 holds
                        ' the incoming balance, with a trailing DR marking a debit balance that is
                        ' stored negated.
                        sTemp = Replace(xDelim(sImportLineBuffer, sDelimeter, 5, sChar, "", ""), """", "")
                        'Do some check on the account
                        If Right(sTemp, 2) = "DR" Then
                            nMON_BalanceIN = ConvertToAmount(KeepNumericsAndSignsOnly(sTemp), ",", ".", True, False) * -1
                        Else
                            nMON_BalanceIN = ConvertToAmount(KeepNumericsAndSignsOnly(sTemp), ",", ".", True, False)
                        End If
                        ' Currency and the value in field 3 are kept on oCargo so later code can
                        ' use them for the whole batch.
                        oCargo.MONCurrency = Replace(xDelim(sImportLineBuffer, sDelimeter, 2, sChar, "", ""), """", "")
                        oCargo.Temp = Replace(xDelim(sImportLineBuffer, sDelimeter, 3, """""", "", ""), """", "")

                    End If

                    'Added 06.04.2011
                    If bAccountAskedFor Then
                        ' Later passes keep the unread line that Import returned.
                    ElseIf Not oFile.AtEndOfStream Then
                        ' After the balance line is read, the next line becomes current; the
                        ' balance line itself never reaches Payment.Import.
                        sImportLineBuffer = ReadGenericRecord(oFile, False)
                    Else
                        ' A file holding only the balance line still gets one placeholder payment
                        ' named EMPTY FILE, so the batch is not left without payments.
                        If Me.Payments.Count = 0 Then
                            'Create a myPayment
                            oPayment = oPayments.Add("")
                            oPayment.objFile = oFile
                            oPayment.VB_Profile = oProfile
                            oCargo.BANK_I_SWIFTCode = Replace(xDelim(sImportLineBuffer, sDelimeter, 5, sChar, "", ""), """", "")
                            oPayment.I_Account = Me.oCargo.I_Account
                            oPayment.E_Name = "EMPTY FILE"
                            oPayment.ImportFormat = Me.iImportFormat
                            oPayment.VB_FilenameOut_ID = 1
                            oPayment.StatusCode = sStatusCode
                        End If
                        Exit Do
                    End If
                    ' Set here rather than after the first import so a second pass does not read
                    ' field 5 as a balance again.
                    bAccountAskedFor = True

                Case "JALLEDEX"
                    If bAccountAskedFor = False Then  'Ask for debigAccounts, only once
                        Do While True
                            ' Keeps asking until the entry is exactly 11 characters and numeric;
                            ' Cancel returns an empty string, which fails the check, so the loop
                            ' only ends on a valid account. The account stays in sAccount and is
                            ' copied to each payment further down.
                            sAccount = InputBox("Legg inn konto for belastning", "Belastningskonto")

                            'Check if account has a certain length
                            If Len(sAccount) = 11 And IsNumeric(sAccount) Then
                                ' Jumps past the prompt loop to the header check of this same
                                ' case.
                                GoTo 44
                            Else
                                MsgBox("Feil belastningskonto oppgitt: " & sAccount & vbCrLf & "Prøv på nytt!", MsgBoxStyle.OkOnly, "Feil kontonummer")
                            End If
                        Loop
                    End If
44:                 If Left$(sImportLineBuffer, 19) = "Navn;Kontonr;Antall" Then
                        If Not oFile.AtEndOfStream Then
                            sImportLineBuffer = ReadGenericRecord(oFile, False)
                        Else
                            Exit Do
                        End If
                    End If

                Case "GARRATRO"
                    'Garratro gives a file with headers
                    'First line in payments file
                    If Left$(sImportLineBuffer, 17) = "Andel;Leil.nr;Til" Then
                        If Not oFile.AtEndOfStream Then
                            sImportLineBuffer = ReadGenericRecord(oFile, False)
                        Else
                            Exit Do
                        End If
                    End If
                    ' skip read if next line do not contain payment data (postnr missing ("Postnr" egentlig, dette burde ligge i Garratro.vb) or amount = 0)
                    Do While (Len(xDelim(sImportLineBuffer, ";", 3, "", "", "")) = 0 Or _
                      ConvertToAmount(xDelim(sImportLineBuffer, ";", 7, "", "", ""), Nothing, ".,", True, False) = 0)

                        If Not oFile.AtEndOfStream Then
                            sImportLineBuffer = ReadGenericRecord(oFile, False)
                        Else
                            sImportLineBuffer = ""
                            Exit Do
                        End If
                    Loop

                Case "ELDATIX ZALDAVO"
                    ' The prompt runs only when the cargo has no debit account yet; the valid
                    ' entry is stored on oCargo.I_Account and later copied to each payment.
                    If EmptyString(oCargo.I_Account) Then
                        If bAccountAskedFor = False Then
                            Do While True
                                sAccount = InputBox("Legg inn konto for belastning", "Belastningskonto")

                                'Check if account has a certain length
                                If Len(sAccount) = 11 And IsNumeric(sAccount) Then
                                    oCargo.I_Account = Trim$(sAccount)
                                    ' Leaves the prompt loop by jumping to the end of this case,
                                    ' which lets control fall to the common payment code.
                                    GoTo 39
                                Else
                                    MsgBox("Feil belastningskonto oppgitt: " & sAccount & vbCrLf & "Prøv på nytt!", MsgBoxStyle.OkOnly, "Feil kontonummer")
                                End If
                            Loop
                        End If
                    End If
39:
                Case "CALVINO VERDIPAPIR"
                    ' The first pass gathers the debit account, payment date and receiver message
                    ' before any line is imported; later passes only skip lines without data in
                    ' field 6.
                    If bAccountAskedFor = False Then 'Ask for debigAccounts, only once (hm)

                        sAccount = Nothing
                        Do While True
                            sAccount = InputBox("Legg inn konto for belastning", "Belastningskonto", sAccount)
                            ' An empty entry, which is also what Cancel gives, marks the rest of
                            ' the file as skipped.
                            If Len(sAccount) = 0 Then
                                'Skip reading from excel
                                bExcelSkipRestOfFile = True
                                Exit Do
                            ElseIf CheckAccountNoNOR(Trim$(sAccount)) Then
                                sAccountNo = Trim$(sAccount)
                                Exit Do
                            Else
                                ' An account failing CheckAccountNoNOR offers to cancel; answering
                                ' No shows the prompt again with the rejected entry filled in.
                                response = MsgBox("Feil belastningskonto oppgitt: " & sAccount & vbCrLf & "Ønsker du å avbryte?", MsgBoxStyle.YesNo, "Feil kontonummer")
                                If response = MsgBoxResult.Yes Then
                                    'Skip reading from excel
                                    bExcelSkipRestOfFile = True
                                    Exit Do
                                End If
                            End If
                        Loop
                        ' Added 11.12.2007 (Bug in SB)
                        If bExcelSkipRestOfFile Then
                            Exit Do
                        End If

                        'Ask for Payment date
                        bExcelDate = False
                        Do While Not bExcelDate
                            bExcelDate = True
                            ' The suggested date is today's date with unpadded day and month, for
                            ' example 5.3.2024.
                            sAccount = InputBox("Legg inn betalingsdato (dd.mm.yyyy)", "Utbetalingsdato", Trim(Str(DatePart(DateInterval.Day, Now))) & "." & Trim(Str(DatePart(DateInterval.Month, Now))) & "." & Trim(Str(DatePart(DateInterval.Year, Now))))
                            If sAccount = Nothing Then
                                bExcelDate = False
                                Exit Do
                            End If

                            ' Requires exactly two dots in the entry; the number of dots is the
                            ' length difference after removing them.
                            If (Len(sAccount) - Len(Replace(sAccount, ".", Nothing))) = 2 Then

                                ' Example: 5.3.2024 gives day 5 from before the first dot, month
                                ' "3." trimmed to "3" by the next check, and year 2024 from the
                                ' last four characters.
                                sPayDay = Left(sAccount, InStr(sAccount, ".") - 1)
                                sMonth = Mid(sAccount, InStr(sAccount, ".") + 1, 2)
                                If Right(sMonth, 1) = "." Then
                                    sMonth = Left$(sMonth, 1)
                                End If
                                sYear = Right(sAccount, 4)
                                ' Each failing part shows its own message and clears bExcelDate,
                                ' so the prompt repeats until every check passes.
                                If Val(sYear) < 2001 Or Val(sYear) > 2099 Then
                                    MsgBox("Feil i årstall - Prøv igjen!")
                                    bExcelDate = False
                                End If
                                If Val(sMonth) < 1 Or Val(sMonth) > 12 Then
                                    MsgBox("Feil i måned - Prøv igjen!")
                                    bExcelDate = False
                                End If
                                If Val(sPayDay) < 1 Or Val(sPayDay) > 31 Then
                                    MsgBox("Feil i dag - Prøv igjen!")
                                    bExcelDate = False
                                End If
                                ' April, June, September and November accept at most day 30; for
                                ' example 31.04.2025 is rejected here.
                                If Val(sMonth) = 4 Or Val(sMonth) = 6 _
                                    Or Val(sMonth) = 9 Or Val(sMonth) = 11 Then
                                    If Val(sPayDay) > 30 Then
                                        MsgBox("Feil i dag - Prøv igjen!")
                                        bExcelDate = False
                                    End If
                                End If
                                ' February accepts day 29 only in leap years, which within
                                ' 2001-2099 are the years divisible by 4.
                                If Val(sMonth) = 2 Then
                                    ' Example: 29.02.2024 passes because 2024 Mod 4 = 0, while
                                    ' 29.02.2023 is rejected because 2023 Mod 4 = 3.
                                    If Val(sPayDay) > 29 Or (Val(sPayDay) = 29 And Val(sYear) Mod 4 <> 0) Then
                                        MsgBox("Feil i dag - Prøv igjen!")
                                        bExcelDate = False
                                    End If
                                End If
                            Else
                                MsgBox("Feil i dato!" & vbCrLf & "Skal ha formen dd.mm.yyyy" & vbCrLf & "Husk punktum som skilletegn!")
                                bExcelDate = False
                            End If

                        Loop
                        ' Cancel or an empty entry leaves the date loop with sAccount empty;
                        ' the rest of the file is then skipped.
                        If sAccount = Nothing Then
                            bExcelDate = True
                            bExcelSkipRestOfFile = True
                            Exit Do
                        Else
                            ' Built only after all checks passed, so DateSerial receives a valid
                            ' day, month and year; the same date is set on every payment of the
                            ' batch.
                            dAccountPayDate = DateSerial(Int(sYear), Int(sMonth), Int(sPayDay))
                        End If

                        ' New code 28.11.2008
                        'Add a message to the receiver of the payment.
                        Do While True
                            ' Clearing sAccount first makes the prompt open empty each time rather
                            ' than showing the date just entered.
                            sAccount = Nothing
                            sAccount = InputBox("Legg inn melding til mottaker.", "Melding", sAccount)
                            If Len(sAccount) > 0 Then
                                response = MsgBox("Følgende melding blir lagt inn: " & vbCrLf & vbCrLf & sAccount & vbCrLf & "Ønsker du å fortsette?", MsgBoxStyle.YesNo, "Melding OK?")
                                If response = MsgBoxResult.Yes Then
                                    Exit Do
                                End If
                            Else
                                ' An empty message is not accepted; the user either cancels the
                                ' file or is asked again.
                                response = MsgBox("Det må angis en melding til mottaker." & vbCrLf & "Ønsker du å avbryte?", MsgBoxStyle.YesNo, "Feil kontonummer")
                                If response = MsgBoxResult.Yes Then
                                    'Skip reading from excel
                                    bExcelSkipRestOfFile = True
                                    Exit Do
                                End If
                            End If
                        Loop
                        'End of new code 28.11.2008

                        ' Added 11.12.2007 (Bug in SB)
                        If bExcelSkipRestOfFile Then
                            Exit Do
                        End If
                        'Assign values that are the same for all payments on the batch:
                        Me.oCargo.FreeText = sAccount

                        ' A header line beginning with these columns is skipped before the first
                        ' payment.
                        If Left$(sImportLineBuffer, 14) = "Navn;Adr1;Adr2" Then
                            If Not oFile.AtEndOfStream Then
                                sImportLineBuffer = ReadGenericRecord(oFile, False)
                            Else
                                Exit Do
                            End If
                        End If

                        ' The country table is required; it is loaded once per batch and queried
                        ' for each foreign payment further down.
                        If ofs.FileExists(My.Application.Info.DirectoryPath & "\CalviNo SWIFTCodes.xml") Then
                            tmpXMLDoc = New System.Xml.XmlDocument
                            tmpXMLDoc.Load(My.Application.Info.DirectoryPath & "\CalviNo SWIFTCodes.xml")
                        Else
                            Err.Raise(10000, "ReadExcelFile", "Finner ikke filen CalviNo SWIFTCodes.xml" & vbCrLf & vbCrLf & "Program avbrytes!")
                        End If
                        ' Clearing the cached country forces the first foreign payment to look its
                        ' values up in the XML document.
                        sCountryCode = Nothing
                        sSwiftCode = Nothing
                    Else
                        bOK = False
                        ' On later passes lines with an empty field 6 are passed over; reaching
                        ' the end of the file this way ends the batch.
                        Do While Trim(xDelim(sImportLineBuffer, ";", 6, "", "", "")) = vbNullString
                            If oFile.AtEndOfStream Then
                                bOK = True
                                Exit Do
                            End If
                            sImportLineBuffer = ReadGenericRecord(oFile, False)
                        Loop
                        If bOK Then
                            Exit Do
                        End If
                    End If

                Case "LANLATO"
                    'Lanlato In Tønsberg uses a file with headers
                    'First line in payments file
                    If Left$(sImportLineBuffer, 16) = "Dato;Beløp;Konto" Then
                        If Not oFile.AtEndOfStream Then
                            sImportLineBuffer = ReadGenericRecord(oFile, False)
                        Else
                            Exit Do
                        End If
                    End If

                Case "SYNOLIA"
                    ' UTLAND ONLY : ';EUR;UK;22222222;IBAN:BE11111112222222222.13 BIC:TRIOBEBB'
                    If xDelim(sImportLineBuffer, ";", 5, "", "", "") = "NOK" And _
                    Len(Replace(Replace(Replace(Trim(xDelim(sImportLineBuffer, ";", 7, "", "", "")), "IBAN:", ""), ".", ""), " ", "")) = 11 Then
                        ' When the pay type already set on the cargo differs from this line's
                        ' type, the loop ends with the line still unread, so each batch holds one
                        ' pay type and the line starts the next batch.
                        If oCargo.PayType <> "D" And Not EmptyString(oCargo.PayType) Then
                            oCargo.PayType = "D"
                            Exit Do
                        End If
                    Else
                        If oCargo.PayType <> "I" And Not EmptyString(oCargo.PayType) Then
                            oCargo.PayType = "I"
                            Exit Do
                        End If
                    End If

                Case "FYSIO"
                    If Left$(sImportLineBuffer, 18) = "Topp;Enhet;Forbund" Then
                        If Not oFile.AtEndOfStream Then
                            sImportLineBuffer = ReadGenericRecord(oFile, False)
                        Else
                            Exit Do
                        End If
                    End If
                    'First line in payments file
                    Do Until (ConvertToAmount(xDelim(sImportLineBuffer, ";", 12, "", "", ""), Nothing, ".,", True, False) <> 0)

                        If Not oFile.AtEndOfStream Then
                            sImportLineBuffer = ReadGenericRecord(oFile, False)
                        Else
                            sImportLineBuffer = ""
                            Exit Do
                        End If
                    Loop

                Case "RALNEBEX_UTBETALING"
                    ' RALNEBEX_UTBETALING / RALNEBEX_UTBETALING_UTLAND :
                    ' Send as a normal totalamount payment
                    ' Les Navn, konto og kb.nr fra de neste rader
                    ' Legg inn Navn, kontonummer og fritekst (evt. kid/KB.nr) i t.o.m.
                    ' samme fil
                    ' Vi sjekker reference sendes med for at dette ikke skal bli feilaktig
                    ' brukt for noe annet.
                    ' Merk: bruker felt 18 som "hjelpe"felt
                    If bAccountAskedFor Then
                        If EmptyString(sImportLineBuffer) Then
                            Exit Do
                        End If
                        ' Check reference; kid/kbnr
                        If xDelim(sImportLineBuffer, ";", 7, """", "", "") <> oCargo.Temp Then
                            oCargo.REF = ""
                            Exit Do
                        End If
                    End If
                    ' Next line; grab all
                    If Left$(sImportLineBuffer, 19) = "KONTONUMMERBETALER;" Then
                        If Not oFile.AtEndOfStream Then
                            sImportLineBuffer = ReadGenericRecord(oFile, False)
                        Else
                            Exit Do
                        End If
                    End If
                    ' Set reference to spot for last line; IF more than 1 payment in the file
                    oCargo.REF = "RALNEBEX_LastLineIsUpdated"
                    sI_EnterpriseNo = xDelim(sImportLineBuffer, ";", 7, """", "", "") ' 15 used in RALNEBEX_UTBETALING_UTLAND
                    ' use feltet 18 as "helper"
                    oCargo.Temp = sI_EnterpriseNo


                Case "RALNEBEX_UTBETALING_UTLAND"
                    ' RALNEBEX_UTBETALING / RALNEBEX_UTBETALING_UTLAND :
                    ' Send as a normal totalamount payment
                    ' Les Navn, konto og kb.nr fra de neste rader
                    ' Legg inn Navn, kontonummer og fritekst (evt. kid/KB.nr) i t.o.m.
                    ' samme fil
                    ' Vi sjekker reference sendes med for at dette ikke skal bli feilaktig
                    ' brukt for noe annet.
                    ' Merk: bruker felt 18 som "hjelpe"felt
                    If bAccountAskedFor Then
                        If EmptyString(sImportLineBuffer) Then
                            Exit Do
                        End If

                        ' Check reference; kb.nr/kid
                        If Trim(xDelim(sImportLineBuffer, ";", 15, """", "", "")) <> oCargo.Temp Then
                            oCargo.REF = ""
                            Exit Do
                        End If
                    End If
                    If Left$(sImportLineBuffer, 19) = "KONTONUMMERBETALER;" Then
                        If Not oFile.AtEndOfStream Then
                            sImportLineBuffer = ReadGenericRecord(oFile, False)
                        Else
                            Exit Do
                        End If
                    End If
                    ' Set reference to spot for last line; IF more than 1 payment in the file
                    oCargo.REF = "RALNEBEX_LastLineIsUpdated"
                    sI_EnterpriseNo = Trim(xDelim(sImportLineBuffer, ";", 15, """", "", ""))


                    ' use feltet 18 as "helper"
                    oCargo.Temp = sI_EnterpriseNo

                Case "GARTATRO_CASHIN", "GARTATRO_CASHIN_ISO", "GARTATRO_SCANCOIN", "GARTATRO_SCANCOIN_FINLAND", "GARTATRO_SCANCOIN_ISO"
                    'First line in payments file, Check for T
                    If Trim(xDelim(sImportLineBuffer, ";", 1, "", "", "")) = "T" Then
                        Exit Do
                    End If
                Case "GARTATRO_VALUTAAVDELING", "GARTATRO_VALUTAAVDELING_ISO"
                    'First line in payments file
                    If Trim(xDelim(sImportLineBuffer, ";", 1, "", "", "")) = "T" Then
                        Exit Do
                    End If
            End Select

            ' A payment is added only when a current line exists; an empty buffer at this point
            ' skips straight to the end-of-stream checks.
            If Len(sImportLineBuffer) > 0 Then

                ' Lines with an empty field 5 are passed over without a payment; Continue Do
                ' returns to the Select, where the ZENMETRO_MELVARIO branch no longer reads
                ' because bAccountAskedFor is already True.
                If oCargo.Special = "ZENMETRO_MELVARIO" Then
                    If Not EmptyString(xDelim(sImportLineBuffer, sDelimeter, 5, sChar, "", "")) Then
                        oPayment = oPayments.Add("")
                    ElseIf Not oFile.AtEndOfStream Then
                        sImportLineBuffer = ReadGenericRecord(oFile, False)
                        Continue Do
                    Else
                        sImportLineBuffer = ""
                        Continue Do
                    End If
                ElseIf oCargo.Special = "WELNOLIO" Then
                    ' WELNOLIO lines are comma-delimited. Lines whose field 10 is shorter than 6
                    ' characters are skipped.
                    Do
                        ' Field 10 here is taken from comma-delimited text with quotes removed;
                        ' the loop stops at the first line where it has at least 6 characters or
                        ' blanks the buffer at end of file.
                        sTemp = Replace(xDelim(sImportLineBuffer, ",", 10, "", "", ""), """", "")
                        If Len(sTemp) < 6 Then
                            If oFile.AtEndOfStream Then
                                sImportLineBuffer = ""
                                Exit Do
                            End If
                            sImportLineBuffer = ReadGenericRecord(oFile, False)
                        Else
                            Exit Do
                        End If
                    Loop

                    If Not EmptyString(sImportLineBuffer) Then
                        oPayment = oPayments.Add("")
                    Else
                        ' With no usable line left, Continue Do goes back to the loop top, where
                        ' the empty buffer leads to the end-of-stream exit.
                        Continue Do
                    End If

                Else
                    oPayment = oPayments.Add("")
                End If

                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                'Remember that the filename has to be set for each debit account!

                If UCase(oCargo.Special) = "JALLEDEX" Then
                    oPayment.I_Account = sAccount
                ElseIf UCase(oCargo.Special) = "ELDATIX ZALDAVO" Then
                    oPayment.I_Account = oCargo.I_Account
                ElseIf UCase(oCargo.Special) = "CALVINO VERDIPAPIR" Then
                    oPayment.I_Account = sAccountNo
                    oPayment.DATE_Payment = DateToString(dAccountPayDate)
                End If
                oPayment.ImportFormat = Me.iImportFormat
                oPayment.StatusCode = sStatusCode

                ' Import reads the current line and perhaps following ones and returns the next
                ' unread line, which becomes current for the next pass.
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)


                ' Previous logic for CountryCode, SwiftCode and Betvaluta (17.06.2008)
                ' Replaced by XML-file

                If UCase(oCargo.Special) = "CALVINO VERDIPAPIR" Then

                    ' Only foreign payments with pay code 160 get their transfer currency from the
                    ' XML country table.
                    If (oPayment.PayCode = "160") And (oPayment.PayType = "I") Then
                        ' Previous logic for CountryCode, SwiftCode and Betvaluta (17.06.2008)
                        ' Replaced by XML-file


                        If sCountryCode = oPayment.E_CountryCode Then
                            'Skyldes at det eventuelt er flere transaksjoner som skal samles i en og samme rute
                            oPayment.MON_TransferCurrency = sBetvaluta
                        Else
                            ' Looks up COUNTRIES/<country code>/SWIFT in the loaded document; a
                            ' missing node raises error 10000 and stops the run.
                            tmpnode = tmpXMLDoc.SelectSingleNode("//COUNTRIES/" & oPayment.E_CountryCode & "/SWIFT")
                            If tmpnode Is Nothing Then
                                Err.Raise(10000, "ReadExcelFile", "Finner ikke SWIFTkoden for landkode " & oPayment.E_CountryCode & vbCrLf & vbCrLf & "Program avbrytes!")
                            Else
                                sCountryCode = oPayment.E_CountryCode
                                sSwiftCode = tmpnode.InnerText
                            End If

                            ' The currency node is looked up the same way, and its text is cached
                            ' in sBetvaluta for later payments to the same country.
                            tmpnode = tmpXMLDoc.SelectSingleNode("//COUNTRIES/" & oPayment.E_CountryCode & "/BETVALUTA")
                            If tmpnode Is Nothing Then
                                Err.Raise(10000, "ReadExcelFile", "Finner ikke betalingsvaluta for landkode " & oPayment.E_CountryCode & vbCrLf & vbCrLf & "Program avbrytes!")
                            Else
                                sBetvaluta = tmpnode.InnerText
                                oPayment.MON_TransferCurrency = sBetvaluta
                            End If

                        End If

                    End If

                End If

                ' From now on the first-pass branches in the Select are skipped.
                bAccountAskedFor = True

            End If

            ReadExcelFile = sImportLineBuffer

            ' At end of file most layouts stop once the buffer is empty or holds ERROR; CALVINO
            ' VERDIPAPIR stops when field 6 is empty, and RALNEBEX_UTBETALING layouts keep looping
            ' so the last lines are still imported.
            If oFile.AtEndOfStream Then 'Generelt
                If UCase(oCargo.Special) = "CALVINO VERDIPAPIR" Then
                    If Trim(xDelim(sImportLineBuffer, ";", 6, "", "", "")) = vbNullString Then
                        Exit Do
                    End If

                ElseIf Left(UCase(oCargo.Special), 19) = "RALNEBEX_UTBETALING" Then
                    ' Read both last lines!
                Else
                    If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then
                        'added check for error, 02.05.06
                        Exit Do
                    End If
                End If
            End If
        Loop

        If UCase(oCargo.Special) = "ZENMETRO_MELVARIO" Then
            ' Forutsetter at navnelinjen er lest ..
            If oCargo.DATE_Payment = "18991230" Then
                dDATE_BalanceOUT = StringToDate("19900101")
            Else
                dDATE_BalanceOUT = StringToDate(oCargo.DATE_Payment)
            End If
        End If

        ' A cancelled prompt skips the totalling and raises error 10000 to the caller; otherwise
        ' the batch amounts are summed.
        If bExcelSkipRestOfFile = False Then
            bOK = AddInvoiceAmountOnBatch()
        Else
            Err.Raise(10000, "ReadExcel", "Brukeren har avbrutt prosessen")
        End If
        ' The XML references are only set in the CALVINO VERDIPAPIR layout, so only that layout
        ' releases them here.
        If UCase(oCargo.Special) = "CALVINO VERDIPAPIR" Then
            tmpXMLDoc = Nothing
            tmpnode = Nothing
        End If
    End Function

#End Region

End Class
