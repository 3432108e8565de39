' Reads one payment from a comma-separated Sydbank file with quoted fields into this Payment's
' fields, starting from the line already held in sImportLineBuffer. Field 1 of each line picks the
' record type and the last character of field 2 picks the sub-record, and each recognised line
' fills date, currency, payer, payee and bank data. Every pass then hands the buffer to the
' collection's first Invoice, whose Import returns the next line to examine. The loop ends when a
' later line whose field 2 ends in "1" opens the next payment, or when the stream and the buffer
' are both empty, and that pending line is returned to the caller. Option Compare Text makes every
' "=" string test below ignore case.
Option Compare Text
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.FileIO
Imports valdeNia.BabelFiles
Imports System.Security.Permissions
Imports System.Data.SqlClient
Imports vb = Microsoft.VisualBasic


Partial Public Class Payment

#Region "Read Payment"

    '-------------------- Sydbank TB - International -------------------------

    Private Function ReadSydbank() As String
        Dim oInvoice As Invoice
        Dim bFileStartWritten As Boolean
        Dim bRecordFound As Boolean
        Dim bImportThisPayment As Boolean
        Dim bExitSub As Boolean
        Dim sDate As String
        Dim sRecordID7 As String
        Dim sTmp As String

        ' The flag stays False until the first Import call, so the line that opened this payment,
        ' whose field 2 also ends in "1", is not taken as the start of the next payment.
        bFileStartWritten = False
        Do While True
            bRecordFound = False

            'If "1" then end because last record read was "last record"
            If bFileStartWritten And Right(xDelim(sImportLineBuffer, ",", 2, """", "", ""), 1) = "1" Then
                ' Leaving here keeps the next payment's first line in sImportLineBuffer, and that
                ' line is returned so the caller can start the next payment from it.
                Exit Do
            End If
            '-------------
            '1=IB030201000002  - DK                    -> PayType = "D"
            '2=IB030204000003  - International Payment -> PayType = "I"
            '3=IB030202000005/4 - Payment from foreign -> PayType = "D"
            '4=IB030207000002  - Notification
            '-------------
            If xDelim(sImportLineBuffer, ",", 1, """", "", "") = "IB030201000002" Then
                'TB-International - Payment Domestic or Own Account

                sPayType = "D"
                ' Pay codes differ by record type: 403 here, 150 for both foreign and
                ' international payments, and 301 for notifications.
                sPayCode = "403"
                bToOwnAccount = True
                sFormatType = "Sydbank"

                ' Field 3 is read as yyyymmdd: characters 1-4 give the year, 5-6 the month and the
                ' last two the day. An empty field falls back to today at midnight, and
                ' non-numeric parts make CInt raise an error.
                sDate = xDelim(sImportLineBuffer, ",", 3, """", "", "")
                If Len(sDate) = 0 Then
                    dDate_Payment = DateSerial(Year(Now), Month(Now), DateAndTime.Day(Now)) 'Use today
                Else
                    dDate_Payment = DateSerial(CInt(Left(sDate, 4)), CInt(Mid(sDate, 5, 2)), CInt(Right(sDate, 2)))
                End If

                ' The currency is upper-cased and a blank value defaults to DKK. The transfer
                ' currency is then set to the same value.
                sMON_InvoiceCurrency = UCase(xDelim(sImportLineBuffer, ",", 5, """", "", ""))
                If sMON_InvoiceCurrency = "" Then
                    sMON_InvoiceCurrency = "DKK"
                End If
                sMON_TransferCurrency = sMON_InvoiceCurrency


                ' Right keeps only the last 14 characters of the payer account, and a shorter
                ' value is kept whole.
                sI_Account = Right(xDelim(sImportLineBuffer, ",", 7, """", "", ""), 14)
                ' The payee account is fields 8 and 9 joined with no separator.
                sE_Account = xDelim(sImportLineBuffer, ",", 8, """", "", "") & xDelim(sImportLineBuffer, ",", 9, """", "", "")

                ' Unique transaction reference
                sREF_Own = xDelim(sImportLineBuffer, ",", 10, """", "", "")

                ' Only lines that set this flag lead to the CheckAccountNo call further down.
                bImportThisPayment = True
                bRecordFound = True

            ElseIf xDelim(sImportLineBuffer, ",", 1, """", "", "") = "IB030202000005" Or xDelim(sImportLineBuffer, ",", 1, """", "", "") = "IB030202000004" Then
                'TB-International - Payment from foreign

                sPayType = "D"
                sPayCode = "150"
                sFormatType = "Sydbank"

                ' The last character of field 2 is the sub-record number. Sub-record 2 adds the
                ' payer's name, address and bank references, and sub-records 3 and 4 only clear
                ' the flags.
                sRecordID7 = Right(xDelim(sImportLineBuffer, ",", 2, """", "", ""), 1)

                If sRecordID7 = "1" Then

                    sDate = xDelim(sImportLineBuffer, ",", 3, """", "", "")
                    If Len(sDate) = 0 Then
                        dDate_Payment = DateSerial(Year(Now), Month(Now), DateAndTime.Day(Now)) 'Use today
                    Else
                        dDate_Payment = DateSerial(CInt(Left(sDate, 4)), CInt(Mid(sDate, 5, 2)), CInt(Right(sDate, 2)))
                    End If

                    sMON_InvoiceCurrency = UCase(xDelim(sImportLineBuffer, ",", 5, """", "", ""))
                    If sMON_InvoiceCurrency = "" Then
                        sMON_InvoiceCurrency = "DKK"
                    End If
                    sMON_TransferCurrency = sMON_InvoiceCurrency

                    ' Payer account
                    sI_Account = Right(xDelim(sImportLineBuffer, ",", 7, """", "", ""), 14)

                    ' Only the exact value "1" means a cheque to the receiver. A blank or any
                    ' other value means no cheque.
                    If xDelim(sImportLineBuffer, ",", 8, """", "", "") = "1" Then
                        eCheque = BabelFiles.ChequeType.SendToReceiver
                    Else
                        eCheque = BabelFiles.ChequeType.noCheque
                    End If


                    sE_Account = xDelim(sImportLineBuffer, ",", 9, """", "", "") & xDelim(sImportLineBuffer, ",", 10, """", "", "")

                    ' If BANK_NO (field nr 11) is 0, probably an ERA-transfer:
                    If xDelim(sImportLineBuffer, ",", 11, """", "", "") = "0" Then sText_E_Statement = Trim(xDelim(sImportLineBuffer, ",", 12, """", "", ""))

                    sE_Name = xDelim(sImportLineBuffer, ",", 13, """", "", "")
                    sE_Adr1 = xDelim(sImportLineBuffer, ",", 14, """", "", "")
                    sE_Adr2 = xDelim(sImportLineBuffer, ",", 15, """", "", "")
                    sE_Zip = xDelim(sImportLineBuffer, ",", 16, """", "", "")
                    sE_City = xDelim(sImportLineBuffer, ",", 17, """", "", "")

                    sREF_Own = xDelim(sImportLineBuffer, ",", 18, """", "", "")

                    bImportThisPayment = True
                    bRecordFound = True

                ElseIf sRecordID7 = "2" Then
                    sI_Name = xDelim(sImportLineBuffer, ",", 3, """", "", "")
                    sI_Adr1 = xDelim(sImportLineBuffer, ",", 4, """", "", "")
                    sI_Adr2 = xDelim(sImportLineBuffer, ",", 5, """", "", "")
                    sI_Adr3 = xDelim(sImportLineBuffer, ",", 6, """", "", "")

                    sREF_Bank1 = xDelim(sImportLineBuffer, ",", 8, """", "", "")
                    sREF_Bank2 = xDelim(sImportLineBuffer, ",", 9, """", "", "")

                    ' Clearing the flag stops CheckAccountNo from running for continuation lines,
                    ' while the values read here stay on the payment.
                    bImportThisPayment = False
                    bRecordFound = False
                ElseIf sRecordID7 = "3" Then
                    bImportThisPayment = False
                    bRecordFound = False
                ElseIf sRecordID7 = "4" Then
                    bImportThisPayment = False
                    bRecordFound = False
                End If


            ElseIf xDelim(sImportLineBuffer, ",", 1, """", "", "") = "IB030204000003" Then
                'TB-International - Payment International
                sPayType = "I" 'International
                sPayCode = "150"

                sFormatType = "Sydbank"

                sRecordID7 = Right(xDelim(sImportLineBuffer, ",", 2, """", "", ""), 1)

                If sRecordID7 = "1" Then

                    sDate = xDelim(sImportLineBuffer, ",", 3, """", "", "")
                    If Len(sDate) = 0 Then
                        dDate_Payment = DateSerial(Year(Now), Month(Now), DateAndTime.Day(Now)) 'Use today
                    Else
                        dDate_Payment = DateSerial(CInt(Left(sDate, 4)), CInt(Mid(sDate, 5, 2)), CInt(Right(sDate, 2)))
                    End If

                    ' Payer account
                    sI_Account = Right(xDelim(sImportLineBuffer, ",", 6, """", "", ""), 14)

                    ' Field 7 gives the currency and a non-blank field 8 replaces it. Both are
                    ' upper-cased and copied to the transfer currency.
                    sMON_InvoiceCurrency = UCase(xDelim(sImportLineBuffer, ",", 7, """", "", ""))
                    If Len(Trim(xDelim(sImportLineBuffer, ",", 8, """", "", ""))) > 0 Then
                        sMON_InvoiceCurrency = UCase(xDelim(sImportLineBuffer, ",", 8, """", "", ""))
                    End If
                    sMON_TransferCurrency = sMON_InvoiceCurrency

                    sTmp = UCase(xDelim(sImportLineBuffer, ",", 9, """", "", ""))
                    ' Code 21 sets a cheque to the receiver, 57 sets priority and 58 marks a
                    ' transfer between own accounts. Other codes leave all three as they were,
                    ' since nothing here clears them.
                    Select Case sTmp
                        Case "21"
                            eCheque = BabelFiles.ChequeType.SendToReceiver
                        Case "57"
                            '57 is express payment
                            bPriority = True
                        Case "58"
                            '58 is transfer between own accounts
                            bToOwnAccount = True
                    End Select


                    sE_Name = xDelim(sImportLineBuffer, ",", 14, """", "", "")
                    sE_Adr1 = xDelim(sImportLineBuffer, ",", 15, """", "", "")
                    sE_Adr2 = xDelim(sImportLineBuffer, ",", 16, """", "", "")
                    sE_Adr3 = xDelim(sImportLineBuffer, ",", 17, """", "", "")

                    bImportThisPayment = True
                    bRecordFound = True

                ElseIf sRecordID7 = "2" Then

                    ' Only the exact value "0" puts domestic charges on the payer. A blank or any
                    ' other value puts them on the receiver.
                    If xDelim(sImportLineBuffer, ",", 3, """", "", "") = "0" Then
                        'Domestic commission paid by payer
                        bMON_ChargeMeDomestic = True
                    Else
                        'Domestic commission paid by receiver
                        bMON_ChargeMeDomestic = False
                    End If
                    sBANK_SWIFTCode = Trim(xDelim(sImportLineBuffer, ",", 5, """", "", ""))
                    sBANK_Name = Trim(xDelim(sImportLineBuffer, ",", 6, """", "", ""))
                    sBANK_Adr1 = Trim(xDelim(sImportLineBuffer, ",", 7, """", "", ""))
                    sBANK_Adr2 = Trim(xDelim(sImportLineBuffer, ",", 8, """", "", ""))
                    sBANK_CountryCode = Trim(xDelim(sImportLineBuffer, ",", 9, """", "", ""))

                    ' Because of Option Compare Text these name matches ignore case, so "NORWAY"
                    ' or "sverige" also map to their two-letter codes.
                    If sBANK_CountryCode = "Norge" Or sBANK_CountryCode = "Norway" Then
                        sBANK_CountryCode = "NO"
                    ElseIf sBANK_CountryCode = "Sverige" Or sBANK_CountryCode = "Sweden" Then
                        sBANK_CountryCode = "SE"
                    ElseIf sBANK_CountryCode = "Danmark" Or sBANK_CountryCode = "Denmark" Then
                        sBANK_CountryCode = "DK"
                    End If
                    ' A value that is still not two characters long, blank included, is replaced
                    ' by characters 5-6 of the SWIFT code when one is present; for "ABCDDKKK" that
                    ' gives "DK". With no SWIFT code the country stays as read.
                    If Len(sBANK_CountryCode) <> 2 Then
                        ' DK = pos5+6 in SWIFTadr
                        If Not EmptyString(sBANK_SWIFTCode) Then sBANK_CountryCode = Mid$(sBANK_SWIFTCode, 5, 2)
                    End If
                    sBANK_BranchNo = Trim(xDelim(sImportLineBuffer, ",", 10, """", "", ""))
                    ' Field 11 gives the payee account, and a non-blank field 12 replaces it.
                    sE_Account = Trim(xDelim(sImportLineBuffer, ",", 11, """", "", ""))
                    If Len(Trim(xDelim(sImportLineBuffer, ",", 12, """", "", ""))) > 0 Then
                        sE_Account = Trim(xDelim(sImportLineBuffer, ",", 12, """", "", ""))
                    End If

                    ' As with domestic charges, only "0" puts foreign charges on the payer.
                    If xDelim(sImportLineBuffer, ",", 13, """", "", "") = "0" Then
                        'Foreign commission paid by payer
                        bMON_ChargeMeAbroad = True
                    Else
                        'Foreign commission paid by receiver
                        bMON_ChargeMeAbroad = False
                    End If
                    ' The three trimmed message fields are joined with no spaces between them.
                    sNOTI_NotificationMessageToBank = Trim(xDelim(sImportLineBuffer, ",", 15, """", "", "")) & Trim(xDelim(sImportLineBuffer, ",", 16, """", "", "")) & Trim(xDelim(sImportLineBuffer, ",", 17, """", "", ""))
                    sREF_Own = xDelim(sImportLineBuffer, ",", 18, """", "", "")

                    ' This line only completes the payment, so the account lookup is not repeated
                    ' for it.
                    bImportThisPayment = False
                    bRecordFound = False
                End If
            ElseIf xDelim(sImportLineBuffer, ",", 1, """", "", "") = "IB030207000002" Then
                'TB-International - Notification

                sPayType = "D"
                sPayCode = "301"
                sFormatType = "Sydbank"

                sRecordID7 = Right(xDelim(sImportLineBuffer, ",", 2, """", "", ""), 1)

                If sRecordID7 = "1" Then

                    sDate = xDelim(sImportLineBuffer, ",", 3, """", "", "")
                    If Len(sDate) = 0 Then
                        dDate_Payment = DateSerial(Year(Now), Month(Now), DateAndTime.Day(Now)) 'Use today
                    Else
                        dDate_Payment = DateSerial(CInt(Left(sDate, 4)), CInt(Mid(sDate, 5, 2)), CInt(Right(sDate, 2)))
                    End If

                    ' The currency is fixed to DKK, and unlike the other branches the transfer
                    ' currency is not set here.
                    sMON_InvoiceCurrency = "DKK"

                    sI_Account = Right(xDelim(sImportLineBuffer, ",", 6, """", "", ""), 14)

                    ' Replace removes every "0" (Option Strict Off turns the numeric 0 into text),
                    ' so the test is true only when trimmed field 10 holds some other character.
                    ' For example, "0000" leaves length 0 and the account comes from field 11
                    ' instead.
                    If Len(Replace(Trim(xDelim(sImportLineBuffer, ",", 10, """", "", "")), 0, "")) > 0 Then
                        sTmp = Trim(xDelim(sImportLineBuffer, ",", 10, """", "", ""))
                        ' For type "01" or "04" the account is the last 8 characters with at most
                        ' one leading zero dropped: "0001234567" becomes "01234567" and then
                        ' "1234567". Any other type leaves sE_Account unchanged.
                        If Trim(xDelim(sImportLineBuffer, ",", 7, """", "", "")) = "01" Then
                            ' Account number
                            sTmp = Right(sTmp, 8)
                            If Left(sTmp, 1) = "0" Then sTmp = Mid$(sTmp, 2)
                            sE_Account = sTmp
                        ElseIf Trim(xDelim(sImportLineBuffer, ",", 7, """", "", "")) = "04" Then
                            ' Account number and card id, use account number only
                            sTmp = Right(sTmp, 8)
                            If Left(sTmp, 1) = "0" Then sTmp = Mid$(sTmp, 2)
                            sE_Account = sTmp
                        End If
                    Else
                        sE_Account = Trim(xDelim(sImportLineBuffer, ",", 11, """", "", ""))
                    End If
                    'Use either the first or the second name field, depending on the data supplied
                    If Len(Trim(xDelim(sImportLineBuffer, ",", 12, """", "", ""))) > 0 Then
                        ' Field 12 is used when it is non-blank after trimming, otherwise field
                        ' 13.
                        sE_Name = xDelim(sImportLineBuffer, ",", 12, """", "", "")
                    Else
                        sE_Name = xDelim(sImportLineBuffer, ",", 13, """", "", "")
                    End If

                    ' When field 11 is exactly "0", field 12 is also copied into the payer's
                    ' statement text.
                    If xDelim(sImportLineBuffer, ",", 11, """", "", "") = "0" Then
                        sText_I_Statement = xDelim(sImportLineBuffer, ",", 12, """", "", "")
                    End If

                    sREF_Own = xDelim(sImportLineBuffer, ",", 14, """", "", "")
                    sI_Name = xDelim(sImportLineBuffer, ",", 15, """", "", "")
                    sI_Adr1 = xDelim(sImportLineBuffer, ",", 16, """", "", "")
                    sI_Adr2 = xDelim(sImportLineBuffer, ",", 17, """", "", "")
                    sI_Adr3 = xDelim(sImportLineBuffer, ",", 18, """", "", "")

                    bImportThisPayment = True
                    bRecordFound = True
                End If
            End If

            If bExitSub Then
                While Not oFile.AtEndOfStream
                    oFile.SkipLine()
                End While

                sImportLineBuffer = "ERROR"
                Exit Do
            End If

            ' The lookup runs only for lines that started a payment and only when a profile is in
            ' use. Its return value, taken from the payer account and own reference, becomes
            ' iFilenameOut_ID.
            If bImportThisPayment Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If
            End If

            ' The payment keeps one Invoice: the first pass adds it with an empty key and every
            ' later pass reuses item 1, so all lines of the payment feed the same invoice.
            If oInvoices.Count = 0 Then
                oInvoice = oInvoices.Add("")
            Else
                oInvoice = oInvoices(1)
            End If
            ' The file, profile, format and status are set again before each Import, so the
            ' invoice reads from the same stream as this method.
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.ImportFormat = iImportFormat
            oInvoice.StatusCode = sStatusCode
            ' Import receives the current line, and its return value becomes the next line tested
            ' at the top of the loop. This happens even for lines whose record type matched none
            ' of the branches above.
            sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
            bFileStartWritten = True

            ' Guard for files that end without a closing record
            If oFile.AtEndOfStream = True Then
                ' The loop exits only when the stream is exhausted and Import returned an empty
                ' line. A non-empty last line still gets one more pass.
                If sImportLineBuffer = "" Then
                    Exit Do
                End If
            End If
        Loop
        ' Runs once after the loop, whichever exit was taken, before the pending line is returned.
        AddInvoiceAmountOnPayment()
        Return sImportLineBuffer
    End Function

#End Region

End Class
