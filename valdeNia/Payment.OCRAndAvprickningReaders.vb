' Parses two fixed-width bank import formats into the current Payment, with both readers working
' on the shared line buffer sImportLineBuffer and the open file oFile. ReadOCRFile expects the
' buffer to already hold a 30 transaction record. It turns that record and its 31 and 32
' companions into one Invoice, then adds any 49 free-text records that follow. ReadAvprickning
' takes the 26 and 27 payee records and the 01 start record, and hands each invoice body to
' Invoice.Import. Both return the first record they did not consume, so the caller can route it to
' the next reader.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment


    'Temporary string for the buffer

    Private Function ReadOCRFile() As String
        ' Handles one OCR transaction group: a 30 record, an optional 31 and 32 after it, then any
        ' run of 49 records. The loop keeps going only while the buffer holds a 49 record.
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim oClient As Client
        Dim bClientInUse As Boolean
        Dim bFoundClient As Boolean
        Dim bFirstTime As Boolean


        ' Set when the current record is used up, so the record after it must be read before the
        ' loop decides whether to continue.
        Dim bReadNextBefore32 As Boolean

        Dim bFreeTextOn As Boolean
        Dim sBufferValue As String = ""

        bFirstTime = False

        Do While True

            bReadNextBefore32 = False
            bFreeTextOn = False
            bFoundClient = False


            'Select Case of dataposterne
            Select Case Mid(sImportLineBuffer, 7, 2)
                ' The pay code comes from record positions 5-6, and the payment is always a
                ' domestic NOK payment.
                Case "30" 'Transaksjonspost ordinre feeds
                    If bFirstTime Then
                        Exit Do
                    End If
                    sFormatType = "OCR"
                    sPayCode = bbSetPayCode(Mid(sImportLineBuffer, 5, 2), "", sFormatType, True, "", "", BabelFiles.CountryName.Unknown, "", BabelFiles.Bank.No_Bank_Specified)
                    sPayType = "D"
                    ' Positions 16-21 hold the payment date as DDMMYY, and the year is always
                    ' built as 20YY.
                    dDate_Payment = DateSerial(CInt("20" & Mid(sImportLineBuffer, 20, 2)), CInt(Mid(sImportLineBuffer, 18, 2)), CInt(Mid(sImportLineBuffer, 16, 2)))
                    'Set also dDATE_Initiated
                    dDATE_Initiated = dDate_Payment

                    sREF_Own = Mid(sImportLineBuffer, 22, 10)
                    '2.Transaksjonatype 2.1.Transaksjonsbelop
                    sBufferValue = Mid(sImportLineBuffer, 33, 17)
                    ' A minus sign inside the 17-character amount field is replaced by 0 so that
                    ' Val can parse the digits. The amount is then negated, so "0000000000-012500"
                    ' gives -12500.
                    If InStr(1, sBufferValue, "-") Then
                        sBufferValue = Replace(sBufferValue, "-", "0")
                        nMON_InvoiceAmount = Val(sBufferValue) * -1
                    Else
                        nMON_InvoiceAmount = Val(sBufferValue)
                    End If

                    ' A minus in position 32, just before the amount field, also makes the amount
                    ' negative. The value is re-read from the already cleaned buffer, so a minus
                    ' in both places still gives a negative amount and never a double negation.
                    If Mid(sImportLineBuffer, 32, 1) = "-" Then
                        nMON_InvoiceAmount = Val(sBufferValue) * -1
                    End If

                    nMON_TransferredAmount = nMON_InvoiceAmount
                    nMON_AccountAmount = nMON_InvoiceAmount
                    nMON_OriginallyPaidAmount = nMON_InvoiceAmount

                    sMON_TransferCurrency = "NOK"
                    sMON_InvoiceCurrency = "NOK"
                    sMON_AccountCurrency = "NOK"
                    sMON_OriginallyPaidCurrency = "NOK"
                    ' Both exchange rates are fixed at 100 because all four currencies are NOK.
                    nMON_AccountExchRate = 100
                    nMON_LocalExchRate = 100

                    bAmountSetTransferred = True
                    bAmountSetInvoice = True

                    oInvoice = oInvoices.Add("")
                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                    oInvoice.MON_InvoiceAmount = CDbl(Trim(CStr(nMON_TransferredAmount)))
                    oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                    oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                    oInvoice.ImportFormat = iImportFormat
                    ' Positions 50-74 are trimmed and used as the invoice's Unique_Id. The client
                    ' lookup further down matches against this value.
                    oInvoice.Unique_Id = Trim(Mid(sImportLineBuffer, 50, 25))

                    ' Only for this special cargo mode is a two-character status taken from
                    ' positions 79-80. "00" is treated as no status.
                    If UCase(oCargo.Special) = "TORVILORRETURINNBET" Then
                        sStatusText = Mid(sImportLineBuffer, 79, 2)
                        If sStatusText = "00" Then
                            sStatusText = ""
                        End If
                    End If

                    'Read until a new 30 post or a 88
                    sImportLineBuffer = ReadOCRRecord(oFile)

                    '31 recordet
                    If Mid(sImportLineBuffer, 7, 2) = "31" Then

                        ' Mid returns an empty string only when the record is shorter than 26
                        ' characters. In that case positions 16-25 become the first bank
                        ' reference; otherwise they become the second one.
                        sREF_Bank1 = Mid(sImportLineBuffer, 26, 9)
                        If Len(sREF_Bank1) = 0 Then
                            sREF_Bank1 = Mid(sImportLineBuffer, 16, 10)
                        Else
                            sREF_Bank2 = Mid(sImportLineBuffer, 16, 10)
                        End If

                        oInvoice.REF_Bank = sREF_Bank1

                        sExtraD5 = Mid(sImportLineBuffer, 35, 7)
                        ' The value date (DDMMYY at positions 42-47) is set only when the field is
                        ' neither all zeros nor blank, so dDATE_Value keeps its previous value
                        ' otherwise.
                        If Mid(sImportLineBuffer, 42, 6) <> "000000" And Not EmptyString(Mid(sImportLineBuffer, 42, 6)) Then
                            'Check that it isn't an empty string
                            dDATE_Value = DateSerial(CInt("20" & Mid(sImportLineBuffer, 46, 2)), CInt(Mid(sImportLineBuffer, 44, 2)), CInt(Mid(sImportLineBuffer, 42, 2)))
                        End If
                        sE_Account = Mid(sImportLineBuffer, 48, 11)
                        bReadNextBefore32 = True
                        bFreeTextOn = False
                        ' Only a 31 record turns on the client lookup after the Select block.
                        bFoundClient = True
                    Else
                        'NOT FOUND
                    End If

                    'Read until a new 30 post or a 88
                    sImportLineBuffer = ReadOCRRecord(oFile)

                    bReadNextBefore32 = False
                    '32 recordet
                    If Mid(sImportLineBuffer, 7, 2) = "32" Then
                        ' The 32 text fills the first empty slot in order: first the KID, then a
                        ' receiver account made only of zeros, and otherwise it becomes a
                        ' free-text line.
                        If EmptyString((oInvoice.Unique_Id)) Then
                            oInvoice.Unique_Id = Trim(Mid(sImportLineBuffer, 16, 40))
                        ElseIf EmptyString(Replace(sE_Account, "0", "")) Then
                            sE_Account = Trim(Mid(sImportLineBuffer, 16, 40))
                        Else
                            oFreeText = oInvoice.Freetexts.Add("")
                            oFreeText.Text = Trim(Mid(sImportLineBuffer, 16, 40))
                        End If
                        bReadNextBefore32 = True
                    End If


                ' Adds 40 untrimmed characters from position 21 to the invoice created by the
                ' preceding 30 record. It relies on a 30 record having come earlier in the same
                ' call.
                Case "49"
                    oFreeText = oInvoice.Freetexts.Add("")
                    oFreeText.Text = Mid(sImportLineBuffer, 21, 40)
                    bReadNextBefore32 = True
                Case "88" 'End record
                    Exit Do

                Case Else
                    ' Any unknown record type is passed to the import error handler with code
                    ' 10010-011.
                    BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-011", "", "", "", 0)

            End Select


            ' This runs only when a 31 record was read, and only matters for file setups with
            ' NotSplitOnAccount. It picks the client whose KID rule matches this invoice.
            If bFoundClient Then
                If bProfileInUse Then

                    'We have to find iFilenameOut_ID (maybe something we can use later)
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)

                    If oProfile.FileSetups(iFilenameOut_ID).NotSplitOnAccount Then
                        bClientInUse = False
                        For Each oClient In oProfile.FileSetups(iFilenameOut_ID).Clients
                            ' A KIDStart of -1 means the match is by KID length alone. For
                            ' example, a KIDLength of 7 matches any trimmed KID that is exactly 7
                            ' characters long.
                            If oClient.KIDStart = -1 Then
                                If oClient.KIDLength > 0 Then
                                    If Len(Trim(oInvoice.Unique_Id)) = oClient.KIDLength Then
                                        sVB_ClientNo = oClient.ClientNo
                                        bClientInUse = True
                                        Exit For
                                    End If
                                End If
                            Else
                                ' When KIDValue starts with "=", the KID slice must equal the
                                ' client number. For example, KID "4711001234" with KIDStart 1 and
                                ' KIDLength 4 gives "4711", which is compared to ClientNo.
                                If Left(oClient.KIDValue, 1) = "=" Then
                                    If oClient.ClientNo = Mid(Trim(oInvoice.Unique_Id), oClient.KIDStart, oClient.KIDLength) Then
                                        sVB_ClientNo = oClient.ClientNo
                                        bClientInUse = True
                                        Exit For
                                    End If
                                End If
                            End If
                        Next oClient
                        ' If no client rule matched, the payment gets status 101, the cargo is
                        ' flagged as having rejects, and the client number is set to "NOT FOUND".
                        If Not bClientInUse Then
                            sStatusCode = "101"
                            oCargo.RejectsExists = True
                            sVB_ClientNo = "NOT FOUND"
                        End If
                    End If
                End If
            End If


            ' The end-of-stream check comes before the look-ahead read, so the last record in the
            ' file ends the loop without another read.
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            If bReadNextBefore32 Then
                'Read until a new 30 post or a 88
                sImportLineBuffer = ReadOCRRecord(oFile)

            End If

            If bFreeTextOn Then 'Free text

            Else
                ' The loop continues only into a 49 record. Any other record is left in the buffer
                ' for the caller.
                If Mid(sImportLineBuffer, 7, 2) <> "49" Then
                    Exit Do
                End If
            End If
        Loop

        ReadOCRFile = sImportLineBuffer


    End Function
    ''' <summary>
    ''' Reads one payee block. It expects the 26 and 27 records before the 01 start record, because
    ''' the 01 record checks its account against the sE_Account set by the 26 record.
    ''' </summary>
    Private Function ReadAvprickning() As String
        'This is in a way a copy of ReadFilexxx
        'The main difference is that if LN-record is found, BBFreetext is expected
        ' to be found, maximum only one LO
        Dim oInvoice As Invoice
        ' This becomes True once an invoice has been imported. After that, a 26 or 27 record ends
        ' this payment, and a further 01 record starts another invoice.
        Dim bFirstAvrickning As Boolean
        Dim bReadFreeText As Boolean
        Dim bFreeText As Boolean
        Dim bCheckAccount As Boolean
        Dim iCounter As Integer
        bFirstAvrickning = False

        Do While True

            bFreeText = False
            bReadFreeText = False
            bCheckAccount = False
            'Select Case of dataposterne
            Select Case Mid(sImportLineBuffer, 1, 2)
                Case "01" 'Start record
                    If bFirstAvrickning Then
                        bFreeText = False
                        bReadFreeText = True
                        bCheckAccount = False
                    Else
                        ' sE_Account was stored without leading zeros, so it is padded back to 10
                        ' digits to compare it with positions 13-22. A mismatch raises error 11017
                        ' and stops the import.
                        If PadLeft(sE_Account, 10, "0") <> Mid(sImportLineBuffer, 13, 10) Then
                            Err.Raise(11017, "ReadAvprickning", LRS(11017, sImportLineBuffer, oCargo.FilenameIn, Nothing))
                            ' "Non matching between 01-record's account number and the payment account.%0%0Record:  %1%0%0Import file: %2");
                        End If
                        sI_Account = Mid(sImportLineBuffer, 3, 10)
                        ' Up to 10 leading zeros are removed, so "0000012345" becomes "12345", and
                        ' an all-zero field becomes empty.
                        For iCounter = 1 To 10
                            If Left(sI_Account, 1) = "0" Then
                                sI_Account = Mid(sI_Account, 2)
                            Else
                                Exit For
                            End If
                        Next iCounter
                        If sI_Account <> oCargo.I_Account Then
                            Err.Raise(11017, "ReadAvprickning", LRS(11017, sImportLineBuffer, oCargo.FilenameIn, Nothing))
                            ' "Non matching between 01-record's account number and the payment account.%0%0Record:  %1%0%0Import file: %2");

                        End If

                        ' Unlike the OCR format, this date is read as YYMMDD from positions 23-28.
                        dDate_Payment = DateSerial(CInt("20" & Mid(sImportLineBuffer, 23, 2)), CInt(Mid(sImportLineBuffer, 25, 2)), CInt(Mid(sImportLineBuffer, 27, 2)))
                        dDATE_Value = dDate_Payment

                        sFormatType = "Avprickning"
                        sPayCode = oCargo.PayCode
                        sMON_TransferCurrency = oCargo.MONCurrency
                        sMON_InvoiceCurrency = oCargo.MONCurrency
                        sMON_AccountCurrency = oCargo.MONCurrency
                        sMON_OriginallyPaidCurrency = oCargo.MONCurrency
                        ' A "1" in position 67 marks the payment as cancelled. Other values leave
                        ' bCancel unchanged.
                        If Mid(sImportLineBuffer, 67, 1) = "1" Then
                            bCancel = True
                        End If
                        sREF_Bank1 = Trim(Mid(sImportLineBuffer, 69, 12))

                        bFreeText = False
                        bReadFreeText = True
                        bCheckAccount = True
                    End If

                Case "26" 'Kreditornummer i miderel
                    If bFirstAvrickning Then
                        Exit Do
                    End If

                    ' The receiver account is stored without leading zeros, in the same way as the
                    ' payer account in the 01 record.
                    sE_Account = Mid(sImportLineBuffer, 3, 10)
                    For iCounter = 1 To 10
                        If Left(sE_Account, 1) = "0" Then
                            sE_Account = Mid(sE_Account, 2)
                        Else
                            Exit For
                        End If
                    Next iCounter
                    sE_Name = Trim(Mid(sImportLineBuffer, 13, 35))
                    sE_Adr3 = Trim(Mid(sImportLineBuffer, 48, 33))

                    bFreeText = True
                    bReadFreeText = False
                    bCheckAccount = True

                Case "27" 'Addresse for mottaker
                    If bFirstAvrickning Then
                        Exit Do
                    End If

                    ' The address record must belong to the same receiver as the 26 record before
                    ' it. Otherwise error 11017 is raised.
                    If PadLeft(sE_Account, 10, "0") <> Mid(sImportLineBuffer, 3, 10) Then
                        Err.Raise(11017, "ReadAvprickning", LRS(11017, sImportLineBuffer, oCargo.FilenameIn, Nothing))
                    End If

                    sE_Adr1 = Trim(Mid(sImportLineBuffer, 13, 35))
                    sE_Zip = Trim(Mid(sImportLineBuffer, 48, 5))
                    ' The city field is left untrimmed, unlike the other address fields.
                    sE_City = Mid(sImportLineBuffer, 53, 20)

                    bFreeText = True
                    bReadFreeText = False

                Case "29" 'Fritekst
                    ' A 29 record ends the payment and stays in the buffer for the caller.
                    Exit Do

                Case Else
                    BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-011", "", "", "", 0)
            End Select

            If bCheckAccount Then
                If bProfileInUse Then
                    'We have to find iFilenameOut_ID (maybe something we can use later)
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            ' This check comes before any read, so the record just handled is the last one
            ' processed.
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            ' After a 26 or 27 record, the next record is read through the Leverantorsbetalningar
            ' record reader.
            If bFreeText Then
                'Call Child class
                sImportLineBuffer = ReadLeverantorsbetalningarRecord(oFile, "")
            End If

            ' Invoice.Import consumes the invoice's records from the current buffer and returns
            ' the next unconsumed record, which the loop then examines.
            If bReadFreeText Then 'Free text
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.REF_Bank = sREF_Bank1
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                bFirstAvrickning = True
            End If

        Loop

        ' The payment amount is built from the sum of the imported invoices. It is then copied to
        ' the transferred, account and originally paid amounts, so all four amounts are equal.
        AddInvoiceAmountOnPayment()
        bAmountSetInvoice = True
        nMON_TransferredAmount = nMON_InvoiceAmount
        bAmountSetTransferred = True
        nMON_AccountAmount = nMON_InvoiceAmount
        nMON_OriginallyPaidAmount = nMON_InvoiceAmount

        ReadAvprickning = sImportLineBuffer

    End Function
End Class
