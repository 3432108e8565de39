' Reads one batch of payments from a semicolon-delimited line held in the shared buffer
' sImportLineBuffer. Each loop pass imports one line into a Payment until a format-specific rule
' ends the batch. The format is chosen by oCargo.Special: some formats prompt the user or skip
' lines before import, some merge a line into the previous payment, and several compare a key
' field of the next line with the current batch and stop when it changes. Each oPayment.Import
' call consumes the buffer and returns the next line, so the loop, the boundary checks and the
' return value all work on that one buffer. Every exit passes the NextFile label, which totals the
' batch through AddInvoiceAmountOnBatch unless the user cancelled. Option Compare Text makes every
' string comparison here ignore letter case, including the oCargo.Special tests and the "ERROR"
' check.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Xml
Partial Public Class Batch
    ''' <summary>
    ''' Returns the line that has been read but not yet imported, which is the first line of the
    ''' next batch, or an empty string when reading ended. Any failure, including a user cancel,
    ''' reaches the caller as an Exception whose message is prefixed with the method name.
    ''' </summary>
    Private Function ReadExcelXLS() As String

        Try
            Dim oFs As New Scripting.FileSystemObject
            Dim oPayment As Payment
            Dim retValue As Boolean
            Dim sNOR_BUAccountNo As String
            Dim sNOR_BUAccountNo_2 As String
            Dim answer As Short
            Dim sDatePayment As String
            Dim sDayPayment As String
            Dim sMonthPayment As String
            Dim sYearPayment As String
            Dim bInputOK As Boolean
            Dim dDateTransferred As Date
            Dim sMessage As String
            Dim bCancel As Boolean
            Dim bHeaderPerformed As Boolean
            Dim eof As Boolean
            Dim xmlDoc As XmlDocument
            Dim xmlNode As XmlNode
            Dim strOldCountryCodeFromExcel As String = ""
            Dim strSwift As String
            Dim strCurrency As String
            Dim bNextPayment As Boolean
            Dim ClientFilesetup As FileSetup
            Dim Client As Client
            Dim oaccount As Account
            Dim bAccountFound As Boolean
            Dim sPayType As String
            Dim sI_Account, sImportLineERF As String

            ' bHeaderPerformed is False only on the first pass of each call. Several formats use
            ' it to run set-up once, and on later passes to compare each line against values
            ' captured on that first pass.
            bHeaderPerformed = False
            sFormatType = "ExcelXLS"
            bCancel = False
            ' The loop has no exit condition of its own; it ends only through GoTo NextFile or an
            ' exception.
            Do While True
                Select Case UCase(oCargo.Special)

                    Case "CYRATIX"
                        ' Company number and branch are taken from fields 6 and 5 of every line;
                        ' this method does not split the batch on them.
                        sI_EnterpriseNo = xDelim(sImportLineBuffer, ";", 6, "", "", "")
                        sI_Branch = xDelim(sImportLineBuffer, ";", 5, "", "", "")

                    Case "DNBNOR VERDIPAPIR"
                        'Added 09.09.2011
                        If Not bHeaderPerformed Then
                            ' The prompt repeats until CheckAccountNoNOR accepts the entry, the
                            ' user leaves it empty, or the user answers Yes to abort. After a
                            ' rejected entry, the next prompt is pre-filled with it.
                            sNOR_BUAccountNo = Nothing
                            Do While True
                                sNOR_BUAccountNo = InputBox("Legg inn konto for belastning", "Belastningskonto", sNOR_BUAccountNo)
                                If Len(sNOR_BUAccountNo) = 0 Then
                                    bCancel = True
                                    Exit Do
                                End If
                                ' The trimmed, accepted account is kept in sNOR_BUAccountNo_2 and
                                ' written to I_Account of each payment imported in this batch.
                                If CheckAccountNoNOR(Trim(sNOR_BUAccountNo)) Then
                                    sNOR_BUAccountNo_2 = Trim(sNOR_BUAccountNo)
                                    Exit Do
                                Else
                                    answer = MsgBox("Feil belastningskonto oppgitt: " & sNOR_BUAccountNo & vbCrLf & "Ønsker du å avbryte?", MsgBoxStyle.YesNo, "Feil kontonummer")
                                    If answer = MsgBoxResult.Yes Then
                                        bCancel = True
                                        Exit Do
                                    End If
                                End If
                            Loop

                            If bCancel Then
                                GoTo NextFile
                            End If

                            ' The date prompt defaults to today as d.m.yyyy without leading zeros.
                            ' It repeats until every check below passes, and each failed check
                            ' shows its own message, so one bad entry can produce several.
                            bInputOK = False
                            Do While Not bInputOK
                                ' Set date
                                bInputOK = True
                                sDatePayment = InputBox("Legg inn betalingsdato (dd.mm.yyyy)", "Utbetalingsdato", Trim(Str(DatePart(DateInterval.Day, Now))) & "." & Trim(Str(DatePart(DateInterval.Month, Now))) & "." & Trim(Str(DatePart(DateInterval.Year, Now))))
                                ' An empty entry or Cancel leaves without a date and cancels the
                                ' whole import.
                                If sDatePayment = Nothing Then
                                    bCancel = True
                                    Exit Do
                                End If
                                ' Exactly two dots are required. Day is the text before the first
                                ' dot, month is the two characters after it with a trailing dot
                                ' dropped, and year is the last four characters: "5.3.2024" gives
                                ' day "5", month "3." then "3", year "2024".
                                If Len(sDatePayment) - Len(Replace(sDatePayment, ".", Nothing)) = 2 Then
                                    'Calculate the day
                                    sDayPayment = Left(sDatePayment, InStr(sDatePayment, ".") - 1)
                                    'Calculate the month
                                    sMonthPayment = Mid(sDatePayment, InStr(sDatePayment, ".") + 1, 2)
                                    If Right(sMonthPayment, 1) = "." Then
                                        sMonthPayment = Left(sMonthPayment, 1)
                                    End If

                                    'Calculate the year
                                    sYearPayment = Right(sDatePayment, 4)
                                    ' Val reads only the leading number, so a two-digit year such
                                    ' as "5.3.24" yields "3.24", value 3.24, and is rejected here.
                                    If Val(sYearPayment) < 2001 Or Val(sYearPayment) > 2099 Then
                                        MsgBox("Feil i årstall - Prøv igjen!", MsgBoxStyle.OkOnly)
                                        bInputOK = False
                                    End If

                                    'Month
                                    If Val(sMonthPayment) < 1 Or Val(sMonthPayment) > 12 Then
                                        MsgBox("Feil i måned - Prøv igjen!", MsgBoxStyle.OkOnly)
                                        bInputOK = False
                                    End If

                                    'Days
                                    If Val(sDayPayment) < 1 Or Val(sDayPayment) > 31 Then
                                        MsgBox("Feil i dag - Prøv igjen!", MsgBoxStyle.OkOnly)
                                        bInputOK = False
                                    End If

                                    'Sjekk at riktig dato
                                    If Val(sMonthPayment) = 4 Or Val(sMonthPayment) = 6 Or Val(sMonthPayment) = 9 Or Val(sMonthPayment) = 11 Then
                                        If Val(sDayPayment) > 30 Then
                                            MsgBox("Feil i dag - Prøv igjen!", MsgBoxStyle.OkOnly)
                                            bInputOK = False
                                        End If
                                    End If
                                    ' February allows day 29 only when the year divides by 4;
                                    ' within the accepted range of 2001 to 2099 this matches the
                                    ' real leap years.
                                    If Val(sMonthPayment) = 2 Then
                                        If Val(sDayPayment) > 29 Or (Val(sDayPayment) = 29 And Val(sYearPayment) Mod 4 <> 0) Then
                                            MsgBox("Feil i dag - Prøv igjen!", MsgBoxStyle.OkOnly)
                                            bInputOK = False
                                        End If
                                    End If
                                Else
                                    MsgBox("Feil i dato!" & vbCrLf & "Skal ha formen dd.mm.yyyy" & vbCrLf & "Husk punktum som skilletegn!", MsgBoxStyle.OkOnly)
                                    bInputOK = False
                                End If ' If Len(sDatePayment) - Len(Replace(sDatePayment, ".", vbNullString)) = 2 Then
                            Loop

                            'Passed all checks - transfer to dDateTransferred
                            If sDatePayment = Nothing Then
                                GoTo NextFile
                            Else
                                ' Option Strict Off lets Int convert the validated text parts to
                                ' numbers for DateSerial.
                                dDateTransferred = DateSerial(Int(sYearPayment), Int(sMonthPayment), Int(sDayPayment))
                            End If

                            ' sDatePayment is reused here for the message to the receiver. It is
                            ' cleared on each pass so the prompt starts blank, and an empty entry
                            ' offers to abort because a message is required.
                            Do While True
                                sDatePayment = Nothing
                                sDatePayment = InputBox("Legg inn melding til mottaker.", "Melding", sDatePayment)
                                If Len(sDatePayment) > 0 Then
                                    answer = MsgBox("Følgende melding blir lagt inn: " & vbCrLf & vbCrLf & sDatePayment & vbCrLf & "Ønsker du å fortsette?", MsgBoxStyle.YesNo, "Melding OK?")
                                    If answer = MsgBoxResult.Yes Then
                                        Exit Do
                                    End If
                                Else
                                    answer = MsgBox("Det må angis en melding til mottaker." & vbCrLf & "Ønsker du å avbryte?", MsgBoxStyle.YesNo, "Feil kontonummer")
                                    If answer = MsgBoxResult.Yes Then
                                        bCancel = True
                                        Exit Do
                                    End If
                                End If
                            Loop

                            If bCancel Then
                                GoTo NextFile
                            End If

                            ' The confirmed message is passed on through oCargo.FreeText and is
                            ' not set on each payment here.
                            oCargo.FreeText = sDatePayment

                            ' hvis 3. linje er header, så skal vi lese enda en linje.
                            If Left(sImportLineBuffer, 14) = "Navn;Adr1;Adr2" Then
                                If Not oFile.AtEndOfStream Then
                                    sImportLineBuffer = ReadGenericRecord(oFile, False)
                                Else
                                    GoTo NextFile
                                End If
                            End If

                            ' Added 12.01.2016 to open xml-file with SWIFTCodes
                            If oFs.FileExists(My.Application.Info.DirectoryPath & "\DnBNOR SWIFTCodes.xml") Then
                                xmlDoc = New XmlDocument
                                xmlDoc.Load(My.Application.Info.DirectoryPath & "\DnBNOR SWIFTCodes.xml")
                            Else
                                Err.Raise(10000, "ReadExcelFile", "Finner ikke filen DnBNOR SWIFTCodes.xml" & vbCrLf & vbCrLf & "Program avbrytes!")
                            End If
                            ' Clearing the cached country code forces the first international
                            ' payment to look its country up in the table.
                            strOldCountryCodeFromExcel = Nothing
                            strSwift = Nothing
                        Else
                            ' On later passes, lines with a blank field 6 are skipped by reading
                            ' further records from oFile. Reaching the end of oFile while skipping
                            ' ends the batch.
                            eof = False
                            Do While Trim(xDelim(sImportLineBuffer, ";", 6, "", "", "")) = vbNullString
                                If oFile.AtEndOfStream Then
                                    eof = True
                                    Exit Do
                                End If
                                sImportLineBuffer = ReadGenericRecord(oFile, False)
                            Loop
                            If eof Then
                                GoTo NextFile
                            End If

                        End If

                    Case "RENTAVAN"
                        ' A non-empty field 2 marks pay type I; otherwise the type is D.
                        If Not EmptyString(Trim(xDelim(sImportLineBuffer, ";", 2, "", "", ""))) Then
                            sPayType = "I"
                        Else
                            sPayType = "D"
                        End If

                        If oCargo.PayType <> "" And sPayType <> oCargo.PayType Then
                            ReadExcelXLS = sImportLineBuffer
                            oCargo.PayType = sPayType
                            GoTo NextFile
                        End If
                        oCargo.PayType = sPayType

                    Case "HB_OCR"

                        ' Field 1 without spaces and field 3 are captured before import. After
                        ' import they are compared with the next line to find the batch boundary.
                        sI_Account = Replace(Trim(xDelim(sImportLineBuffer, ";", 1, "", "", "")), " ", "")
                        sImportLineERF = xDelim(sImportLineBuffer, ";", 3, "", "", "")


                    Case "BRANEREN ENGANG"
                        ' ikke til batchbokføring
                        If (bHeaderPerformed) Then
                            GoTo NextFile
                        End If


                        ' New code 02.03.2009
                    Case "VALVORO_ODIN"
                        ' ------------------------


                        If bHeaderPerformed Then
                            ' begin new section 07.07.2014
                            ' if differt bs.no then loop until found or eof.
                            ' Seems that one of the files contains more than one bs.no, and we need only on bs.no per run
                            If sI_EnterpriseNo = Trim(xDelim(sImportLineBuffer, ";", 2, "", "", "")) Then
                                ' do nothing, as this is the bs.no we want to read
                            Else
                                ' loop until new bs.no reached
                                ReadExcelXLS = sImportLineBuffer ' save first occurance of different bs.no
                                GoTo NextFile
                            End If

                        Else
                            ' On the first pass, the company number for this batch comes from
                            ' field 2.
                            sI_EnterpriseNo = Trim(xDelim(sImportLineBuffer, ";", 2, "", "", ""))
                        End If

                    Case "GARTATRO UTBETALING"

                        ' Lines whose field 8 is empty or "0" are skipped by reading further sheet
                        ' lines. An empty or "ERROR" line ends the batch.
                        If xDelim(sImportLineBuffer, ";", 8, "", "", "").Trim = "0" Or xDelim(sImportLineBuffer, ";", 8, "", "", "").Trim = "" Then
                            Do While True
                                sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 19, 99999999)
                                If xDelim(sImportLineBuffer, ";", 8, "", "", "").Trim = "0" Or xDelim(sImportLineBuffer, ";", 8, "", "", "").Trim = "" Then
                                    ' do nothing
                                Else
                                    Exit Do
                                End If
                                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                                    Exit Do
                                End If
                            Loop
                            If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                                GoTo NextFile
                            End If

                        End If

                        ' The profile is searched only when field 6, with dots removed, differs
                        ' from the last account seen. sI_Account starts unset, so the first line
                        ' with a non-empty account always triggers a search.
                        If Not sI_Account = Replace(xDelim(sImportLineBuffer, ";", 6, "", "", "").Trim, ".", "") Then
                            sI_Account = Replace(xDelim(sImportLineBuffer, ";", 6, "", "", "").Trim, ".", "")

                            bAccountFound = False
                            ' Nested search over every file setup, client and account of oProfile
                            ' for an exact account match. After the Exit For statements, Client
                            ' still refers to the client that owns the match, and the code below
                            ' relies on this.
                            For Each ClientFilesetup In oProfile.FileSetups
                                For Each Client In ClientFilesetup.Clients
                                    For Each oaccount In Client.Accounts
                                        If oaccount.Account = sI_Account Then
                                            bAccountFound = True
                                            Exit For
                                        End If
                                    Next
                                    If bAccountFound Then
                                        Exit For
                                    End If
                                Next
                                If bAccountFound Then
                                    Exit For
                                End If
                            Next
                            ' On the first pass the batch takes the company number of the owning
                            ' client. Later, a different company number ends the batch and leaves
                            ' the line for the next call. An account not found in the profile
                            ' throws and stops the import.
                            If bAccountFound Then
                                ' Usually bs.no, not generic
                                If bHeaderPerformed Then
                                    If sI_EnterpriseNo = Client.CompNo Then
                                        ' do nothing, as this is the bs.no we want to read
                                    Else
                                        ' loop until new CompNo
                                        ReadExcelXLS = sImportLineBuffer ' save first occurance of different bs.no
                                        GoTo NextFile
                                    End If
                                Else
                                    ' hvis ikke bHeaderPerformed, så range ikke gyldig for bs.no og trengs ikke hentes inn. Hent inn bs.no fra oppsett
                                    sI_EnterpriseNo = Client.CompNo
                                End If
                            Else
                                Throw New Exception("Kontonummer " & sI_Account & " ikke funnet i PelnoVik sitt oppsett.")
                            End If
                        End If

                    Case "BOOTS"
                        ' Find out if we are in the wanted account
                    Case "TALVOVIK"
                        ' Find out if we are in the wanted account
                    Case "PBU"
                        ' Find out if we are in the wanted account
                    Case "VALVORO_ZALVOZO"
                        ' Non-breaking spaces (Chr(160)) are removed from field 2. The result
                        ' becomes the company number and is stored in oCargo.Temp for the boundary
                        ' check after import.
                        sI_EnterpriseNo = Replace(Trim(xDelim(sImportLineBuffer, ";", 2, "", "", "")), Chr(160), "") 'Added 28.07.2017 Replace
                        oCargo.Temp = Replace(Trim(xDelim(sImportLineBuffer, ";", 2, "", "", "")), Chr(160), "") 'Added 28.07.2017 Replace

                        ' Added 10.05.2016 new format
                    Case "GF DANSK FILIAL"

                    Case Else

                End Select

                ' By default every line starts a new payment. The format checks below can clear
                ' this so that the line is imported into the last payment instead.
                bNextPayment = True

                ' Used for ELMERIX only;
                ' If we have a record with several dates for same debet-account, but different due dates, 
                ' eg. account 1005, name ELMERIX Group AS (2 records pr day)
                ' 15.08.2006 needs to check various dates for these records
                If oCargo.Special = "ELMERIX" Then
                    ' oPayments is indexed from 1, so oPayments(oPayments.Count) is the last
                    ' payment. A line whose field 1 contains that payment's E_Account and whose
                    ' field 3 equals its E_Name is added to it.
                    If oPayments.Count > 0 Then
                        If InStr(Trim(xDelim(sImportLineBuffer, ";", 1, "", "", "")), oPayments(oPayments.Count).E_Account) > 0 And _
                            Trim(xDelim(sImportLineBuffer, ";", 3, "", "", "")) = oPayments(oPayments.Count).E_Name Then
                            bNextPayment = False
                            oPayment = oPayments.Item(oPayments.Count)
                        End If
                    End If
                End If

                ' PELVENIX_OFFSHORE
                If oCargo.Special = "PELVENIX_OFFSHORE" Then
                    ' PELVENIX_OFFSHORE :
                    If oPayments.Count > 0 Then
                        ' The line merges into the last payment when three fields match it. Field
                        ' 59 from its fifth character must contain E_Account, field 9 must equal
                        ' E_Name, and field 63 from its fifth character must equal I_Account.
                        If InStr(Trim(Mid(xDelim(sImportLineBuffer, ";", 59, "", "", ""), 5)), oPayments(oPayments.Count).E_Account) > 0 And _
                            Trim(xDelim(sImportLineBuffer, ";", 9, "", "", "")) = oPayments(oPayments.Count).E_Name And _
                            Trim(Mid(xDelim(sImportLineBuffer, ";", 63, "", "", ""), 5)) = oPayments(oPayments.Count).I_Account Then
                            bNextPayment = False
                            oPayment = oPayments.Item(oPayments.Count)
                        End If
                    End If
                End If

                ' PELVENIX_OFFSHORE_UTLAND
                If oCargo.Special = "PELVENIX_OFFSHORE_UTLAND" Then
                    ' PELVENIX_OFFSHORE_UTLAND :
                    If oPayments.Count > 0 Then
                        ' This works like the previous check, but field 59 must equal E_Account
                        ' exactly and the currency in field 41 must match as well.
                        If Trim(xDelim(sImportLineBuffer, ";", 59, "", "", "")) = oPayments(oPayments.Count).E_Account And _
                        Trim(xDelim(sImportLineBuffer, ";", 9, "", "", "")) = oPayments(oPayments.Count).E_Name And _
                        Trim(Mid(xDelim(sImportLineBuffer, ";", 63, "", "", ""), 5)) = oPayments(oPayments.Count).I_Account And _
                        Trim(xDelim(sImportLineBuffer, ";", 41, "", "", "")) = oPayments(oPayments.Count).MON_InvoiceCurrency Then
                            bNextPayment = False
                            oPayment = oPayments.Item(oPayments.Count)
                        End If
                    End If
                End If


                If oCargo.Special = "BOOTS" Then
                    If oPayments.Count > 0 Then
                        ' The line merges when field 15 contains the last payment's E_Account and
                        ' field 9 contains its currency.
                        If InStr(xDelim(sImportLineBuffer, ";", 15, "", "", "").Trim, oPayments(oPayments.Count).E_Account) > 0 Then
                            If InStr(xDelim(sImportLineBuffer, ";", 9, "", "", "").Trim, oPayments(oPayments.Count).MON_InvoiceCurrency) > 0 Then
                                bNextPayment = False
                                oPayment = oPayments.Item(oPayments.Count)
                            End If
                        End If
                    End If
                End If

                If oCargo.Special = "WELNOLIO" Then
                    ' When the sort code is shorter than six characters after dots and spaces are
                    ' removed, the line is replaced by the next sheet line before import. If that
                    ' line is empty, no payment is added and the empty buffer ends the batch
                    ' below.
                    If Len(Replace(Replace(Trim(xDelim(sImportLineBuffer, ";", 10, "", "", "")), ".", ""), " ", "").Trim) < 6 Then ' sortcode without punctuation
                        sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 13, 99999999)
                        If EmptyString(sImportLineBuffer) Then
                            bNextPayment = False
                        End If
                    End If
                End If

                ' Only add new payment if needed
                If bNextPayment Then
                    ' Add("") appends a new payment, which receives this pass's import.
                    oPayment = oPayments.Add("")
                End If

                ' Import each record
                If Not EmptyString(sImportLineBuffer) Then
                    ' Context is copied onto the payment before Import. For DNBNOR VERDIPAPIR, the
                    ' prompted account and date are also set.
                    oPayment.objXLSheet = oXLWSheet
                    oPayment.VB_Profile = oProfile
                    oPayment.ImportFormat = iImportFormat
                    oPayment.StatusCode = sStatusCode
                    If UCase(oCargo.Special) = "DNBNOR VERDIPAPIR" Then
                        oPayment.I_Account = sNOR_BUAccountNo_2
                        oPayment.DATE_Payment = DateToString(dDateTransferred)
                    End If
                    ' Import parses the line and returns the next unread line. Every check below
                    ' examines that line to decide whether the batch continues.
                    sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                End If
                ' This is set even when nothing was imported, so first-pass set-up never repeats
                ' within one call.
                bHeaderPerformed = True

                ' This format gets one payment per batch.
                If oCargo.Special = "VELVERA" Then GoTo NextFile 'Added 08.01.2010 because of lack of length, two record descriptions

                ' sI_EnterpriseNo comes from field 3 of the next line, and the branches decide
                ' whether that line is kept for the next call or skipped. An empty field 10 skips
                ' it. With oCargo.Temp "INVOICE2" it is skipped and Temp is reset to "INVOICE1".
                ' Otherwise a zero amount in field 8 skips it, and a non-zero amount keeps it and
                ' sets Temp to "INVOICE2".
                If oCargo.Special = "BRANEREN ENGANG" Then
                    sI_EnterpriseNo = Trim(xDelim(sImportLineBuffer, ";", 3, "", "", ""))
                    If xDelim(sImportLineBuffer, ";", 10, "", "", "").Trim.Length = 0 Then
                        ' find next invoice next line... Have to jump to next line
                        sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 8, 99999999)
                    Else
                        If oCargo.Temp = "INVOICE2" Then
                            sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 11, 99999999)
                            oCargo.Temp = "INVOICE1"
                        Else
                            ' Invoice has a missing or empty invoicenumber in field 8 (only amount there).
                            ' use next record/linebuffer
                            If ConvertToAmount(xDelim(sImportLineBuffer, ";", 8, "", "", ""), "", ".,", True, False) = 0 Then
                                ' first invoice...
                                sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 11, 99999999)
                            Else
                                ' This is a new payment
                                oCargo.Temp = "INVOICE2"
                            End If
                        End If
                    End If
                End If

                If UCase(oCargo.Special) = "HB_OCR" Then
                    ' REF_Own gets the running payment number within the batch, such as "3" for
                    ' the third payment.
                    oPayment.REF_Own = Trim(Str(oPayments.Count))
                    ' A change of account in field 1, or of field 3, on the next line ends the
                    ' batch and leaves that line for the next call. Otherwise the stored values
                    ' are refreshed and reading continues.
                    If Replace(Trim(xDelim(sImportLineBuffer, ";", 1, "", "", "")), " ", "") <> sI_Account Then
                        sI_Account = Replace(Trim(xDelim(sImportLineBuffer, ";", 1, "", "", "")), " ", "")
                        ReadExcelXLS = sImportLineBuffer
                        ' Leaving through NextFile runs AddInvoiceAmountOnBatch also when a new
                        ' account or a new field 3 ends this batch.
                        GoTo NextFile
                    ElseIf xDelim(sImportLineBuffer, ";", 3, "", "", "") <> sImportLineERF Then 'Added this ElseIf 05.05.2011
                        sImportLineERF = xDelim(sImportLineBuffer, ";", 3, "", "", "")
                        ReadExcelXLS = sImportLineBuffer
                        GoTo NextFile
                    Else
                        sI_Account = Replace(Trim(xDelim(sImportLineBuffer, ";", 1, "", "", "")), " ", "")
                        sImportLineERF = xDelim(sImportLineBuffer, ";", 3, "", "", "")
                    End If

                End If

                ' Added 12.01.2016 for NOR_BU
                If UCase(oCargo.Special) = "DNBNOR VERDIPAPIR" Then
                    If oPayment.PayCode = "160" And oPayment.PayType = "I" Then
                        ' Consecutive payments to the same country reuse the cached currency
                        ' without querying the document.
                        If strOldCountryCodeFromExcel = oPayment.E_CountryCode Then
                            oPayment.MON_TransferCurrency = strCurrency
                        Else
                            ' A missing SWIFT or currency entry raises an error that stops the
                            ' import through the Catch below. The cache key is updated as soon as
                            ' the SWIFT entry is found.
                            xmlNode = xmlDoc.SelectSingleNode("//COUNTRIES/" & oPayment.E_CountryCode & "/SWIFT")
                            If xmlNode Is Nothing Then
                                Err.Raise(10000, "ReadExcelFile", "Finner ikke SWIFTkoden for landkode " & oPayment.E_CountryCode & vbCrLf & vbCrLf & "Program avbrytes!")
                            Else
                                strOldCountryCodeFromExcel = oPayment.E_CountryCode
                                strSwift = xmlNode.InnerText
                            End If
                            xmlNode = xmlDoc.SelectSingleNode("//COUNTRIES/" & oPayment.E_CountryCode & "/BETVALUTA")
                            If xmlNode Is Nothing Then
                                Err.Raise(10000, "ReadExcelFile", "Finner ikke betalingsvaluta for landkode " & oPayment.E_CountryCode & vbCrLf & vbCrLf & "Program avbrytes!")
                            Else
                                strCurrency = xmlNode.InnerText
                                oPayment.MON_TransferCurrency = strCurrency
                            End If
                        End If
                    End If
                End If

                ' An empty buffer or the value "ERROR" ends the batch; under Option Compare Text,
                ' "error" in any letter case also matches.
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                    GoTo NextFile
                End If

                ' added 30.12.2019
                If UCase(oCargo.Special) = "VALVORO_MT940" Then
                    ' A non-empty field 15 marks the balance section. The closing balance comes
                    ' from field 17 of this line and the opening balance from field 16 of the next
                    ' sheet line, each with a date from field 15.
                    sMessage = xDelim(sImportLineBuffer, ";", 15, "", "", "")
                    If Not EmptyString(sMessage) Then
                        nMON_BalanceOUT = ConvertToAmount(xDelim(sImportLineBuffer, ";", 17, "", "", ""), "", ",", True, False)
                        sDatePayment = xDelim(sImportLineBuffer, ";", 15, "", "", "")
                        ' The date is split by position as dd.mm.yyyy, so "31.12.2019" gives year
                        ' 2019, month 12, day 31. Option Strict Off converts the text parts.
                        dDATE_BalanceOUT = DateSerial(Right(sDatePayment, 4), Mid(sDatePayment, 4, 2), Left(sDatePayment, 2))
                        sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 23, 99999999)

                        nMON_BalanceIN = ConvertToAmount(xDelim(sImportLineBuffer, ";", 16, "", "", ""), "", ",", True, False)
                        sDatePayment = xDelim(sImportLineBuffer, ";", 15, "", "", "")
                        dDATE_BalanceIN = DateSerial(Right(sDatePayment, 4), Mid(sDatePayment, 4, 2), Left(sDatePayment, 2))

                        'We are done with the paymentfile, overwrite everything we read after balance
                        sImportLineBuffer = ""
                        GoTo NextFile
                    End If
                End If

                If UCase(oCargo.Special) = "VALVORO_ZALVOZO" Then
                    ' The batch ends when field 2 of the next line, cleaned the same way, differs
                    ' from the company number stored in oCargo.Temp.
                    If oCargo.Temp <> Replace(Trim(xDelim(sImportLineBuffer, ";", 2, "", "", "")), Chr(160), "") Then
                        GoTo NextFile
                    End If

                End If


            Loop

' Every exit from the loop arrives here, still inside the Try, so errors raised below are wrapped
' by the same Catch.
NextFile:

            If UCase(oCargo.Special) = "DNBNOR VERDIPAPIR" Then
                ' Releases the SWIFT document, so the next call reloads it on its first pass.
                xmlDoc = Nothing
                xmlNode = Nothing
            End If

            ' A cancel becomes an error instead of a partial batch; otherwise the batch amounts
            ' are totalled.
            If bCancel = False Then
                retValue = AddInvoiceAmountOnBatch()
            Else
                Err.Raise(10000, "ReadExcelXLS", "Brukeren har avbrutt prosessen")
            End If

            ' Returns the unconsumed line, which is the first line of the next batch, or an empty
            ' string when reading ended.
            ReadExcelXLS = sImportLineBuffer

        Catch ex As Exception
            ' Callers receive a new Exception whose message is "(BB)Source: ReadExcelXLS", a line
            ' break, and then the original message.
            Throw New Exception("(BB)Source: ReadExcelXLS" & vbCrLf & ex.Message)

        End Try

    End Function


End Class
