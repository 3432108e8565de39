' Builds a PAYMUL payment interchange for the DnBNOR INPS channel from every loaded BabelFile and
' writes it segment by segment through the class's Write helpers. A first pass sets each payment
' to domestic "D" or international "I", judged against the SWIFT address of its debit account. A
' second pass writes one UNB header, one UNH message per BabelFile and a single closing UNZ.
' Inside each batch, GroupPayments marks the payments that share a LIN group: the first marked
' payment writes the LIN-level segments and every marked payment adds its own SEQ-level segments.
' Counters, separators and the oBabelFile, oBatch and oPayment loop variables are class-level, and
' most Write helpers receive no payment argument; for the RALNOFEN special, a reference sequence
' is read from and written back to the first file's profile.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class CAppAdmExport

    ''' <summary>
    ''' sCompanyNo becomes the UNB sender identification and must not be blank. sFormat selects the
    ''' layout, and only "PAYMUL" produces segments. Any failure goes to the error handler at the
    ''' end and is raised again, so a caller sees an exception rather than a False result.
    ''' </summary>
    Private Function CreateDnBNOR_INPS_EDIFile(ByRef sCompanyNo As String, ByRef sFormat As String) As Boolean

        ' Every error, including the validation errors raised with Err.Raise below, jumps to
        ' ERR_Renamed, which releases the file and grouping objects before raising the error
        ' again.
        On Error GoTo ERR_Renamed

        Dim oFreetext As Freetext
        Dim bOK As Boolean
        ' iInvoiceCounter counts the marked payments written in the current grouping pass, not
        ' invoices. It is always 1 when the AEK reference is built, because that happens on the
        ' pass's first marked payment.
        Dim iInvoiceCounter, iPaymentCounter As Integer
        ' Guards the UNB header so it is written once for the whole interchange rather than once
        ' per BabelFile.
        Dim bCtrlBBS As Boolean
        Dim sSwiftOut As String

        Dim bOwnPayment As Boolean
        Dim bFirstTime As Boolean
        ' Reset at the start of every grouping pass; the first marked payment of the pass opens a
        ' new LIN group.
        Dim bFirstPayment As Boolean
        ' Holds the last debit account looked up, so FindAccSWIFTAddr runs only when the account
        ' changes.
        Dim sOldAccount As String
        ' True when the debit BIC does not start with DNBA, meaning the debit account is held in
        ' another bank, whatever the variable's name suggests.
        Dim bI_DomesticCountryPayment As Boolean
        ' The value chosen for this variable is later used as the maximum length of the free text
        ' exported for the payment.
        Dim iBBS_ChargesCode As Integer
        ' True for debit countries outside DK, FI, NO and SE. Together with
        ' bI_DomesticCountryPayment it selects the single-payment layout with BUS TRF, FII RB and
        ' the payment's own amount.
        Dim bBBSGivesCurrencyCodeGBP As Boolean
        Dim bIsAutogiro As Boolean
        Dim sTemp As String
        Dim sDate, sTemp_DTMFormat As String
        ' Interchange reference taken from the first BabelFile. It is reused in fallback AEK
        ' references and in the closing UNZ.
        Dim sElement As String
        Dim ElementCompanyNo As String
        Dim sMessageReferense As String
        Dim sCurrency As String
        Dim sExportText As String
        Dim sInvoiceNo As String
        Dim sStatebankText, sStatebankCode As String
        ' Running RALNOFEN reference number, kept within 0 to 9999 and stored back into the
        ' profile at the end.
        Dim dSEPARefSeqNo As Double
        Dim sSEPARefSeqNo As String
        Dim oGroupPayments As GroupPayments

        ' Because of Option Compare Text, this match and the other string tests in the function
        ' ignore case, including sSpecial = "RALNOFEN" and the "DNBA" prefix test. Any format
        ' other than "PAYMUL" skips straight to the final WriteSegment call.
        Select Case sFormat
            Case "PAYMUL"
                ' The class-level separators are set before any segment is written; the UNA string
                ' below announces the same characters to the receiver.
                sElementSep = ":"
                sSegmentSep = "'"
                sGroupSep = "+"
                sDecimalSep = ","
                sEscape = "?"
                sSegmentLen = CStr(3)
                ' UNA service string advice: ":" component separator, "+" data element separator,
                ' "," decimal mark, "?" release character and a reserved space.
                sTemp = "UNA:+,? "
                WriteSegment(sTemp, False)
                bCtrlBBS = False
                bFirstTime = True
                ' lUNHCounter numbers the messages across the whole interchange and is not reset
                ' per BabelFile.
                lUNHCounter = 0

                ' A single grouping object serves every batch, because its Batch property is
                ' pointed at each batch before marking. Cross-border payments are not grouped.
                oGroupPayments = New GroupPayments
                oGroupPayments.GroupCrossBorderPayments = False
                oGroupPayments.SetGroupingParameters(True, True, True, True, False, True, False, False, False)

                'Changing the type of payments
                sOldAccount = ""
                ' Set True once the RALNOFEN sequence has been loaded, so only the first
                ' BabelFile's profile is read.
                bOwnPayment = False
                ' The first pass sets PayType on every payment before any segment is written,
                ' because the charges limit, BUS, FII, PAI, INP and GIS choices below all read it.
                For Each oBabelFile In oBabelFiles
                    ' For RALNOFEN the reference sequence is read once, from the first file's
                    ' profile only, and bOwnPayment records that it has been loaded. Values above
                    ' 9999 restart at 0 so the sequence always fits four padded digits.
                    If sSpecial = "RALNOFEN" And bOwnPayment = False Then
                        'Update SeqNo
                        dSEPARefSeqNo = oBabelFile.VB_Profile.FileSetups(iFilesetupOut).SeqNoTotal
                        If dSEPARefSeqNo > 9999 Then
                            dSEPARefSeqNo = 0
                        End If
                        bOwnPayment = True
                    End If

                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments

                            ' The SWIFT lookup runs only when the debit account changes, so
                            ' consecutive payments from one account reuse sSwiftOut. When the
                            ' profile is not in use, sSwiftOut keeps whatever the previous lookup
                            ' left.
                            If sOldAccount <> Trim$(oPayment.I_Account) Then
                                If oBabelFile.VB_ProfileInUse Then
                                    bOK = FindAccSWIFTAddr(oPayment.I_Account, oPayment.VB_Profile, iFilesetupOut, sSwiftOut, False, "", "")
                                End If
                                sOldAccount = Trim$(oPayment.I_Account)
                            End If
                            ' IsPaymentDomestic judges the payment against the debit bank's SWIFT
                            ' address. A domestic result gives "D", anything else gives "I".
                            If IsPaymentDomestic(oPayment, sSwiftOut, False, True, True, "") Then
                                oPayment.PayType = "D"
                            Else
                                oPayment.PayType = "I"
                            End If

                        Next oPayment
                    Next oBatch

                Next oBabelFile

                'Create the messages
                sOldAccount = ""
                ' The second pass starts with sOldAccount cleared, so the first payment always
                ' repeats the SWIFT lookup.
                For Each oBabelFile In oBabelFiles

                    ' The interchange header is built from the first BabelFile only; later files
                    ' only add messages to it.
                    If Not bCtrlBBS Then
                        If Not EmptyString(oBabelFile.EDI_MessageNo) Then
                            sElement = oBabelFile.EDI_MessageNo
                        Else
                            ' Without a message number, the reference is "BAB" followed by the
                            ' month, day, hour, minute and second of the current time. VB6 Format
                            ' reads the second "MM", the one after "HH", as minutes.
                            sElement = "BAB" & VB6.Format(Now, "MMDDHHMMSS")
                        End If
                        If Not EmptyString(sCompanyNo) Then
                            ElementCompanyNo = Trim(sCompanyNo)
                        Else
                            ' A blank company number stops the export with error 15121 after the
                            ' UNA has already been written.
                            Err.Raise(15121, "CreateEDIFile", LRS(15121, Nothing, Nothing, Nothing))
                        End If
                        ' UNB with syntax UNOC version 3, the company number as sender, DNBANOKK
                        ' as recipient, the current date as YYMMDD and time as HHMM, and then the
                        ' interchange reference.
                        sTemp = "UNB+UNOC:3+" & ElementCompanyNo & "+DNBANOKK+" & VB6.Format(Now, "YYMMDD") & ":" & VB6.Format(Now, "HHMM") & "+" & sElement & "++++1"
                        WriteSegment(sTemp, False)
                        bCtrlBBS = True
                    End If

                    ' The segment and LIN counters restart for every message, so the CNT written
                    ' at the end of this BabelFile counts only this message's LIN groups.
                    lSegmentCounter = 0
                    lLINCounter = 0

                    ' The reference from CreateMessageReference is carried in BGM with document
                    ' code 452.
                    sMessageReferense = CreateMessageReference(oBabelFile, 0)

                    lUNHCounter = lUNHCounter + 1
                    ' The message is identified as PAYMUL, directory D.96A, agency UN, association
                    ' code INPS05, and numbered by the running UNH counter.
                    sTemp = "UNH+" & Trim(Str(lUNHCounter)) & "+PAYMUL:D:96A:UN:INPS05"
                    WriteSegment(sTemp, False)
                    sTemp = "BGM+452+" & sMessageReferense 'Paymul, Original
                    WriteSegment(sTemp, False)

                    'Production date
                    sTemp = oBabelFile.DATE_Production
                    ' An empty production date or the value 19900101 falls back to today. Both
                    ' branches write qualifier 137 with format 102 (CCYYMMDD); only the variables
                    ' that carry the two codes are swapped.
                    If EmptyString(sTemp) Or oBabelFile.DATE_Production = "19900101" Then
                        sTemp = "137"
                        sDate = DateToString(Now)
                        sTemp_DTMFormat = "102"
                        WriteDTMSegment(sTemp, sDate, sTemp_DTMFormat, False)
                    Else
                        sTemp_DTMFormat = "137"
                        sDate = oBabelFile.DATE_Production
                        sTemp = "102"
                        WriteDTMSegment(sTemp_DTMFormat, sDate, sTemp, False)
                    End If


                    ' Names the receiving bank by BIC DNBANOKK, using the code values 25 and 5 as
                    ' written.
                    sTemp = "FII+MR++DNBANOKK:25:5"
                    WriteSegment(sTemp, False)

                    For Each oBatch In oBabelFile.Batches

                        ' Payments are marked for grouping; when all payments are marked as exported, we break out
                        For iPaymentCounter = 1 To oBatch.Payments.Count

                            ' Reset for each pass, so every group starts its own LIN.
                            bFirstPayment = True
                            oGroupPayments.Batch = oBatch
                            ' GroupPayments marks the payments that form one group. Only payments
                            ' carrying SpecialMark that are not yet Exported are written in this
                            ' pass.
                            oGroupPayments.MarkIdenticalPayments(True)

                            iInvoiceCounter = 0
                            For Each oPayment In oBatch.Payments
                                If oPayment.SpecialMark = True And oPayment.Exported = False Then
                                    iInvoiceCounter = iInvoiceCounter + 1

                                    ' Same cached SWIFT lookup as in the first pass. It is
                                    ' repeated here because the grouping order can differ from
                                    ' batch order.
                                    If sOldAccount <> Trim$(oPayment.I_Account) Then
                                        If oBabelFile.VB_ProfileInUse Then
                                            bOK = FindAccSWIFTAddr(oPayment.I_Account, oPayment.VB_Profile, iFilesetupOut, sSwiftOut, False, "", "")
                                        End If
                                        sOldAccount = Trim$(oPayment.I_Account)
                                    End If
                                    ' A missing debit country is taken from characters 5 and 6 of
                                    ' a BIC, which hold the country code. The payment's own debit
                                    ' BIC is tried first, then the looked-up sSwiftOut; for
                                    ' example, "DNBANOKK" gives "NO".
                                    sTemp = oPayment.I_CountryCode
                                    If EmptyString(sTemp) Then
                                        sTemp = oPayment.BANK_I_SWIFTCode
                                        If Not EmptyString(sTemp) Then
                                            oPayment.I_CountryCode = Mid(oPayment.BANK_I_SWIFTCode, 5, 2)
                                        Else
                                            oPayment.I_CountryCode = Mid(sSwiftOut, 5, 2)
                                        End If
                                    End If

                                    ' ----------------------------------------------------------------
                                    ' Move bank swiftcode (bic) to new variable, will write it in
                                    ' proper format later on.
                                    oPayment.BANK_I_SWIFTCode = sSwiftOut

                                    ' Is this a payment from an account in another bank than DNBA
                                    If Left(oPayment.BANK_I_SWIFTCode, 4) <> "DNBA" Then
                                        ' Other-bank debit accounts are written one payment per
                                        ' LIN in the single-payment layout.
                                        bI_DomesticCountryPayment = True
                                    Else
                                        bI_DomesticCountryPayment = False
                                    End If

                                    If sSpecial = "RALNOFEN" Then
                                        ' RALNOFEN derives zip and city from the address at this
                                        ' point. Every payment does so again, with True as the
                                        ' second argument, before its NAD segments.
                                        RetrieveZipAndCityFromTheAddress(oPayment, False)
                                    End If

                                    ' The name and address fields of the payee, the payee's bank
                                    ' and the payer are cleaned in place with
                                    ' CheckForValidCharacters and the listed punctuation. Because
                                    ' this changes the payment object itself, later code and later
                                    ' exports see the cleaned values.
                                    oPayment.E_Name = CheckForValidCharacters(oPayment.E_Name, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.E_Adr1 = CheckForValidCharacters(oPayment.E_Adr1, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.E_Adr2 = CheckForValidCharacters(oPayment.E_Adr2, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.E_Adr3 = CheckForValidCharacters(oPayment.E_Adr3, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.E_City = CheckForValidCharacters(oPayment.E_City, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.BANK_Name = CheckForValidCharacters(oPayment.BANK_Name, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.BANK_Adr1 = CheckForValidCharacters(oPayment.BANK_Adr1, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.BANK_Adr2 = CheckForValidCharacters(oPayment.BANK_Adr2, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.BANK_Adr3 = CheckForValidCharacters(oPayment.BANK_Adr3, True, True, True, True, " /-?:().,'+", False, "", False)
                                    oPayment.I_Name = CheckForValidCharacters(oPayment.I_Name, True, True, True, True, " /-?:().,'+", False, "", False)

                                    ' The limit chosen here caps the exported free text.
                                    ' Other-bank accounts and unlisted countries get 140. For
                                    ' payments from DK, FI, NO and SE, international payments get
                                    ' 140, while domestic ones get 1435 for DK (also for DK
                                    ' cheques), 420 for FI and NO and 1050 for SE. For example, a
                                    ' domestic SE payment with 2000 characters of text is cut to
                                    ' 1050.
                                    If bI_DomesticCountryPayment Then
                                        iBBS_ChargesCode = 140
                                    Else
                                        Select Case oPayment.I_CountryCode
                                            Case "DK"
                                                bBBSGivesCurrencyCodeGBP = False
                                                If oPayment.Cheque > 0 Then
                                                    iBBS_ChargesCode = 1435
                                                Else
                                                    If oPayment.PayType = "I" Then
                                                        iBBS_ChargesCode = 140
                                                    Else
                                                        iBBS_ChargesCode = 1435
                                                    End If
                                                End If
                                            Case "FI"
                                                bBBSGivesCurrencyCodeGBP = False
                                                If oPayment.PayType = "I" Then
                                                    iBBS_ChargesCode = 140
                                                Else
                                                    iBBS_ChargesCode = 420
                                                End If
                                            Case "NO"
                                                bBBSGivesCurrencyCodeGBP = False
                                                If oPayment.PayType = "I" Then
                                                    iBBS_ChargesCode = 140
                                                Else
                                                    iBBS_ChargesCode = 420
                                                End If
                                            Case "SE"
                                                bBBSGivesCurrencyCodeGBP = False
                                                If oPayment.PayType = "I" Then
                                                    iBBS_ChargesCode = 140
                                                Else
                                                    iBBS_ChargesCode = 1050
                                                End If
                                            Case Else
                                                ' Debit countries outside DK, FI, NO and SE use the
                                                ' same single-payment layout as other-bank accounts.
                                                bBBSGivesCurrencyCodeGBP = True
                                                iBBS_ChargesCode = 140
                                        End Select
                                    End If
                                    ' A limit of 0 would empty the export text, so 0 falls back to
                                    ' 140.
                                    If iBBS_ChargesCode = 0 Then
                                        iBBS_ChargesCode = 140
                                    End If

                                    ' Only the pass's first marked payment writes the LIN-level
                                    ' segments: LIN, due date, AEK, BUS, FCA, MOA, CUX or RFF
                                    ' where needed, and the debit FII.
                                    If bFirstPayment Then
                                        bFirstPayment = False
                                        ' SEQ numbering restarts under every new LIN.
                                        lSEQCounter = 0
                                        WriteLINSegment()

                                        ' This Select has only Case Else, so the due-date logic
                                        ' runs for every country.
                                        Select Case oPayment.I_CountryCode
                                            Case Else
                                                ' Comparing YYYYMMDD strings orders them by date
                                                ' because both have the same width. A payment date
                                                ' in the past is replaced by today; otherwise the
                                                ' payment date itself is sent, both under qualifier
                                                ' 203 with format 102.
                                                If oPayment.DATE_Payment < VB6.Format(Now, "YYYYMMDD") Then
                                                    sTemp = "203"   'Due date
                                                    sDate = VB6.Format(Now, "YYYYMMDD")
                                                    sTemp_DTMFormat = "102"
                                                    WriteDTMSegment(sTemp, sDate, sTemp_DTMFormat, False)
                                                Else
                                                    sTemp_DTMFormat = "203"   'Due date
                                                    sDate = oPayment.DATE_Payment
                                                    sTemp = "102"
                                                    WriteDTMSegment(sTemp_DTMFormat, sDate, sTemp, False)
                                                End If
                                        End Select

                                        ' The AEK reference is the batch's REF_Own plus "-" and
                                        ' the pass counter, so "B7" gives "B7-1". Without a batch
                                        ' reference it is sElement, then the message number padded
                                        ' to 4 digits, then the LIN counter padded to 8. For
                                        ' example, "M1", message 1 and LIN counter 3 give
                                        ' "M1000100000003".
                                        If Len(oBatch.REF_Own) > 0 Then
                                            sTemp = "AEK"
                                            WriteRFFSegment(sTemp, CheckForValidCharacters(Trim$(oBatch.REF_Own) & "-" & Trim$(Str(iInvoiceCounter)), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                        Else
                                            sTemp = "AEK"
                                            WriteRFFSegment(sTemp, sElement & PadLeft(Trim$(Str(lUNHCounter)), 4, "0") & PadLeft(Trim$(Str(lLINCounter)), 8, "0"), 35)
                                        End If

                                        ' The single-payment layout writes BUS with code TRF;
                                        ' grouped payments let WriteBUSSegment choose from
                                        ' PayType.
                                        If bBBSGivesCurrencyCodeGBP Or bI_DomesticCountryPayment Then
                                            sTemp = "BUS++TRF"
                                            WriteSegment(sTemp, False)
                                        Else
                                            WriteBUSSegment(oPayment.PayType, "", "")
                                        End If


                                        ' FCA is built from the payment's domestic and foreign
                                        ' charge-bearer flags.
                                        WriteFCASegment(oPayment.MON_ChargeMeDomestic, oPayment.MON_ChargeMeAbroad, True)

                                        ' The transfer currency must be three characters after
                                        ' trimming. When it is empty, the invoice currency is
                                        ' copied into the payment and used. Any other length
                                        ' raises 15130, whose message includes the payee name, the
                                        ' amount and the rejected code; for example, " NO" trims
                                        ' to "NO" and is rejected.
                                        If Len(Trim$(oPayment.MON_TransferCurrency)) = 3 Then
                                            sCurrency = Trim$(oPayment.MON_TransferCurrency)
                                        Else
                                            If EmptyString(oPayment.MON_TransferCurrency) Then
                                                oPayment.MON_TransferCurrency = oPayment.MON_InvoiceCurrency
                                                sCurrency = Trim$(oPayment.MON_TransferCurrency)
                                            Else
                                                Err.Raise(15130, "CreateEDIFile", LRS(15130, Nothing, Nothing, Nothing) & vbCrLf & LRS(35003, oPayment.E_Name, Nothing, Nothing) & vbCrLf & LRS(35002, oPayment.MON_InvoiceAmount, Nothing, Nothing) & vbCrLf & LRS(40007, Nothing, Nothing, Nothing) & " " & Trim$(oPayment.MON_TransferCurrency) & vbCrLf & vbCrLf & LRS(10016, Nothing, Nothing, Nothing))
                                            End If
                                        End If
                                        ' When the currencies match, MOA 9 carries this payment's
                                        ' amount in the single-payment layout, or
                                        ' oGroupPayments.MON_InvoiceAmount for a grouped LIN. When
                                        ' they differ, MOA 57 is written without a currency and a
                                        ' CUX follows.
                                        If oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency Then
                                            If bBBSGivesCurrencyCodeGBP Or bI_DomesticCountryPayment Then
                                                WriteMOASegment("9", oPayment.MON_InvoiceAmount, sCurrency, False)
                                            Else
                                                WriteMOASegment("9", oGroupPayments.MON_InvoiceAmount, sCurrency, False)
                                            End If
                                        Else
                                            WriteMOASegment("57", oPayment.MON_InvoiceAmount, "", False)

                                            ' With neither an agreed rate nor a forward rate, the
                                            ' CUX carries only the two currencies. A forward
                                            ' contract rate raises 15131. An agreed rate is
                                            ' written into the CUX with a comma decimal and needs
                                            ' the dealer reference as RFF FX; otherwise error
                                            ' 15133 is raised.
                                            If oPayment.ERA_ExchRateAgreed = 0 Then
                                                If oPayment.FRW_ForwardContractRate = 0 Then
                                                    WriteCUXSegment(oPayment.MON_InvoiceCurrency, oPayment.MON_TransferCurrency, "")
                                                Else
                                                    Err.Raise(15131, "CreateEDIFile", LRS(15131, Nothing, Nothing, Nothing) & vbCrLf & LRS(35003, oPayment.E_Name, Nothing, Nothing) & vbCrLf & LRS(35002, oPayment.MON_InvoiceAmount, Nothing, Nothing) & vbCrLf & vbCrLf & LRS(10016, Nothing, Nothing, Nothing))
                                                    WriteCUXSegment(oPayment.MON_InvoiceCurrency, oPayment.MON_TransferCurrency, ConvertFromAmountToString(oPayment.FRW_ForwardContractRate, "", ","))
                                                    sTemp = oPayment.FRW_ForwardContractNo
                                                    If Not EmptyString(sTemp) Then
                                                        sTemp = "ACX"
                                                        WriteRFFSegment(sTemp, Trim$(oPayment.FRW_ForwardContractNo), 35)
                                                    Else
                                                        Err.Raise(15132, "CreateEDIFile", LRS(15132, Nothing, Nothing, Nothing) & vbCrLf & LRS(35003, oPayment.E_Name, Nothing, Nothing) & vbCrLf & LRS(35002, oPayment.MON_InvoiceAmount, Nothing, Nothing) & vbCrLf & vbCrLf & LRS(10016, Nothing, Nothing, Nothing))
                                                    End If
                                                End If
                                            Else
                                                WriteCUXSegment(oPayment.MON_InvoiceCurrency, oPayment.MON_TransferCurrency, ConvertFromAmountToString(oPayment.ERA_ExchRateAgreed, "", ","))
                                                sTemp = oPayment.ERA_DealMadeWith
                                                If Not EmptyString(sTemp) Then
                                                    sTemp = "FX"
                                                    WriteRFFSegment(sTemp, Trim$(oPayment.ERA_DealMadeWith), 35)
                                                Else
                                                    Err.Raise(15133, "CreateEDIFile", LRS(15133, Nothing, Nothing, Nothing) & vbCrLf & LRS(35003, oPayment.E_Name, Nothing, Nothing) & vbCrLf & LRS(35002, oPayment.MON_InvoiceAmount, Nothing, Nothing) & vbCrLf & vbCrLf & LRS(10016, Nothing, Nothing, Nothing))
                                                End If
                                            End If
                                        End If

                                        ' The debit account FII uses qualifier RB in the
                                        ' single-payment layout and OR otherwise, followed by the
                                        ' account and the debit BIC found earlier.
                                        If bBBSGivesCurrencyCodeGBP Or bI_DomesticCountryPayment Then
                                            sTemp = "FII+RB+" & Trim$(oPayment.I_Account) & "+" & oPayment.BANK_I_SWIFTCode & ":25:5"
                                            WriteSegment(sTemp, False)
                                        Else
                                            sTemp = "FII+OR+" & Trim$(oPayment.I_Account) & "+" & oPayment.BANK_I_SWIFTCode & ":25:5"
                                            WriteSegment(sTemp, False)
                                        End If

                                    End If

                                    ' Autogiro means NO or FI with pay code 301. Such payments
                                    ' skip the free-text collection and later write PRC 8 with one
                                    ' DOC and MOA per invoice.
                                    If (oPayment.I_CountryCode = "NO" Or oPayment.I_CountryCode = "FI") And Trim$(oPayment.PayCode) = "301" Then
                                        bIsAutogiro = True
                                    Else
                                        bIsAutogiro = False

                                        ' ********* GET EXPORTTEXT *****************************
                                        sExportText = ""
                                        ' sExportText is reset only in this branch. The GIS choice
                                        ' below tests bIsAutogiro before the text, so an autogiro
                                        ' payment never writes the previous payment's text.
                                        sInvoiceNo = ""

                                        For Each oInvoice In oPayment.Invoices
                                            'Using only text with freetextqualifier = 1
                                            For Each oFreetext In oInvoice.Freetexts
                                                ' Only freetexts with qualifier "1" are joined, each
                                                ' right-trimmed and followed by one space. For
                                                ' example, "Inv 1" and "Inv 2" give "Inv 1 Inv 2 ",
                                                ' which the cut and RTrim below turn into "Inv 1 Inv
                                                ' 2".
                                                If oFreetext.Qualifier = "1" Then
                                                    sExportText = sExportText & RTrim$(oFreetext.Text) & " "
                                                End If
                                            Next oFreetext

                                        Next oInvoice
                                        If Len(sExportText) > iBBS_ChargesCode Then
                                        End If
                                        ' The text is cut to the limit chosen from the debit
                                        ' country and bank, and then its trailing spaces are
                                        ' dropped.
                                        sExportText = RTrim$(Left$(sExportText, iBBS_ChargesCode))

                                    End If

                                    ' Save first invoice ref in variable
                                    If oPayment.Invoices.Count > 0 Then
                                        sInvoiceNo = oPayment.Invoices.Item(1).REF_Own
                                    End If

                                    ' Every payment writes its own SEQ, so a grouped LIN holds one
                                    ' SEQ per payment, numbered from the lSEQCounter reset at that
                                    ' LIN.
                                    WriteSEQSegment() 'Dette har vært på start tidligere, men jeg tror dette stemmer med standard

                                    ' At SEQ level, MOA 9 uses the invoice currency when the
                                    ' currencies match, and MOA 57 is written without a currency
                                    ' when they differ.
                                    If oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency Then
                                        WriteMOASegment("9", oPayment.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                    Else
                                        WriteMOASegment("57", oPayment.MON_InvoiceAmount, "", False)
                                    End If

                                    ' The credit reference comes from the payment's own ref,
                                    ' except for RALNOFEN. Otherwise it comes from the first
                                    ' invoice's ref. If neither exists, error 15134 is raised.
                                    If Len(Trim$(oPayment.REF_Own)) > 0 And sSpecial <> "RALNOFEN" Then
                                        sTemp = "CR"
                                        WriteRFFSegment(sTemp, CheckForValidCharacters(Trim$(oPayment.REF_Own), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                    Else

                                        If oPayment.Invoices.Count > 0 Then
                                            If Len(Trim(oPayment.Invoices.Item(1).REF_Own)) > 0 Then
                                                ' Under RALNOFEN the payment's own reference is
                                                ' never used, so an invoice reference is required.
                                                If sSpecial = "RALNOFEN" Then
                                                    ' Each RALNOFEN credit reference takes the next
                                                    ' sequence number, wrapping from 9999 to 0. Example:
                                                    ' invoice ref "A1", sequence 42, amount 12500,
                                                    ' currency "NOK" gives "A1-" & YYMMDD &
                                                    ' "0042-12500-NOK". The amount is concatenated as
                                                    ' stored.
                                                    dSEPARefSeqNo = dSEPARefSeqNo + 1
                                                    If dSEPARefSeqNo > 9999 Then
                                                        dSEPARefSeqNo = 0
                                                    End If

                                                    sSEPARefSeqNo = ""
                                                    sSEPARefSeqNo = sSEPARefSeqNo & VB6.Format(Now, "YYMMDD") & PadLeft(Trim(Str(dSEPARefSeqNo)), 4, "0")
                                                    sTemp = "CR"
                                                    WriteRFFSegment(sTemp, CheckForValidCharacters(Trim$(oPayment.Invoices.Item(1).REF_Own) & "-" & sSEPARefSeqNo & "-" & oPayment.MON_InvoiceAmount & "-" & Trim$(oPayment.MON_InvoiceCurrency), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                                Else
                                                    sTemp = "CR"
                                                    WriteRFFSegment(sTemp, CheckForValidCharacters(Trim$(oPayment.Invoices.Item(1).REF_Own), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                                End If
                                            Else
                                                Err.Raise(15134, "CreateEDIFile", LRS(15134, Nothing, Nothing, Nothing) & vbCrLf & LRS(35003, oPayment.E_Name, Nothing, Nothing) & vbCrLf & LRS(35002, oPayment.MON_InvoiceAmount, Nothing, Nothing) & vbCrLf & vbCrLf & LRS(10016, Nothing, Nothing, Nothing))
                                            End If
                                        Else
                                            Err.Raise(15134, "CreateEDIFile", LRS(15134, Nothing, Nothing, Nothing) & vbCrLf & LRS(35003, oPayment.E_Name, Nothing, Nothing) & vbCrLf & LRS(35002, oPayment.MON_InvoiceAmount, Nothing, Nothing) & vbCrLf & vbCrLf & LRS(10016, Nothing, Nothing, Nothing))

                                        End If
                                    End If

                                    ' For cheques, PAI code 20 means sent to payer, 23 sent to
                                    ' receiver and 26 any other cheque type. Non-cheque payments
                                    ' write PAI ZZ when Priority is set and PAI UUA for Danish
                                    ' domestic payments; all others write no PAI.
                                    If oPayment.Cheque > 0 Then
                                        If oPayment.Cheque = BabelFiles.ChequeType.SendToPayer Then
                                            'Standard
                                            sTemp = "PAI+::20"
                                            WriteSegment(sTemp, False)
                                        ElseIf oPayment.Cheque = BabelFiles.ChequeType.SendToReceiver Then
                                            'Standard
                                            sTemp = "PAI+::23"
                                            WriteSegment(sTemp, False)
                                        Else
                                            sTemp = "PAI+::26"
                                            WriteSegment(sTemp, False)
                                        End If
                                    Else
                                        If oPayment.Priority Then
                                            sTemp = "PAI+::ZZ"
                                            WriteSegment(sTemp, False)
                                        Else
                                            If oPayment.PayType = "D" And oPayment.I_CountryCode = "DK" Then
                                                sTemp = "PAI+::UUA"
                                                WriteSegment(sTemp, False)
                                            Else

                                            End If
                                        End If
                                    End If

                                    ' Cheques get no account-holder FII. WriteFIISegment is called
                                    ' with id 0 for the account-holding institution, and with id 2
                                    ' for the correspondent bank further down.
                                    If oPayment.Cheque > 0 Then
                                        'Do not write FIIsegment
                                    Else
                                        'WRITE OF FINANCIAL INFORMATION ABOUT THE ACCOUNT POSESSING INSTITUTION
                                        If bBBSGivesCurrencyCodeGBP Or bI_DomesticCountryPayment Then
                                            ' International payments here pass the DnBNOR_INPS
                                            ' bank value. Domestic payments first prepare IBAN
                                            ' data and then pass the same value.
                                            If oPayment.PayType = "I" Then
                                                'WriteFIISegment iID, bIsDebit, sISO_Land, bIBAN, bUseLocal, bUseOwn, sBIC, eBank
                                                WriteFIISegment(0, True, oPayment.I_CountryCode, False, True, True, "", BabelFiles.Bank.DnBNOR_INPS)
                                            Else
                                                ' For a German debit account on a SEPA payment, the
                                                ' bank country is simply the first two IBAN
                                                ' characters, so an IBAN starting "DE" gives "DE".
                                                ' Other IBANs go to ExtractInfoFromIBAN, which works
                                                ' on the payment object.
                                                If IsIBANNumber(oPayment.E_Account, True, False, "") Then
                                                    'Payments from Germany must be treated as SEPA payments
                                                    If oPayment.I_CountryCode = "DE" And IsSEPAPayment(oPayment, sSwiftOut, True, False) Then
                                                        oPayment.BANK_CountryCode = Left$(oPayment.E_Account, 2)
                                                    Else
                                                        If ExtractInfoFromIBAN(oPayment, False, "") Then
                                                        End If
                                                    End If
                                                End If
                                                WriteFIISegment(0, True, oPayment.I_CountryCode, False, True, True, "", BabelFiles.Bank.DnBNOR_INPS)
                                            End If

                                        Else
                                            ' In the grouped layout, international payments pass
                                            ' DnBNOR_INPS, while the domestic branches below pass
                                            ' No_Bank_Specified.
                                            If oPayment.PayType = "I" Then  'IKKE ENDRE
                                                WriteFIISegment(0, True, oPayment.I_CountryCode, False, True, True, "", BabelFiles.Bank.DnBNOR_INPS)
                                            Else
                                                ' Swedish domestic payments set the account type
                                                ' before the FII, and only RALNOFEN has rules for
                                                ' this. Under other specials the type stays as it
                                                ' was.
                                                If oPayment.I_CountryCode = "SE" Then
                                                    If sSpecial = "RALNOFEN" Then
                                                        ' An IBAN, or a non-IBAN account without a
                                                        ' beneficiary BIC, is typed as bankgiro.
                                                        If Not IsIBANNumber(oPayment.E_Account, False, False, "") Then
                                                            If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                                ' Swedish RALNOFEN accounts are typed from the
                                                                ' beneficiary BIC field. For NDEASESS, the first
                                                                ' four characters move to the branch number and are
                                                                ' removed from the account, so "12345678901" gives
                                                                ' branch "1234" and account "5678901". For other
                                                                ' BICs, the branch is copied but the account stays
                                                                ' whole.
                                                                Select Case oPayment.BANK_SWIFTCode
                                                                    Case "BANKGIRO"
                                                                        oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                                                                    Case "NDEASESS"
                                                                        oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro
                                                                        oPayment.E_Account = Trim$(oPayment.E_Account) 'Fjerner evt. skilletegn
                                                                        oPayment.BANK_BranchNo = Left$(oPayment.E_Account, 4)
                                                                        oPayment.E_Account = Mid$(oPayment.E_Account, 5)
                                                                    Case Else
                                                                        oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount
                                                                        oPayment.E_Account = Trim$(oPayment.E_Account) 'Fjerner evt. skilletegn
                                                                        oPayment.BANK_BranchNo = Left$(oPayment.E_Account, 4)
                                                                End Select
                                                            Else
                                                                oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                                                            End If
                                                        Else
                                                            oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                                                        End If
                                                    End If

                                                    WriteFIISegment(0, True, oPayment.I_CountryCode, False, True, True, "", BabelFiles.Bank.No_Bank_Specified)
                                                ElseIf oPayment.I_CountryCode = "DK" Then
                                                    ' Danish domestic IBANs are unpacked into the
                                                    ' payment by ExtractInfoFromIBAN before the FII is
                                                    ' written.
                                                    If IsIBANNumber(oPayment.E_Account, True, False, "") Then
                                                        If ExtractInfoFromIBAN(oPayment, False, "") Then
                                                        End If
                                                    End If
                                                    WriteFIISegment(0, True, oPayment.I_CountryCode, False, True, True, "", BabelFiles.Bank.No_Bank_Specified)
                                                Else
                                                    WriteFIISegment(0, True, oPayment.I_CountryCode, False, True, True, "", BabelFiles.Bank.No_Bank_Specified)
                                                End If
                                            End If
                                        End If

                                        ' A correspondent-bank FII is added when either its BIC or
                                        ' its first name-and-address line is filled.
                                        sTemp = oPayment.BANK_SWIFTCodeCorrBank
                                        If Not EmptyString(sTemp) Or Not EmptyString(oPayment.BANK_NameAddressCorrBank1) Then
                                            WriteFIISegment(2, True, oPayment.I_CountryCode, False, True, True, "", BabelFiles.Bank.No_Bank_Specified)
                                        End If
                                    End If

                                    'NADMST Segment
                                    bOK = RetrieveZipAndCityFromTheAddress(oPayment, True)
                                    ' NAD segments follow the zip and city derivation just above.
                                    ' Every payment writes the first NAD; cheques add an RV party
                                    ' NAD whose first flag is False only for cheques sent to the
                                    ' payer.
                                    WriteNADSegment(True, True, "", False, False)
                                    If oPayment.Cheque > 0 Then
                                        If oPayment.Cheque = BabelFiles.ChequeType.SendToPayer Then
                                            WriteNADSegment(False, True, "RV", False, False)
                                        ElseIf oPayment.Cheque = BabelFiles.ChequeType.SendToReceiver Then
                                            WriteNADSegment(True, True, "RV", False, False)
                                        Else
                                            WriteNADSegment(True, True, "RV", False, False)
                                        End If
                                    End If

                                    ' Swedish domestic payments add the INP segment exactly as
                                    ' written.
                                    If oPayment.PayType = "D" And oPayment.I_CountryCode = "SE" Then
                                        sTemp = "INP+3:4+1:AD"
                                        WriteSegment(sTemp, False)
                                    End If

                                    ' Norwegian international payments add GIS 10 and a REG free
                                    ' text built from the invoices' STATEBANK fields.
                                    If oPayment.I_CountryCode = "NO" And oPayment.PayType = "I" Then
                                        'Used in international payments
                                        sTemp = "GIS+10"
                                        WriteSegment(sTemp, False)
                                        sStatebankText = ""
                                        sStatebankCode = ""
                                        ' The first invoice with a statebank text supplies both
                                        ' text and code. If no invoice has text, the code comes
                                        ' from the last invoice. A missing text defaults to
                                        ' "Export/Import av varer" and a missing code to 14; for
                                        ' example, invoices ("", "") and ("Rent", "") give "Rent"
                                        ' with code 14.
                                        For Each oInvoice In oPayment.Invoices
                                            sStatebankText = oInvoice.STATEBANK_Text
                                            sStatebankCode = oInvoice.STATEBANK_Code
                                            If Not EmptyString(sStatebankText) Then
                                                Exit For
                                            End If
                                        Next oInvoice

                                        If EmptyString(sStatebankText) Then
                                            If EmptyString(sStatebankCode) Then
                                                WriteFTXSegment("REG", "Export/Import av varer", 14, 70)
                                            Else
                                                WriteFTXSegment("REG", "Export/Import av varer", sStatebankCode, 70)
                                            End If
                                        Else
                                            If EmptyString(sStatebankCode) Then
                                                WriteFTXSegment("REG", sStatebankText, 14, 70)
                                            Else
                                                WriteFTXSegment("REG", sStatebankText, sStatebankCode, 70)
                                            End If
                                        End If
                                    End If

                                    'GIS Segment *************************************************************************
                                    If bIsAutogiro Then
                                        ' For autogiro, each invoice gets a PRC 8 block with DOC
                                        ' 999 holding its Unique_Id and MOA 9 with its amount in
                                        ' the payment's invoice currency. GIS 37 and MOA 128 with
                                        ' the payment total then close the block.
                                        For Each oInvoice In oPayment.Invoices
                                            sTemp = "PRC+8"
                                            WriteSegment(sTemp, False)
                                            sTemp = "999"
                                            WriteDOCSegment(sTemp, Trim$(oInvoice.Unique_Id), 35)
                                            WriteMOASegment(9, oInvoice.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                        Next oInvoice
                                        sTemp = "GIS+37"
                                        WriteSegment(sTemp, False)
                                        WriteMOASegment("128", oPayment.MON_InvoiceAmount, "", False)
                                    ElseIf Not EmptyString(sExportText) Then

                                        ' Non-autogiro payments with text write PRC 11, an FTX PMD
                                        ' holding the cleaned text and GIS 37. Nothing is passed
                                        ' where the REG FTX takes a code.
                                        sTemp = "PRC+11"
                                        WriteSegment(sTemp, False)
                                        WriteFTXSegment("PMD", CheckForValidCharacters(sExportText, True, True, True, True, " /-?:().,'+", False, "", False), Nothing, 70)

                                        sTemp = "GIS+37"
                                        WriteSegment(sTemp, False)
                                    Else
                                        'No GIS-segment
                                    End If

                                    ' Marking the payment as exported keeps later passes and
                                    ' AllPaymentsMarkedAsExported from picking it up again. The
                                    ' single-payment layout leaves the loop after one payment, so
                                    ' every such payment gets its own LIN; the other marked
                                    ' payments are cleared below and regrouped in a later pass.
                                    oPayment.Exported = True
                                    If bBBSGivesCurrencyCodeGBP Or bI_DomesticCountryPayment Then
                                        Exit For
                                    End If
                                End If 'oPayment.SpecialMark = True
                            Next oPayment 'EKSPORTERE INNLEGG PÅ BET-nivå

                            'Removing the special marks on the remaining payments
                            oGroupPayments.RemoveSpecialMark()

                            ' The batch is finished once every payment is exported, even if passes
                            ' remain.
                            If oGroupPayments.AllPaymentsMarkedAsExported = True Then
                                Exit For
                            End If

                        Next iPaymentCounter
                    Next oBatch

                    'CNT SEGMENT ER ALLTID TOTAL LINJETELLER
                    sTemp = "CNT+2:" & Trim$(Str(lLINCounter))
                    ' CNT 2 reports the LIN count of this message only, because lLINCounter was
                    ' reset at the message start.
                    WriteSegment(sTemp, False)
                    ' UNT closes the message opened by this BabelFile's UNH.
                    WriteUNTSegment("")

                Next oBabelFile

                ' One UNZ closes the whole interchange. It carries the same reference as the UNB,
                ' because sElement is set only once.
                WriteUNZSegment(sElement)

                'Update the seqNoTotal
                If sSpecial = "RALNOFEN" Then
                    ' The final sequence is written back only to the first BabelFile's profile,
                    ' the one it was read from, and both the profile and its file setup are
                    ' flagged as changed.
                    For Each oBabelFile In oBabelFiles
                        oBabelFile.VB_Profile.FileSetups(iFilesetupOut).SeqNoTotal = dSEPARefSeqNo
                        oBabelFile.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                        oBabelFile.VB_Profile.FileSetups(iFilesetupOut).Status = Profile.CollectionStatus.SeqNoChange
                        Exit For
                    Next oBabelFile
                End If
        End Select

        ' Called once for every format: after the PAYMUL branch, or directly when sFormat matched
        ' no case.
        WriteSegment("", True)

        If Not oGroupPayments Is Nothing Then
            oGroupPayments = Nothing
        End If

        On Error GoTo 0
        Exit Function

ERR_Renamed:
        ' On error, the class-level output file is closed and released before the error is raised
        ' again. Segments already written are not removed.
        If Not oFile Is Nothing Then
            oFile.Close()
            oFile = Nothing
            oFs = Nothing
        End If

        If Not oGroupPayments Is Nothing Then
            oGroupPayments = Nothing
        End If

        ' The error number and description are kept; only the source changes, to this function's
        ' name.
        Err.Raise(Err.Number, "CreateDnBNOR_INPS_EDIFile", Err.Description)

    End Function

End Class
