' Reads one payment from a Valrobex "Utbytte" semicolon-delimited line or from ABN AMRO BTL91
' fixed-width records, filling the payment's fields and adding its invoices. Each reader starts
' with the current line in sImportLineBuffer and returns the next unprocessed line, so the caller
' can see where the following payment starts. The Valrobex reader turns a single line into one NOK
' payment with one invoice. The BTL91 reader gathers records 21, 22 and 23 into payment fields. A
' 24 record then hands control to Invoice.Import, and the reader stops at the next 21 or a 31
' record.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting

Partial Public Class Payment

    'Notification information is kept in next two variables:
    'Correspondent bank information is kept in next variables

    Private Function ReadValrobexUtbytte() As String

        Dim oClientFreetext As Freetext
        Dim oInvoice As Invoice
        Dim sTemp As String
        ' Set once the invoice has been created; a second pass would then leave the loop at once.
        Dim bPaymentDone As Boolean = False
        Dim bReadNewLine As Boolean
        Dim bEnd As Boolean

        Do While True

            bReadNewLine = False
            bEnd = False

            If Not bPaymentDone Then

                ' Field 2 holds the payment date. Characters 1-2 are the day, 4-5 the month and
                ' the last four the year, so separators are expected at positions 3 and 6.
                sTemp = xDelim(sImportLineBuffer, ";", 2, "", "", "")
                dDate_Payment = DateSerial(CInt(Right$(sTemp, 4)), CInt(Mid$(sTemp, 4, 2)), CInt(Left$(sTemp, 2)))

                sFormatType = "ValrobexUtbytte"

                ' Fields 1, 2 and 3 are joined with hyphens, so a line starting "A;B;C;" gives the
                ' reference "A-B-C".
                sREF_Own = xDelim(sImportLineBuffer, ";", 1, "", "", "") & "-" & xDelim(sImportLineBuffer, ";", 2, "", "", "") & "-" & xDelim(sImportLineBuffer, ";", 3, "", "", "")
                sREF_EndToEnd = sREF_Own
                sE_Name = xDelim(sImportLineBuffer, ";", 5, "", "", "")

                nMON_InvoiceAmount = CDbl(ConvertToAmount(xDelim(sImportLineBuffer, ";", 6, "", "", ""), "", ",", True, False))

                sE_Account = Replace(xDelim(sImportLineBuffer, ";", 7, "", "", ""), " ", vbNullString)

                sI_Account = xDelim(sImportLineBuffer, ";", 8, "", "", "")

                ' PaymentType
                If oCargo.Special = "VALROBEX_PAIN001_UTBYTTENY" Then
                    ' for PAIN - no text statement
                    sPayType = "D"
                    ' With this special setting the remittance text is never used, whatever fields
                    ' 9 to 11 hold.
                    sPayCode = "150"
                Else
                    ' to send remittance:
                    If xDelim(sImportLineBuffer, ";", 9, "", "", "") = "0" And EmptyString(xDelim(sImportLineBuffer, ";", 11, "", "", "")) Then
                        sText_E_Statement = xDelim(sImportLineBuffer, ";", 10, "", "", "")
                        sPayType = "M"
                        sPayCode = "221"
                    Else
                        sPayType = "D"
                        sPayCode = "150"
                    End If
                End If
                sMON_TransferCurrency = "NOK"
                sMON_InvoiceCurrency = "NOK"
                sMON_AccountCurrency = "NOK"
                nMON_AccountExchRate = 100
                nMON_LocalExchRate = 100

                ' Both flags are set together, so the profile lookup and the invoice creation
                ' below run on the same pass.
                bEnd = True
                bReadNewLine = True

            Else
                Exit Do
            End If

            If bEnd Then
                ' First set Profile:
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bReadNewLine Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                ' This builds the same composite reference as sREF_Own, so the invoice and the
                ' payment share one reference.
                oInvoice.REF_Own = xDelim(sImportLineBuffer, ";", 1, "", "", "") & "-" & xDelim(sImportLineBuffer, ";", 2, "", "", "") & "-" & xDelim(sImportLineBuffer, ";", 3, "", "", "")

                bPaymentDone = True

                ' A structured reference in field 11 takes precedence. Otherwise field 10, unless
                ' it is "0", becomes free text.
                If Not EmptyString(xDelim(sImportLineBuffer, ";", 11, "", "", "")) Then
                    oInvoice.Unique_Id = Trim$(xDelim(sImportLineBuffer, ";", 11, "", "", ""))

                ElseIf xDelim(sImportLineBuffer, ";", 10, "", "", "") <> "0" Then
                    sTemp = xDelim(sImportLineBuffer, ";", 10, "", "", "")
                    'FreeText
                    oClientFreetext = oInvoice.Freetexts.Add("")

                    ' Free text is cut into at most three 40-character lines. A 95-character text
                    ' gives lines of 40, 40 and 15 characters. Anything past 120 characters is not
                    ' kept.
                    oClientFreetext.Text = Trim$(Left$(sTemp, 40))
                    If Len(sTemp) > 40 Then
                        sTemp = Mid$(sTemp, 41)
                        oClientFreetext = oInvoice.Freetexts.Add("")
                        oClientFreetext.Text = Trim$(Left$(sTemp, 40))
                        If Len(sTemp) > 40 Then
                            sTemp = Mid$(sTemp, 41)
                            oClientFreetext = oInvoice.Freetexts.Add("")
                            oClientFreetext.Text = Trim$(Left$(sTemp, 40))
                        End If
                    End If
                End If

            End If

            ' Check if we should break
            If oFile.AtEndOfStream Then
                ' At end of file with an empty buffer there is nothing left to read, so the
                ' function returns the empty buffer.
                If sImportLineBuffer = vbNullString Then
                    Exit Do
                End If
            End If

            ' Reads the next line before leaving, so the caller gets the start of the following
            ' payment.
            sImportLineBuffer = ReadGenericRecord(oFile, False)

            ' Leaves after one pass, so each call handles exactly one input line.
            Exit Do
        Loop

        ReadValrobexUtbytte = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads one BTL91 payment. Record 21 sets the payment header, 22 the beneficiary and 23 the
    ''' correspondent bank. Record 24 starts an invoice, and 31 or a second 21 ends the payment. The
    ''' amounts taken from the 21 record are copied into every payment amount field at the end.
    ''' </summary>
    Private Function ReadABNAmroBTL91() As String
        'This function reads a BTL91 record ABN-AMRO uses

        Dim sLeftSide As String
        Dim bCommentGroup As Boolean
        Dim bEnd As Boolean
        ' Becomes True once an invoice has been imported, so a later 21 record is seen as the
        ' start of the next payment.
        Dim bFirstRecord As Boolean = False
        Dim bFoundInvoice As Boolean

        Dim i As Integer

        Dim oInvoice As Invoice


        Do While True


            bCommentGroup = False
            bEnd = False
            bFoundInvoice = False

            ' oCargo.I_Name is laid out in fixed widths: the name in positions 1-35, the address
            ' in 36-70, and from 71 a numeric zip followed by the city.
            sI_Name = Trim$(Left$(oCargo.I_Name, 35))
            sI_Adr1 = Trim$(Mid$(oCargo.I_Name, 36, 35))

            'Try to split I_Zip and I_City
            For i = 71 To Len(oCargo.I_Name)
                ' Scans digits from position 71. i stops at the first non-digit, or at Len + 1.
                If Not vbIsNumeric(Mid$(oCargo.I_Name, i, 1), "") Then
                    Exit For
                End If
            Next i
            ' If positions 71-74 are digits and 75 is not, i is 75. The zip is then 4 characters
            ' and the city is read from 75 with length 31, so zip and city share the 35 characters
            ' from 71. With no digits i stays 71, the zip is left unchanged and the city takes all
            ' 35.
            If i > 71 Then
                sI_Zip = Trim$(Mid$(oCargo.I_Name, 71, i - 71))
            End If
            sI_City = Trim$(Mid$(oCargo.I_Name, i, 35 - i + 71))

            'Divides a Payment in different ways due to the typeCode
            Select Case Mid$(sImportLineBuffer, 1, 2)

                Case "21"
                    If bFirstRecord Then

                        'A new payment starts here
                        bCommentGroup = False
                        bEnd = False
                        ' The buffer still holds the new 21 line, which is returned so the next
                        ' call starts that payment.
                        Exit Do

                    Else

                        ' currency
                        sMON_AccountCurrency = Mid$(sImportLineBuffer, 7, 3)
                        'account number
                        sI_Account = Trim$(Mid$(sImportLineBuffer, 11, 9))
                        'currency
                        sMON_InvoiceCurrency = Mid$(sImportLineBuffer, 20, 3)
                        'amount
                        nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 23, 14))
                        'paydate
                        sLeftSide = Mid$(sImportLineBuffer, 38, 8)
                        ' The pay date is stored as YYYYMMDD in positions 38-45.
                        dDate_Payment = DateSerial(CInt(Val(Mid$(sLeftSide, 1, 4))), CInt(Val(Mid$(sLeftSide, 5, 2))), CInt(Val(Right$(sLeftSide, 2))))
                        'charges
                        If Mid$(sImportLineBuffer, 46, 1) = "3" Then
                            ' A "3" in position 46 (domestic) or 47 (abroad) means the payer is
                            ' not charged; any other value means it is.
                            bMON_ChargeMeDomestic = False
                        Else
                            bMON_ChargeMeDomestic = True
                        End If
                        If Mid$(sImportLineBuffer, 47, 1) = "3" Then
                            bMON_ChargeMeAbroad = False
                        Else
                            bMON_ChargeMeAbroad = True
                        End If
                        'get the payment method (cheque or not)
                        If Mid$(sImportLineBuffer, 48, 1) = "1" Then
                            ' Position 48 = "1" marks a cheque. Position 51 then chooses whether
                            ' the cheque goes to the payer ("2") or to the receiver.
                            If Mid$(sImportLineBuffer, 51, 1) = "2" Then
                                eCheque = BabelFiles.ChequeType.SendToPayer
                            Else
                                eCheque = BabelFiles.ChequeType.SendToReceiver
                            End If
                        Else
                            eCheque = BabelFiles.ChequeType.noCheque
                        End If
                        'ABN AMRO has an extra field to determine priority or not
                        If Mid$(sImportLineBuffer, 49, 1) = "1" Then
                            bPriority = True
                        Else
                            bPriority = False
                        End If

                        ' Find the first notification code that is filled in
                        Dim NotificationCode As String = Mid$(sImportLineBuffer, 52, 2)
                        ' The notification code comes from the first non-blank of four 2-character
                        ' slots in positions 52-59.
                        If EmptyString(NotificationCode) Then
                            NotificationCode = Mid$(sImportLineBuffer, 54, 2)
                            If EmptyString(NotificationCode) Then
                                NotificationCode = Mid$(sImportLineBuffer, 56, 2)
                                If EmptyString(NotificationCode) Then
                                    NotificationCode = Mid$(sImportLineBuffer, 58, 2)
                                End If
                            End If
                        End If

                        ' These defaults stand unless the notification code changes them, as code
                        ' 14 does.
                        sPayCode = "150"
                        sPayType = "I"

                        Select Case NotificationCode

                            Case ""
                                'nothing to do
                            Case "01"
                                sNOTI_NotificationType = "PHONE"
                                iNOTI_NotificationParty = 2
                            Case "02"
                                sNOTI_NotificationType = "TELEX"
                                iNOTI_NotificationParty = 2
                            Case "03"
                                sNOTI_NotificationType = "PHONE"
                                iNOTI_NotificationParty = 2
                            Case "04"
                                sNOTI_NotificationType = "TELEX"
                                iNOTI_NotificationParty = 2
                            Case "05"
                                sNOTI_NotificationType = "OTHER"
                                iNOTI_NotificationParty = 2
                            Case "06"
                                sNOTI_NotificationType = "OTHER"
                                iNOTI_NotificationParty = 2
                            Case "07"
                                '-treat later according to regulatory code rules
                            Case "12" 'set elsewhere
                            Case "13"
                            Case "14"
                                ' Code 14 marks a transfer to an own account and switches the pay
                                ' code to 403.
                                bToOwnAccount = True
                                sPayCode = "403"
                            Case Else
                                '-treat later

                        End Select

                        ' Setting bCommentGroup makes the loop read the next record. bEnd stays
                        ' False, so no invoice is created yet.
                        bCommentGroup = True
                        bEnd = False
                        bFoundInvoice = False

                    End If

                Case "22"
                    'Name of beneficial owner
                    sE_Account = Trim$(Mid$(sImportLineBuffer, 7, 34))
                    sE_Name = Trim$(Mid$(sImportLineBuffer, 41, 35))
                    sE_Adr1 = Trim$(Mid$(sImportLineBuffer, 76, 35))
                    sE_Adr2 = Trim$(Mid$(sImportLineBuffer, 111, 35))
                    sE_CountryCode = Trim$(Mid$(sImportLineBuffer, 146, 2))
                    sE_Adr3 = Trim$(Mid$(sImportLineBuffer, 148, 35))
                    ' The beneficiary name is also used as the payment's own reference, and later
                    ' as the invoice reference.
                    sREF_Own = sE_Name
                    bCommentGroup = True
                    bEnd = False
                    bFoundInvoice = False

                Case "23"
                    'name of correspondant bank receiving the payment
                    sBANK_SWIFTCode = Trim$(Mid$(sImportLineBuffer, 7, 11))
                    sBANK_Name = Trim$(Mid$(sImportLineBuffer, 18, 35))
                    sBANK_Adr1 = Trim$(Mid$(sImportLineBuffer, 53, 35))
                    sBANK_Adr2 = Trim$(Mid$(sImportLineBuffer, 88, 35))
                    sBANK_CountryCode = Trim$(Mid$(sImportLineBuffer, 123, 2))
                    sBANK_Adr3 = Trim$(Mid$(sImportLineBuffer, 148, 35))
                    bCommentGroup = True
                    bEnd = False
                    bFoundInvoice = False


                Case "24"
                    'Complementary information record
                    bCommentGroup = False
                    ' The 24 line is not read past here. It stays in the buffer so that
                    ' Invoice.Import receives it.
                    bEnd = True
                    bFoundInvoice = True

                Case "31"
                    Exit Do

                Case Else
                    'No code recognized
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-011", "", "", "", 0)

            End Select


            If bFoundInvoice Then

                ' Once the invoice record is reached, the profile decides the output file from the
                ' debit account and the reference.
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                    bFoundInvoice = False
                End If

            End If

            ' At end of file the loop stops before reading another record or creating an invoice.
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            'Reads a line and returns
            If bCommentGroup Then

                ' Reads the next BTL91 record only after header, beneficiary or bank records.
                sImportLineBuffer = ReadABNAmroBTL91Record(oFile)

            End If


            If bEnd Then
                oInvoice = oInvoices.Add("")

                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                oInvoice.REF_Own = sE_Name
                oInvoice.ImportFormat = iImportFormat
                ' Invoice.Import consumes the 24 record and the records that follow it. It returns
                ' the first line it does not handle, and the loop then checks that line's type.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

                bFirstRecord = True

            End If

        Loop

        ' Every amount field takes the value read from the 21 record, and each is marked as set
        ' before the invoice amounts are added to the payment.
        bAmountSetInvoice = True
        nMON_TransferredAmount = nMON_InvoiceAmount
        bAmountSetTransferred = True
        nMON_AccountAmount = nMON_InvoiceAmount
        nMON_OriginallyPaidAmount = nMON_InvoiceAmount
        Me.AddInvoiceAmountOnPayment()

        ReadABNAmroBTL91 = sImportLineBuffer

    End Function

End Class
