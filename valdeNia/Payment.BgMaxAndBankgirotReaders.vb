' Parses bank payment files into the current Payment, with one reader each for the BgMax,
' Bankgirot OCR and SEK2 layouts. Each reader picks the record type from a code in the shared
' sImportLineBuffer and fills the payment's fields from an opening record. BgMax and OCR then hand
' the current line to a new Invoice, whose Import reads the detail lines from the shared file and
' returns the next unread line; SEK2 builds its single invoice itself. Each reader returns the
' first line it did not consume, so the caller must resume from that line and not read a new one.
' Option Compare Text makes every string comparison here case-insensitive, including Select Case
' on record codes and the oCargo.Special checks.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class Payment


    ''' <summary>
    ''' Reads one BgMax payment, starting at the opening record in sImportLineBuffer. Each pass
    ''' classifies the current line, then either reads the next line itself for name and address
    ''' records or lets a new Invoice import from the current line. The loop ends on a
    ''' numbering-series record, at end of file, or when a second opening record shows that the next
    ''' payment has begun.
    ''' </summary>
    Private Function ReadBgMax() As String

        Dim oClient As Client
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim oFreetextNew As Freetext
        Dim oLastInvoice As Invoice
        Dim bLastInvoice As Boolean
        Dim lInvoiceCounter As Long
        Dim i As Long
        Dim bFirstInvoice As Boolean
        Dim nAmount As Double
        Dim bMatchPayReceiver As Boolean
        Dim bMatchPayText1 As Boolean
        Dim bMatchMultiDebet As Boolean

        ' Becomes true once an invoice has been imported, so a later 20/21 record is taken as the
        ' start of the next payment.
        bLastInvoice = False
        sFormatType = "BgMax"
        sPayType = "D"

        Do While True
            ' Flags are reset on each pass: bMatchPayReceiver means read the next line here,
            ' bMatchMultiDebet means start a new invoice on the current line, and bMatchPayText1
            ' means check the profile account.
            bMatchPayReceiver = False
            bMatchPayText1 = False
            bMatchMultiDebet = False
            Select Case Mid$(sImportLineBuffer, 1, 2)
                Case "15"
                    ' Numbering Series
                    bMatchPayReceiver = False
                    bMatchMultiDebet = False
                    Exit Do
                Case "20", "21"
                    ' Opening record / ledger record
                    If bLastInvoice = True Then

                        ' EXIT DO
                        bMatchPayReceiver = False
                        bMatchMultiDebet = False
                        Exit Do
                    End If

                    ' Fields are 1-based Mid offsets: the account is at 3-12 and the bank
                    ' reference at 58-69. The single character at 56 is kept in sREF_Bank2 and is
                    ' later tested for "2" to choose the correction paycode.
                    sE_Account = Trim(Mid(sImportLineBuffer, 3, 10))
                    sREF_Bank1 = Trim(Mid(sImportLineBuffer, 58, 12))
                    sREF_Bank2 = Mid(sImportLineBuffer, 56, 1) ' No specific paycode => normal
                    ' Position 57 picks the paycode, and any unlisted value falls back to 601. A
                    ' "1" at position 70 then overrides it with 602, and the WELRARIO_AVTALEGIRO
                    ' special overrides both with 515, so these three steps must stay in this
                    ' order.
                    Select Case Mid(sImportLineBuffer, 57, 1)
                        Case "1"
                            sPayCode = "601"  'Udbetalinger
                        Case "2"
                            sPayCode = "605" ' Korrektionsudbetalinger
                        Case "3"
                            sPayCode = "602" ' Plusgiro
                        Case "4"
                            sPayCode = "611" 'Skattetrekk
                        Case Else
                            sPayCode = "601"  'Udbetalinger
                    End Select
                    If Mid$(sImportLineBuffer, 70, 1) = "1" Then
                        ' Several possible content codes (EKSTRAINFO)
                        ' 01 = PlusGiro til kreditor
                        ' “04” Checknummer
                        ' “08” Nedskrivning af gæld
                        ' "09" or "29" Burde være delbetaling (ikke mulig i Dravobex, new payment (invoice) must be created
                        ' Used to be "09" Skattetrekksnummer = paycode 611
                        sPayCode = "602" ' Plusgiro
                    End If
                    If oCargo.Special = "WELRARIO_AVTALEGIRO" Then
                        sPayCode = "515" ' Avtalegiro
                    End If

                    ' The currencies and the own account all come from oCargo and not from the
                    ' file.
                    sMON_TransferCurrency = oCargo.MONCurrency
                    sMON_InvoiceCurrency = oCargo.MONCurrency
                    sMON_AccountCurrency = oCargo.MONCurrency
                    sMON_OriginallyPaidCurrency = oCargo.MONCurrency
                    sI_Account = oCargo.I_Account

                    ' The amount is the 18 characters from 38, parsed by Val, which stops at the
                    ' first non-numeric character and gives 0 for blank text. A 21 record turns it
                    ' negative, e.g. "000000000000012500" becomes -12500. nAmount keeps this
                    ' opening record's value and is used only if the invoices are merged after the
                    ' loop.
                    nAmount = Val(Mid(sImportLineBuffer, 38, 18))
                    If Mid(sImportLineBuffer, 1, 2) = "21" Then
                        ' Credit amount
                        nAmount = nAmount * (-1)
                    End If
                    bMatchPayReceiver = False
                    bMatchMultiDebet = True
                    bMatchPayText1 = True


                ' Description records are accepted only after an invoice exists, and then they
                ' start another invoice from this line. Before that point they are reported as
                ' import error 10010-212.
                Case "22", "23"
                    ' Description
                    If bLastInvoice = True Then
                        bMatchPayReceiver = False
                        bMatchMultiDebet = True
                        bMatchPayText1 = False
                    Else
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-212", "", "", "", 0)
                    End If

                Case "25"
                    ' Change between ordinary player and deposit account
                    bMatchPayReceiver = False
                    bMatchMultiDebet = True

                ' Records 26 to 29 only store receiver details on the payment and then move on to
                ' the next line, because no invoice consumes them.
                Case "26"
                    ' Name +
                    sE_Name = Trim(Mid(sImportLineBuffer, 3, 35))
                    sE_Adr3 = Trim(Mid(sImportLineBuffer, 38, 35))
                    bMatchPayReceiver = True
                    bMatchMultiDebet = False

                Case "27"
                    ' Street adress + zipcode
                    sE_Adr1 = Trim(Mid(sImportLineBuffer, 3, 35))
                    sE_Zip = Trim(Mid(sImportLineBuffer, 38, 9))
                    bMatchPayReceiver = True
                    bMatchMultiDebet = False

                Case "28"
                    ' City + country + postbox
                    sE_City = Trim(Mid(sImportLineBuffer, 3, 35))
                    ' Records 26 and 28 both write sE_Adr3, so when both are present the value
                    ' from 28, read later, is the one kept.
                    sE_Adr3 = Trim(Mid(sImportLineBuffer, 38, 35))
                    sE_CountryCode = Trim(Mid(sImportLineBuffer, 73, 2))
                    bMatchPayReceiver = True
                    bMatchMultiDebet = False

                Case "29"
                    ' Reciever´s orgnr.id
                    sE_OrgNo = Trim(Mid(sImportLineBuffer, 3, 12))
                    bMatchPayReceiver = True
                    bMatchMultiDebet = False

                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-011", "", "", "", 0)
            End Select

            ' Runs only for opening records: when a profile is in use, the own account and
            ' reference choose the output file id.
            If bMatchPayText1 Then
                'OK, we have collected a transaction. Create a new invoice

                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                    bMatchPayText1 = False
                End If

            End If


            ' The end-of-file check comes before the pending read and the invoice import, so once
            ' the stream is exhausted the current line is not handed to a new invoice.
            If oFile.AtEndOfStream Then

                'EXIT DO
                Exit Do
            End If

            If bMatchPayReceiver Then
                ' Note: CODE OK WITH Z-SYSTEM ONLY if using ADD!!!
                sImportLineBuffer = ReadLeverantorsbetalningarRecord(oFile, "")

            End If

            ' Invoice.Import reads lines from the shared file and returns the first line it does
            ' not handle, which becomes the record for the next pass. REF_Bank holds the
            ' position-56 character while the import runs and is switched to the bank reference
            ' afterwards.
            If bMatchMultiDebet Then
                ' Code OK with FinMatrix !
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.REF_Bank = sREF_Bank2
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                oInvoice.REF_Bank = sREF_Bank1
                bLastInvoice = True

            End If
        Loop

        ' Merge step: when more than one invoice was read and at least one has a zero amount, they
        ' are collapsed into one invoice that carries the opening record's amount and every
        ' collected free text.
        If Me.Invoices.Count > 1 Then
            bFirstInvoice = False
            For Each oInvoice In Me.Invoices
                If oInvoice.MON_InvoiceAmount = 0 Then
                    bFirstInvoice = True
                    Exit For
                End If
            Next oInvoice
        End If

        If bFirstInvoice Then
            lInvoiceCounter = oInvoices.Count
            oLastInvoice = oInvoices.Add("")
            oLastInvoice.objFile = oFile
            oLastInvoice.VB_Profile = oProfile
            oLastInvoice.ImportFormat = iImportFormat
            oLastInvoice.REF_Bank = sREF_Bank2
            oLastInvoice.REF_Bank = sREF_Bank1
            oLastInvoice.MON_InvoiceAmount = nAmount
            oLastInvoice.MON_TransferredAmount = nAmount
            ' Free texts are copied in their original order from invoices 1 to lInvoiceCounter,
            ' because the collection is indexed from 1.
            For i = 1 To lInvoiceCounter
                oInvoice = Me.Invoices(i)
                For Each oFreetext In oInvoice.Freetexts
                    oFreetextNew = oLastInvoice.Freetexts.Add("")
                    oFreetextNew.Text = oFreetext.Text
                Next oFreetext
            Next i

            ' 20.10.2017 - Kludge used to "compensate" for VBnet conversions error
            For i = Me.Invoices.Count - 1 To 1 Step -1
                ' Removing from the top index downward keeps the lower indexes stable. With three
                ' original invoices plus the new one, indexes 3, 2 and 1 are removed and only the
                ' merged invoice is left.
                Me.Invoices.Remove(i)
            Next i

            ' Indexes are renumbered from 1 so they match the collection order after the removal.
            i = 0
            For Each oInvoice In Me.Invoices
                i = i + 1
                oInvoice.Index = i
            Next oInvoice

        End If

        ' bContinue stays true only if every invoice has a non-empty Unique_Id made solely of
        ' digits and hyphens, and it also stays true when there are no invoices. The scan stops at
        ' the first failure, and a non-numeric id is cleared.
        Dim bContinue As Boolean = True
        For Each oInvoice In Me.Invoices
            If EmptyString(oInvoice.Unique_Id) Then
                bContinue = False
                Exit For
            End If
            If Not vbIsNumeric(oInvoice.Unique_Id, "0123456789-") Then
                bContinue = False
                oInvoice.Unique_Id = ""
                Exit For
            End If
        Next

        If bContinue Then

            ' The paycode is recomputed only when all ids passed. A position-56 value of "2" means
            ' a correction payment and gives 510, unless the special is Avtalegiro. Any other
            ' value resets the paycode to 601, replacing any 602, 605, 611 or 515 chosen earlier.
            If sREF_Bank2 = "2" Then
                ' Kreditnota = Korrektionsbetaling
                ' Only applies to BgMax and Leverantörsbetalningar!!!
                If Not (oCargo.Special = "WELRARIO_AVTALEGIRO") Then
                    sPayCode = "510"
                End If
            Else
                ' Not a creditnote. Leave paycode as original, normally "601"
                sPayCode = "601"
            End If
        End If

        ' new 08.01.2016:
        AddInvoiceAmountOnPayment()
        ' After AddInvoiceAmountOnPayment, the transferred, account and originally paid amounts
        ' are all copied from nMON_InvoiceAmount, and both amount-set flags are raised.
        bAmountSetInvoice = True
        nMON_TransferredAmount = nMON_InvoiceAmount
        bAmountSetTransferred = True
        nMON_AccountAmount = nMON_InvoiceAmount
        nMON_OriginallyPaidAmount = nMON_InvoiceAmount

        ' Returns the first line not consumed, e.g. the next payment's 20/21 record, so the caller
        ' resumes from there.
        ReadBgMax = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Reads one Bankgirot OCR payment. An opening record 40 fills the payment and starts an
    ''' invoice on that same line. The loop ends at a closing record 50, at end of file, or at the
    ''' next 40 once an invoice exists.
    ''' </summary>
    Private Function ReadOCR_Bankgirot() As String

        Dim oClient As Client
        Dim oInvoice As Invoice
        Dim bLastInvoice As Boolean
        Dim lCounter As Integer
        Dim bMatchPayReceiver As Boolean
        Dim bMatchPayText1 As Boolean
        Dim bMatchMultiDebet As Boolean

        bLastInvoice = False

        Do While True

            bMatchPayReceiver = False
            bMatchPayText1 = False
            bMatchMultiDebet = False

            ' Code OK with FinMatrix !
            If oCargo.PayCode = "601" Then
                sPayCode = "601"
            Else
                sPayCode = "510"
            End If
            sPayType = "D"

            Select Case Mid$(sImportLineBuffer, 1, 2)
                Case "40"
                    ' Opening post
                    If bLastInvoice = True Then

                        'EXIT DO
                        Exit Do
                    End If

                    sFormatType = "OCR_Bankgirot"
                    ' Dates come from oCargo and not from the record, so the value date and the
                    ' payment date are the same. Every currency is fixed to SEK.
                    dDATE_Value = StringToDate(oCargo.DATE_Payment) ' Mangler konvertering til riktig format
                    dDate_Payment = dDATE_Value
                    sMON_TransferCurrency = "SEK"
                    sMON_InvoiceCurrency = "SEK"
                    sMON_AccountCurrency = "SEK"
                    sMON_OriginallyPaidCurrency = "SEK"

                    ' When positions 42-43 read LB, the 10-character account from 49 loses up to
                    ' ten leading zeros and spaces, e.g. "0000123456" becomes "123456" and an
                    ' all-zero field becomes empty. Otherwise the same field, trimmed, is kept as
                    ' the bank reference.
                    If Mid(sImportLineBuffer, 42, 2) = "LB" Then
                        sE_Account = Mid$(sImportLineBuffer, 49, 10)
                        For lCounter = 1 To 10
                            If (Left$(sE_Account, 1) = "0" Or Left$(sE_Account, 1) = " ") Then
                                sE_Account = Mid$(sE_Account, 2)
                            Else
                                Exit For
                            End If
                        Next lCounter
                    Else
                        sREF_Bank1 = Trim(Mid$(sImportLineBuffer, 49, 10))
                    End If

                    bMatchPayText1 = True
                    bMatchPayReceiver = False
                    bMatchMultiDebet = True

                ' A closing record ends the loop and stays in the buffer for the caller.
                Case "50"
                    ' Closing post
                    ' EXIT DO
                    Exit Do

                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-010", "", "", "", 0)

            End Select

            If bMatchPayText1 Then
                'OK, we have collected a transaction. Create a new payment

                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If

            End If

            If oFile.AtEndOfStream Then

                'EXIT DO
                Exit Do
            End If

            If bMatchPayReceiver Then
                ' Note: CODE OK WITH Z-SYSTEM ONLY if using ADD!!!

                sImportLineBuffer = ReadGenericRecord(oFile, False)

            End If

            ' The new invoice starts importing at the opening line itself and returns the next
            ' unread line.
            If bMatchMultiDebet Then
                ' Code OK with FinMatrix !
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.REF_Bank = sREF_Bank1
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                bLastInvoice = True
            End If
        Loop

        ' new 08.01.2016:
        AddInvoiceAmountOnPayment()
        ' As in ReadBgMax, the other payment amounts are copied from the invoice amount once the
        ' invoices have been added up.
        bAmountSetInvoice = True
        nMON_TransferredAmount = nMON_InvoiceAmount
        bAmountSetTransferred = True
        nMON_AccountAmount = nMON_InvoiceAmount
        nMON_OriginallyPaidAmount = nMON_InvoiceAmount

        ReadOCR_Bankgirot = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads one SEK2 payment whose record code sits at positions 3-5. No branch ever sets
    ''' bMatchMultiDebet, so the loop always ends after one pass: an 030 record builds the payment
    ''' and a single invoice, reads the following line and then exits.
    ''' </summary>
    Private Function ReadSEK2File() As String

        Dim oInvoice As Invoice
        Dim bLastInvoice As Boolean
        Dim bNewFormat As Boolean
        Dim bMatchPayReceiver As Boolean
        Dim bMatchPayText1 As Boolean
        Dim bMatchMultiDebet As Boolean


        ' A 126-character opening line marks the newer layout, in which every field after position
        ' 13 sits two characters earlier than in the older one, e.g. the amount at 63-77 instead
        ' of 65-79.
        If Len(sImportLineBuffer) = 126 Then
            ' New 3.3.2015
            bNewFormat = True
        Else
            bNewFormat = False
        End If

        bLastInvoice = False

        Do While True

            bMatchPayReceiver = False
            bMatchMultiDebet = False
            bMatchPayText1 = False

            Select Case Mid$(sImportLineBuffer, 3, 3)
                Case "030"
                    ' Opening post
                    If bLastInvoice = True Then

                        'EXIT DO
                        Exit Do
                    End If

                    sFormatType = "SEK2"
                    ' The value date is built from an eight-character year, month and day field at
                    ' 6-13. With Option Strict Off, DateSerial accepts the Mid strings, and
                    ' non-numeric text makes the conversion throw.
                    dDATE_Value = DateSerial(Mid$(sImportLineBuffer, 6, 4), Mid$(sImportLineBuffer, 10, 2), Mid$(sImportLineBuffer, 12, 2))
                    sPayCode = "510"
                    If bNewFormat Then
                        sE_Name = Mid$(sImportLineBuffer, 14, 19)
                        sREF_Bank1 = Mid$(sImportLineBuffer, 33, 22)
                        sREF_Own = Mid$(sImportLineBuffer, 33, 22)
                        dDate_Payment = DateSerial(Mid$(sImportLineBuffer, 55, 4), Mid$(sImportLineBuffer, 59, 2), Mid$(sImportLineBuffer, 61, 2))
                        sREF_Bank2 = Trim$(Mid$(sImportLineBuffer, 78, 22))
                        ' CDbl parses with the current culture and throws on blank or non-numeric
                        ' text.
                        nMON_InvoiceAmount = CDbl(Mid$(sImportLineBuffer, 63, 15))
                    Else
                        sE_Name = Mid$(sImportLineBuffer, 16, 19)
                        sREF_Bank1 = Mid$(sImportLineBuffer, 35, 22)
                        sREF_Own = Mid$(sImportLineBuffer, 35, 22)
                        dDate_Payment = DateSerial(Mid$(sImportLineBuffer, 57, 4), Mid$(sImportLineBuffer, 61, 2), Mid$(sImportLineBuffer, 63, 2))
                        sREF_Bank2 = Trim$(Mid$(sImportLineBuffer, 80, 22))
                        nMON_InvoiceAmount = CDbl(Mid$(sImportLineBuffer, 65, 15))
                    End If
                    ' The invoice, transferred and account amounts are all equal and all in DKK,
                    ' with both exchange rates fixed at 100.
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    nMON_AccountAmount = nMON_InvoiceAmount
                    sMON_TransferCurrency = "DKK"
                    sMON_InvoiceCurrency = "DKK"
                    sMON_AccountCurrency = "DKK"
                    nMON_AccountExchRate = 100
                    nMON_LocalExchRate = 100
                    bAmountSetTransferred = True
                    bAmountSetInvoice = True
                    oInvoice = oInvoices.Add("")
                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                    oInvoice.MON_InvoiceAmount = nMON_TransferredAmount
                    oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                    oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                    oInvoice.ImportFormat = iImportFormat
                    ' In the new layout, Unique_Id is the 19 characters from 14. In the old layout
                    ' it starts with the two characters at 14-15. For the prefix "71" it skips
                    ' four characters and takes 15 from 20, 17 characters in all; otherwise it
                    ' takes 19 from 16, 21 in all.
                    If (bNewFormat) Then
                        oInvoice.Unique_Id = Mid$(sImportLineBuffer, 14, 19)
                    Else
                        If Mid$(sImportLineBuffer, 14, 2) = "71" Then
                            oInvoice.Unique_Id = Mid$(sImportLineBuffer, 14, 2) & Mid$(sImportLineBuffer, 20, 15)
                        Else
                            oInvoice.Unique_Id = Mid$(sImportLineBuffer, 14, 2) & Mid$(sImportLineBuffer, 16, 19)
                        End If
                    End If
                    ' These flags ask for the next line to be read, and then the unset multi-debet
                    ' flag ends the loop.
                    bMatchPayReceiver = True
                    bMatchMultiDebet = False
                    bMatchPayText1 = True

                Case "080"
                    'Summary post
                    ' EXIT DO
                    Exit Do

                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-011", "", "", "", 0)
            End Select

            If bMatchPayText1 Then
                'OK, we have collected a transaction. Create a new payment

                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If

            End If

            ' At end of file the loop ends before reading further, so the 030 line is left in the
            ' buffer.
            If oFile.AtEndOfStream Then

                'EXIT DO
                Exit Do
            End If

            If bMatchPayReceiver Then
                ' Code OK with FinMatrix !
                sImportLineBuffer = ReadSEK2Record(oFile)

            End If

            If bMatchMultiDebet Then
                ' Code OK with FinMatrix !
            Else
                Exit Do
            End If
        Loop


        ' Returns the line after the opening record, or else the closing or unknown record that
        ' stopped the loop.
        ReadSEK2File = sImportLineBuffer

    End Function
End Class
