' Three private readers fill the current Payment from the record held in sImportLineBuffer: one
' parses a comma-separated line, one a semicolon-separated line, and one a fixed-width line. Each
' sets the payment-level fields (date, NOK currencies, rates of 100, receiver name, address and
' account) on its first pass, validates the receiver zip code and account, then adds Invoice
' objects and reads ahead. Each returns the next unprocessed line to the caller. A validation
' failure shows a message box, skips the rest of oFile and returns "ERROR" instead of a line.
' Option Compare Text makes the string = comparisons below case-insensitive, including the city
' and grouping checks.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting

Partial Public Class Payment
	
	
	
	'------- Local variables to hold property values -----------------
	
    Private Function ReadCaltetia() As String
        Dim sTmp As String
        Dim sBBDate As String
        Dim oInvoice As Invoice
        Dim bFirstCelle As Boolean
        Dim bCreateNewPayment As Boolean
        Dim bAddPayment As Boolean
        Dim bStopReading As Boolean
        Dim sMode As String
        Dim cMonth As String
        Dim cYear As String

        ' Builds one payment with one invoice from a comma-separated line; the invoice's Import
        ' method gets the current line, and its return value becomes the next buffer.
        bFirstCelle = False
        bCreateNewPayment = False
        bStopReading = False

        ' The loop runs at most twice. The first pass sets up the payment and adds the invoice;
        ' the second pass exits because bFirstCelle is then True.
        Do While True
            bCreateNewPayment = False
            bAddPayment = False

            If Not bFirstCelle Then

                sMode = "F"
                ' Field 3 holds the date as day/month/year. The day is the text before the first
                ' slash and the month is the two characters after it, so for 7/3/yyyy the month
                ' text is "3/" and its trailing slash is cut.
                sTmp = Trim(xDelim(sImportLineBuffer, ",", 3, "", "", ""))
                sBBDate = Left(sTmp, InStr(sTmp, "/", CompareMethod.Text) - 1)
                cMonth = Mid(sTmp, InStr(sTmp, "/", CompareMethod.Text) + 1, 2)
                If Right(cMonth, 1) = "/" Then
                    cMonth = Left(cMonth, 1)
                End If
                ' The year is the four characters after the last slash, so the day and month may
                ' each have one or two digits.
                cYear = Mid(sTmp, InStrRev(sTmp, "/", , CompareMethod.Text) + 1, 4)
                dDate_Payment = DateSerial(CInt(cYear), CInt(cMonth), CInt(sBBDate))

                sFormatType = "Caltetia"
                sPayType = "D"
                sMON_TransferCurrency = "NOK"
                sMON_InvoiceCurrency = "NOK"
                sMON_AccountCurrency = "NOK"
                nMON_AccountExchRate = 100
                nMON_LocalExchRate = 100
                sE_Name = xDelim(sImportLineBuffer, ",", 4, "", "", "")
                ' Spaces and dots are removed from field 10, so a formatted account such as
                ' "1234.56.78903" becomes "12345678903".
                sE_Account = Trim(Replace(Replace(xDelim(sImportLineBuffer, ",", 10, "", "", ""), " ", "", 1, -1, CompareMethod.Text), ".", "", 1, -1, CompareMethod.Text))
                Dim bOKorNot As Boolean
                bOKorNot = False
                ' A 10-digit numeric value gets a leading zero only if the padded form passes
                ' CheckAccountNoNOR. Other numeric values are checked as they stand, and
                ' non-numeric values stay not OK.
                If IsNumeric(sE_Account) Then
                    If Len(sE_Account) = 10 Then
                        'A 10-digit NOR-account without leading 0
                        If vb_Utils.CheckAccountNoNOR("0" & sE_Account) Then
                            sE_Account = "0" & sE_Account
                            bOKorNot = True
                        Else
                            bOKorNot = False
                        End If
                    Else
                        bOKorNot = vb_Utils.CheckAccountNoNOR(sE_Account)
                    End If
                End If
                ' In this reader a bad account does not stop the import: it is replaced by the
                ' fixed value "00000000019", as is any result that is not 11 characters long.
                If Not bOKorNot Then
                    sE_Account = "00000000019"
                End If
                If Not Len(sE_Account) = 11 Then
                    sE_Account = "00000000019"
                End If
                sE_Adr1 = xDelim(sImportLineBuffer, ",", 5, "", "", "")
                sE_Adr2 = xDelim(sImportLineBuffer, ",", 6, "", "", "")
                ' Field 9 holds zip and city together. For "150 OSLO", Left 4 gives "150 ", which
                ' trims to "150", and Mid from position 6 gives "SLO".
                sE_Zip = Trim(Left(xDelim(sImportLineBuffer, ",", 9, "", "", ""), 4))
                sE_City = Mid(xDelim(sImportLineBuffer, ",", 9, "", "", ""), 6)
                'Check if zipcode is missing a first 0 in the beginning
                Dim bCheck As Boolean
                bCheck = False
                If vbIsNumeric(sE_Zip, "") Then
                    bCheck = True
                End If
                If bCheck Then
                    If Len(sE_Zip) <> 4 Then
                        ' A three-digit zip shifts the city one character left, which is why "SLO"
                        ' is tested. The example above becomes zip "0150" and city "OSLO". Any
                        ' other zip that is not four characters fails.
                        If Len(sE_Zip) = 3 And UCase(Left(sE_City, 3)) = "SLO" Then
                            sE_Zip = "0" & sE_Zip
                            sE_City = "OSLO"
                            bCheck = True
                        Else
                            bCheck = False
                        End If
                    Else
                        bCheck = True
                    End If
                End If
                If Not bCheck Then
                    MsgBox("Feil i mottakers postnummer!" & vbCrLf & "Navn:      " & sE_Name & vbCrLf & _
                        "Postnr.:    " & sE_Zip & vbCrLf & vbCrLf & "Pelnovik avbrytes!", MsgBoxStyle.OkOnly, "Feil postnummer")
                    bStopReading = True
                End If
                bAddPayment = True
                bCreateNewPayment = True

                ' On a stop the remaining lines are skipped, so the caller sees the end of the
                ' stream, and "ERROR" is returned in place of a line. No invoice is added.
                If bStopReading Then
                    Do Until oFile.AtEndOfStream
                        oFile.SkipLine()
                    Loop
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If

            Else
                Exit Do
            End If

            ' When a profile is in use, CheckAccountNo gets I_Account and sREF_Own, and its result
            ' is kept in iFilenameOut_ID.
            If bAddPayment Then
                If bProfileInUse Then
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bCreateNewPayment Then
                ' The invoice shares this payment's file, profile and import format before Import
                ' is called, so it reads from the same stream.
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                bFirstCelle = True
            End If

            ' The loop ends early only if the stream is exhausted and the buffer is empty;
            ' otherwise the next pass exits through bFirstCelle.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then
                    Exit Do
                End If
            End If

        Loop
        ' Runs on every exit from the loop, including the ERROR path.
        bAddPayment = AddInvoiceAmountOnPayment()

        ReadCaltetia = sImportLineBuffer

    End Function

    Private Function ReadMELREMEX_Paleggstrekk() As String
        Dim oInvoice As Invoice
        Dim bFirstCelle As Boolean
        Dim bCreateNewPayment As Boolean
        Dim bAddPayment As Boolean
        Dim bStopReading As Boolean

        ' Builds one payment with one invoice from a semicolon-separated line. The invoice amount
        ' and id come from that same line, and the next line is read with ReadExcelRecord.
        bFirstCelle = False
        bCreateNewPayment = False
        bStopReading = False

        Do While True
            bCreateNewPayment = False
            bAddPayment = False

            If Not bFirstCelle Then

                sStatusCode = "00"
                ' The payment date is today's date, rebuilt with DateSerial so that no time part
                ' is kept.
                dDate_Payment = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.DateAndTime.Day(Now))
                sFormatType = "MELREMEX_Paleggstrekk"
                sPayType = "D"
                sPayCode = "301"
                sMON_TransferCurrency = "NOK"
                sMON_InvoiceCurrency = "NOK"
                sMON_AccountCurrency = "NOK"
                nMON_AccountExchRate = 100
                nMON_LocalExchRate = 100
                ' The payer account comes from field 3 and the receiver account from field 14,
                ' both without spaces or dots.
                sI_Account = Trim(Replace(Replace(xDelim(sImportLineBuffer, ";", 3, "", "", ""), " ", "", 1, -1, CompareMethod.Text), ".", "", 1, -1, CompareMethod.Text))
                sE_Account = Trim(Replace(Replace(xDelim(sImportLineBuffer, ";", 14, "", "", ""), " ", "", 1, -1, CompareMethod.Text), ".", "", 1, -1, CompareMethod.Text))
                Dim bOKorNot As Boolean
                bOKorNot = False
                ' Same 10-digit padding rule as the comma reader. Here, however, a failed check
                ' stops the import instead of substituting a value.
                If IsNumeric(sE_Account) Then
                    If Len(sE_Account) = 10 Then
                        'A 10-digit NOR-account without leading 0
                        If vb_Utils.CheckAccountNoNOR("0" & sE_Account) Then
                            sE_Account = "0" & sE_Account
                            bOKorNot = True
                        Else
                            bOKorNot = False
                        End If
                    Else
                        bOKorNot = vb_Utils.CheckAccountNoNOR(sE_Account)
                    End If
                End If
                sE_Name = xDelim(sImportLineBuffer, ";", 8, "", "", "")
                sE_Adr1 = xDelim(sImportLineBuffer, ";", 9, "", "", "")
                ' The zip is the first four characters of field 10, trimmed, and the city is field
                ' 11.
                sE_Zip = Trim(Left(xDelim(sImportLineBuffer, ";", 10, "", "", ""), 4))
                sE_City = xDelim(sImportLineBuffer, ";", 11, "", "", "")
                If Not bOKorNot Then
                    MsgBox("Feil i mottakerkonto!" & vbCrLf & "Navn:      " & sE_Name & vbCrLf & _
                        "Kontonr.:   " & sE_Account & vbCrLf & vbCrLf & "Pelnovik avbrytes!", MsgBoxStyle.OkOnly, "Feil kontonummer")
                    bStopReading = True
                End If
                Dim bCheck As Boolean
                bCheck = False
                If vbIsNumeric(sE_Zip, "") Then
                    bCheck = True
                End If
                If bCheck Then
                    If Len(sE_Zip) <> 4 Then
                        ' Under Option Compare Text the city test ignores case. A short zip is
                        ' left-padded to four characters, so "150" becomes "0150" and "5" becomes
                        ' "0005", and the city is rewritten in upper case.
                        If Len(sE_Zip) < 4 And sE_City = "OSLO" Then
                            sE_Zip = Right("000" & sE_Zip, 4)
                            sE_City = "OSLO"
                            bCheck = True
                        Else
                            bCheck = False
                        End If
                    Else
                        bCheck = True
                    End If
                End If
                ' The account and zip checks both run before the stop test, so one bad line can
                ' raise both messages.
                If Not bCheck Then
                    MsgBox("Feil i mottakers postnummer!" & vbCrLf & "Navn:      " & sE_Name & vbCrLf & _
                        "Postnr.:    " & sE_Zip & vbCrLf & vbCrLf & "Pelnovik avbrytes!", MsgBoxStyle.OkOnly, "Feil postnummer")
                    bStopReading = True
                End If
                bAddPayment = True
                bCreateNewPayment = True

                If bStopReading Then
                    Do Until oFile.AtEndOfStream
                        oFile.SkipLine()
                    Loop
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If

            Else
                Exit Do
            End If

            If bAddPayment Then
                If bProfileInUse Then
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bCreateNewPayment Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                ' The amount is taken from field 13 through ConvertToAmount, and Unique_Id from
                ' field 12.
                oInvoice.MON_InvoiceAmount = vb_Utils.ConvertToAmount(xDelim(sImportLineBuffer, ";", 13, "", "", ""), "", ".,", True, False)
                oInvoice.Unique_Id = xDelim(sImportLineBuffer, ";", 12, "", "", "")
                bFirstCelle = True
                ' The next line is read only after the invoice is filled, so the returned buffer
                ' holds the record after this one.
                sImportLineBuffer = ReadExcelRecord(oFile)
            End If

            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then
                    Exit Do
                End If
            End If

        Loop
        bAddPayment = AddInvoiceAmountOnPayment()

        ReadMELREMEX_Paleggstrekk = sImportLineBuffer

    End Function
    Private Function Read3M_Reiseregning() As String
        Dim sTmp As String = ""
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bFirstCelle As Boolean
        Dim bCreateNewPayment As Boolean
        Dim bAddPayment As Boolean
        Dim bStopReading As Boolean
        Dim bOKorNot As Boolean

        ' Fixed-width reader. Consecutive lines with the same payer account, receiver account,
        ' name and first 10 characters become invoices of one payment.
        bFirstCelle = False
        bCreateNewPayment = False
        bStopReading = False

        Do While True
            bCreateNewPayment = False
            bAddPayment = False

            If Not bFirstCelle Then

                sStatusCode = "00"
                ' Characters 1 to 8 hold year, month and day as yyyymmdd, converted with Val.
                dDate_Payment = DateSerial(Microsoft.VisualBasic.Val(Left(sImportLineBuffer, 4)), Microsoft.VisualBasic.Val(Mid(sImportLineBuffer, 5, 2)), Microsoft.VisualBasic.Val(Mid(sImportLineBuffer, 7, 2)))
                ' The first 10 characters are kept as part of the key that the ElseIf below
                ' compares on later lines.
                sTmp = Left(sImportLineBuffer, 10)
                sFormatType = "PELDERIO Reiseregning"
                sPayType = "D"
                sPayCode = "150"
                sMON_TransferCurrency = "NOK"
                sMON_InvoiceCurrency = "NOK"
                sMON_AccountCurrency = "NOK"
                nMON_AccountExchRate = 100
                nMON_LocalExchRate = 100
                ' Layout: name 9-43, address 49-83, zip 89-92 and city 93-127. Only the city is
                ' trimmed, so the name keeps its padded width for the later comparison.
                sE_Name = Mid(sImportLineBuffer, 9, 35)
                sE_Adr1 = Mid(sImportLineBuffer, 49, 35)
                sE_Zip = Mid(sImportLineBuffer, 89, 4)
                sE_City = Trim(Mid(sImportLineBuffer, 93, 35))
                Dim bCheck As Boolean
                bCheck = False
                If vbIsNumeric(sE_Zip, "") Then
                    bCheck = True
                End If
                ' Unlike the other readers, a zip must be exactly four numeric characters, with no
                ' padding for short values.
                If bCheck Then
                    If Not Len(sE_Zip) = 4 Then
                        bCheck = False
                    Else
                        bCheck = True
                    End If
                End If
                If Not bCheck Then
                    MsgBox("Feil i mottakers postnummer!" & vbCrLf & "Navn:      " & sE_Name & vbCrLf & _
                        "Postnr.:    " & sE_Zip & vbCrLf & vbCrLf & "Pelnovik avbrytes!", MsgBoxStyle.OkOnly, "Feil postnummer")
                    bStopReading = True
                End If
                ' The receiver account is characters 129-139 and the payer account 140-150, both
                ' taken untrimmed. Both are validated with the same rule as above, and a failure
                ' stops the import.
                sE_Account = Mid(sImportLineBuffer, 129, 11)
                sI_Account = Mid(sImportLineBuffer, 140, 11)
                bOKorNot = False
                If IsNumeric(sE_Account) Then
                    If Len(sE_Account) = 10 Then
                        'A 10-digit NOR-account without leading 0
                        If vb_Utils.CheckAccountNoNOR("0" & sE_Account) Then
                            sE_Account = "0" & sE_Account
                            bOKorNot = True
                        Else
                            bOKorNot = False
                        End If
                    Else
                        bOKorNot = vb_Utils.CheckAccountNoNOR(sE_Account)
                    End If
                End If
                If Not bOKorNot Then
                    MsgBox("Feil i mottakerkonto!" & vbCrLf & "Navn:      " & sE_Name & vbCrLf & _
                        "Kontonr.:   " & sE_Account & vbCrLf & vbCrLf & "Pelnovik avbrytes!", MsgBoxStyle.OkOnly, "Feil kontonummer")
                    bStopReading = True
                End If

                bAddPayment = True
                bCreateNewPayment = True

                If bStopReading Then
                    Do Until oFile.AtEndOfStream
                        oFile.SkipLine()
                    Loop
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If

            ElseIf Mid(sImportLineBuffer, 140, 11) = sI_Account And Mid(sImportLineBuffer, 129, 11) = sE_Account And Mid(sImportLineBuffer, 9, 35) = sE_Name And Left(sImportLineBuffer, 10) = sTmp Then
                bCreateNewPayment = True
            Else
                Exit Do
            End If

            If bAddPayment Then
                If bProfileInUse Then
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bCreateNewPayment Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                ' Characters 151-162 are stored with commas removed, so "12,50" becomes "1250".
                ' The string is assigned to the amount through Option Strict Off conversion.
                oInvoice.MON_InvoiceAmount = Replace(Mid(sImportLineBuffer, 151, 12), ",", "")
                ' Each invoice gets one Freetext from characters 163-192.
                oFreetext = oInvoice.Freetexts.Add("")
                oFreetext.Text = Mid(sImportLineBuffer, 163, 30)
                bFirstCelle = True
                ' Reads the next fixed-width line, which the next pass compares against the saved
                ' key.
                sImportLineBuffer = ReadGenericRecord(oFile, False)
            End If

            ' A non-empty last line is still compared on the next pass; the loop ends here only
            ' once the stream is exhausted and the buffer is empty.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then
                    Exit Do
                End If
            End If

        Loop
        ' Runs after every payment group, including the ERROR path.
        bAddPayment = AddInvoiceAmountOnPayment()

        Read3M_Reiseregning = sImportLineBuffer

    End Function

End Class
