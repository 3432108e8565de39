' Turns delimited spreadsheet-export lines held in sImportLineBuffer into this Payment and its
' Invoice children. The column layout comes from iImportFormat or, for other formats, from
' oCargo.Bank and oCargo.Special. Each branch fills the payment-level fields shared with the rest
' of the class and adds invoices with free texts through oInvoices.Add. Only some layouts read
' further lines through ReadRecords.ReadGenericRecord and loop. After the loop
' AddInvoiceAmountOnPayment runs and the current buffer is returned. Option Compare Text makes
' every = and <> string comparison in this file case-insensitive.
Option Compare Text

Partial Public Class Payment
    ''' <summary>
    ''' Parses the current line, and for multi-line layouts the following ones, into this payment
    ''' and returns sImportLineBuffer as it stands when the loop ends. Parsing errors in dates or
    ''' KID lengths surface as exceptions carrying the offending line.
    ''' </summary>
    Private Function ReadExcelInnbetalingFile() As String
        Dim oInvoice As Invoice
        Dim bInvoiceRecord As Boolean
        Dim bFirstCheck As Boolean
        Dim bPaymentCreated As Boolean
        Dim bEndRead As Boolean
        Dim sPayBd As String
        Dim sPayPartyIdQ As String
        Dim dPayDBd As Date
        Dim sInformation As String
        Dim oFreeText As Freetext
        Dim sAmount, sFreetext As String
        Dim sDelimeter As String = ";"
        Dim sFieldQualifier As String = """"
        Dim nAmount As Double

        ' Counts delimiters by the length lost when they are removed; a line with 12 semicolons
        ' keeps ";", one with 9 switches to tab. The Excel_Innbetaling, Nets and Garnoto branches
        ' force ";" again, so this only decides the delimiter for the oCargo.Bank branches.
        If Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, sDelimeter, "")) < 10 Then sDelimeter = vbTab
        ' Same counting for double quotes: fewer than 10 means fields are read without a
        ' qualifier.
        If Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, sFieldQualifier, "")) < 10 Then sFieldQualifier = ""
        ' Strips the ="..." prefix spreadsheet exports put in front of quoted text; when no
        ' qualifier was detected the pattern is just "=", so every equals sign in the line is
        ' removed.
        sImportLineBuffer = Replace(sImportLineBuffer, "=" & sFieldQualifier, sFieldQualifier)
        ' bFirstCheck only becomes True after an invoice is imported through oInvoice.Import,
        ' which only the ZenmeTro branch requests.
        bFirstCheck = False
        bEndRead = False

        ' Each pass handles the line now in sImportLineBuffer; the exit test after the branches
        ' decides whether another pass follows.
        Do While True
            bInvoiceRecord = False
            bPaymentCreated = False
            If iImportFormat = BabelFiles.FileType.Excel_Innbetaling Then

                sDelimeter = ";"

                If Not bFirstCheck Then
                    sFormatType = "Excel_Innbetaling"
                    sPayType = "D"
                    sPayCode = "629"

                    ' Payer account is column 7 with dots removed, so "12.34.5" becomes "12345";
                    ' the qualifier detected above is still used here, while the delimiter is
                    ' forced to ";".
                    sE_Account = Replace(vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 7, sFieldQualifier, "", ""), ".", "")
                    sE_Name = "Ralraren Norge AS"

                    sI_Account = "18228414383"
                    sI_Name = "Ralraren Finans AS"  'This is multifirma-file!!!
                    sI_Adr1 = "Intern overføring"

                    Dim s As String = ""

                    ' Column 5 must be exactly 10 characters: year from positions 0-3, month 5-6,
                    ' day 8-9. Positions 4 and 7 are not checked, so "yyyy-mm-dd" and "yyyy.mm.dd"
                    ' both pass, while non-digits elsewhere make CInt throw.
                    s = Trim(vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 5, sFieldQualifier, "", ""))
                    If Not vb_Utils.EmptyString(s) Then
                        If s.Length = 10 Then
                            dDate_Payment = DateSerial(CInt(s.Substring(0, 4)), CInt(s.Substring(5, 2)), CInt(s.Substring(8, 2)))
                        Else
                            Throw New Exception("Feil i betaltdato på følgende linje: " & sImportLineBuffer)
                        End If
                    Else
                        Throw New Exception("Feil i betaltdato på følgende linje: " & sImportLineBuffer)
                    End If

                    s = ""

                    ' Column 6 is parsed with the same 10-character rule into the value date.
                    s = Trim(vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 6, sFieldQualifier, "", ""))
                    If Not vb_Utils.EmptyString(s) Then
                        If s.Length = 10 Then
                            dDATE_Value = DateSerial(CInt(s.Substring(0, 4)), CInt(s.Substring(5, 2)), CInt(s.Substring(8, 2)))
                        Else
                            Throw New Exception("Feil i regdato på følgende linje: " & sImportLineBuffer)
                        End If
                    Else
                        Throw New Exception("Feil i regdato på følgende linje: " & sImportLineBuffer)
                    End If

                    sMON_TransferCurrency = "NOK"
                    sMON_InvoiceCurrency = "NOK"
                    sMON_AccountCurrency = "NOK"
                    sMON_OriginallyPaidCurrency = "NOK"

                    nMON_AccountExchRate = 100
                    nMON_LocalExchRate = 100

                    ' Column 4 is the only amount and is copied to all four payment-level amounts
                    ' and to the invoice.
                    sAmount = vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 4, sFieldQualifier, "", "")
                    nMON_InvoiceAmount = vb_Utils.ConvertToAmount(sAmount, "", ",", True, False)
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    nMON_AccountAmount = nMON_InvoiceAmount
                    nMON_OriginallyPaidAmount = nMON_InvoiceAmount

                    oInvoice = oInvoices.Add("")
                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                    oInvoice.ImportFormat = iImportFormat
                    oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                    oInvoice.MON_TransferredAmount = nMON_InvoiceAmount


                    ' Column 5 already passed the length check above, so MyField is always set,
                    ' rewritten as dd.mm.yyyy.
                    s = Trim(vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 5, sFieldQualifier, "", ""))
                    If Not vb_Utils.EmptyString(s) Then
                        If s.Length = 10 Then
                            s = s.Substring(8, 2) & "." & s.Substring(5, 2) & "." & s.Substring(0, 4)
                            oInvoice.MyField = s
                        End If
                    End If

                    ' Columns 1-3 are read with a literal ";" and no qualifier, so any quote
                    ' characters around them stay in InvoiceNo and the free texts.
                    oInvoice.InvoiceNo = Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 1, "", "", ""))

                    sInformation = "Saknr.: " & Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 1, "", "", "")) & " "
                    oFreeText = oInvoice.Freetexts.Add("")
                    oFreeText.Text = sInformation

                    sInformation = "Sakref2: " & Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 2, "", "", "")) & " "
                    oFreeText = oInvoice.Freetexts.Add("")
                    oFreeText.Text = sInformation

                    sInformation = "Sakreferanse: " & Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 3, "", "", ""))
                    oFreeText = oInvoice.Freetexts.Add("")
                    oFreeText.Text = sInformation


                    ' The buffer is not advanced here; the exit test below leaves the loop after
                    ' this single line.
                    bPaymentCreated = True
                    bInvoiceRecord = False


                    If bEndRead Then
                        Do Until oFile.AtEndOfStream
                            oFile.SkipLine()
                        Loop
                        sImportLineBuffer = "ERROR"
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
            ElseIf iImportFormat = BabelFiles.FileType.Excel_Innbetaling_Nets Then
                ' Forces ";" and no qualifier regardless of what was detected on the first line.
                sDelimeter = ";"
                sFieldQualifier = ""

                If Not bFirstCheck Then
                    sFormatType = "Excel_Innbetaling"
                    sPayType = "D"
                    sPayCode = "629"
                    sE_Name = "Nets Easy"
                    sI_Account = "18228414383"
                    sI_Name = "Evdemex AS"

                    Dim s As String = ""

                    ' Payment date comes from column 6 under the same 10-character yyyy?mm?dd
                    ' rule; the value date simply copies it.
                    s = Trim(vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 6, sFieldQualifier, "", ""))
                    If Not vb_Utils.EmptyString(s) Then
                        If s.Length = 10 Then
                            dDate_Payment = DateSerial(CInt(s.Substring(0, 4)), CInt(s.Substring(5, 2)), CInt(s.Substring(8, 2)))
                        Else
                            Throw New Exception("Feil i betaltdato på følgende linje: " & sImportLineBuffer)
                        End If
                    Else
                        Throw New Exception("Feil i betaltdato på følgende linje: " & sImportLineBuffer)
                    End If

                    dDATE_Value = dDate_Payment

                    ' Only the transfer currency is read from the file (column 5); the other
                    ' currencies stay fixed.
                    sMON_TransferCurrency = vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 5, sFieldQualifier, "", "")
                    sMON_InvoiceCurrency = "NOK"
                    sMON_AccountCurrency = "NOK"
                    sMON_OriginallyPaidCurrency = "NOK"

                    nMON_AccountExchRate = 100
                    nMON_LocalExchRate = 100
                    oInvoice = oInvoices.Add("")
                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                    oInvoice.ImportFormat = iImportFormat

                    ' The amount in column 3 goes onto the invoice only; the payment-level amounts
                    ' are left for the code after the loop.
                    sAmount = vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 3, sFieldQualifier, "", "")
                    ' 08.09.2016 - Nets rapporterer nå med komma og 2 desimaler
                    oInvoice.MON_InvoiceAmount = vb_Utils.ConvertToAmount(sAmount, "", ",", True, False)
                    oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount

                    ' Column 8 serves as both Unique_Id and InvoiceNo and is echoed in the first
                    ' free text.
                    oInvoice.Unique_Id = vb_Utils.xDelim(sImportLineBuffer, ";", 8, "", "", "").Trim()
                    oInvoice.InvoiceNo = oInvoice.Unique_Id

                    sInformation = "Ordreref.: " & oInvoice.Unique_Id
                    oFreeText = oInvoice.Freetexts.Add("")
                    oFreeText.Text = sInformation

                    ' Column 7 is kept untrimmed in sREF_Bank1 and trimmed in the second free
                    ' text.
                    sREF_Bank1 = vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 7, sFieldQualifier, "", "")

                    sInformation = "Netsref.: " & vb_Utils.xDelim(sImportLineBuffer, ";", 7, "", "", "").Trim()
                    oFreeText = oInvoice.Freetexts.Add("")
                    oFreeText.Text = sInformation

                    ' bFirstCheck stays False, so every later line runs through this branch again:
                    ' each adds one invoice to this same payment and overwrites the payment-level
                    ' fields, leaving the last line's date and currency.
                    bPaymentCreated = True
                    bInvoiceRecord = False

                    If bEndRead Then
                        Do Until oFile.AtEndOfStream
                            oFile.SkipLine()
                        Loop
                        sImportLineBuffer = "ERROR"
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
            ElseIf iImportFormat = BabelFiles.FileType.Excel_Innbetaling_Garnoto Then
                ' Has no bFirstCheck guard; each call turns exactly one line into one payment with
                ' one invoice.
                sDelimeter = ";"
                sFieldQualifier = ""

                sPayType = "D"
                sPayCode = "510"

                sE_Name = Trim(vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 1, sFieldQualifier, "", ""))
                sI_Name = "Garnoto Test"
                sI_Account = "70140501423"

                ' The payment and value dates are the run date, not a value from the file.
                dDate_Payment = Date.Today
                dDATE_Value = dDate_Payment

                sMON_InvoiceCurrency = "NOK"
                sMON_AccountCurrency = "NOK"
                sMON_OriginallyPaidCurrency = "NOK"

                nMON_AccountExchRate = 100
                nMON_LocalExchRate = 100

                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat

                ' Column 2 is converted with "." and "," as the separator arguments, unlike the
                ' other branches, which pass "" and ",".
                sAmount = vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 2, sFieldQualifier, "", "")
                oInvoice.MON_InvoiceAmount = vb_Utils.ConvertToAmount(sAmount, ".", ",", True, False)
                oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                nMON_InvoiceAmount = oInvoice.MON_InvoiceAmount
                nMON_TransferredAmount = nMON_InvoiceAmount
                nMON_AccountAmount = nMON_InvoiceAmount
                nMON_OriginallyPaidAmount = nMON_InvoiceAmount

                oInvoice.Unique_Id = vb_Utils.xDelim(sImportLineBuffer, ";", 3, "", "", "").Trim()
                ' Drops the leading character, so "A123" becomes "123"; values of one or two
                ' characters are kept unchanged.
                If oInvoice.Unique_Id.Length > 2 Then
                    ' Strip first GarnotoID off KID (are A first on all)
                    oInvoice.Unique_Id = oInvoice.Unique_Id.Substring(1)
                End If

                sInformation = "KID: " & oInvoice.Unique_Id
                oFreeText = oInvoice.Freetexts.Add("")
                oFreeText.Text = sInformation

                sREF_Bank1 = "NOREF"

                ' Advances to the next line before the loop exits, so the returned buffer is the
                ' line after this payment.
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                bPaymentCreated = True
                bInvoiceRecord = False
            Else
                ' 06.05.2015 Bruk Cargo-setting, ikke Profil-oppsett;
                Select Case oCargo.Bank
                    Case BabelFiles.Bank.No_Bank_Specified
                        ' The Special string from oCargo selects the sub-layout; with
                        ' No_Bank_Specified and any other Special value, no payment is created.
                        If oCargo.Special = "TORSATIA_TEMP" Then
                            ' 210912: Hardkoding til ikke avlesbar filoppsett.

                            sI_Account = "15031934610"
                            dDate_Payment = DateSerial(CInt("2012"), CInt("09"), CInt("10"))
                            dDATE_Value = dDate_Payment
                            ' Spaces and commas are removed and the text is converted implicitly,
                            ' so "1 234,50" becomes 123450; any other non-numeric text throws on
                            ' conversion.
                            nMON_InvoiceAmount = Replace(Replace(vb_Utils.xDelim(sImportLineBuffer, ";", 4, "", "", ""), " ", ""), ",", "")
                            oInvoice = oInvoices.Add("")
                            oInvoice.objFile = oFile
                            oInvoice.VB_Profile = oProfile
                            oInvoice.ImportFormat = iImportFormat

                            oInvoice.Unique_Id = Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 2, "", "", ""))

                            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                            oInvoice.MON_TransferredAmount = nMON_InvoiceAmount

                            ' This branch never exits directly: the loop keeps adding one invoice
                            ' per line to this payment until the stream is at its end and the
                            ' buffer is empty.
                            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

                            bPaymentCreated = True
                            bInvoiceRecord = False
                        ElseIf oCargo.Special = "UAVST_RAPP" Then
                            '25.01.2022
                            sI_Account = "82000232374"

                            sE_Account = "15031656092"
                            sE_Name = "ALRETIX STORKJØKKEN AS"
                            sE_Adr1 = "C/O ALRETIX GRUPPEN AS"
                            sE_Zip = "0614"
                            sE_City = "OSLO"

                            dDate_Payment = DateSerial(CInt("2022"), CInt("01"), CInt("24"))
                            dDATE_Value = dDate_Payment
                            sREF_Bank1 = "08024933230"
                            sMON_TransferCurrency = "NOK"
                            sMON_InvoiceCurrency = "NOK"
                            sMON_AccountCurrency = "NOK"
                            nMON_AccountExchRate = 100
                            nMON_LocalExchRate = 100
                            oInvoice = oInvoices.Add("")
                            oInvoice.objFile = oFile
                            oInvoice.VB_Profile = oProfile
                            oInvoice.ImportFormat = iImportFormat


                            ' The first five characters of the line are skipped and the rest is
                            ' the KID.
                            oInvoice.Unique_Id = sImportLineBuffer.Substring(5, sImportLineBuffer.Length - 5)
                            ' CustomerNo is KID positions 4-8 without leading zeros, so "00123"
                            ' becomes "123". It runs before the length check, so a KID shorter
                            ' than 9 characters throws here instead.
                            oInvoice.CustomerNo = vb_Utils.RemoveLeadingCharacters(oInvoice.Unique_Id.Substring(4, 5), "0")
                            ' The invoice number sits at positions 10-16 in an 18-character KID
                            ' and at 11-17 in a 19-character one; any other length throws.
                            If oInvoice.Unique_Id.Length = 18 Then
                                oInvoice.InvoiceNo = vb_Utils.RemoveLeadingCharacters(oInvoice.Unique_Id.Substring(10, 7), "0")
                            ElseIf oInvoice.Unique_Id.Length = 19 Then
                                oInvoice.InvoiceNo = vb_Utils.RemoveLeadingCharacters(oInvoice.Unique_Id.Substring(11, 7), "0")
                            Else
                                Throw New Exception("Feil lengde på KID: " & oInvoice.Unique_Id)
                            End If

                            oInvoice.MATCH_ID = oInvoice.InvoiceNo

                            ' The amount line is expected either next or one line further: if the
                            ' next line does not start with "Beløp", or that word as it appears
                            ' when UTF-8 text is read as a single-byte encoding, one more line is
                            ' read. Both Substring calls run, so a non-empty line needs at least
                            ' six characters.
                            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                            If Not vb_Utils.EmptyString(sImportLineBuffer) Then
                                If sImportLineBuffer.Substring(0, 5) <> "Beløp" And sImportLineBuffer.Substring(0, 6) <> "BelÃ¸p" Then
                                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                                End If
                            End If
                            ' Drops the first 7 and the last 2 characters, then spaces and commas;
                            ' for a 17-character line, characters 7-14 remain before conversion to
                            ' Double.
                            Dim nAmountF As Double = Replace(Replace(sImportLineBuffer.Substring(7, sImportLineBuffer.Length - 9), " ", ""), ",", "")

                            oInvoice.MON_InvoiceAmount = nAmountF
                            oInvoice.MON_TransferredAmount = nAmountF

                            ' The invoice is stored as a final match on invoice number and the
                            ' payment as matched, so this layout arrives already matched.
                            oInvoice.MATCH_Matched = True
                            oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice
                            oInvoice.MATCH_Final = True
                            eMATCH_Matched = BabelFiles.MatchStatus.Matched

                            ' Moves past the amount line; like the other sub-layout, the loop
                            ' continues until end of stream with an empty buffer.
                            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

                            bPaymentCreated = True
                            bInvoiceRecord = False
                        End If
                    Case BabelFiles.Bank.ZenmeTro
                        If Not bFirstCheck Then
                            ' 08.10.2014
                            sFormatType = "Excel_Innbetaling"
                            sPayType = "D"
                            sPayCode = CStr(150)
                            ' A payer account starting with "00" is discarded; otherwise dots are
                            ' removed.
                            sE_Account = vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 1, sFieldQualifier, "", "")
                            If Left(sE_Account, 2) = "00" Then
                                sE_Account = ""
                            Else
                                sE_Account = Replace(sE_Account, ".", "")
                            End If
                            sE_Name = vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 2, sFieldQualifier, "", "")
                            sE_Adr1 = vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 3, sFieldQualifier, "", "")
                            sE_Adr2 = vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 4, sFieldQualifier, "", "")
                            sPayBd = vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 5, sFieldQualifier, "", "")
                            sPayPartyIdQ = vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 6, sFieldQualifier, "", "")
                            ' Postcode and city from columns 5 and 6: "1234 Town" in column 5
                            ' gives postcode "1234" and city "Town" (Mid from character 6), unless
                            ' column 6 is filled, in which case column 6 is the city. If column 5
                            ' is empty, the same split is tried on column 6; any other column 5
                            ' text becomes the city.
                            If vb_Utils.vbIsNumeric(Left(sPayBd, 4), "0123456789") Then
                                sE_Zip = Left(sPayBd, 4)
                                If Not vb_Utils.EmptyString(sPayPartyIdQ) Then
                                    sE_City = sPayPartyIdQ
                                Else
                                    sE_City = Mid(sPayBd, 6)
                                End If
                            ElseIf vb_Utils.EmptyString(sPayBd) Then
                                If vb_Utils.vbIsNumeric(Left(sPayPartyIdQ, 4), "0123456789") Then
                                    sE_Zip = Left(sPayPartyIdQ, 4)
                                    sE_City = Mid(sPayPartyIdQ, 6)
                                Else
                                    sE_City = sPayPartyIdQ
                                End If
                            Else
                                sE_City = sPayBd
                            End If
                            sI_Account = Replace(vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 7, sFieldQualifier, "", ""), ".", "")
                            sI_Name = vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 8, sFieldQualifier, "", "")
                            sI_Adr1 = vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 9, sFieldQualifier, "", "")
                            sI_Adr2 = vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 10, sFieldQualifier, "", "")
                            sI_Adr3 = vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 11, sFieldQualifier, "", "")
                            sPayBd = ""
                            sPayBd = vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 12, sFieldQualifier, "", "")
                            ' The receiver's column 12 uses the same split but without a fallback
                            ' column.
                            If vb_Utils.vbIsNumeric(Left(sPayBd, 4), "0123456789") Then
                                sI_Zip = Left(sPayBd, 4)
                                sI_City = Mid(sPayBd, 6)
                            Else
                                sI_City = sPayBd
                            End If
                            sPayBd = ""
                            sPayBd = Trim(vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 14, sFieldQualifier, "", ""))
                            ' Column 14 is read as dd?mm?yyyy: day from the first two characters,
                            ' month from characters 4-5, year from the last four.
                            dDate_Payment = DateSerial(CInt(Right(sPayBd, 4)), CInt(Mid(sPayBd, 4, 2)), CInt(Left(sPayBd, 2)))
                            ' Column 16 sets both transfer and invoice currency; the account
                            ' currency is fixed.
                            sMON_TransferCurrency = vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 16, sFieldQualifier, "", "")
                            sMON_InvoiceCurrency = sMON_TransferCurrency
                            sMON_AccountCurrency = "NOK"
                            nMON_AccountExchRate = 100
                            nMON_LocalExchRate = 100

                            ' The originally paid amount is column 19, with its currency in column
                            ' 18.
                            sPayBd = vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 19, sFieldQualifier, "", "")
                            nMON_OriginallyPaidAmount = vb_Utils.ConvertToAmount(sPayBd, ".", ",", True, False)
                            sMON_OriginallyPaidCurrency = vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 18, sFieldQualifier, "", "")

                            sREF_Bank1 = vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 28, sFieldQualifier, "", "")

                            sPayBd = ""
                            ' Column 15 is an optional registration date in the same dd?mm?yyyy
                            ' form; when empty, the payment date is reused.
                            sPayBd = Trim(vb_Utils.xDelim(sImportLineBuffer, sDelimeter, 15, sFieldQualifier, "", ""))
                            If Not vb_Utils.EmptyString(sPayBd) Then
                                ' Regdate
                                dDATE_Value = DateSerial(CInt(Right(sPayBd, 4)), CInt(Mid(sPayBd, 4, 2)), CInt(Left(sPayBd, 2)))
                            Else
                                dDATE_Value = dDate_Payment
                            End If

                            bPaymentCreated = True
                            ' Requests the invoice import below, which reads the invoice columns
                            ' from this same line.
                            bInvoiceRecord = True
                            If bEndRead Then
                                Do Until oFile.AtEndOfStream
                                    oFile.SkipLine()
                                Loop
                                sImportLineBuffer = "ERROR"
                                Exit Do
                            End If
                        Else
                            Exit Do
                        End If
                End Select
            End If

            ' On every pass that built payment data, and only when a profile is in use, the
            ' receiver account together with sREF_Own is looked up and the result kept in
            ' iFilenameOut_ID; on multi-line layouts this repeats for each line.
            If bPaymentCreated Then
                If bProfileInUse Then
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            ' oInvoice.Import parses the rest of the current line, and its return value replaces
            ' the buffer, which becomes this function's result after the exit below.
            If bInvoiceRecord Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                bFirstCheck = True
            End If

            ' Single-line layouts leave after one pass. The Nets layout leaves at end of stream or
            ' reads its next line. Every other path leaves only at end of stream with an empty
            ' buffer and otherwise loops on the current buffer.
            If oCargo.Bank = BabelFiles.Bank.ZenmeTro OrElse iImportFormat = BabelFiles.FileType.Excel_Innbetaling OrElse iImportFormat = BabelFiles.FileType.Excel_Innbetaling_Garnoto Then
                Exit Do
            ElseIf oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then
                    Exit Do
                ElseIf iImportFormat = BabelFiles.FileType.Excel_Innbetaling_Nets Then
                    Exit Do
                End If
            ElseIf iImportFormat = BabelFiles.FileType.Excel_Innbetaling_Nets Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If
        Loop

        ' Runs once, after all invoices of the payment exist.
        AddInvoiceAmountOnPayment()

        ' Copies whatever AddInvoiceAmountOnPayment left in nMON_InvoiceAmount, so the two payment
        ' totals agree even in branches that never set them.
        nMON_TransferredAmount = nMON_InvoiceAmount
        ReadExcelInnbetalingFile = sImportLineBuffer
    End Function

End Class
