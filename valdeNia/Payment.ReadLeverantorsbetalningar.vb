' Reads the fixed-width records of one payment from an import file into this Payment's fields, its
' Invoices and their Freetexts. When sPayType is "D" or "S" the records carry two-digit type
' codes, and otherwise one-digit codes, with each layout handled by its own Select. Each pass of
' the loop handles the record in sImportLineBuffer and sets bContinue to fetch the next one
' through ReadLeverantorsbetalningarRecord. The loop ends when a record belongs to the next
' payment, on an end record, or at end of stream, and the unconsumed line is returned to the
' caller. Option Compare Text makes the string comparisons here, such as the Special values and
' "OCR", case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Public Class Payment
    ''' <summary>
    ''' Expects the first record of the payment to be loaded in sImportLineBuffer already. Returns
    ''' the first line it did not consume, such as the next payment's post or payer record or an end
    ''' record, so the caller can go on from it.
    ''' </summary>
    Private Function Readleverantorsbetalningar() As String
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext

        ' Set once a posting record (14, 54, 15, 16, 5 or 6) has been read in this call. After
        ' that, another payment-level record ends the loop, so each call collects only one
        ' payment.
        Dim i As Boolean
        Dim bInvoice As Boolean
        ' Reset on every pass, and set by a handled record to ask for the next line at the bottom
        ' of the loop.
        Dim bContinue As Boolean
        Dim bAdd As Boolean
        Dim oErrorObject As ErrorObject
        ' Marks records that carry payment-level data, so the loop end runs CheckAccountNo for
        ' them.
        Dim bPayment As Boolean
        ' Set after a post or text record. A later payer record is then checked against sREF_Bank2
        ' before it is accepted into this payment.
        Dim bFreetext As Boolean
        ' Set only by a type 40 record and otherwise left at the Boolean default of False. While
        ' it is True, post and correction records neither end the payment nor overwrite
        ' sE_Account, and an own-account pay code 203 survives them.
        Dim bNormalInvoice As Boolean
        Dim sTmp As String

        i = False
        bInvoice = True
        bFreetext = False

        Do While True

            bContinue = False
            bAdd = False
            bPayment = False

            ' sPayType comes from the caller on the first pass and from earlier records later on.
            ' Type 2 sets it to "I", which keeps the following records in the one-digit branch.
            If sPayType = "D" Or sPayType = "S" Then
                Select Case VB.Left(sImportLineBuffer, 2)

                    ' Post record: one supplier invoice line of the payment, with the amount in
                    ' positions 38-49 and the reference text in 13-37.
                    Case "14", "54" 'Type Post
                        ' A second post on an account-level payment is allowed. Without a type 40
                        ' record, a post that arrives after an earlier post returns control to the
                        ' caller instead.
                        If Not bNormalInvoice Then
                            If i = True Then
                                Exit Do
                            End If
                        End If
                        ' A type 40 "L" record sets pay code 203 and keeps it. Any other case is
                        ' reset to the normal pay code 150 with type "D".
                        If bNormalInvoice And sPayCode = "203" Then
                            'Do not reset paycode if reversal on account level
                        Else
                            sPayType = "D"
                            sPayCode = "150"
                        End If
                        If Not bNormalInvoice Then
                            ' Positions 3-12 hold the same 10-character key that is later stored
                            ' in sREF_Bank2 and SupplierNo.
                            sE_Account = VB.Mid$(sImportLineBuffer, 3, 10)
                            If oCargo.Special = "VALROBEX_PAIN001_GFSVERIGE" Then
                                sE_Name = sE_Account
                                sE_CountryCode = "SE"
                            End If
                        End If

                        ' The payer name collected earlier through the cargo (set by a type 26
                        ' record) wins. An empty name becomes "Unknown".
                        sE_Name = oCargo.E_Name
                        If EmptyString(sE_Name) Then
                            sE_Name = "Unknown"
                        End If

                        bPayment = True
                        ' StatusCodes:
                        '00 normal
                        '01 recalled
                        '02 paid without advise
                        '04 charges  (Only for credit card acquiring, NB! ADDED SE 16.02.2018)
                        '08 interest
                        ' Per 27.09.2004 Special for SKTPETRI:
                        ' If StatusCode is "02" this should be handled as
                        ' BankTransactionType not as StatusCode
                        sStatusCode = oCargo.StatusCode
                        ' A status other than "00" takes its pay code from character 50 via
                        ' bbSetPayCode, and a "D" there flags a transfer to own account. The bank
                        ' reference is read from 51-60 and the date from the cargo instead of the
                        ' record.
                        If sStatusCode <> "00" Then
                            sPayType = "D"
                            sTmp = VB.Mid$(sImportLineBuffer, 50, 1)
                            sPayCode = bbSetPayCode(sTmp, sPayType, "LEVERANTORSBETALNINGAR", True, "", "", BabelFiles.CountryName.Unknown, "", BabelFiles.Bank.No_Bank_Specified)
                            If sTmp = "D" Then
                                ' To own account
                                bToOwnAccount = True
                            End If
                            sREF_Bank1 = VB.Trim(VB.Mid$(sImportLineBuffer, 51, 10))
                            dDate_Payment = StringToDate(oCargo.DATE_Payment)
                            dDATE_Value = dDate_Payment
                        Else

                            ' With status "00", a post whose key in 3-12 differs from the stored
                            ' one belongs to another payment, so the loop stops and leaves the
                            ' line for the caller.
                            If sREF_Bank2 <> vbNullString And sREF_Bank2 <> VB.Mid$(sImportLineBuffer, 3, 10) Then
                                bContinue = False
                                Exit Do
                            End If

                            ' Special for skt petri: MaksDate = 000000, replace with bank closure date
                            ' Changed 04.02.2012 for TTS, also allow no payment date
                            If EmptyString(VB.Mid$(sImportLineBuffer, 50, 6)) Or VB.Mid$(sImportLineBuffer, 50, 6) = "000000" Then
                                ' Last day on a bankogram in older statements
                            Else
                                ' 1990-01-01 is treated as the marker for a payment date not yet
                                ' set. Once a date is set, a post with a different YYMMDD date in
                                ' 50-55 starts a new payment and the loop ends.
                                If dDate_Payment <> DateSerial(CInt("1990"), CInt("01"), CInt("01")) And dDate_Payment <> DateSerial(CInt("20" & VB.Mid$(sImportLineBuffer, 50, 2)), CInt(VB.Mid$(sImportLineBuffer, 52, 2)), CInt(VB.Mid$(sImportLineBuffer, 54, 2))) Then
                                    bContinue = False
                                    Exit Do
                                End If
                            End If

                            If UCase$(oCargo.Special) = "SKTPETRI" Then
                                ' This special setting reads the six characters as MMDDYY: month
                                ' from 50-51, day from 52-53 and year from 54-55 with "20"
                                ' prefixed.
                                dDate_Payment = DateSerial(CInt("20" & VB.Mid$(sImportLineBuffer, 54, 2)), CInt(VB.Mid$(sImportLineBuffer, 50, 2)), CInt(VB.Mid$(sImportLineBuffer, 52, 2)))
                            ElseIf (UCase$(oCargo.Special) = "TRIBEHOTEL") Or (UCase$(oCargo.Special) = "TRIBE_DK") Then
                                ' Keep payment date from bankgirofile
                                dDate_Payment = StringToDate(oCargo.DATE_Payment)

                            Else
                                ' Changed 04.02.2012 for TTS, also allow no payment date
                                If EmptyString(VB.Mid$(sImportLineBuffer, 50, 6)) Or VB.Mid$(sImportLineBuffer, 50, 6) = "000000" Then
                                    ' Keep payment date from bankgirofile
                                    dDate_Payment = StringToDate(oCargo.DATE_Payment)
                                Else
                                    ' Default layout YYMMDD: the two year digits get "20"
                                    ' prefixed, then month from 52-53 and day from 54-55.
                                    dDate_Payment = DateSerial(CInt("20" & VB.Mid$(sImportLineBuffer, 50, 2)), CInt(VB.Mid$(sImportLineBuffer, 52, 2)), CInt(VB.Mid$(sImportLineBuffer, 54, 2)))
                                End If
                            End If
                            dDATE_Value = dDate_Payment
                        End If
                        ' Kept across records as the grouping key. Later post, correction, payer
                        ' and type 40 records compare their positions 3-12 with it to decide
                        ' whether they still belong to this payment.
                        sREF_Bank2 = VB.Mid$(sImportLineBuffer, 3, 10)
                        sREF_Own = Trim$(VB.Mid$(sImportLineBuffer, 61, 20))
                        ' A new invoice is added when none exists yet, or when the last invoice
                        ' already has freetext. Otherwise no invoice is added, and the fields
                        ' below go into the invoice oInvoice already refers to.
                        If oInvoices.Count = 0 Then
                            oInvoice = oInvoices.Add("")
                            oInvoice.objFile = oFile
                            oInvoice.VB_Profile = oProfile
                            oInvoice.ImportFormat = iImportFormat
                            oInvoice.REF_Own = sREF_Own
                            oInvoice.StatusCode = sStatusCode
                        Else
                            If oInvoices(oInvoices.Count).Freetexts.Count > 0 Then
                                oInvoice = oInvoices.Add("")
                                oInvoice.objFile = oFile
                                oInvoice.VB_Profile = oProfile
                                oInvoice.ImportFormat = iImportFormat
                                oInvoice.REF_Own = sREF_Own
                                oInvoice.StatusCode = sStatusCode
                            End If
                        End If
                        oInvoice.SupplierNo = VB.Mid$(sImportLineBuffer, 3, 10)
                        ' Val reads leading digits of the 12-character field and stops at the
                        ' first non-numeric character, so "000000012500" gives 12500. The same
                        ' value is used as the transferred amount.
                        nMON_InvoiceAmount = Val(VB.Mid$(sImportLineBuffer, 38, 12))
                        nMON_TransferredAmount = nMON_InvoiceAmount
                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                        oInvoice.REF_Own = VB.Trim$(VB.Mid$(sImportLineBuffer, 61, 20))
                        ' Currency comes from the cargo when given, else both invoice and transfer
                        ' currency default to "SEK".
                        If Not EmptyString(oCargo.MONCurrency) Then
                            sMON_InvoiceCurrency = oCargo.MONCurrency
                            sMON_TransferCurrency = oCargo.MONCurrency
                        Else
                            sMON_InvoiceCurrency = "SEK"
                            sMON_TransferCurrency = "SEK"
                        End If

                        If oCargo.Special = "VALROBEX_PAIN001_GFSVERIGE" Then
                            ' Substring is zero-based, so index 55 covers characters 56-58 in Mid
                            ' terms. When they read "OCR", the reference in 13-37 is stored as
                            ' Unique_Id, and otherwise as InvoiceNo, with no freetext added.
                            If sImportLineBuffer.Substring(55, 3) = "OCR" Then
                                oInvoice.Unique_Id = VB.Mid(sImportLineBuffer, 13, 25).Trim
                            Else
                                oInvoice.InvoiceNo = VB.Mid(sImportLineBuffer, 13, 25).Trim
                            End If

                        Else
                            oFreeText = oInvoice.Freetexts.Add("")
                            ' The cargo text, a space and the 25-character reference are padded to
                            ' 40. Anything beyond 40 goes to a second freetext: a 20-character
                            ' cargo text gives 20+1+25 = 46 characters, split into 40 and 6.
                            If VB.Len(oCargo.FreeText) > 0 Then
                                oFreeText.Text = PadRight(oCargo.FreeText & " " & VB.Mid$(sImportLineBuffer, 13, 25), 40, " ")
                                If VB.Len(oFreeText.Text) > 40 Then
                                    sTmp = VB.Mid$(oFreeText.Text, 41)
                                    oFreeText.Text = VB.Left(oFreeText.Text, 40)
                                    oFreeText = oInvoice.Freetexts.Add("")
                                    oFreeText.Text = sTmp
                                End If
                                ' For this special setting the last freetext added is overwritten
                                ' with just the trimmed reference from 13-37.
                                If oCargo.Special = "NEMOQ" Then
                                    oFreeText.Text = VB.Mid$(sImportLineBuffer, 13, 25).Trim
                                End If

                            Else
                                ' Invoicenumber
                                oFreeText.Text = PadRight(VB.Mid$(sImportLineBuffer, 13, 25), 40, " ")
                            End If
                        End If

                        bContinue = True
                        i = True
                        bFreetext = True
                    ' Correction records are handled like posts, but the amount is negated and a
                    ' new invoice is always added.
                    Case "15", "16" 'Type Korreksjon
                        ' Canceled or contra payment
                        If Not bNormalInvoice Then
                            If i = True Then
                                Exit Do
                            End If
                        End If
                        If bNormalInvoice And sPayCode = "203" Then
                            'Do not reset paycode if reversal on account level
                        Else
                            sPayType = "D"
                            sPayCode = "150"
                        End If

                        ' Type 16 gets pay code 177, while type 15 keeps the code chosen just
                        ' above.
                        If VB.Left(sImportLineBuffer, 2) = "16" Then
                            sPayCode = "177"
                        End If

                        bPayment = True
                        ' StatusCodes:
                        '00 normal
                        '01 recalled
                        '02 paid without advise
                        '04 charges  (Only for credit card acquiring, NB! ADDED SE 16.02.2018)
                        '08 interest
                        ' Per 27.09.2004 Special for SKTPETRI:
                        ' If StatusCode is "02" this should be handled as
                        ' BankTransactionType not as StatusCode
                        If sStatusCode = "02" Then
                            ' Status "02" always takes the payment date from the cargo.
                            dDate_Payment = StringToDate(oCargo.DATE_Payment)
                        Else
                            ' Changed 04.02.2012 for TTS, also allow no payment date
                            If EmptyString(VB.Mid$(sImportLineBuffer, 50, 6)) Or VB.Mid$(sImportLineBuffer, 50, 6) = "000000" Then
                                dDate_Payment = StringToDate(oCargo.DATE_Payment)
                            Else
                                ' The record date in 50-55 (YYMMDD) is used only while
                                ' dDate_Payment still holds the 1990-01-01 marker, so the first
                                ' dated record of the payment fixes the date.
                                If DateToString(dDate_Payment) = "19900101" Then
                                    dDate_Payment = DateSerial(CInt("20" & VB.Mid$(sImportLineBuffer, 50, 2)), CInt(VB.Mid$(sImportLineBuffer, 52, 2)), CInt(VB.Mid$(sImportLineBuffer, 54, 2)))
                                End If
                            End If
                        End If
                        ' Fallback when no real date was found: the cargo date if present, else
                        ' today's date with the time part dropped by DateSerial.
                        If dDate_Payment = System.DateTime.MinValue Or DateToString(dDate_Payment) = "19900101" Then
                            ' No date given in transaction
                            If Not EmptyString(oCargo.DATE_Payment) Then
                                dDate_Payment = StringToDate(oCargo.DATE_Payment)
                            Else
                                dDate_Payment = DateSerial(Year(Now), Month(Now), VB.Day(Now))
                            End If

                        End If
                        dDATE_Value = dDate_Payment
                        sREF_Own = VB.Trim$(VB.Mid$(sImportLineBuffer, 61, 20))
                        ' Same grouping check as for posts: a different key in 3-12 ends this
                        ' payment before anything is stored.
                        If sREF_Bank2 <> vbNullString And sREF_Bank2 <> VB.Mid$(sImportLineBuffer, 3, 10) Then
                            bContinue = False
                            Exit Do
                        End If
                        sREF_Bank2 = VB.Mid$(sImportLineBuffer, 3, 10)
                        If Not bNormalInvoice Then
                            sE_Account = VB.Mid$(sImportLineBuffer, 3, 10)
                        End If
                        oInvoice = oInvoices.Add("")
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile
                        oInvoice.ImportFormat = iImportFormat
                        ' Correction amounts are stored negative, so "000000012500" becomes
                        ' -12500.
                        nMON_InvoiceAmount = Val(VB.Mid$(sImportLineBuffer, 38, 12)) * -1
                        nMON_TransferredAmount = nMON_InvoiceAmount
                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                        sMON_InvoiceCurrency = "SEK"
                        sMON_TransferCurrency = "SEK"
                        oInvoice.REF_Own = VB.Trim$(VB.Mid$(sImportLineBuffer, 61, 20))

                        oInvoice.StatusCode = sStatusCode
                        oInvoice.SupplierNo = VB.Mid$(sImportLineBuffer, 3, 10)
                        oFreeText = oInvoice.Freetexts.Add("")
                        If VB.Len(oCargo.FreeText) > 0 Then
                            oFreeText.Text = PadRight(oCargo.FreeText & " " & VB.Mid$(sImportLineBuffer, 13, 25), 40, " ")
                            If VB.Len(oFreeText.Text) > 40 Then
                                sTmp = VB.Mid$(oFreeText.Text, 41)
                                oFreeText.Text = VB.Left(oFreeText.Text, 40)
                                oFreeText = oInvoice.Freetexts.Add("")
                                oFreeText.Text = sTmp
                            End If
                        Else
                            oFreeText.Text = PadRight(VB.Mid$(sImportLineBuffer, 13, 25), 40, " ")
                        End If

                        bContinue = True
                        i = True
                        bFreetext = True
                    Case "20" 'Type KredittBelop
                        ' A credit amount record flags the most recent invoice as partly paid. It
                        ' relies on an earlier post or correction having set oInvoice.
                        oInvoice.MATCH_PartlyPaid = True
                        bContinue = True
                    Case "21" 'Type Debittaksjonsinformasjon
                        bContinue = True
                    ' A text record adds freetext to the current invoice, creating one if the
                    ' payment has none. With cargo text it takes 50 characters from position 13,
                    ' and otherwise 25, and applies the same 40-character split as posts.
                    Case "25", "65" 'Tekst
                        If oInvoices.Count = 0 Then
                            oInvoice = oInvoices.Add("")
                            oInvoice.objFile = oFile
                            oInvoice.VB_Profile = oProfile
                            oInvoice.ImportFormat = iImportFormat
                            oInvoice.StatusCode = sStatusCode
                        End If
                        oFreeText = oInvoice.Freetexts.Add("")
                        If VB.Len(oCargo.FreeText) > 0 Then
                            oFreeText.Text = PadRight(oCargo.FreeText & " " & VB.Mid$(sImportLineBuffer, 13, 50), 40, " ")
                            If VB.Len(oFreeText.Text) > 40 Then
                                sTmp = VB.Mid$(oFreeText.Text, 41)
                                oFreeText.Text = VB.Left(oFreeText.Text, 40)
                                oFreeText = oInvoice.Freetexts.Add("")
                                oFreeText.Text = sTmp
                            End If
                        Else
                            oFreeText.Text = PadRight(VB.Mid$(sImportLineBuffer, 13, 25), 40, " ")
                        End If
                        bContinue = True
                        bFreetext = True
                    Case "26" 'Type Payer
                        ' A payer record after any post starts the next payment, so it is left for
                        ' the caller.
                        If i = True Then
                            Exit Do
                        End If
                        ' After text has been added, a payer whose key in 3-12 differs from
                        ' sREF_Bank2 ends the loop. bFreetext is cleared first.
                        If bFreetext Then
                            ' Check account, if something went wrong, try to wipe
                            If sREF_Bank2 = VB.Mid$(sImportLineBuffer, 3, 10) Then
                            Else
                                bFreetext = False
                                Exit Do
                            End If
                        End If
                        If Not bNormalInvoice Then
                            sE_Account = VB.Mid$(sImportLineBuffer, 3, 10)
                        End If
                        ' Name from 13-47 and first address line from 48-80. The name is also
                        ' pushed back to the cargo, where later post records read it.
                        sE_Name = VB.Trim$(VB.Mid$(sImportLineBuffer, 13, 35))
                        sE_Adr1 = VB.Trim$(VB.Mid$(sImportLineBuffer, 48, 33))
                        oCargo.E_Name = sE_Name
                        sREF_Bank2 = VB.Mid$(sImportLineBuffer, 3, 10)
                        sFormatType = "Leverantorsbetalningar"
                        sPayType = "D"
                        bContinue = True
                    Case "27" 'Type Tillleggs informasjon , Payer
                        If VB.Len(VB.Trim$(sE_Adr1)) = 0 Then
                            sE_Adr1 = VB.Trim$(VB.Mid$(sImportLineBuffer, 13, 35))
                            ' 3+7*7+1 is 53, so this reads 20 characters from position 53. Address
                            ' lines fill Adr1/Adr2 when Adr1 is still empty, and Adr2/Adr3
                            ' otherwise.
                            sE_Adr2 = VB.Trim$(VB.Mid$(sImportLineBuffer, 3 + 7 * 7 + 1, 20))
                        Else
                            sE_Adr2 = VB.Trim$(VB.Mid$(sImportLineBuffer, 13, 35))
                            sE_Adr3 = VB.Trim$(VB.Mid$(sImportLineBuffer, 3 + 7 * 7 + 1, 20))
                        End If
                        sE_Zip = VB.Mid$(sImportLineBuffer, 48, 5)
                        bContinue = True
                    Case "29" 'Type Tillleggs informasjon Belope
                        Exit Do
                    Case "40" 'Type Transaksjon tilleggs info , belopinformsjon
                        ' Marks an account-level payment, which changes how post and correction
                        ' records behave.
                        bNormalInvoice = True
                        ' The stored reference is compared with positions 3-12, the field that
                        ' becomes the reference below.
                        If sREF_Bank2 <> vbNullString And sREF_Bank2 <> VB.Mid$(sImportLineBuffer, 3, 10) Then
                            bContinue = False
                            Exit Do
                        Else
                            sREF_Bank2 = VB.Mid$(sImportLineBuffer, 3, 10)
                            ' Account from 13-28, statement text from 29-40, and an own-account
                            ' marker "L" at 41.
                            sE_Account = VB.Mid$(sImportLineBuffer, 13, 16)
                            sText_E_Statement = VB.Mid$(sImportLineBuffer, 29, 12)
                            If VB.Mid$(sImportLineBuffer, 41, 1) = "L" Then
                                ' order payment on own account
                                sPayType = "S"
                                sPayCode = "203"
                            Else
                                sPayType = "D"
                                sPayCode = "150"
                            End If
                            bPayment = True
                            bContinue = True
                        End If
                    ' Return record: status from 7-10. It flags the payment as cancelled and the
                    ' cargo as having rejects, and attaches an error object with the message in
                    ' 11-80 to the current invoice, creating one if needed.
                    Case "49" 'Type Retur
                        sStatusCode = VB.Mid$(sImportLineBuffer, 7, 4)
                        bCancel = True
                        oCargo.RejectsExists = True
                        bContinue = True
                        If oInvoices.Count = 0 Then
                            oInvoice = oInvoices.Add("")
                            oInvoice.objFile = oFile
                            oInvoice.VB_Profile = oProfile
                            oInvoice.ImportFormat = iImportFormat
                            oInvoice.StatusCode = sStatusCode
                        End If
                        oErrorObject = oInvoice.ErrorObjects.Add("")
                        oErrorObject.PropertyName = ""
                        oErrorObject.PropertyValue = ""
                        oErrorObject.ErrorMessage = VB.Trim$(VB.Mid$(sImportLineBuffer, 11, 70))
                        oErrorObject.CollectionLevel = "Payment"
                        oErrorObject.ErrorType = "Error"
                    Case Else
                        'If not defined type record, raise the error
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007", "", "", "", 0)
                End Select
            Else
                ' BACSPAKKE (Alle utenom Avtalegiro og Rentegaranti)
                Select Case VB.Left(sImportLineBuffer, 1)

                    ' Payee record of the one-digit layout. It reads ahead on its own: an optional
                    ' 3 address record and then an optional 4 bank record. It leaves bContinue
                    ' False because the buffer already holds the next unhandled line.
                    Case "2"
                        ' A payee record after a posting belongs to the next payment.
                        If i = True Then
                            Exit Do
                        End If
                        sStatusCode = oCargo.StatusCode
                        bPayment = True
                        sE_Name = VB.Mid(sImportLineBuffer, 9, 29).Trim
                        sE_Adr1 = VB.Mid(sImportLineBuffer, 39, 35).Trim
                        sFormatType = "Leverantorsbetalningar"
                        sPayType = "I"
                        sPayCode = "150"
                        sImportLineBuffer = ReadLeverantorsbetalningarRecord(oFile, oCargo.Special)
                        If VB.Left(sImportLineBuffer, 1) = "3" Then
                            If VB.Len(VB.Trim$(sE_Adr1)) = 0 Then
                                ' The same Adr1/Adr2 versus Adr2/Adr3 rule as the two-digit
                                ' address record, using positions 9-37 and 39-73.
                                sE_Adr1 = VB.Mid$(sImportLineBuffer, 9, 29)
                                sE_Adr2 = VB.Mid$(sImportLineBuffer, 39, 35)
                            Else
                                sE_Adr2 = VB.Mid$(sImportLineBuffer, 9, 29)
                                sE_Adr3 = VB.Mid$(sImportLineBuffer, 39, 35)
                            End If
                            sE_CountryCode = VB.Mid(sImportLineBuffer, 75, 2)
                            ' An empty country code in 75-76 defaults to "SE" only for this
                            ' special setting.
                            If EmptyString(sE_CountryCode) And oCargo.Special = "RECOVER_SE" Then
                                sE_CountryCode = "SE"
                            End If
                            sImportLineBuffer = ReadLeverantorsbetalningarRecord(oFile, oCargo.Special)
                        End If

                        If VB.Left(sImportLineBuffer, 1) = "4" Then
                            ' Handle bankaccount
                            ' Chged 06.09.2013, to use SWIFT address
                            sBANK_SWIFTCode = VB.Trim(VB.Mid$(sImportLineBuffer, 9, 11))
                            ' In a SWIFT/BIC code, characters 5-6 are the ISO country code. A
                            ' value starting with "/" is not a BIC, so the bank country falls back
                            ' to the payee's country.
                            If VB.Left(sBANK_SWIFTCode, 1) <> "/" Then
                                sBANK_CountryCode = VB.Mid(sBANK_SWIFTCode, 5, 2)
                                eBANK_BranchType = BabelFiles.BankBranchType.SWIFT
                            Else
                                sBANK_CountryCode = sE_CountryCode
                            End If

                            ' Digits at 23-24 are read as the account coming first, in 21-50, with
                            ' the bank name in 51-80. Otherwise the two fields swap. An account
                            ' starting with two letters and two digits passes this test.
                            If VB.IsNumeric(VB.Mid$(sImportLineBuffer, 23, 2)) Then
                                ' Account before bankaddress
                                sE_Account = VB.Trim(VB.Mid$(sImportLineBuffer, 21, 30))
                                sBANK_Name = VB.Trim(VB.Mid$(sImportLineBuffer, 51, 30))
                            Else
                                sBANK_Name = VB.Trim(VB.Mid$(sImportLineBuffer, 21, 30))
                                sE_Account = VB.Trim(VB.Mid$(sImportLineBuffer, 51, 30))
                            End If

                            sImportLineBuffer = ReadLeverantorsbetalningarRecord(oFile, oCargo.Special)
                        End If

                    ' Debit amount record of the one-digit layout. It adds one invoice carrying
                    ' the reference from 9-32, the currency from 55-57 and the amount from 66-78.
                    Case "5"
                        sREF_Own = VB.Mid(sImportLineBuffer, 9, 24).Trim
                        ' Six non-blank characters at 58-63 mean a dated record, read as YYMMDD,
                        ' or as MMDDYY for the special setting. Otherwise the cargo date is used.
                        If VB.Len(VB.Trim(VB.Mid(sImportLineBuffer, 58, 6))) = 6 Then
                            'Version 1
                            If UCase(oCargo.Special) = "SKTPETRI" Then
                                dDate_Payment = DateSerial(CInt("20" & VB.Mid$(sImportLineBuffer, 62, 2)), CInt(VB.Mid$(sImportLineBuffer, 58, 2)), CInt(VB.Mid$(sImportLineBuffer, 60, 2)))
                            Else
                                dDate_Payment = DateSerial(CInt("20" & VB.Mid$(sImportLineBuffer, 58, 2)), CInt(VB.Mid$(sImportLineBuffer, 60, 2)), CInt(VB.Mid$(sImportLineBuffer, 62, 2)))
                            End If
                        Else
                            ' Version 2
                            dDate_Payment = StringToDate(oCargo.DATE_Payment)

                        End If
                        'ENDRET 17.02.2009  - dDate_Payment SKAL OVERFƬRES TIL dDate_Value
                        dDATE_Value = dDate_Payment
                        sFRW_ForwardContractNo = VB.Mid(sImportLineBuffer, 45, 11)
                        sMON_InvoiceCurrency = VB.Mid(sImportLineBuffer, 55, 3)
                        sMON_TransferCurrency = sMON_InvoiceCurrency
                        sMON_AccountCurrency = sMON_InvoiceCurrency
                        i = True
                        'A new invoice is created for Ekstrainfo.
                        oInvoice = oInvoices.Add("")
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile
                        oInvoice.ImportFormat = iImportFormat
                        oInvoice.StatusCode = sStatusCode
                        ' A non-digit at 78 marks a signed amount, converted by
                        ' TranslateSignedAmount. Otherwise any "-" is removed and the value
                        ' divided by -1, so the result is always negative: "0000000012500" and
                        ' "-000000012500" both give -12500.
                        If Not IsNumeric(VB.Mid$(sImportLineBuffer, 78, 1)) Then
                            'version 2
                            nMON_InvoiceAmount = TranslateSignedAmount(VB.Mid(sImportLineBuffer, 66, 13), BabelFiles.Bank.No_Bank_Specified, BabelFiles.FileType.Unknown)
                        Else
                            nMON_InvoiceAmount = Val(Replace(VB.Mid(sImportLineBuffer, 66, 13), "-", "")) / -1
                        End If
                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                        oInvoice.REF_Own = sREF_Own
                        'changed 26.01.05
                        ' should be a free_text
                        oFreeText = oInvoice.Freetexts.Add("")
                        oFreeText.Text = VB.Mid(sImportLineBuffer, 9, 24)
                        bContinue = True
                    ' Credit counterpart of type 5, with the same layout. Val keeps the amount as
                    ' written, so "0000000012500" stays 12500.
                    Case "6"
                        sREF_Own = VB.Mid(sImportLineBuffer, 9, 24).Trim
                        If VB.Len(VB.Trim(VB.Mid(sImportLineBuffer, 58, 6))) = 6 Then
                            'Version 1
                            If UCase(oCargo.Special) = "SKTPETRI" Then
                                dDate_Payment = DateSerial(CInt("20" & VB.Mid$(sImportLineBuffer, 62, 2)), CInt(VB.Mid$(sImportLineBuffer, 58, 2)), CInt(VB.Mid$(sImportLineBuffer, 60, 2)))
                            Else
                                dDate_Payment = DateSerial(CInt("20" & VB.Mid$(sImportLineBuffer, 58, 2)), CInt(VB.Mid$(sImportLineBuffer, 60, 2)), CInt(VB.Mid$(sImportLineBuffer, 62, 2)))
                            End If
                        Else
                            dDate_Payment = StringToDate(oCargo.DATE_Payment)

                        End If
                        'ENDRET 17.02.2009  - dDate_Payment SKAL OVERFƬRES TIL dDate_Value
                        dDATE_Value = dDate_Payment
                        sFRW_ForwardContractNo = VB.Mid(sImportLineBuffer, 45, 11)
                        sMON_TransferCurrency = VB.Mid(sImportLineBuffer, 55, 3)
                        sMON_InvoiceCurrency = VB.Mid(sImportLineBuffer, 55, 3)
                        sMON_TransferCurrency = sMON_InvoiceCurrency
                        sMON_AccountCurrency = sMON_InvoiceCurrency
                        i = True
                        oInvoice = oInvoices.Add("")
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile
                        oInvoice.ImportFormat = iImportFormat
                        nMON_InvoiceAmount = Val(VB.Mid(sImportLineBuffer, 66, 13)) / 1
                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                        oInvoice.StatusCode = sStatusCode
                        oInvoice.REF_Own = sREF_Own
                        oFreeText = oInvoice.Freetexts.Add("")
                        oFreeText.Text = VB.Mid(sImportLineBuffer, 9, 24)
                        bContinue = True
                    Case "7"
                        ' The state bank code (9-11) and text (12-71) are written to every invoice
                        ' in oInvoices, not only the last one.
                        For Each oInvoice In oInvoices
                            oInvoice.STATEBANK_Code = VB.Mid$(sImportLineBuffer, 9, 3)
                            oInvoice.STATEBANK_Text = VB.Mid$(sImportLineBuffer, 12, 60)
                        Next oInvoice
                        bContinue = True
                        bAdd = True
                    ' End record: the loop stops and the record is returned to the caller unread.
                    Case "9"
                        Exit Do
                    Case Else
                        'If not defined type record, raise the error
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007", "", "", "", 0)

                End Select

            End If
            ' Checked after the current record is handled, so the last line of the file is still
            ' processed before the loop stops.
            If oFile.AtEndOfStream Then
                Exit Do
            End If
            If bPayment Then
                If bProfileInUse Then
                    ' Runs for records that set bPayment, when a profile is in use, and stores the
                    ' CheckAccountNo result for sI_Account and sREF_Own in iFilenameOut_ID.
                    iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If
            End If
            ' The next line is read only when the handled record asked for it. An Exit Do leaves
            ' the current line in the buffer for the caller.
            If bContinue Then
                sImportLineBuffer = ReadLeverantorsbetalningarRecord(oFile, oCargo.Special)
            End If
        Loop

        ' Cleared after the loop, since each amount already sits on its invoice before
        ' AddInvoiceAmountOnPayment is called.
        nMON_InvoiceAmount = 0
        AddInvoiceAmountOnPayment()
        Readleverantorsbetalningar = sImportLineBuffer
    End Function
End Class
