' Reads two import layouts into the current Payment. Each reader starts from the line already held
' in sImportLineBuffer, turns records into Invoice objects in oInvoices, and returns the line it
' stopped on so the caller can carry on from there. The comma-delimited reader gathers consecutive
' lines for one payee and date, and Invoice.Import consumes each line. The fixed-width reader
' walks header, transaction and end records and fetches each next line itself. Both call
' AddInvoiceAmountOnPayment to sum invoice amounts onto the payment. Option Compare Text makes
' every string = comparison here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting

Partial Public Class Payment

    ''' <summary>
    ''' Loops over comma-delimited lines. The first line sets the payee, account, postcode and
    ''' payment date. Each later line is added only while its account, name and date match the
    ''' first, so one Payment never mixes payees or dates.
    ''' </summary>
    Private Function ReadWelteRix() As String
        Dim bNewInvoice As Boolean
        Dim bFirstPaymentRecordFound As Boolean
        Dim bFileEnd As Boolean
        Dim bProceedOK As Boolean
        Dim oInvoice As Invoice
        Dim sInvoiceDate As Date
        Dim sSentence As String
        Dim sDay As String
        Dim sMonth As String
        Dim sYear As String
        Dim bAddInvoice As Boolean
        Dim sAccountRead As String

        bFirstPaymentRecordFound = False
        bFileEnd = False
        Do While True
            bNewInvoice = False
            bProceedOK = False

            If Not bFirstPaymentRecordFound Then

                ' Field 26 is a d/m/yyyy date. For "15/11/2024", sDay is "15", the two characters
                ' after the first slash become "11", and the four characters after the last slash
                ' give "2024". For "5/3/2024", "3/" loses its slash and becomes "3".
                sSentence = Trim$(vb_Utils.xDelim(sImportLineBuffer, ",", 26, """", "", ""))
                sDay = Left$(sSentence, InStr(sSentence, "/", CompareMethod.Text) - 1)
                sMonth = Replace(Mid(sSentence, InStr(sSentence, "/", CompareMethod.Text) + 1, 2), "/", "", , , CompareMethod.Text)
                If Right$(sMonth, 1) = "/" Then
                    sMonth = Left$(sMonth, 1)
                End If
                sYear = Mid$(sSentence, InStrRev(sSentence, "/", , CompareMethod.Text) + 1, 4)
                dDate_Payment = DateSerial(CInt(sYear), CInt(sMonth), CInt(sDay))
                ' A date earlier than now is replaced with today's date, so the payment date is
                ' never in the past.
                If dDate_Payment < Now Then
                    dDate_Payment = DateSerial(Year(Now), Month(Now), Day(Now))
                End If

                ' Initzialize for first invoice:
                sFormatType = "WelteRix"
                sPayType = "D"
                sMON_TransferCurrency = "NOK"
                sMON_InvoiceCurrency = "NOK"
                sMON_AccountCurrency = "NOK"
                nMON_AccountExchRate = 100
                nMON_LocalExchRate = 100
                sE_Name = vb_Utils.xDelim(sImportLineBuffer, ",", 3, """", "", "")
                ' Dashes and dots are stripped from field 14. For example, "1234.56.7890" becomes
                ' "1234567890".
                sE_Account = Trim$(Replace(Replace(vb_Utils.xDelim(sImportLineBuffer, ",", 14, """", "", ""), "-", "", , , CompareMethod.Text), ".", "", , , CompareMethod.Text))
                ' Keeps the stripped account before padding or replacement, because later lines
                ' are matched against this raw value and not against sE_Account.
                sAccountRead = sE_Account
                Dim bAccountno As Boolean
                bAccountno = False
                If IsNumeric(sE_Account) Then
                    ' A 10-digit number is tried with a leading zero. "1234567890" is checked as
                    ' "01234567890" and kept that way only if CheckAccountNoNOR accepts it.
                    ' Numbers of other lengths are checked as they are.
                    If Len(sE_Account) = 10 Then
                        If vb_Utils.CheckAccountNoNOR("0" & sE_Account) Then
                            sE_Account = "0" & sE_Account
                            bAccountno = True
                        Else
                            bAccountno = False
                        End If
                    Else
                        bAccountno = vb_Utils.CheckAccountNoNOR(sE_Account)
                    End If
                End If
                ' An account that is non-numeric, fails the check or is not 11 characters long is
                ' replaced by the fixed value "00000000019".
                If Not bAccountno Then
                    sE_Account = "00000000019"
                End If
                If Not (Len(sE_Account) = 11) Then
                    sE_Account = "00000000019"
                End If
                sE_Adr1 = vb_Utils.xDelim(sImportLineBuffer, ",", 7, """", "", "")
                sE_Zip = Trim$(vb_Utils.xDelim(sImportLineBuffer, ",", 10, """", "", ""))
                sE_City = vb_Utils.xDelim(sImportLineBuffer, ",", 8, """", "", "")
                Dim bZip As Boolean
                bZip = False
                If vb_Utils.vbIsNumeric(sE_Zip, "") Then
                    bZip = True
                End If
                If bZip Then
                    If Len(sE_Zip) <> 4 Then
                        ' A 3-digit postcode is accepted only when the city starts with OSLO, and
                        ' it gets a leading zero, so "150" becomes "0150". Any other length, or a
                        ' non-numeric postcode, is an error.
                        If Len(sE_Zip) = 3 And UCase$(Left(sE_City, 4)) = "OSLO" Then
                            sE_Zip = "0" & sE_Zip
                            bZip = True
                        Else
                            bZip = False
                        End If
                    Else
                        bZip = True
                    End If
                End If
                If bZip = False Then
                    ' A bad postcode shows a message box with the payee name and postcode, then
                    ' sets the flag that stops the import.
                    MsgBox("Feil i mottakers postnummer!" & vbCrLf & "Navn:      " & sE_Name & vbCrLf & "Postnr.:    " & sE_Zip & vbCrLf & vbCrLf & "Pelnovik avbrytes!", , "Feil postnummer")
                    bFileEnd = True

                End If
                bNewInvoice = True
                bProceedOK = True

                If bFileEnd Then
                    ' Reads the rest of the file and discards it. The buffer is then set to
                    ' "ERROR" so the caller gets that value back and not a data line. The loop
                    ' exit still reaches AddInvoiceAmountOnPayment.
                    Do While Not oFile.AtEndOfStream
                        oFile.SkipLine()
                    Loop
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If
            Else

                ' Per now we have found one payment record, we will import everything into that one payment

                If Trim$(Replace(Replace(vb_Utils.xDelim(sImportLineBuffer, ",", 14, """", "", ""), "-", "", , , CompareMethod.Text), ".", "", , , CompareMethod.Text)) = sAccountRead And vb_Utils.xDelim(sImportLineBuffer, ",", 3, """", "", "") = sE_Name Then
                    sSentence = Trim$(vb_Utils.xDelim(sImportLineBuffer, ",", 26, """", "", ""))
                    sDay = Left$(sSentence, InStr(sSentence, "/", CompareMethod.Text) - 1)
                    sMonth = Replace(Mid(sSentence, InStr(sSentence, "/", CompareMethod.Text) + 1, 2), "/", "", , , CompareMethod.Text)
                    If Right$(sMonth, 1) = "/" Then
                        sMonth = Left$(sMonth, 1)
                    End If
                    sYear = Mid$(sSentence, InStrRev(sSentence, "/", , CompareMethod.Text) + 1, 4)
                    ' The date is parsed and clamped to today in the same way as the first line. A
                    ' date that differs from dDate_Payment after clamping ends this payment.
                    sInvoiceDate = DateSerial(CInt(sYear), CInt(sMonth), CInt(sDay))
                    If sInvoiceDate < Now Then
                        sInvoiceDate = DateSerial(Year(Now), Month(Now), Day(Now))
                    End If
                    If sInvoiceDate = dDate_Payment Then
                        bProceedOK = True
                    Else
                        Exit Do
                    End If
                Else
                    Exit Do
                End If

            End If

            ' Runs only for the first record. When a profile is active, it looks up the output
            ' file id from I_Account and sREF_Own.
            If bNewInvoice Then
                If bProfileInUse Then
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bProceedOK Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                ' Invoice.Import takes the current line and returns the next one, which becomes
                ' the line tested on the next pass. Setting bFirstPaymentRecordFound here switches
                ' later passes to the matching branch.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                bFirstPaymentRecordFound = True
            End If
            ' The loop ends at end of stream only once the buffer is empty. A last line still in
            ' the buffer gets one more pass.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then
                    Exit Do
                End If
            End If
        Loop

        bAddInvoice = AddInvoiceAmountOnPayment()
        ' Returns the first line that was not consumed, "ERROR" after a bad postcode, or an empty
        ' string at end of file.
        ReadWelteRix = sImportLineBuffer
    End Function
    ''' <summary>
    ''' Dispatches on the first character of each fixed-width line. "1" is a header, "2" a
    ''' transaction and "3" or "8" an end record. An end record checks the count and, for "3", the
    ''' total, then stops with that end record still in the buffer.
    ''' </summary>
    Private Function ReadRTVFile() As String
        Dim bFileEnd As Boolean
        Dim bProceedOK As Boolean
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim sNonVBTransactionNo As String
        Dim iInvCount As Short
        Dim bAddInvoice As Boolean
        Dim sRadgiverID As String
        Dim sProdMonth As String
        Dim sProdMonthYear As String
        Dim sPayYear As String
        Dim sFreetext As String
        Dim dTotalAmount As Double

        bProceedOK = False
        bFileEnd = False

        Do While True
            Select Case Left$(sImportLineBuffer, 1)

                Case "1"
                    ' The header fills the payment date only while it still equals 1 January 1990.
                    ' Positions 12-13, 14-15 and 16-17 are passed as day, month and two-digit
                    ' year. For example, "120524" gives day 12, month 5 and year 24.
                    If dDate_Payment = DateSerial(CInt("1990"), CInt("01"), CInt("01")) Then
                        sRadgiverID = Mid$(sImportLineBuffer, 12, 6)
                        sProdMonth = Mid$(sImportLineBuffer, 12, 2)
                        sProdMonthYear = Mid$(sImportLineBuffer, 14, 2)
                        sPayYear = Mid$(sImportLineBuffer, 16, 2)
                        dDate_Payment = DateSerial(CInt(sPayYear), CInt(sProdMonthYear), CInt(sProdMonth))
                    End If
                    sFormatType = "RTV"
                    sPayType = "D"
                    sMON_TransferCurrency = "NOK"
                    sMON_InvoiceCurrency = "NOK"
                    sMON_AccountCurrency = "NOK"
                    sMON_OriginallyPaidCurrency = "NOK"

                    nMON_AccountExchRate = 100
                    nMON_LocalExchRate = 100

                    ' The EVDAREL-SLP layout moves fields. Its name starts at 44, and its amount is
                    ' 10 digits at 69 with a sign at 79. The standard layout has the name at 21
                    ' and a 9-digit amount at 51 with no sign.
                    If oCargo.Special = "EVDAREL-SLP" Then
                        sE_Name = Trim$(Mid$(sImportLineBuffer, 44, 40))
                    Else
                        sE_Name = Trim$(Mid$(sImportLineBuffer, 21, 40))
                    End If

                    ' The account is taken as the four characters at positions 2-5.
                    sE_Account = Mid$(sImportLineBuffer, 2, 4)

                    bProceedOK = True

                Case "2"
                    oInvoice = oInvoices.Add("")
                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                    oInvoice.ImportFormat = iImportFormat
                    ' The amount field is read whole as a count of digits, and Val turns it into a
                    ' number. A field with any character other than 0-9 raises error 27002.
                    If oCargo.Special = "EVDAREL-SLP" Then
                        sNonVBTransactionNo = Mid$(sImportLineBuffer, 69, 10)
                    Else
                        sNonVBTransactionNo = Mid$(sImportLineBuffer, 51, 9)
                    End If
                    'Testing of amount
                    If Not vb_Utils.vbIsNumeric(sNonVBTransactionNo, "0123456789") Then
                        Err.Raise(27002, "ReadRTVFile", "Beløpsfeltet inneholder ugyldige tegn." & vbCrLf & "Kommunenavn:      " & sE_Name & vbCrLf & "Personnavn:       " & Mid$(sImportLineBuffer, 10, 11) & vbCrLf & "Beløp:            " & sNonVBTransactionNo & vbCrLf & vbCrLf & "Pelnovik avbrytes!")
                        bFileEnd = True
                    Else
                        oInvoice.MON_InvoiceAmount = Val(sNonVBTransactionNo)

                        If oCargo.Special = "EVDAREL-SLP" Then
                            If Mid$(sImportLineBuffer, 79, 1) = "-" Then
                                oInvoice.MON_InvoiceAmount = oInvoice.MON_InvoiceAmount * (-1)
                            End If
                        End If

                        oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                    End If

                    ' Formats the amount with a "." decimal point and trims it. "1500.00" becomes
                    ' "1500", while "1500.50" loses one zero and becomes "1500.5".
                    sNonVBTransactionNo = vb_Utils.ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ".")
                    If Right$(sNonVBTransactionNo, 3) = ".00" Then
                        sNonVBTransactionNo = Left$(sNonVBTransactionNo, Len(sNonVBTransactionNo) - 3)
                    ElseIf Right$(sNonVBTransactionNo, 1) = "0" Then
                        sNonVBTransactionNo = Left$(sNonVBTransactionNo, Len(sNonVBTransactionNo) - 1)
                    End If

                    oFreeText = oInvoice.Freetexts.Add("")

                    If oCargo.Special = "EVDAREL-SLP" Then
                        ' The free text is the 11-character id, a space and the name, cut to 39
                        ' minus the amount length and followed by ":" and the amount. With an
                        ' amount of "1500", the text is 35 characters, then ":", then "1500", for
                        ' 40 characters in all.
                        sFreetext = Left$(Mid$(sImportLineBuffer, 28, 11) & " " & Mid$(sImportLineBuffer, 39, 30), 39 - Len(sNonVBTransactionNo))
                        oFreeText.Text = sFreetext & ":" & sNonVBTransactionNo
                        ' Unique_Id is set only when the 11-character id has no leading or
                        ' trailing spaces and is not blank.
                        If Len(Trim$(Mid(sImportLineBuffer, 28, 11))) = 11 Then
                            oInvoice.Unique_Id = Mid$(sImportLineBuffer, 28, 11)
                        End If
                    Else
                        sFreetext = Left$(Mid$(sImportLineBuffer, 10, 11) & " " & Mid$(sImportLineBuffer, 21, 30), 39 - Len(sNonVBTransactionNo))
                        oFreeText.Text = sFreetext & ":" & sNonVBTransactionNo
                        If Len(Trim$(Mid(sImportLineBuffer, 10, 11))) = 11 Then
                            oInvoice.Unique_Id = Mid$(sImportLineBuffer, 10, 11)
                        End If
                    End If
                    bProceedOK = True

                    oInvoice.MATCH_Final = True

                Case "3" ' Endrecord
                    ' The "3" record carries the transaction count at positions 2-7. It must equal
                    ' the number of invoices imported, or error 27003 is raised.
                    iInvCount = Val(Mid$(sImportLineBuffer, 2, 6))

                    If iInvCount <> (Invoices.Count) Then
                        Err.Raise(27003, "ReadRTVFile", "Antall transaksjoner angitt i fil," & vbCrLf & " avviker fra antall transaksjoner importert." & vbCrLf & "Kommunenavn:      " & sE_Name & vbCrLf & "Antall i fil:     " & Trim$(Str(iInvCount)) & vbCrLf & "Antall importert: " & Trim$(Str(Val(Mid$(sImportLineBuffer, 21, 7)))) & vbCrLf & vbCrLf & "Pelnovik avbrytes!")
                    End If

                    ' Amounts are summed before the total check, so nMON_InvoiceAmount holds the
                    ' sum compared with the file total at positions 8-17. EVDAREL-SLP has a sign at
                    ' 18.
                    bAddInvoice = AddInvoiceAmountOnPayment()

                    ' Both the transferred and the originally paid amount copy the summed invoice
                    ' amount.
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    nMON_OriginallyPaidAmount = nMON_InvoiceAmount

                    sNonVBTransactionNo = Mid$(sImportLineBuffer, 8, 10)
                    If Not vb_Utils.vbIsNumeric(sNonVBTransactionNo, "0123456789") Then
                        Err.Raise(27002, "ReadRTVFile", "Totalbeløpsfeltet inneholder ugyldige tegn." & vbCrLf & "Kommunenavn:      " & sE_Name & vbCrLf & "Beløp:            " & sNonVBTransactionNo & vbCrLf & vbCrLf & "Pelnovik avbrytes!")
                        bFileEnd = True
                    Else
                        dTotalAmount = Val(sNonVBTransactionNo)

                        If oCargo.Special = "EVDAREL-SLP" Then
                            If Mid$(sImportLineBuffer, 18, 1) = "-" Then
                                dTotalAmount = dTotalAmount * (-1)
                            End If
                        End If

                        ' The signed file total must equal the summed invoice amounts exactly, or
                        ' error 27003 is raised.
                        If dTotalAmount <> nMON_InvoiceAmount Then
                            Err.Raise(27003, "ReadRTVFile", "Totalbeløp angitt i fil," & vbCrLf & " avviker fra sum av alle poster importert." & vbCrLf & "Kommunenavn:      " & sE_Name & vbCrLf & "Totalbeløp i fil:     " & Trim$(Str(dTotalAmount)) & vbCrLf & "Totalbeløp importert: " & Trim$(Str(nMON_InvoiceAmount)) & vbCrLf & vbCrLf & "Pelnovik avbrytes!")
                        End If
                    End If

                    bProceedOK = False
                    ' Leaves the end record in the buffer, so the caller sees it as the returned
                    ' line.
                    Exit Do

                Case "8"
                    ' The "8" record carries its count at positions 21-27. It is summed like "3"
                    ' but has no total check, and nMON_OriginallyPaidAmount is left unchanged.
                    iInvCount = Val(Mid$(sImportLineBuffer, 21, 7))

                    If iInvCount <> (Invoices.Count) Then
                        Err.Raise(27003, "ReadRTVFile", "Antall transaksjoner angitt i fil," & vbCrLf & " avviker fra antall transaksjoner importert." & vbCrLf & "Kommunenavn:      " & sE_Name & vbCrLf & "Antall i fil:     " & Trim$(Str(iInvCount)) & vbCrLf & "Antall importert: " & Trim$(Str(Val(Mid$(sImportLineBuffer, 21, 7)))) & vbCrLf & vbCrLf & "Pelnovik avbrytes!")
                    End If

                    bAddInvoice = AddInvoiceAmountOnPayment()

                    nMON_TransferredAmount = nMON_InvoiceAmount

                    bProceedOK = False
                    Exit Do

                ' Other record types change nothing. Whether the next line is read depends on the
                ' bProceedOK value left by the last header or transaction.
                Case Else
            End Select

            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then
                    Exit Do
                End If
            End If

            If bProceedOK Then
                ' The next line is read only after a header or transaction has been handled.
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If
        Loop
        ReadRTVFile = sImportLineBuffer
    End Function

End Class
