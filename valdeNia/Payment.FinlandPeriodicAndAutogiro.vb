' Parses three fixed-width bank import layouts into the fields of the current Payment and its
' invoices. All three readers work on the shared sImportLineBuffer. It holds the current line on
' entry, and they return the line that should be examined next. The Finnish periodic reader takes
' payment data from a "1" record and lets Invoice.Import consume the detail lines that follow,
' with amounts in EUR. The two Autogiro readers handle one record per call, chosen by its type
' code, and use NOK. When a profile is active they match a client number cut from the invoice's
' Unique_Id against the profile's clients.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.IO

Partial Public Class Payment
	'Local variables to hold property value(s)
	
    'Other variables


    Private Function ReadPeriodiskaBetalningarFinland() As String
        ' Reads one payment. The "1" record supplies the payment fields, Invoice.Import consumes
        ' the detail lines after it, and the loop stops at the next "1" record, at a "9" record or
        ' at end of stream.
        Dim oInvoice As Invoice
        Dim bLastRecordRead As Boolean
        Dim bInvoiceRecordExists As Boolean
        Dim bReadNextRecord As Boolean
        Dim bFoundInvoiceRecord As Boolean
        bLastRecordRead = False
        bReadNextRecord = True
        bFoundInvoiceRecord = False
        Do While True
            bInvoiceRecordExists = False
            bLastRecordRead = False
            Select Case Left$(sImportLineBuffer, 1)
                Case "1" 'New Invoice record
                    ' A second "1" record means the current payment is complete. The line stays in
                    ' the buffer, so it becomes the returned next record for the caller's next
                    ' call.
                    If bFoundInvoiceRecord = True Then
                        Exit Do 'Read next Payment:in ReadFile (BabelFiles)
                    End If
                    I_Account = oCargo.I_Account
                    ' The six characters at positions 2–7 are prefixed with "20" before
                    ' StringToDate converts them. E_Account, REF_Own, the pay code and E_Name then
                    ' come from the fixed columns 10–23, 24–32, 33–34 and 46–64.
                    dDate_Payment = StringToDate("20" & Mid$(sImportLineBuffer, 2, 6))
                    sE_Account = Mid$(sImportLineBuffer, 10, 14)
                    sREF_Own = Mid$(sImportLineBuffer, 24, 9)
                    sPayCode = bbSetPayCode(Mid$(sImportLineBuffer, 33, 2), "M", "PERIODISKABETALNINGAR", True, "", "", BabelFiles.CountryName.Unknown, "", BabelFiles.Bank.No_Bank_Specified)
                    sE_Name = Mid$(sImportLineBuffer, 46, 19)
                    ' The three currency fields are fixed at EUR rather than read from the record.
                    sMON_TransferCurrency = "EUR"
                    sMON_InvoiceCurrency = "EUR"
                    sMON_AccountCurrency = "EUR"
                    sFormatType = "PeriodiskaBetalningarFinland"
                    sPayType = "S"
                    bInvoiceRecordExists = True

                ' The "9" trailer is not consumed, so it is the line this function returns.
                Case "9" 'End of file
                    bLastRecordRead = False
                    bInvoiceRecordExists = False
                    Exit Do

                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007", "", "", "", 0)

            End Select
            ' End of stream is tested before the invoice import, so a "1" record with no line
            ' after it ends the loop here.
            If oFile.AtEndOfStream Then Exit Do


            ' bReadNextRecord is never cleared in this function, so with an active profile the
            ' output file index is recomputed on each pass from I_Account (copied from oCargo on
            ' the "1" record) and REF_Own.
            If bReadNextRecord Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bInvoiceRecordExists = True Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.VB_Profile = oProfile
                ' Invoice.Import reads onward from oFile and returns the first line it does not
                ' consume. That line drives the Select on the next pass.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                bFoundInvoiceRecord = True
            End If
            ' Once an invoice has been imported, end of stream ends the payment even though the
            ' returned line has not been examined.
            If bFoundInvoiceRecord = True And oFile.AtEndOfStream Then Exit Do

        Loop
        ' Runs after every exit from the loop, so the payment amount covers all invoices added in
        ' this call.
        AddInvoiceAmountOnPayment()
        ReadPeriodiskaBetalningarFinland = sImportLineBuffer 'NB!! Returns next record

    End Function
    ''' <summary>
    ''' Handles exactly one Autogiro record per call, chosen by the type code in positions 7–8.
    ''' bInvoiceRecordExists is cleared at the top of each pass and never set, so the loop always
    ''' exits after its first pass. A "30" record also consumes the "31" record that follows it.
    ''' "30", "40" and "41" advance the buffer before returning unless the stream has ended, while
    ''' "49" and "88" return the same line they started with.
    ''' </summary>
    Private Function ReadAutogiroFile() As String
        Dim oInvoice As Invoice
        Dim bLastRecordRead As Boolean
        Dim bInvoiceRecordExists As Boolean
        Dim bReadNextRecord As Boolean
        Dim bFoundInvoiceRecord As Boolean
        Dim bFoundClientNo As Boolean
        Dim oClient As Client
        Dim bProfileMatchFound As Boolean
        Dim oFreeText As Freetext
        bFoundInvoiceRecord = False
        Do While True
            bReadNextRecord = False
            bInvoiceRecordExists = False
            bLastRecordRead = False
            bProfileMatchFound = False
            bFoundClientNo = False
            Select Case Mid(sImportLineBuffer, 7, 2)
                Case "30"
                    'sjekk om records 30 og 40 tilhører samme betaling
                    If bFoundInvoiceRecord = False Then
                        bFoundInvoiceRecord = True
                        sFormatType = "Autogiro"
                        sPayCode = bbSetPayCode(Mid$(sImportLineBuffer, 5, 2), "", sFormatType, True, "", "", BabelFiles.CountryName.Unknown, "", BabelFiles.Bank.No_Bank_Specified)


                        ' The date is stored as day, month and two-digit year in positions 16–21.
                        ' The year gets a "20" prefix, DateSerial builds the date, and that date
                        ' also becomes the value date.
                        dDate_Payment = DateSerial(CInt("20" & Mid$(sImportLineBuffer, 20, 2)), CInt(Mid$(sImportLineBuffer, 18, 2)), CInt(Mid$(sImportLineBuffer, 16, 2)))
                        dDATE_Value = dDate_Payment
                        sREF_Bank1 = Mid$(sImportLineBuffer, 22, 11)
                        sE_Account = Mid$(sImportLineBuffer, 22, 11)

                        ' Val reads the 17-character amount field, ignoring leading spaces and
                        ' stopping at the first non-numeric character, so "00000000000012345"
                        ' gives 12345. The same number becomes the invoice, transferred and
                        ' account amount.
                        nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 33, 17))
                        nMON_TransferredAmount = nMON_InvoiceAmount
                        nMON_AccountAmount = nMON_InvoiceAmount

                        ' Currency is fixed as NOK for this layout. Both exchange-rate fields are
                        ' set to 100, and the amounts are flagged as set.
                        sMON_TransferCurrency = "NOK"
                        sMON_InvoiceCurrency = "NOK"
                        sMON_AccountCurrency = "NOK"
                        nMON_AccountExchRate = 100
                        nMON_LocalExchRate = 100
                        bAmountSetTransferred = True
                        bAmountSetInvoice = True

                        oInvoice = oInvoices.Add("")
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile
                        ' Trim turns the numeric amount into text, which Option Strict Off lets
                        ' the invoice property convert back.
                        oInvoice.MON_InvoiceAmount = Trim(nMON_TransferredAmount)
                        oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                        oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                        oInvoice.ImportFormat = iImportFormat
                        ' Positions 50–74 of the "30" record become the invoice's Unique_Id, which
                        ' the client lookup below cuts the client number from.
                        oInvoice.Unique_Id = Mid$(sImportLineBuffer, 50, 25)

                        ' The "31" record for this "30" record is read at once, so one call
                        ' handles the pair. REF_Own (26–50), REF_Bank and the statement text
                        ' (51–75), and a 10-character E_Name (16–25) come from it, and
                        ' bFoundClientNo triggers the client lookup.
                        sImportLineBuffer = ReadAutogiroRecord(oFile)
                        If Mid$(sImportLineBuffer, 7, 2) = "31" Then
                            sREF_Own = Mid$(sImportLineBuffer, 26, 25)
                            oInvoice.REF_Own = Mid$(sImportLineBuffer, 26, 25)
                            oInvoice.REF_Bank = Mid$(sImportLineBuffer, 51, 25)
                            sText_E_Statement = Mid$(sImportLineBuffer, 51, 25)
                            sE_Name = Mid$(sImportLineBuffer, 16, 10)
                            bReadNextRecord = True
                            bInvoiceRecordExists = False
                            bFoundClientNo = True
                        Else
                            'Wrong format, what to do here???
                        End If
                    Else
                        bLastRecordRead = True
                        bReadNextRecord = False
                    End If

                Case "40"
                    bFoundInvoiceRecord = True
                    ' The "40" record fills name (17–46), a four-character postcode (47–50) and
                    ' city (54–78). Because these are Payment fields, its 30-character name
                    ' replaces the shorter one taken from the "31" record.
                    sE_Name = Mid$(sImportLineBuffer, 17, 30)
                    sE_Zip = Mid$(sImportLineBuffer, 47, 4)
                    sE_City = Mid$(sImportLineBuffer, 54, 25)
                    bReadNextRecord = True
                    bInvoiceRecordExists = False

                Case "41"
                    bFoundInvoiceRecord = True
                    ' The "41" record gives two address lines (17–46, 47–76) and a three-character
                    ' country code (77–79).
                    sE_Adr1 = Mid$(sImportLineBuffer, 17, 30)
                    sE_Adr2 = Mid$(sImportLineBuffer, 47, 30)
                    sE_CountryCode = Mid$(sImportLineBuffer, 77, 3)
                    bReadNextRecord = True
                    bInvoiceRecordExists = False

                ' oInvoice is local and a "49" record is the first record seen in its call, so the
                ' text (positions 21–60) always goes to the last invoice in oInvoices.
                ' bReadNextRecord stays False, so this same line is returned.
                Case "49"
                    bFoundInvoiceRecord = True
                    bReadNextRecord = False
                    bInvoiceRecordExists = False
                    If oInvoice Is Nothing Then
                        oInvoice = oInvoices.Item(oInvoices.Count)
                    End If
                    oFreeText = oInvoice.Freetexts.Add("")
                    oFreeText.Text = Mid$(sImportLineBuffer, 21, 40)

                ' The buffer is not advanced, so the "88" line is what the caller receives.
                Case "88"
                    Exit Do 'Next payment

                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-011", "", "", "", 0)
            End Select
            ' The lookup runs only right after a "30"/"31" pair and only with an active profile.
            ' CheckAccountNo picks the file setup from I_Account and REF_Own, and clients are
            ' searched only when that setup is NotSplitOnAccount.
            If bFoundClientNo Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                    If oProfile.FileSetups(iFilenameOut_ID).NotSplitOnAccount Then
                        bProfileMatchFound = False

                        ' Only clients whose KIDStart is not -1 and whose KIDValue begins with "="
                        ' take part. Their ClientNo must equal the KIDLength characters starting
                        ' at KIDStart of the trimmed Unique_Id. For example, KIDStart 3 and
                        ' KIDLength 4 with Unique_Id "AB1234XYZ" compare ClientNo with "1234", and
                        ' the first match wins.
                        For Each oClient In oProfile.FileSetups(iFilenameOut_ID).Clients
                            If oClient.KIDStart = -1 Then 'Not found Then
                                'Do nothing
                            Else
                                If Left$(oClient.KIDValue, 1) = "=" Then
                                    If oClient.ClientNo = Mid$(Trim(oInvoice.Unique_Id), oClient.KIDStart, oClient.KIDLength) Then
                                        sVB_ClientNo = oClient.ClientNo
                                        bProfileMatchFound = True
                                        Exit For
                                    End If
                                End If
                            End If
                        Next oClient

                        ' With no match, the payment gets status "101", the cargo is flagged as
                        ' holding rejects, and the client number becomes "NOT FOUND".
                        If bProfileMatchFound = False Then
                            ' Keep payment on "I" account
                            sStatusCode = "101"
                            oCargo.RejectsExists = True
                            sVB_ClientNo = "NOT FOUND"
                        End If

                    End If
                End If
            End If
            ' End of stream is tested before the buffer is advanced, so at the end of the file the
            ' record just handled is returned.
            If oFile.AtEndOfStream Then Exit Do


            If bReadNextRecord Then
                sImportLineBuffer = ReadAutogiroRecord(oFile)
            End If
            If bInvoiceRecordExists Then
                'Do nothing, just make sure that the overall Do loop is not exited when bInvoiceRecordExists = True
            Else
                Exit Do
            End If

        Loop
        ReadAutogiroFile = sImportLineBuffer 'NB!! Returns next record

    End Function
    ''' <summary>
    ''' Uses the same one-record-per-call structure as ReadAutogiroFile, but accepts only "30"/"31"
    ''' pairs and "88". Any other type, including "40", "41" and "49", is reported as import error
    ''' "10010-011". It also sets PayType "D", takes REF_Bank2 from positions 9–15 and trims the
    ''' references read from the "31" record.
    ''' </summary>
    Private Function ReadAutogiroEngangs() As String
        Dim oInvoice As Invoice
        Dim bLastRecordRead As Boolean
        Dim bInvoiceRecordExists As Boolean
        Dim bReadNextRecord As Boolean
        Dim bFoundInvoiceRecord As Boolean
        Dim bFoundClientNo As Boolean
        Dim oClient As Client
        Dim bProfileMatchFound As Boolean
        Dim oFreeText As Freetext

        bFoundInvoiceRecord = False
        Do While True
            bReadNextRecord = False
            bInvoiceRecordExists = False
            bLastRecordRead = False
            bProfileMatchFound = False
            bFoundClientNo = False
            Select Case Mid(sImportLineBuffer, 7, 2)
                Case "30"
                    'sjekk om records 30 og 40 tilhører samme betaling
                    If bFoundInvoiceRecord = False Then
                        bFoundInvoiceRecord = True
                        sFormatType = "AutogiroEngangs"
                        sPayType = "D"
                        sPayCode = bbSetPayCode(Mid$(sImportLineBuffer, 5, 2), "", sFormatType, True, "", "", BabelFiles.CountryName.Unknown, "", BabelFiles.Bank.No_Bank_Specified)

                        dDate_Payment = DateSerial(CInt("20" & Mid$(sImportLineBuffer, 20, 2)), CInt(Mid$(sImportLineBuffer, 18, 2)), CInt(Mid$(sImportLineBuffer, 16, 2)))
                        dDATE_Value = dDate_Payment
                        sREF_Bank2 = Mid$(sImportLineBuffer, 9, 7)
                        sREF_Bank1 = Mid$(sImportLineBuffer, 22, 11)
                        sE_Account = Mid$(sImportLineBuffer, 22, 11)

                        nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 33, 17))
                        nMON_TransferredAmount = nMON_InvoiceAmount
                        nMON_AccountAmount = nMON_InvoiceAmount

                        sMON_TransferCurrency = "NOK"
                        sMON_InvoiceCurrency = "NOK"
                        sMON_AccountCurrency = "NOK"
                        nMON_AccountExchRate = 100
                        nMON_LocalExchRate = 100
                        bAmountSetTransferred = True
                        bAmountSetInvoice = True

                        oInvoice = oInvoices.Add("")
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile
                        oInvoice.MON_InvoiceAmount = Trim(nMON_TransferredAmount)
                        oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                        oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                        oInvoice.ImportFormat = iImportFormat
                        oInvoice.Unique_Id = Mid$(sImportLineBuffer, 50, 25)

                        sImportLineBuffer = ReadAutogiroRecord(oFile)
                        If Mid$(sImportLineBuffer, 7, 2) = "31" Then
                            ' The trim means REF_Own reaches CheckAccountNo without padding,
                            ' unlike in ReadAutogiroFile.
                            sREF_Own = Trim$(Mid$(sImportLineBuffer, 26, 25))
                            oInvoice.REF_Own = Trim$(Mid$(sImportLineBuffer, 26, 25))
                            oInvoice.REF_Bank = Trim$(Mid$(sImportLineBuffer, 51, 25))
                            sText_E_Statement = Trim$(Mid$(sImportLineBuffer, 51, 25))
                            sE_Name = Mid$(sImportLineBuffer, 16, 10)
                            bReadNextRecord = True
                            bInvoiceRecordExists = False
                            bFoundClientNo = True
                        Else
                            'Wrong format, what to do here???
                        End If
                    Else
                        bLastRecordRead = True
                        bReadNextRecord = False
                    End If

                Case "88"
                    Exit Do 'Next payment

                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-011", "", "", "", 0)
            End Select
            ' This lookup matches the one in ReadAutogiroFile, including the "101" / "NOT FOUND"
            ' outcome when no client qualifies.
            If bFoundClientNo Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                    If oProfile.FileSetups(iFilenameOut_ID).NotSplitOnAccount Then
                        bProfileMatchFound = False

                        For Each oClient In oProfile.FileSetups(iFilenameOut_ID).Clients
                            If oClient.KIDStart = -1 Then 'Not found Then
                                'Do nothing
                            Else
                                If Left$(oClient.KIDValue, 1) = "=" Then
                                    If oClient.ClientNo = Mid$(Trim(oInvoice.Unique_Id), oClient.KIDStart, oClient.KIDLength) Then
                                        sVB_ClientNo = oClient.ClientNo
                                        bProfileMatchFound = True
                                        Exit For
                                    End If
                                End If
                            End If
                        Next oClient

                        If bProfileMatchFound = False Then
                            ' Keep payment on "I" account
                            sStatusCode = "101"
                            oCargo.RejectsExists = True
                            sVB_ClientNo = "NOT FOUND"
                        End If

                    End If
                End If
            End If
            If oFile.AtEndOfStream Then Exit Do


            If bReadNextRecord Then
                sImportLineBuffer = ReadAutogiroRecord(oFile)
            End If
            If bInvoiceRecordExists Then
                'Do nothing, just make sure that the overall Do loop is not exited when bInvoiceRecordExists = True
            Else
                ' bInvoiceRecordExists is never set True here, so this exit is always taken after
                ' the first pass.
                Exit Do
            End If

        Loop
        ReadAutogiroEngangs = sImportLineBuffer 'NB!! Returns next record

    End Function

End Class
