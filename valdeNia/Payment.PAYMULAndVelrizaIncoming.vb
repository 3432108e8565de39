' Reads one payment at a time from two import formats into this Payment: fixed-position records
' whose first three characters identify the record, and semicolon-delimited lines that start with
' a keyword. Both readers share sImportLineBuffer and oFile with their caller and fill payment
' fields from the current line. When they reach invoice-level lines, they create an Invoice and
' hand the buffer to Invoice.Import, which returns the next line it did not consume.
' bFromLevelUnder records that an invoice has been imported, so the next payment header ends the
' current payment. Each reader returns the unconsumed line so the caller can dispatch it, and
' oCargo carries PayCode, Temp and FreeText between levels.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment

    '20.04.2010 - Hvis vi skal ta hensyn til at klienten kan sende med NOK-beløp, må disse brukes for å slippe
    ' Øresavrundning
    'Variables to hold name and address for the beneficiary
    '--------------------------------------------------------------------------
    '--------------------------------------------------------------------------

    '20.04.2010 - Hold track of wether Paytype is set during import or by default



    Private Function ReadValrobex_S2000_PAYMULFile() As String
        ' Set per record and used as the error text; in Case Else it still holds the message of
        ' the previous record.
        Dim sErrMessage As String
        Dim sLineSource2000_PAYMUL As String
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim bReadLine As Boolean
        Dim bLinebufferIsSet As Boolean
        ' bFromLevelUnder turns True after the first invoice import, so a following 040 starts a
        ' new payment instead of being parsed here.
        Dim bFromLevelUnder, bContinue As Boolean
        Dim bPaytype As Boolean

        Dim sRecordId As String


        bFromLevelUnder = False
        ' bContinue is only ever set to True, so the loop ends only through an Exit Do.
        bContinue = True
        Do While bContinue
            ' These flags are reset on every pass: by default the next line is read, and no
            ' invoice is created or profile lookup done.
            bReadLine = True
            bPaytype = False
            bLinebufferIsSet = False
            sRecordId = Mid(sImportLineBuffer, 1, 3)
            Select Case sRecordId

                ' 000 and 020 records belong to the level above, so the loop exits and they are
                ' returned unconsumed.
                Case "000" 'Company (BankReference)
                    sErrMessage = "Leser 000-record, BabelFile / ReadValrobex_S2000_PAYMULFile()"
                    Exit Do

                Case "020" 'Control record - not mandatory (ONLY CONTROL!)
                    sErrMessage = "Leser 020-record, bFromLevelUnder = True, Payment / ReadValrobex_S2000_PAYMULFile()"
                    Exit Do

                Case "040" 'Transaction record for automatic payment (OBS: Carry down SI-nr.)
                    ' A second 040 after invoices have been read is the next payment's header, so
                    ' it is handed back to the caller.
                    If bFromLevelUnder Then
                        sErrMessage = "Leser 040-record, bFromLevelUnder = True, Payment / ReadValrobex_S2000_PAYMULFile()"
                        Exit Do
                    End If
                    sErrMessage = "Tolker 040-record, Payment / ReadValrobex_S2000_PAYMULFile()"
                    ' The 18-character amount field has its dots removed before Val, e.g.
                    ' "000000001.234.567" becomes "000000001234567", giving 1234567.
                    nMON_InvoiceAmount = Val(Replace(Mid(sImportLineBuffer, 4, 18), ".", "", , , CompareMethod.Text))
                    ' 20.04.2010 - Hvilket beløp er beløpet i denne fila ? OrgAmount eller NOK ?
                    bAmountSetInvoice = True

                    ' The YYMMDD field at positions 22-27 is checked only by range: year 07 or
                    ' later, month 1-12 and day 1-31; "100420" passes and the next line reads it
                    ' as "20100420".
                    If Val(Mid(sImportLineBuffer, 22, 2)) < 7 Or Val(Mid(sImportLineBuffer, 24, 2)) = 0 Or Val(Mid(sImportLineBuffer, 24, 2)) > 12 Or Val(Mid(sImportLineBuffer, 26, 2)) = 0 Or Val(Mid(sImportLineBuffer, 26, 2)) > 31 Then
                        sErrMessage = "Leser 040-record, Feil i dato, Payment / ReadValrobex_S2000_PAYMULFile()"
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sErrMessage & " " & sImportLineBuffer, "10010-005", "", "", "", oFile.Line)
                    End If
                    'ny dato.
                    dDate_Payment = StringToDate("20" & Mid(sImportLineBuffer, 22, 6))

                    '20.04.2010
                    sMON_TransferCurrency = oCargo.MONCurrency
                    ' Both currencies come from oCargo.MONCurrency, which is set outside this
                    ' record.
                    sMON_InvoiceCurrency = oCargo.MONCurrency

                    ' The debit account also comes from oCargo; it is used for the profile lookup
                    ' after the Select.
                    sI_Account = oCargo.I_Account


                    ' Flags the profile lookup that runs after the Select, so it is done only for
                    ' a 040 record.
                    bPaytype = True

                    ' The own reference is 14 characters from position 22, so it begins with the
                    ' payment date; it is later copied into each invoice.
                    sREF_Own = Mid(sImportLineBuffer, 22, 14)
                    ' The voucher type comes from oCargo.REF, the same value that decides below
                    ' whether invoices get the code and text split from oCargo.FreeText.
                    sVoucherType = oCargo.REF
                    '01.02.2019 - From April 2018, transfertype is received from Nets
                    If oCargo.PayType = "IN" Then
                        ' oCargo.PayType "IN" gives an international payment whose charges are set
                        ' to the payer at home and abroad; any other value gives domestic "D".
                        sPayType = "I"
                        '31.01.2019
                        bMON_ChargeMeDomestic = True
                        bMON_ChargeMeAbroad = True

                        ' bPayTypeSetInImport is set in both branches, so here the pay type always
                        ' counts as set by the import.
                        bPayTypeSetInImport = True
                    Else
                        sPayType = "D"
                        bPayTypeSetInImport = True
                    End If

                    'eCheque default is Getsback
                    If Mid(sImportLineBuffer, 57, 1) = "J" Then 'Send cheque direct - Statens Sjekkhefte
                        '27.08.2014 - Changed from sendhome
                        eCheque = BabelFiles.ChequeType.SendToReceiver
                    End If
                    ' A "J" at position 58 requests priority, just as a "J" at position 57
                    ' switches the cheque type to SendToReceiver.
                    If Mid(sImportLineBuffer, 58, 1) = "J" Then 'Public decides express clearing
                        bPriority = True
                    End If

                Case "041" 'Transaction record for Autogiro-payment
                    '09.09.2010
                    sErrMessage = "Leser 041-record, DENNE ER ENNÅ IKKE PROGRAMMERT. Payment / ReadValrobex_S2000_PAYMULFile()"
                    ' Record types with no parsing are reported with code 10010-005; bReadLine
                    ' stays True, so reading moves on to the next line.
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sErrMessage & " " & sImportLineBuffer, "10010-005", "", "", "", oFile.Line)

                Case "042" 'Information to beneficiary
                    '09.09.2010
                    sErrMessage = "Leser 042-record, DENNE ER ENNÅ IKKE PROGRAMMERT. Payment / ReadValrobex_S2000_PAYMULFile()"
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sErrMessage & " " & sImportLineBuffer, "10010-005", "", "", "", oFile.Line)

                Case "043" 'Special information to beneficiary
                    '09.09.2010
                    sErrMessage = "Leser 043-record, DENNE ER ENNÅ IKKE PROGRAMMERT. Payment / ReadValrobex_S2000_PAYMULFile()"
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sErrMessage & " " & sImportLineBuffer, "10010-005", "", "", "", oFile.Line)

                Case "044" 'beneficiary account number
                    sErrMessage = "Tolker 044-record, Payment / ReadValrobex_S2000_PAYMULFile()"

                    ' The 35-character beneficiary account is kept with all spaces removed.
                    sE_Account = Mid(sImportLineBuffer, 4, 35)
                    sE_Account = Replace(sE_Account, " ", "", , , CompareMethod.Text)

                Case "045" 'SWIFT-Code
                    sErrMessage = "Tolker 045-record, Payment / ReadValrobex_S2000_PAYMULFile()"
                    '26.03.2019 - Se om feltet inneholder bare tall og at lengden er 9 siffer = Fedwire
                    ' Ellers Swiftcode
                    If Len(Trim$(Mid$(sImportLineBuffer, 4, 11))) = 9 Then
                        ' A trimmed 11-character field of exactly 9 characters is stored as a
                        ' branch number of Fedwire type; any other length goes untrimmed into the
                        ' SWIFT code.
                        sBANK_BranchNo = Trim$(Mid$(sImportLineBuffer, 4, 11))
                        eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                    Else
                        sBANK_SWIFTCode = Mid$(sImportLineBuffer, 4, 11)
                    End If

                Case "050" 'Account number of client
                    sErrMessage = "Tolker 050-record, Payment / ReadValrobex_S2000_PAYMULFile()"
                    'NOTE: 06.10.2005 - Valrobex NOR has defined this field as
                    ' Beneficiary account number
                    'Not our own accountno as defined in NACHA.
                    '08.05.2006
                    If Not EmptyString(Mid(sImportLineBuffer, 4, 35)) Then
                        ' A non-empty 050 account overwrites any account from a 044 record; a
                        ' blank field leaves it unchanged.
                        sE_Account = Mid(sImportLineBuffer, 4, 35)
                    End If

                Case "052" 'Control totals
                    '09.09.2010
                    sErrMessage = "Leser 052-record, DENNE ER ENNÅ IKKE PROGRAMMERT. Payment / ReadValrobex_S2000_PAYMULFile()"
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sErrMessage & " " & sImportLineBuffer, "10010-005", "", "", "", oFile.Line)

                Case "053" 'Detailed control totals
                    '09.09.2010
                    sErrMessage = "Leser 053-record, DENNE ER ENNÅ IKKE PROGRAMMERT. Payment / ReadValrobex_S2000_PAYMULFile()"
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sErrMessage & " " & sImportLineBuffer, "10010-005", "", "", "", oFile.Line)

                Case "055" 'Common information for a group of invoices
                    '09.09.2010
                    sErrMessage = "Leser 055-record, DENNE ER ENNÅ IKKE PROGRAMMERT. Payment / ReadValrobex_S2000_PAYMULFile()"
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sErrMessage & " " & sImportLineBuffer, "10010-005", "", "", "", oFile.Line)
                    'Used for Avtaleinnbetaling - Not implemented

                Case "056" 'Specification and detailing of information for the beneficiary in post 055
                    '09.09.2010
                    sErrMessage = "Leser 056-record, DENNE ER ENNÅ IKKE PROGRAMMERT. Payment / ReadValrobex_S2000_PAYMULFile()"
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sErrMessage & " " & sImportLineBuffer, "10010-005", "", "", "", oFile.Line)

                Case "060" 'Name 1 to beneficiary
                    sErrMessage = "Tolker 060-record, Payment / ReadValrobex_S2000_PAYMULFile()"
                    ' The name is kept untrimmed at its full 35 characters.
                    sE_Name = Mid(sImportLineBuffer, 4, 35)

                Case "061" 'Address 1 to beneficiary
                    sErrMessage = "Tolker 061-record, Payment / ReadValrobex_S2000_PAYMULFile()"
                    sE_Adr1 = Mid(sImportLineBuffer, 4, 35)
                    ' One 061 record carries two 35-character address lines, at positions 4 and
                    ' 39.
                    sE_Adr2 = Mid(sImportLineBuffer, 39, 35)

                Case "062" 'Address 2 to beneficiary
                    sErrMessage = "Tolker 062-record, Payment / ReadValrobex_S2000_PAYMULFile()"
                    ' The country code is at positions 48-49, just after the 9-character zip field
                    ' at 39-47.
                    sE_CountryCode = Mid(sImportLineBuffer, 48, 2)
                    If Not EmptyString(Mid(sImportLineBuffer, 39, 9)) Then
                        sE_Zip = Trim$(Mid(sImportLineBuffer, 39, 9))
                        sE_City = Trim$(Mid(sImportLineBuffer, 4, 35))
                    Else
                        ' With a blank zip, the trimmed zip is empty, so Adr3 is a space followed
                        ' by the untrimmed 35-character text.
                        sE_Adr3 = Trim$(Mid(sImportLineBuffer, 39, 9)) & " " & Mid(sImportLineBuffer, 4, 35)
                    End If

                Case "070" 'Remittance information
                    sErrMessage = "Leser 070-record, Payment / ReadValrobex_S2000_PAYMULFile()"
                    ' will be read from Invoices object under
                    bReadLine = False
                    bLinebufferIsSet = True

                Case "071" 'Payment type
                    sErrMessage = "Leser 071-record, Invoice / ReadValrobex_S2000_PAYMULFile()"
                    ' will be read from Invoices object under
                    bReadLine = False
                    bLinebufferIsSet = True

                Case "072" 'Voucher number (bunt-id)
                    sErrMessage = "Tolker 072-record, Invoice / ReadValrobex_S2000_PAYMULFile()"
                    ' The 072 record's two 3-character fields are stored as-is in the two extra
                    ' fields.
                    sExtraI1 = Mid$(sImportLineBuffer, 4, 3) 'posisjon 0024-0026
                    sExtraI2 = Mid$(sImportLineBuffer, 7, 3) 'posisjon 0027-0029

                Case "078" 'Contract id (beneficiary)
                    sErrMessage = "Tolker 078-record, Invoice / ReadValrobex_S2000_PAYMULFile()"
                    ' will be read from Invoices object under
                    bReadLine = False
                    bLinebufferIsSet = True

                Case "080" 'Control record must be availiable between different payment types
                    ' 080 records are read past without storing anything.
                    sErrMessage = "Leser 080-record, Payment / ReadValrobex_S2000_PAYMULFile()"

                Case "084" 'Control record on the invoice level -  financial total
                    sErrMessage = "Leser 084-record, Invoice / ReadValrobex_S2000_PAYMULFile()"
                    ' 084 closes the payment, so it is returned for the caller to handle.
                    Exit Do

                Case Else

                    ' Unknown record ids are reported with code 10010-007, using the message left
                    ' from the previous record.
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sErrMessage & " " & sImportLineBuffer, "10010-007", "", "", "", oFile.Line)

            End Select

            ' The loop stops as soon as the file has no more lines, before the profile lookup and
            ' the next read.
            If oFile.AtEndOfStream Then Exit Do

            If bPaytype Then

                If bProfileInUse Then
                    ' With a profile in use, the debit account and own reference choose the output
                    ' file id.
                    iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If

            End If


            If bReadLine Then
                ' The next fixed-position record replaces the buffer only when the current line
                ' was consumed here.
                sImportLineBuffer = ReadValrobex_S2000_PAYMULRecord(oFile)
            End If
            If bLinebufferIsSet Then

                ' Each invoice gets the amount and own reference from the payment's 040 record.
                oInvoice = oInvoices.Add()
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.REF_Own = sREF_Own

                ' When oCargo.REF is set, FreeText is split into a 3-character code and the rest
                ' as text, e.g. "123ABC" gives "123" and "ABC".
                If Not EmptyString(oCargo.REF) Then
                    oInvoice.STATEBANK_Code = Left$(oCargo.FreeText, 3)
                    oInvoice.STATEBANK_Text = Mid$(oCargo.FreeText, 4)
                End If
                oInvoice.ImportFormat = iImportFormat

                ' Temp is cleared first, so any value found after Import comes from this invoice
                ' and becomes the beneficiary statement text.
                oCargo.Temp = ""
                ' Import reads the invoice-level records and returns the first line it did not
                ' consume; the loop dispatches that line next.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                If Not EmptyString(oCargo.Temp) Then
                    sText_E_Statement = oCargo.Temp
                    oCargo.Temp = ""
                End If
                ' The pay code defaults to 150 unless the invoice level left one in
                ' oCargo.PayCode, which is then cleared so that it does not carry into the next
                ' payment.
                If EmptyString(oCargo.PayCode) Then
                    sPayCode = "150"
                Else
                    sPayCode = oCargo.PayCode
                End If
                oCargo.PayCode = ""

                ' A payment with no beneficiary account is paid by cheque: the cheque type becomes
                ' SendToReceiver and pay code 160 replaces any earlier one.
                If EmptyString(sE_Account) Then 'Statens sjekkhefte
                    'Change to SendToReceiver 27.08.2014
                    eCheque = BabelFiles.ChequeType.SendToReceiver
                    '05.02.2019 - Now 160, not 913
                    sPayCode = "160"
                End If


                bContinue = True
                ' added 01.02.2007
                bFromLevelUnder = True
            End If
        Loop

        ' For a profile whose CompanyAdr1 is VOLUMTEST, domestic payments with an account get
        ' fixed values in place of the imported account and the first invoice's Unique_Id.
        If oProfile.CompanyAdr1 = "VOLUMTEST" Then
            If sPayType = "D" Then
                If Not EmptyString(sE_Account) Then
                    sE_Account = "97500627798"
                    If Not EmptyString(oInvoices.Item(1).Unique_Id) Then
                        oInvoices.Item(1).Unique_Id = "030325060907230"
                    End If
                Else
                    sPayType = sPayType
                End If

            End If

        End If
        ' Returns the line that ended the payment, such as 000, 020, a new 040 or 084, or the last
        ' line read.
        ReadValrobex_S2000_PAYMULFile = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads one incoming payment from semicolon-delimited lines, where the text before the first
    ''' semicolon names the line type.
    ''' </summary>
    Private Function ReadVelrizaIncoming() As String
        Dim bReadLine As Boolean
        Dim bLinebufferIsSet As Boolean
        Dim oInvoice As valdeNia.Invoice
        Dim bFromLevelUnder As Boolean
        Dim sTmpDate As String


        bFromLevelUnder = False
        ' Unlike the fixed-position reader, the loop condition itself stops at end of stream.
        Do While Not oFile.AtEndOfStream
            If Left(sImportLineBuffer, 8) = "PAYMENT;" Then 'transaction record payment
                ' A PAYMENT line after an invoice belongs to the next payment and is returned
                ' unconsumed.
                If bFromLevelUnder Then
                    Exit Do
                End If
                ' Payer's account number (Kontonummer)
                sI_Account = xDelim(sImportLineBuffer, ";", 3)
                ' Produceringsdato
                sTmpDate = xDelim(sImportLineBuffer, ";", 4)
                ' The date is read as yyyymmdd, e.g. "20190315" gives DateSerial(2019, 3, 15); a
                ' non-numeric part makes CInt throw.
                dDATE_Value = DateSerial(CInt(Left(sTmpDate, 4)), CInt(Mid(sTmpDate, 5, 2)), CInt(Right(sTmpDate, 2)))
                ' The payment date is set equal to the value date.
                dDate_Payment = dDATE_Value
                sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ";", 6)

                ' Pay codes 5001, 5004 and 5005 map to the giro, OCR and wire-giro pay types; any
                ' other code is reported, and sPayType keeps its earlier value.
                sPayCode = xDelim(sImportLineBuffer, ";", 7)
                'One invoice each:
                Select Case sPayCode
                    Case "5001"
                        sPayType = BabelFiles.PayType.bbIncomingPayTypeVelrizaGiro
                    Case "5004"
                        sPayType = BabelFiles.PayType.bbIncomingPayTypeVelrizaOCR
                    Case "5005"
                        sPayType = BabelFiles.PayType.bbIncomingPayTypeVelrizaWiregiro
                    Case Else
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-005", "", "", "", oFile.Line)
                End Select

                bReadLine = True
                bLinebufferIsSet = False

            ElseIf Left(sImportLineBuffer, 6) = "ALLOC;" Then 'transaction record allocation
                ' An ALLOC line is read past before the first invoice and reported after one.
                If bFromLevelUnder Then
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-005", "", "", "", oFile.Line)
                Else
                    bReadLine = True
                    bLinebufferIsSet = False
                End If

            ElseIf Left(sImportLineBuffer, 6) = "RECON;" Then 'transaction record reconconsolidation
                If bFromLevelUnder Then
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-005", "", "", "", oFile.Line)
                Else
                    bReadLine = False
                    ' A RECON line starts the invoice part: it is kept in the buffer and handed to
                    ' Invoice.Import below.
                    bLinebufferIsSet = True
                End If

            ElseIf Left(sImportLineBuffer, 5) = "NOTE;" Then 'transaction record note
                ' The whole NOTE line, prefix included, is put in oCargo.FreeText, and the next
                ' line is read.
                oCargo.FreeText = sImportLineBuffer
                bReadLine = True
                bLinebufferIsSet = False

            Else
                ' Unknown line types are reported; the read and invoice flags keep the values they
                ' had on the previous pass.
                BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-005", "", "", "", oFile.Line)
            End If

            If bReadLine Then
                ' ReadGenericRecord supplies the next line only when the current one was consumed
                ' here.
                sImportLineBuffer = ReadGenericRecord(oFile, False) 'Read next line from ImportFile
            End If

            If bLinebufferIsSet Then
                oInvoice = oInvoices.Add()
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                ' Passes nMON_InvoiceAmount as it stands, since this reader does not set it.
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount

                oInvoice.ImportFormat = iImportFormat
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                ' Here the own reference comes from the imported invoice, the reverse of the
                ' Valrobex reader, which copies it into each invoice.
                sREF_Own = oInvoice.REF_Own
                ' From here on, a PAYMENT line ends this payment and ALLOC or RECON lines are
                ' reported.
                bFromLevelUnder = True

            End If
        Loop

        ' Returns the next PAYMENT line or the last line read, for the caller to handle.
        ReadVelrizaIncoming = sImportLineBuffer

    End Function

End Class
