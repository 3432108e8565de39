' Parses one record from several client-specific factoring and customer import formats into this
' payment's fields and an attached invoice, then reads ahead to the next line. Each reader starts
' with the current line already in sImportLineBuffer. It fills payment state such as client
' number, dates, signed amount, pay code and debtor name and address, either from fixed columns or
' from delimited fields. It adds an invoice to oInvoices and only then calls the matching
' ReadRecords reader, so that the buffer holds the next line, which becomes the return value. The
' three factoring readers and the MelnoVex customer reader handle one line per call, while the
' three delimited customer readers can loop over lines until one carries enough data and return an
' empty string at end of stream.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment


    ' Bank transaction;

    ' Sender;

    ' Receiver;

    ' Amount;

    ' Payment-Extensions

    ' ##################################################################################################################################

    ' ##################################################################################################################################

    Private Function Read_SG_ZenvaLia_Factoring() As String

        Dim objInvoice As Invoice
        Dim objFreetext As Freetext
        Dim sLine As String

        Dim bFound As Boolean = False
        Dim bCreatePayment As Boolean
        Dim bCreateInvoice As Boolean
        Dim bCreateFreetext As Boolean = True
        Dim bContinue As Boolean

        Dim sCheckNo As String
        Dim sInvoiceNo As String

        Dim bFoundCreditMemo As Boolean

        ' The loop body runs only once, because the unconditional Exit Do at its end makes it a
        ' block that finishes after a single record.
        Do While True

            bCreatePayment = False
            bCreateInvoice = False
            bContinue = True

            ' 1: Oppdragsgiver nummer(NOR 0000)
            ' 3 - 731: Filler
            ' 10 - 4: 111 Faktura nummer
            ' 15 - 17 - 2:
            ' 16 - 20 - 6: Transaksjonsdato
            ' 22 - 6: Betaling forfall
            ' 28 - 4: 9999
            ' 32 - 4: 9999
            ' 36 - 3: Konto t og konto fra
            ' 39 - 2: Transaksjonskode
            ' 41 - 11: Beløp
            ' 52 - 21 - 17: Blanke

            'Hvis 39-40 = "22" Kreditnota;
            If Mid(sImportLineBuffer, 39, 2) = "22" Then
                ' Transaction code 22 in columns 39-40 marks a credit note and gives pay code 709;
                ' any other value, including an empty result from a line too short to reach those
                ' columns, gives 701.
                sPayCode = "709"
            Else
                sPayCode = "701"
            End If

            ' The client number is "0001" followed by the first three characters of the line, so a
            ' line starting with "471" gives "0001471". The account takes the same value.
            sVB_ClientNo = "0001" & Mid(sImportLineBuffer, 1, 3)
            sI_Account = sVB_ClientNo

            ' Six-character dates with a two-digit year are widened by prefixing "20": columns
            ' 16-21 holding 240315 become "20240315" before StringToDate. The value date comes
            ' from columns 22-27 in the same way.
            dDate_Payment = StringToDate("20" & Mid(sImportLineBuffer, 16, 6))
            dDATE_Value = StringToDate("20" & Mid(sImportLineBuffer, 22, 6))
            ' Val reads the eleven characters in columns 41-51, so "00000012500" gives 12500. For
            ' a credit note (709) the amount is then multiplied by -1, giving -12500.
            nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 41, 11))
            If sPayCode = "709" Then
                nMON_InvoiceAmount = nMON_InvoiceAmount * -1
            End If

            ' Currency is fixed to NOK and the transferred amount equals the invoice amount, so
            ' this format involves no currency conversion.
            sMON_InvoiceCurrency = "NOK"

            sMON_TransferCurrency = sMON_InvoiceCurrency
            nMON_TransferredAmount = nMON_InvoiceAmount
            sStatusCode = "02"

            bCreatePayment = True
            bCreateInvoice = True

            '********** START ADD OR UPDATE INFORMASJON ************

            If bContinue Then

                ' SjekkAccountNo ligger i ReadRecordsMod
                If bProfileInUse Then iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)

            End If

            ' The invoice gets the same signed amount as its invoice, transferred and account
            ' amount, so a credit note appears as a negative invoice. The customer and invoice
            ' numbers are the six characters at columns 4-9 and 10-15.
            If bCreateInvoice Then

                objInvoice = oInvoices.Add("")
                objInvoice.objFile = oFile
                objInvoice.VB_Profile = oProfile
                objInvoice.CustomerNo = Mid(sImportLineBuffer, 4, 6)
                objInvoice.InvoiceNo = Mid(sImportLineBuffer, 10, 6)
                objInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                objInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                objInvoice.MON_AccountAmount = nMON_InvoiceAmount
                objInvoice.ImportFormat = iImportFormat
                bFound = True
                bFoundCreditMemo = True
            End If

            '********* SLUTT UPDATE/CREATE FREETEXT ****************

            '----- Starter å lese neste linje i importfila, og sjekker om det er nytt Bilag -----
            If bCreatePayment Then
                ' The next line is read only after every Mid call on the current line, because
                ' this call replaces sImportLineBuffer; the new line is what the function returns.
                sImportLineBuffer = ReadRecords.Read_SG_ZenvaLia_FactoringRecord(oFile, False)
            End If

            Exit Do
        Loop

        Read_SG_ZenvaLia_Factoring = sImportLineBuffer

    End Function


    ' ##################################################################################################################################

    Private Function Read_0000127_MelnoVexFactoring() As String

        ' Same flow as Read_SG_ZenvaLia_Factoring, but every field sits one column further right:
        ' the code is at 40, the dates at 17 and 23, the amount at 42, the customer at 5 and the
        ' invoice at 11.
        Dim objInvoice As Invoice
        Dim objFreetext As Freetext
        Dim sLine As String

        Dim bFound As Boolean = False
        Dim bCreatePayment As Boolean
        Dim bCreateInvoice As Boolean
        Dim bCreateFreetext As Boolean = True
        Dim bContinue As Boolean

        Dim sCheckNo As String
        Dim sInvoiceNo As String

        Dim bFoundCreditMemo As Boolean

        Do While True

            bCreatePayment = False
            bCreateInvoice = False
            bContinue = True

            ' 1: Oppdragsgiver nummer(NOR 0000)
            ' 3 - 731: Filler
            ' 10 - 4: 111 Faktura nummer
            ' 15 - 17 - 2:
            ' 16 - 20 - 6: Transaksjonsdato
            ' 22 - 6: Betaling forfall
            ' 28 - 4: 9999
            ' 32 - 4: 9999
            ' 36 - 3: Konto t og konto fra
            ' 39 - 2: Transaksjonskode
            ' 41 - 11: Beløp
            ' 52 - 21 - 17: Blanke

            'Hvis 40 - 2 = "22" Kreditnota;
            If Mid(sImportLineBuffer, 40, 2) = "22" Then
                sPayCode = "709"
            Else
                sPayCode = "701"
            End If


            ' The client number is a constant rather than a value taken from the line, so every
            ' record from this format goes to the same account.
            sVB_ClientNo = "0000127"
            sI_Account = sVB_ClientNo

            dDate_Payment = StringToDate("20" & Mid(sImportLineBuffer, 17, 6))
            dDATE_Value = StringToDate("20" & Mid(sImportLineBuffer, 23, 6))
            ' The sign rule is the same as in the ZenvaLia reader: code 22 at columns 40-41 turns,
            ' for example, 12500 into -12500.
            nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 42, 11))
            If sPayCode = "709" Then
                nMON_InvoiceAmount = nMON_InvoiceAmount * -1
            End If

            sMON_InvoiceCurrency = "NOK"

            sMON_TransferCurrency = sMON_InvoiceCurrency
            nMON_TransferredAmount = nMON_InvoiceAmount
            sStatusCode = "02"

            bCreatePayment = True
            bCreateInvoice = True

            '********** START ADD OR UPDATE INFORMASJON ************

            If bContinue Then

                ' SjekkAccountNo ligger i ReadRecordsMod
                If bProfileInUse Then iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)

            End If

            If bCreateInvoice Then

                objInvoice = oInvoices.Add("")
                objInvoice.objFile = oFile
                objInvoice.VB_Profile = oProfile
                objInvoice.CustomerNo = Mid(sImportLineBuffer, 5, 6)
                objInvoice.InvoiceNo = Mid(sImportLineBuffer, 11, 6)
                objInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                objInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                objInvoice.MON_AccountAmount = nMON_InvoiceAmount
                objInvoice.ImportFormat = iImportFormat
                bFound = True
                bFoundCreditMemo = True
            End If

            '********* SLUTT UPDATE/CREATE FREETEXT ****************

            '----- Starter å lese neste linje i importfila, og sjekker om det er nytt Bilag -----
            If bCreatePayment Then
                ' Unlike the ZenvaLia reader, this one passes the client number on to the record
                ' reader.
                sImportLineBuffer = ReadRecords.Read_0000127_MelnoVexFactoringRecord(oFile, sVB_ClientNo, False)
            End If

            Exit Do
        Loop

        Read_0000127_MelnoVexFactoring = sImportLineBuffer

    End Function

    ' ##################################################################################################################################

    Private Function Read_0000127_MelnoVexCustomer() As String

        Dim objInvoice As Invoice

        Dim bFound As Boolean = False
        Dim bCreatePayment As Boolean
        Dim bCreateInvoice As Boolean
        Dim bCreateFreetext As Boolean = True
        Dim bContinue As Boolean

        Dim sInvoiceNo As String

        Dim bFoundCreditMemo As Boolean

        Do While True

            bCreatePayment = False
            bCreateInvoice = False
            bContinue = False

            ' 1: Oppdragsgiver nummer(NOR 0000)
            ' 3 - 731: Filler
            ' 10 - 4: 111 Faktura nummer
            ' 15 - 17 - 2:
            ' 16 - 20 - 6: Transaksjonsdato
            ' 22 - 6: Betaling forfall
            ' 28 - 4: 9999
            ' 32 - 4: 9999
            ' 36 - 3: Konto t og konto fra
            ' 39 - 2: Transaksjonskode
            ' 41 - 11: Beløp
            ' 52 - 21 - 17: Blanke

            sVB_ClientNo = "0000127"
            sI_Account = sVB_ClientNo
            ' Debtor data comes from fixed columns: name 9-38, first address 39-68, second address
            ' 70-99, a four-character zip at 101-104 and the city from 105. The organisation
            ' number is a constant.
            sE_OrgNo = "948760738"
            sE_Name = Mid(sImportLineBuffer, 9, 30)
            sE_Adr1 = Mid(sImportLineBuffer, 39, 30)
            sE_Adr2 = Mid(sImportLineBuffer, 70, 30)
            sE_Zip = Mid(sImportLineBuffer, 101, 4)
            sE_City = Mid(sImportLineBuffer, 105, 20)
            ' The same ten characters starting at column 124 are stored both as the notification
            ' ident and in sExtraD3.
            sNOTI_NotificationIdent = Mid(sImportLineBuffer, 124, 10)
            sExtraD3 = Mid(sImportLineBuffer, 124, 10)
            ' Pay code 710 is set by all four customer readers, unlike the 701 and 709 set by the
            ' factoring readers.
            sPayCode = 710

            bCreatePayment = True
            bCreateInvoice = True
            bContinue = True

            '********** START ADD OR UPDATE INFORMASJON ************

            If bContinue Then

                ' SjekkAccountNo ligger i ReadRecordsMod
                If bProfileInUse Then iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)

            End If

            If bCreateInvoice Then

                objInvoice = oInvoices.Add("")
                objInvoice.objFile = oFile
                objInvoice.VB_Profile = oProfile
                ' Only the customer number, taken from the first six characters, is stored on the
                ' invoice; a customer record sets no amounts.
                objInvoice.CustomerNo = Mid(sImportLineBuffer, 1, 6)
                bFound = True
                bFoundCreditMemo = True
            End If

            '********* SLUTT UPDATE/CREATE FREETEXT ****************

            '----- Starter å lese neste linje i importfila, og sjekker om det er nytt Bilag -----
            If bCreatePayment Then
                ' This reader has no end-of-stream check and always leaves after one line,
                ' returning whatever the record reader gives back.
                sImportLineBuffer = ReadRecords.Read_0000127_MelnoVexCustomerRecord(oFile, sVB_ClientNo, False)
            End If

            Exit Do
        Loop

        Read_0000127_MelnoVexCustomer = sImportLineBuffer

    End Function 'Function Read_0000127_MelnoVexCustomer()


    ' ##################################################################################################################################

    Private Function Read_0001471_DalrorelFactoring() As String

        Dim objInvoice As Invoice
        Dim objFreetext As Freetext
        Dim sLine As String

        Dim bFound As Boolean = False
        Dim bCreatePayment As Boolean
        Dim bCreateInvoice As Boolean
        Dim bCreateFreetext As Boolean = True
        Dim bContinue As Boolean

        Dim sCheckNo As String
        Dim sInvoiceNo As String

        Dim bFoundCreditMemo As Boolean

        Do While True

            bCreatePayment = False
            bCreateInvoice = False
            bContinue = True

            '9: Kreditnota

            If xDelim(sImportLineBuffer, vbTab, 1, Chr(34), "", "") = "9" Then
                sPayCode = "709"
            Else
                sPayCode = "701"
            End If

            ' The client number is "000" plus the last four characters of field 2, so "1471" and
            ' "01471" both give "0001471". A two-character field such as "47" gives the
            ' five-character "00047".
            sVB_ClientNo = "000" & Right(xDelim(sImportLineBuffer, vbTab, 2, Chr(34), "", ""), 4)
            sI_Account = sVB_ClientNo
            'SjekkAccountNo
            If sI_Account <> "0003846" Then
                sI_Account = sVB_ClientNo
            End If

            'dDate_Payment
            sLine = xDelim(sImportLineBuffer, vbTab, 5, Chr(34), "", "")
            If Len(sLine) = 6 Then
                dDate_Payment = StringToDate("20" & sLine)
            Else
                dDate_Payment = StringToDate(sLine)
            End If
            'dDATE_Value
            sLine = xDelim(sImportLineBuffer, vbTab, 6, Chr(34), "", "")
            If Len(sLine) = 6 Then
                dDATE_Value = StringToDate("20" & sLine)
            Else
                dDATE_Value = StringToDate(sLine)
            End If
            'nMON_InvoiceAmount
            nMON_InvoiceAmount = Val(Replace(xDelim(sImportLineBuffer, vbTab, 7, Chr(34), "", ""), " ", ""))
            ' For a credit note only a positive amount is negated. A file that already writes
            ' credit notes as -1250 keeps -1250 instead of being flipped to +1250.
            If sPayCode = "709" Then
                If nMON_InvoiceAmount > 0 Then
                    nMON_InvoiceAmount = nMON_InvoiceAmount * -1
                End If
            End If
            'sMON_InvoiceCurrency = "NOK"
            sMON_InvoiceCurrency = "NOK"

            'nMON_TransferredAmount
            nMON_TransferredAmount = nMON_InvoiceAmount
            'sMON_TransferCurrency
            sMON_TransferCurrency = "NOK"
            sStatusCode = "02"

            bCreatePayment = True
            bCreateInvoice = True

            '********** START ADD OR UPDATE INFORMASJON ************

            If bContinue Then

                ' SjekkAccountNo ligger i ReadRecordsMod
                If bProfileInUse Then iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)

            End If

            If bCreateInvoice Then

                objInvoice = oInvoices.Add("")
                objInvoice.objFile = oFile
                objInvoice.VB_Profile = oProfile
                ' The customer and invoice numbers are the whole of fields 3 and 4, with no fixed
                ' width.
                objInvoice.CustomerNo = xDelim(sImportLineBuffer, vbTab, 3, Chr(34), "", "")
                objInvoice.InvoiceNo = xDelim(sImportLineBuffer, vbTab, 4, Chr(34), "", "")
                objInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                objInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                ' The account amount is copied from the invoice amount just set on the invoice, so
                ' all three amounts carry the same signed value.
                objInvoice.MON_AccountAmount = objInvoice.MON_InvoiceAmount
                objInvoice.ImportFormat = iImportFormat
                bFound = True
                bFoundCreditMemo = True
            End If

            '********* SLUTT UPDATE/CREATE FREETEXT ****************

            '----- Starter å lese neste linje i importfila, og sjekker om det er nytt Bilag -----
            If bCreatePayment Then
                ' Read-ahead happens only after all xDelim calls on the current line, because this
                ' call replaces the buffer.
                sImportLineBuffer = ReadRecords.Read_0001471_DalrorelFactoringRecord(oFile, sVB_ClientNo, False)
            End If

            Exit Do
        Loop

        Read_0001471_DalrorelFactoring = sImportLineBuffer

    End Function

    ' ##################################################################################################################################

    Private Function Read_0001471_DalrorelCustomer() As String

        Dim objInvoice As Invoice

        Dim bFound As Boolean = False
        Dim bCreatePayment As Boolean
        Dim bCreateInvoice As Boolean
        Dim bContinue As Boolean

        Dim sDelimeter As String

        ' Unlike the factoring readers, this loop can cover several lines. It ends at end of
        ' stream, or after reading ahead once the invoice has a customer number and the client
        ' number is seven characters long.
        Do While True

            bCreatePayment = False
            bCreateInvoice = False
            bContinue = False

            sDelimeter = vbTab

            '0: Konstant
            '1: Klientnr
            '2: Org.nr
            '3: Norsk navn
            '4: Utvidet navn
            '5: Adresse
            '6: Postnr
            '7: Poststed
            '8: Attention
            '9: OCR
            '10: Landnavn
            '11: Landkode
            '12: Bankkonto
            '13: Valuta
            '14: Tilleggsnavn

            sVB_ClientNo = "000" & Right(xDelim(sImportLineBuffer, sDelimeter, 3, Chr(34), "", ""), 4)
            sI_Account = sVB_ClientNo

            sE_OrgNo = xDelim(sImportLineBuffer, sDelimeter, 5, Chr(34), "", "")
            sE_Name = xDelim(sImportLineBuffer, sDelimeter, 6, Chr(34), "", "")
            ' The name is fields 6 and 7 joined with no separator. "Nordic" and " AS" give "Nordic
            ' AS" only because the second field carries its own leading space.
            sE_Name = sE_Name & xDelim(sImportLineBuffer, sDelimeter, 7, Chr(34), "", "")
            sE_Adr1 = xDelim(sImportLineBuffer, sDelimeter, 8, Chr(34), "", "")
            sE_Zip = xDelim(sImportLineBuffer, sDelimeter, 9, Chr(34), "", "")
            sE_City = xDelim(sImportLineBuffer, sDelimeter, 10, Chr(34), "", "")
            sNOTI_NotificationAttention = xDelim(sImportLineBuffer, sDelimeter, 11, Chr(34), "", "")
            sNOTI_NotificationIdent = xDelim(sImportLineBuffer, sDelimeter, 12, Chr(34), "", "")
            sE_Adr2 = xDelim(sImportLineBuffer, sDelimeter, 13, Chr(34), "", "")
            sE_CountryCode = xDelim(sImportLineBuffer, sDelimeter, 14, Chr(34), "", "")
            sI_CountryCode = xDelim(sImportLineBuffer, sDelimeter, 15, Chr(34), "", "")
            sE_Account = xDelim(sImportLineBuffer, sDelimeter, 16, Chr(34), "", "")
            sExtraD3 = xDelim(sImportLineBuffer, sDelimeter, 17, Chr(34), "", "")
            sE_Adr3 = xDelim(sImportLineBuffer, sDelimeter, 18, Chr(34), "", "")
            ' The currency is overwritten only when field 19 has a value; otherwise the payment
            ' keeps the currency it already held, for both invoice and transfer.
            If Not EmptyString(xDelim(sImportLineBuffer, sDelimeter, 19, Chr(34), "", "")) Then
                sMON_InvoiceCurrency = xDelim(sImportLineBuffer, sDelimeter, 19, Chr(34), "", "")
                sMON_TransferCurrency = sMON_InvoiceCurrency
            End If
            sPayCode = 710

            bCreatePayment = True
            bCreateInvoice = True
            bContinue = True

            '********** START ADD OR UPDATE INFORMASJON ************

            If bContinue Then

                ' SjekkAccountNo ligger i ReadRecordsMod
                If bProfileInUse Then iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)

            End If
            If bCreateInvoice Then
                'Laget å sette et dummyinvoice for å få med
                '  kundeinformasjon. Det er foreløpig bare navn
                '  som hentes for senere bruk.

                If oInvoices.Count = 0 Then
                    objInvoice = oInvoices.Add("")
                    objInvoice.objFile = oFile
                    objInvoice.VB_Profile = oProfile

                End If
                If EmptyString(sDelimeter) Then
                    objInvoice.CustomerNo = Mid(sImportLineBuffer, 10, 9)
                Else
                    ' The customer number is field 4 of the tab-separated line.
                    objInvoice.CustomerNo = xDelim(sImportLineBuffer, sDelimeter, 4, Chr(34), "", "")
                End If
                bFound = True
            End If
            '********* SLUTT UPDATE/CREATE FREETEXT ****************
            If oFile.AtEndOfStream Then
                sImportLineBuffer = ""
                Exit Do
            End If


            '----- Starter å lese neste linje i importfila, og sjekker om det er nytt Bilag -----
            If bCreatePayment Then
                sImportLineBuffer = ReadRecords.Read_0001471_DalrorelCustomerRecord(oFile, sVB_ClientNo, False)
            End If

            ' The loop leaves only when a customer number was found and the client number has
            ' exactly seven characters. A client field shorter than four characters, giving for
            ' example "00047", keeps the loop reading further lines into the same payment.
            If Not EmptyString(objInvoice.CustomerNo) Then
                If Len(sVB_ClientNo) = 7 Then
                    Exit Do
                End If
            End If

        Loop

        Read_0001471_DalrorelCustomer = sImportLineBuffer

    End Function 'Function Read_0001471_DalrorelCustomer

    ' ##################################################################################################################################

    Private Function Read_0004889_ValmevelCustomer() As String

        Dim objInvoice As Invoice

        Dim bFound As Boolean = False
        Dim bCreatePayment As Boolean
        Dim bCreateInvoice As Boolean
        Dim bContinue As Boolean

        Dim sInvoiceNo As String

        Dim bFoundCreditMemo As Boolean

        Dim sDelimeter As String = Space(1)

        Do While True

            bCreatePayment = False
            bCreateInvoice = False
            bContinue = False

            ' Field 1 of the space-separated line serves as the customer number and is held in
            ' sInvoiceNo. Fields 2-6 give the name, two address lines, zip and city, field 7 the
            ' organisation number and field 8 the notification ident.
            sInvoiceNo = xDelim(sImportLineBuffer, sDelimeter, 1, Chr(34), "", "")
            sVB_ClientNo = "0004889"
            sI_Account = sVB_ClientNo

            sE_OrgNo = xDelim(sImportLineBuffer, sDelimeter, 7, Chr(34), "", "")
            sE_Name = xDelim(sImportLineBuffer, sDelimeter, 2, Chr(34), "", "")
            sE_Adr1 = xDelim(sImportLineBuffer, sDelimeter, 3, Chr(34), "", "")
            sE_Adr2 = xDelim(sImportLineBuffer, sDelimeter, 4, Chr(34), "", "")
            sE_Zip = xDelim(sImportLineBuffer, sDelimeter, 5, Chr(34), "", "")
            sE_City = xDelim(sImportLineBuffer, sDelimeter, 6, Chr(34), "", "")
            sNOTI_NotificationIdent = xDelim(sImportLineBuffer, sDelimeter, 8, Chr(34), "", "")
            sPayCode = 710

            bCreatePayment = True
            bCreateInvoice = True
            bContinue = True

            '********** START ADD OR UPDATE INFORMASJON ************

            If bContinue Then

                ' SjekkAccountNo ligger i ReadRecordsMod
                If bProfileInUse Then iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)

            End If

            ' An invoice is added only when the customer number, name and city are all non-empty.
            ' A line missing any of them adds nothing, and its payment fields are overwritten on
            ' the next pass.
            If Not EmptyString(sInvoiceNo) And Not EmptyString(sE_Name) And Not EmptyString(sE_City) Then
                'Laget å sette et dummyinvoice for å få med
                '  kundeinformasjon. Det er foreløpig bare navn
                '  som hentes for senere bruk.

                If bCreateInvoice Then
                    objInvoice = oInvoices.Add("")
                    objInvoice.objFile = oFile
                    objInvoice.VB_Profile = oProfile
                    objInvoice.CustomerNo = sInvoiceNo
                    bFound = True
                End If
            End If
            '********* SLUTT UPDATE/CREATE FREETEXT ****************
            If oFile.AtEndOfStream Then
                sImportLineBuffer = ""
                Exit Do
            End If


            '----- Starter å lese neste linje i importfila, og sjekker om det er nytt Bilag -----
            If bCreatePayment Then
                sImportLineBuffer = ReadRecords.Read_0004889_ValmevelCustomerRecord(oFile, sVB_ClientNo, False)
            End If


            ' The loop ends after reading ahead only if the line just handled was complete.
            ' Otherwise the newly read line is parsed on the next pass, so incomplete lines are
            ' skipped until a complete one or the end of the stream is reached.
            If Not EmptyString(sInvoiceNo) And Not EmptyString(sE_Name) And Not EmptyString(sE_City) Then
                Exit Do
            End If

        Loop

        Read_0004889_ValmevelCustomer = sImportLineBuffer

    End Function

    ' ##################################################################################################################################

    Private Function Read_0004193_PeldeRoCustomer() As String

        ' Same flow as Read_0004889_ValmevelCustomer, but with semicolon-delimited fields and the
        ' organisation number in field 2.
        Dim objInvoice As Invoice

        Dim bFound As Boolean = False
        Dim bCreatePayment As Boolean
        Dim bCreateInvoice As Boolean
        Dim bContinue As Boolean

        Dim sInvoiceNo As String

        Dim bFoundCreditMemo As Boolean

        Dim sDelimeter As String = ";"

        Do While True

            bCreatePayment = False
            bCreateInvoice = False
            bContinue = False

            ' Field 1 again serves as the customer number. The name, address, zip, city and
            ' notification ident follow in fields 3-7.
            sInvoiceNo = xDelim(sImportLineBuffer, sDelimeter, 1, Chr(34), "", "")
            sVB_ClientNo = "0004193"
            sI_Account = sVB_ClientNo

            sE_OrgNo = xDelim(sImportLineBuffer, sDelimeter, 2, Chr(34), "", "")
            sE_Name = xDelim(sImportLineBuffer, sDelimeter, 3, Chr(34), "", "")
            sE_Adr1 = xDelim(sImportLineBuffer, sDelimeter, 4, Chr(34), "", "")
            sE_Zip = xDelim(sImportLineBuffer, sDelimeter, 5, Chr(34), "", "")
            sE_City = xDelim(sImportLineBuffer, sDelimeter, 6, Chr(34), "", "")
            sNOTI_NotificationIdent = xDelim(sImportLineBuffer, sDelimeter, 7, Chr(34), "", "")
            sPayCode = 710

            bCreatePayment = True
            bCreateInvoice = True
            bContinue = True

            '********** START ADD OR UPDATE INFORMASJON ************

            If bContinue Then

                ' SjekkAccountNo ligger i ReadRecordsMod
                If bProfileInUse Then iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)

            End If

            ' As in the Valmevel reader, the customer number, name and city must all be non-empty
            ' before an invoice is added.
            If Not EmptyString(sInvoiceNo) And Not EmptyString(sE_Name) And Not EmptyString(sE_City) Then
                'Laget å sette et dummyinvoice for å få med
                '  kundeinformasjon. Det er foreløpig bare navn
                '  som hentes for senere bruk.

                If bCreateInvoice Then
                    objInvoice = oInvoices.Add("")
                    objInvoice.objFile = oFile
                    objInvoice.VB_Profile = oProfile
                    objInvoice.CustomerNo = sInvoiceNo
                    bFound = True
                End If
            End If
            '********* SLUTT UPDATE/CREATE FREETEXT ****************
            If oFile.AtEndOfStream Then
                sImportLineBuffer = ""
                Exit Do
            End If


            '----- Starter å lese neste linje i importfila, og sjekker om det er nytt Bilag -----
            If bCreatePayment Then
                ' The next semicolon-delimited line is read only after all fields of the current
                ' one have been taken.
                sImportLineBuffer = ReadRecords.Read_0004193_PeldeRoCustomerRecord(oFile, sVB_ClientNo, False)
            End If


            ' If the line just handled was incomplete, the loop parses the newly read line next,
            ' skipping incomplete lines until a complete one is found.
            If Not EmptyString(sInvoiceNo) And Not EmptyString(sE_Name) And Not EmptyString(sE_City) Then
                Exit Do
            End If

        Loop

        Read_0004193_PeldeRoCustomer = sImportLineBuffer

    End Function

End Class
