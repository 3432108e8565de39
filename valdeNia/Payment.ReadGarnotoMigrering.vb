Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment

    ''' <summary>
    ''' Returns the line that stopped the loop. This is the next payment's P line, or an empty or
    ''' null string at end of input. The caller must have loaded the first line of the payment into
    ''' sImportLineBuffer before calling.
    ''' </summary>
    Private Function ReadGarnoto_Migrering() As String
        ' Fields are split on ";" and y is the empty string passed as xDelim's last argument on
        ' every call.
        Dim x As String = ";"
        Dim y As String = ""
        Dim sTxt As String
        Dim bEndOfPayment As Boolean
        Dim bParseInvoice As Boolean
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim bParseSE As Boolean
        Dim bParseSI As Boolean
        Dim bFnS As Boolean = False
        Dim bPaymentLineRead As Boolean
        Dim nCounter As Integer

        ' bCancel is a class field, so it is reset here. This stops a value from a previous call
        ' from surviving if no P line is parsed.
        bParseSI = False
        bFnS = False
        bCancel = False
        bParseInvoice = False
        bEndOfPayment = False
        bParseSE = False
        Do While True

            Select Case xDelim(sImportLineBuffer, x, 1, y)
                Case "P" '--------------- Payment level ------------------------------
                    ' A P line that comes after this payment's own P line starts the next payment. The loop ends
                    ' without reading further, so that line stays in the buffer and is returned to
                    ' the caller.
                    If bParseSE Or bParseSI Then
                        Exit Do
                    End If
                    ' Marks that this payment's own P line has been consumed. A second P line then
                    ' ends the loop at the check above.
                    bParseSE = True
                    sFormatType = "Garnoto Migrering"
                    sPayment_ID = xDelim(sImportLineBuffer, x, 2, y).Trim
                    If xDelim(sImportLineBuffer, x, 3, y).Trim.ToUpper = "TRUE" Then
                        bCancel = True
                    Else
                        bCancel = False
                    End If
                    sTxt = xDelim(sImportLineBuffer, x, 4, y).Trim
                    dDate_Payment = StringToDate(sTxt)
                    ' CDbl parses with the current culture and throws on an empty or non-numeric
                    ' field. Every amount and rate field in the P line must therefore hold a
                    ' number.
                    nMON_TransferredAmount = CDbl(xDelim(sImportLineBuffer, x, 5, y).Trim)
                    sMON_TransferCurrency = xDelim(sImportLineBuffer, x, 6, y).Trim
                    nMON_OriginallyPaidAmount = CDbl(xDelim(sImportLineBuffer, x, 7, y).Trim)
                    sMON_OriginallyPaidCurrency = xDelim(sImportLineBuffer, x, 8, y).Trim
                    sREF_Own = xDelim(sImportLineBuffer, x, 9, y).Trim
                    sREF_Bank1 = xDelim(sImportLineBuffer, x, 10, y).Trim
                    sREF_Bank2 = xDelim(sImportLineBuffer, x, 11, y).Trim
                    sE_Account = xDelim(sImportLineBuffer, x, 12, y).Trim
                    sE_AccountPrefix = xDelim(sImportLineBuffer, x, 13, y).Trim
                    sE_AccountSuffix = xDelim(sImportLineBuffer, x, 14, y).Trim
                    sE_Name = xDelim(sImportLineBuffer, x, 15, y).Trim
                    sE_Adr1 = xDelim(sImportLineBuffer, x, 16, y).Trim
                    sE_Adr2 = xDelim(sImportLineBuffer, x, 17, y).Trim
                    sE_Adr3 = xDelim(sImportLineBuffer, x, 18, y).Trim
                    sE_Zip = xDelim(sImportLineBuffer, x, 19, y).Trim
                    sE_City = xDelim(sImportLineBuffer, x, 20, y).Trim
                    sE_CountryCode = xDelim(sImportLineBuffer, x, 21, y).Trim
                    dDATE_Value = StringToDate(xDelim(sImportLineBuffer, x, 22, y).Trim)
                    If xDelim(sImportLineBuffer, x, 23, y).Trim.ToUpper = "TRUE" Then
                        bPriority = True
                    Else
                        bPriority = False
                    End If
                    sText_E_Statement = xDelim(sImportLineBuffer, x, 24, y).Trim
                    sText_I_Statement = xDelim(sImportLineBuffer, x, 25, y).Trim
                    sTxt = xDelim(sImportLineBuffer, x, 26, y).Trim.ToUpper
                    Select Case sTxt
                        Case "NOCHEQUE"
                            ' Any value other than the three known texts, including an empty
                            ' field, falls back to noCheque, the same as "NOCHEQUE".
                            eCheque = BabelFiles.ChequeType.noCheque
                        Case "SENDTOPAYER"
                            eCheque = BabelFiles.ChequeType.SendToPayer
                        Case "SENDTORECEIVER"
                            eCheque = BabelFiles.ChequeType.SendToReceiver
                        Case Else
                            eCheque = BabelFiles.ChequeType.noCheque
                    End Select
                    If xDelim(sImportLineBuffer, x, 27, y).Trim.ToUpper = "TRUE" Then
                        bToOwnAccount = True
                    Else
                        bToOwnAccount = False
                    End If
                    sPayCode = xDelim(sImportLineBuffer, x, 28, y).Trim
                    ' Field 28 is read but always replaced, so every migrated payment gets pay
                    ' code "510" whatever the file says.
                    sPayCode = "510"
                    sPayType = xDelim(sImportLineBuffer, x, 29, y).Trim
                    sI_Account = xDelim(sImportLineBuffer, x, 30, y).Trim
                    sI_Name = xDelim(sImportLineBuffer, x, 31, y).Trim
                    sI_Adr1 = xDelim(sImportLineBuffer, x, 32, y).Trim
                    sI_Adr2 = xDelim(sImportLineBuffer, x, 33, y).Trim
                    sI_Adr3 = xDelim(sImportLineBuffer, x, 34, y).Trim
                    sI_Zip = xDelim(sImportLineBuffer, x, 35, y).Trim
                    sI_City = xDelim(sImportLineBuffer, x, 36, y).Trim
                    sI_CountryCode = xDelim(sImportLineBuffer, x, 37, y).Trim
                    If xDelim(sImportLineBuffer, x, 38, y).Trim.ToUpper = "TRUE" Then
                        bStructured = True
                    Else
                        bStructured = False
                    End If
                    sExtraD1 = xDelim(sImportLineBuffer, x, 39, y).Trim
                    sExtraD2 = xDelim(sImportLineBuffer, x, 40, y).Trim
                    sExtraD3 = xDelim(sImportLineBuffer, x, 41, y).Trim
                    sExtraD4 = xDelim(sImportLineBuffer, x, 42, y).Trim


                    sExtraD5 = xDelim(sImportLineBuffer, x, 43, y).Trim
                    ' Fields 44 to 61 are parsed in fixed positions. Inserting or removing a
                    ' column in the file shifts every later field, so these indexes must change
                    ' together.
                    nMON_LocalAmount = CDbl(xDelim(sImportLineBuffer, x, 44, y).Trim)
                    sMON_LocalCurrency = xDelim(sImportLineBuffer, x, 45, y).Trim
                    nMON_AccountAmount = CDbl(xDelim(sImportLineBuffer, x, 46, y).Trim)
                    sMON_AccountCurrency = xDelim(sImportLineBuffer, x, 47, y).Trim
                    nMON_InvoiceAmount = CDbl(xDelim(sImportLineBuffer, x, 48, y).Trim)
                    sMON_InvoiceCurrency = xDelim(sImportLineBuffer, x, 49, y).Trim
                    nMON_EuroAmount = CDbl(xDelim(sImportLineBuffer, x, 50, y).Trim)
                    nMON_AccountExchRate = CDbl(xDelim(sImportLineBuffer, x, 51, y).Trim)
                    nMON_LocalExchRate = CDbl(xDelim(sImportLineBuffer, x, 52, y).Trim)
                    If xDelim(sImportLineBuffer, x, 53, y).Trim.ToUpper = "TRUE" Then
                        bMON_LocalExchRateSet = True
                    Else
                        bMON_LocalExchRateSet = False
                    End If
                    nMON_EuroExchRate = CDbl(xDelim(sImportLineBuffer, x, 54, y).Trim)
                    nMON_ChargesAmount = CDbl(xDelim(sImportLineBuffer, x, 55, y).Trim)
                    sMON_ChargesCurrency = xDelim(sImportLineBuffer, x, 56, y).Trim
                    If xDelim(sImportLineBuffer, x, 57, y).Trim.ToUpper = "TRUE" Then
                        bMON_ChargeMeDomestic = True
                    Else
                        bMON_ChargeMeDomestic = False
                    End If
                    If xDelim(sImportLineBuffer, x, 58, y).Trim.ToUpper = "TRUE" Then
                        bMON_ChargeMeAbroad = True
                    Else
                        bMON_ChargeMeAbroad = False
                    End If
                    nERA_ExchRateAgreed = CDbl(xDelim(sImportLineBuffer, x, 59, y).Trim)
                    sERA_DealMadeWith = xDelim(sImportLineBuffer, x, 60, y).Trim
                    nFRW_ForwardContractRate = CDbl(xDelim(sImportLineBuffer, x, 61, y).Trim)
                    sFRW_ForwardContractNo = xDelim(sImportLineBuffer, x, 62, y).Trim
                    sNOTI_NotificationMessageToBank = xDelim(sImportLineBuffer, x, 63, y).Trim
                    sNOTI_NotificationType = xDelim(sImportLineBuffer, x, 64, y).Trim
                    ' The field is converted to Integer and then to Short, so it must be numeric
                    ' and lie within -32768 to 32767. Otherwise the conversion throws.
                    iNOTI_NotificationParty = CShort(CInt(xDelim(sImportLineBuffer, x, 65, y).Trim))
                    sNOTI_NotificationAttention = xDelim(sImportLineBuffer, x, 66, y).Trim
                    sNOTI_NotificationIdent = xDelim(sImportLineBuffer, x, 67, y).Trim
                    sBANK_SWIFTCode = xDelim(sImportLineBuffer, x, 68, y).Trim
                    sBANK_BranchNo = xDelim(sImportLineBuffer, x, 69, y).Trim
                    sBANK_Name = xDelim(sImportLineBuffer, x, 70, y).Trim
                    sBANK_Adr1 = xDelim(sImportLineBuffer, x, 71, y).Trim
                    sBANK_Adr2 = xDelim(sImportLineBuffer, x, 72, y).Trim
                    sBANK_Adr3 = xDelim(sImportLineBuffer, x, 73, y).Trim
                    sBANK_CountryCode = xDelim(sImportLineBuffer, x, 74, y).Trim
                    sBANK_SWIFTCodeCorrBank = xDelim(sImportLineBuffer, x, 75, y).Trim
                    sExtraI1 = xDelim(sImportLineBuffer, x, 76, y).Trim
                    sExtraI2 = xDelim(sImportLineBuffer, x, 77, y).Trim
                    sExtraI3 = xDelim(sImportLineBuffer, x, 78, y).Trim
                    sUltimateI_Name = xDelim(sImportLineBuffer, x, 79, y).Trim
                    sUltimateI_Adr1 = xDelim(sImportLineBuffer, x, 80, y).Trim
                    sUltimateI_Adr2 = xDelim(sImportLineBuffer, x, 81, y).Trim
                    sUltimateI_Adr3 = xDelim(sImportLineBuffer, x, 82, y).Trim
                    sUltimateI_Zip = xDelim(sImportLineBuffer, x, 83, y).Trim
                    sUltimateI_City = xDelim(sImportLineBuffer, x, 84, y).Trim
                    sUltimateI_CountryCode = xDelim(sImportLineBuffer, x, 85, y).Trim
                    sUltimateE_Name = xDelim(sImportLineBuffer, x, 86, y).Trim
                    sUltimateE_Adr1 = xDelim(sImportLineBuffer, x, 87, y).Trim
                    sUltimateE_Adr2 = xDelim(sImportLineBuffer, x, 88, y).Trim
                    sUltimateE_Adr3 = xDelim(sImportLineBuffer, x, 89, y).Trim
                    sUltimateE_Zip = xDelim(sImportLineBuffer, x, 90, y).Trim
                    sUltimateE_City = xDelim(sImportLineBuffer, x, 91, y).Trim
                    sUltimateE_CountryCode = xDelim(sImportLineBuffer, x, 92, y).Trim
                    sVoucherNo = xDelim(sImportLineBuffer, x, 93, y).Trim
                    sVoucherType = xDelim(sImportLineBuffer, x, 94, y).Trim
                    ' Matching and user fields are cleared rather than read, so imported payments
                    ' start unmatched.
                    sMATCH_MatchingIDAgainstObservationAccount = ""
                    sUserID = ""
                    sMATCH_HowMatched = ""
                    ' A P line is fully consumed here, so the next file line must be read at the
                    ' bottom of the loop.
                    bEndOfPayment = True
                    bParseInvoice = False
                Case "F" '--------------- StructuredInvoice ------------------------------
                    If Invoices.Count = 0 Then
                        oInvoice = oInvoices.Add()
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile
                        oInvoice.ImportFormat = iImportFormat
                        bFnS = True
                    End If
                    sTxt = ""
                    ' Free-text fields start at field 2, because the counter is incremented before
                    ' each read.
                    nCounter = 1
                    Do
                        nCounter = nCounter + 1
                        sTxt = xDelim(sImportLineBuffer, x, nCounter, y)
                        ' Collection stops at the first empty field, so later fields are dropped.
                        ' For example, "F;abc;def;;ghi" yields two free texts, "abc" and "def".
                        If EmptyString(sTxt) Then Exit Do
                        oFreeText = oInvoice.Freetexts.Add()
                        oFreeText.Qualifier = 1
                        oFreeText.Text = sTxt
                    Loop
                    bEndOfPayment = True
                    bParseInvoice = False
                Case "I"
                    '--------------- InvoiceExtension ------------------------------
                    bEndOfPayment = False
                    bParseInvoice = True
            End Select
            If bParseInvoice Then
                If Not bFnS Then
                    oInvoice = oInvoices.Add
                    oInvoice.VB_Profile = oProfile
                    oInvoice.ImportFormat = iImportFormat
                Else
                    bFnS = False
                End If
                oInvoice.objFile = oFile
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                ' bParseSI marks that invoice data has been read. A later P line must then belong
                ' to the next payment.
                bParseSI = True
                bParseInvoice = False
            End If
            ' Once a P line has been parsed, the account lookup runs on every later pass of the
            ' loop. iFilenameOut_ID therefore reflects the last call, using I_Account and
            ' sREF_Own.
            If bParseSE Then
                If bProfileInUse Then
                    ' Find spesific account for Profile
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile)
                End If
            End If
            If bEndOfPayment Then
                ' The next line is read only after a P or F line has been consumed. At end of
                ' stream, the buffer is set to null, so the caller receives an empty result.
                If Not oFile.AtEndOfStream Then
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile)
                Else
                    sImportLineBuffer = vbNullString
                    Exit Do
                End If
            End If
            ' An empty line from Import or from the reader also ends the payment.
            If EmptyString(sImportLineBuffer) Then
                Exit Do
            End If

        Loop


        ' Added 06.05.2019
        ' total sum invoices
        nMON_InvoiceAmount = 0
        ' The invoice total is rebuilt from the imported invoices, replacing field 48 of the P
        ' line. For example, invoices of 100 and 250.50 give 350.50, and with no invoices the
        ' result is 0.
        For Each oInvoice In Invoices
            nMON_InvoiceAmount = nMON_InvoiceAmount + oInvoice.MON_InvoiceAmount
        Next
        ' Have decided to overwrite whatever may be in Migrering-record as TransferredAmount
        nMON_TransferredAmount = nMON_InvoiceAmount


        ' Returning the buffer hands the line that stopped the loop to the caller. Normally this
        ' is the next payment's P line, which must not be read again.
        ReadGarnoto_Migrering = sImportLineBuffer

    End Function


End Class
