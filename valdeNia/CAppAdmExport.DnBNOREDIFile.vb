' Writes one EDIFACT interchange from the loaded BabelFile, Batch and Payment collections, in one
' of five message layouts chosen by the format name: PAYMUL, CREMUL, DEBMUL, BANSTA or CONTRL.
' Every branch writes the UNA advice and a single UNB header, then a UNH to UNT message per file
' (CONTRL with GALBEMEX_FOKUS per interchange reference), then UNZ. It writes the segments through
' WriteSegment and the Write*Segment helpers, which share this class's separator fields and the
' segment, LIN, SEQ and UNH counters that this method resets at each message. The loop variables
' oBabelFile, oBatch, oPayment and oInvoice are not declared in the method, so the helpers that
' get no payment argument work on the current payment through them. Written payments are flagged
' Exported, and the CREMUL branch and the PAYMUL grouping loop use that flag to decide what is
' still to be written.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports valdeNia.BabelFiles
Imports valdeNia.DataAccess
Imports System.Windows.Forms

Imports valdeNia.Fakturamodul


Partial Public Class CAppAdmExport

    ''' <summary>
    ''' Returns its Boolean without ever assigning it, so callers learn of failure only through a
    ''' raised error. sCompanyNo is the UNB sender in PAYMUL and the first choice of UNB recipient
    ''' in the other formats. Because of Option Compare Text, sFormat matches without regard to
    ''' case, so "paymul" selects the PAYMUL branch. A name matching no Case writes nothing but the
    ''' final WriteSegment call made after the Select.
    ''' </summary>
    Private Function CreateDnBNOR_EDIFile(ByRef sCompanyNo As String, ByRef sFormat As String) As Boolean
        Dim sTxt As String
        Dim bPayToDomesticAccount As Boolean
        Dim sSWIFTAddr As String
        Dim bFirstClient As Boolean
        Dim paymentGroup As GroupPayments
        Dim sPayCurrency As String
        Dim bAccepted As Boolean
        Dim bExportPayment As Boolean
        Dim bFoundLastBatch As Boolean
        Dim bFirstUCI As Boolean
        Dim bResult As Boolean
        Dim sFilenameOut As String
        Dim sUNB_SenderID As String
        Dim sUNB_ReceiverID As String
        Dim sGIS_Text As String
        Dim sGIS_Code As String
        Dim sAvtalenummer As String
        Dim oFreetext As Freetext
        Dim iCounter As Integer
        Dim iTmp As Integer
        Dim iMax As Integer
        Dim bOtherBank As Boolean
        Dim sOldAccount As String
        Dim bLINWritten As Boolean
        Dim bStructured As Boolean
        Dim bFirstPayInGroup As Boolean
        Dim bFirstInGroup As Boolean
        Dim iPaymentCounter As Integer
        Dim sMessageReference As String
        Dim bExportOnlyCorrectFormatID As Boolean
        Dim sUNB As String
        Dim sUNH As String
        Dim sUCI As String
        Dim sUCIReference As String
        Dim sTemp As String
        Dim iPos1 As Short
        Dim iPos2 As Short
        Dim bFound As Boolean
        Dim bFromPaymentExportCollections As Boolean
        Dim dTotalAmount As Double = 0
        Dim dPaymentAmount As Double = 0
        Dim sUCIRef As String
        Dim sOldUCIRef As String
        Dim sMsgCounter As String
        Dim sUCIRefToCheck As String
        Dim oBabelFileToCheck As BabelFile
        Dim oBatchToCheck As Batch
        Dim sNoOfBatches As String
        Dim sBatchCounter As String
        Dim iLastBabelFileIndex As Short
        Dim iLastBatchIndex As Short
        Dim sCountryCode As String

        ' Every runtime error and every Err.Raise below jumps to L43. There the group object is
        ' dropped and the error is raised again with its number and description kept, but with the
        ' source changed to this method's name.
        On Error GoTo L43
        sFilenameOut = ""
        sUNB_SenderID = ""
        sUNB_ReceiverID = ""
        sUCIReference = ""
        ' These separators must agree with the UNA string written at the start of every branch:
        ' ":" between components, "+" between elements, "," as the decimal mark and "?" as the
        ' release character. The segment terminator is "'". No segment text in this method ends
        ' with "'", so WriteSegment is where the terminator gets added.
        sElementSep = ":"
        sSegmentSep = "'"
        sGroupSep = "+"
        sDecimalSep = ","
        sEscape = "?"
        sSegmentLen = 3

        Select Case sFormat

            Case "PAYMUL"
                ' PAYMUL is written in two passes. The first pass only sets PayType on every
                ' payment. The second pass groups the payments of each batch and writes one LIN
                ' per group with one SEQ per payment.
                WriteSegment("UNA:+,? ", False)
                bFirstClient = False
                bFirstPayInGroup = True
                lUNHCounter = 0

                'Declare an instance of GroupPayments
                paymentGroup = New GroupPayments
                paymentGroup.GroupCrossBorderPayments = False
                ' The nine flags are read by GroupPayments and decide which payments
                ' MarkIdenticalPayments later marks together. With cross-border grouping off,
                ' international payments are grouped under GroupPayments' own rules, which are not
                ' visible in this method.
                paymentGroup.SetGroupingParameters(True, True, True, True, False, True, False, False, False)

                ' Caches the last debit account so that FindAccSWIFTAddr runs only when the
                ' account changes. VB string comparison treats vbNullString as "", so a first
                ' payment with an empty account triggers no lookup and sSWIFTAddr stays empty.
                sOldAccount = vbNullString
                bExportOnlyCorrectFormatID = False

                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            ' When VB_ProfileInUse is False no lookup is made, and sSWIFTAddr
                            ' keeps the address of the previous account, or stays empty.
                            ' IsPaymentDomestic then classifies the payment with that address.
                            If sOldAccount <> Trim(oPayment.I_Account) Then
                                If oBabelFile.VB_ProfileInUse Then
                                    bResult = FindAccSWIFTAddr(oPayment.I_Account, oPayment.VB_Profile, iFilesetupOut, sSWIFTAddr, False, "", "")
                                End If
                                sOldAccount = Trim(oPayment.I_Account)
                            End If
                            ' Salary types S and M survive only when the payment is domestic. For
                            ' example, a domestic "S" stays "S", a domestic "X" becomes "D", and
                            ' any non-domestic payment, "S" included, becomes "I". The later
                            ' segment choices all rely on these three values.
                            If IsPaymentDomestic(oPayment, sSWIFTAddr, False, True, True, "") Then
                                If oPayment.PayType = "S" Or oPayment.PayType = "M" Then
                                    'Must leave Salary - will be rejected later on
                                Else
                                    'All other domestic payments should be set to DOMESTIC - BETFOR
                                    oPayment.PayType = "D"
                                End If
                            Else
                                oPayment.PayType = "I"
                            End If
                        Next oPayment
                    Next oBatch
                Next oBabelFile

                ' Cleared again so that the first payment of the writing pass repeats the SWIFT
                ' lookup, instead of reusing the address left over from the last payment of the
                ' classification pass.
                sOldAccount = vbNullString
                For Each oBabelFile In oBabelFiles
                    ' The UNB is written only for the first file, so the whole interchange carries
                    ' the first file's control reference. That reference is EDI_MessageNo, or else
                    ' "BAB" followed by ten digits of month, day, hour, minute and second.
                    ' sFilenameOut keeps this value and is passed to WriteUNZSegment, so UNB and
                    ' UNZ carry the same reference.
                    If Not bFirstClient Then
                        If EmptyString(oBabelFile.EDI_MessageNo) Then
                            sFilenameOut = "BAB" & Format(Now, "MMddHHmmss")
                        Else
                            sFilenameOut = oBabelFile.EDI_MessageNo
                        End If

                        If Not EmptyString(sCompanyNo) Then
                            sUNB_SenderID = Trim(sCompanyNo) 'Vi kunne ha med batch_OperatorID
                        Else
                            ' An empty company number stops the export here, after UNA has already
                            ' been written but before any UNB.
                            Err.Raise(15121, "CreateEDIFile", LRS(15121, Nothing, Nothing, Nothing))
                        End If

                        ' In the UNB, element two is the sender (the company number), element
                        ' three is a fixed recipient identifier, element four is the date and
                        ' time, and element five is the control reference. The four plus signs
                        ' leave the password, application reference and priority empty and put 1
                        ' in the acknowledgement-request position.
                        WriteSegment("UNB+UNOC:3+" & sUNB_SenderID & "+00810506482+" & Format(Now, "yyMMdd") & ":" & Format(Now, "HHmm") & "+" & sFilenameOut & "++++1", False)
                        bFirstClient = True
                    End If

                    ' Reset for every message, so that UNT counts only this message's segments and
                    ' CNT+LI only its LINs. lUNHCounter is not reset here, so it numbers the
                    ' messages 1, 2, 3 across the whole interchange.
                    lSegmentCounter = 0
                    lLINCounter = 0
                    sMessageReference = CreateMessageReference(oBabelFile, 0)
                    lUNHCounter = lUNHCounter + 1
                    'UNH+0000001+PAYMUL:D:96A:UN'
                    WriteSegment("UNH+" & Trim(Str(lUNHCounter)) & "+PAYMUL:D:96A:UN", False)

                    'BGM+452+AN00000000155000'
                    WriteSegment("BGM+452+" & sMessageReference, False)

                    'Production date is relevant
                    If EmptyString(oBabelFile.DATE_Production) Or oBabelFile.DATE_Production = "19900101" Then
                        ' A production date of 19900101 counts as missing, the same as an empty
                        ' one, and today's date is written instead. Qualifier 102 means the value
                        ' is eight digits in CCYYMMDD form.
                        WriteDTMSegment("137", DateToString(Now), "102", False)
                    Else
                        'A productiondate is stated (from ProductionDateSetup)
                        WriteDTMSegment("137", oBabelFile.DATE_Production, "102", False)
                    End If

                    ' Each batch is handled on its own. The LIN groups built below never hold
                    ' payments from two batches, because paymentGroup is given one batch at a
                    ' time.
                    For Each oBatch In oBabelFile.Batches

                        ' One pass per group. Each pass lets paymentGroup set SpecialMark on some
                        ' payments, writes the marked ones that are not yet exported, then clears
                        ' the marks. The loop can run at most as many times as the batch has
                        ' payments, which is enough even when every payment forms its own group.
                        ' It ends early once every payment is exported.
                        For iTmp = 1 To oBatch.Payments.Count

                            ' True at the start of each pass, so the LIN-level segments come from
                            ' the first marked payment that is not yet exported. The other
                            ' payments of the pass add only their SEQ blocks under that LIN.
                            bFirstInGroup = True

                            'Set a paymentgroup on batchlevel
                            paymentGroup.Batch = oBatch
                            ' MarkIdenticalPayments runs before the writing loop because the LIN
                            ' total further down is read from paymentGroup.MON_InvoiceAmount,
                            ' which belongs to the group marked here.
                            paymentGroup.MarkIdenticalPayments(True)

                            ' Reset for each pass and raised before the LIN block, so it is always
                            ' 1 when the CR reference is built. A batch REF_Own of "ABC" therefore
                            ' gives the CR reference "ABC-1".
                            iPaymentCounter = 0
                            For Each oPayment In oBatch.Payments
                                If oPayment.SpecialMark And Not oPayment.Exported Then

                                    'Total count of payments included in the paymentgroup
                                    iPaymentCounter = iPaymentCounter + 1

                                    ' The same per-account SWIFT cache as in the classification
                                    ' pass. Consecutive payments from one debit account share a
                                    ' single lookup.
                                    If sOldAccount <> Trim(oPayment.I_Account) Then
                                        If oBabelFile.VB_ProfileInUse Then
                                            bResult = FindAccSWIFTAddr(oPayment.I_Account, oPayment.VB_Profile, iFilesetupOut, sSWIFTAddr, False, "", "")
                                        End If
                                        sOldAccount = Trim(oPayment.I_Account)
                                    End If

                                    ' The country code of a BIC is its fifth and sixth characters,
                                    ' so "ABCDNOKK" gives "NO". The payment's own BANK_I_SWIFTCode
                                    ' is tried first, and only then the looked-up address. This
                                    ' must happen before the next line overwrites BANK_I_SWIFTCode
                                    ' with the looked-up address.
                                    If EmptyString(oPayment.I_CountryCode) Then
                                        If Not EmptyString(oPayment.BANK_I_SWIFTCode) Then
                                            oPayment.I_CountryCode = Mid(oPayment.BANK_I_SWIFTCode, 5, 2)
                                        Else
                                            oPayment.I_CountryCode = Mid(sSWIFTAddr, 5, 2)
                                        End If
                                    End If
                                    oPayment.BANK_I_SWIFTCode = sSWIFTAddr

                                    ' Any address that does not start with DNBA counts as another
                                    ' bank, including an empty sSWIFTAddr, since Left of "" is "".
                                    ' For another bank, bPayToDomesticAccount is not set here and
                                    ' keeps its previous value.
                                    If Left(oPayment.BANK_I_SWIFTCode, 4) <> "DNBA" Then
                                        bOtherBank = True
                                    Else
                                        bOtherBank = False
                                    End If

                                    ' Each party and bank text is cleaned in place on the payment
                                    ' object, keeping letters, digits and the listed punctuation.
                                    ' Later writers such as WriteNADSegment see the cleaned
                                    ' values, and the changes stay on the object after export.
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

                                    ' iMax limits the unstructured free text. It is 140 for
                                    ' another bank and for international payments. For a domestic
                                    ' payment at the bank it depends on the debit account's
                                    ' country: FI and NO give 420, SE gives 1050, and DK gives
                                    ' 1435. A DK cheque also gets 1435 even when PayType is I. Any
                                    ' other country gives 140 and sets bPayToDomesticAccount,
                                    ' which switches to one payment per LIN.
                                    If bOtherBank Then
                                        iMax = 140
                                    Else
                                        Select Case oPayment.I_CountryCode
                                            Case "DK"
                                                bPayToDomesticAccount = False
                                                If oPayment.Cheque > 0 Then
                                                    iMax = 1435
                                                ElseIf oPayment.PayType = "I" Then
                                                    iMax = 140
                                                Else
                                                    iMax = 1435
                                                End If
                                            Case "FI"
                                                bPayToDomesticAccount = False
                                                If oPayment.PayType = "I" Then
                                                    iMax = 140
                                                Else
                                                    iMax = 420
                                                End If
                                            Case "NO"
                                                bPayToDomesticAccount = False
                                                If oPayment.PayType = "I" Then
                                                    iMax = 140
                                                Else
                                                    iMax = 420
                                                End If
                                            Case "SE"
                                                bPayToDomesticAccount = False
                                                If oPayment.PayType = "I" Then
                                                    iMax = 140
                                                Else
                                                    iMax = 1050
                                                End If
                                            Case Else
                                                bPayToDomesticAccount = True
                                                iMax = 140
                                        End Select
                                    End If

                                    If iMax = 0 Then
                                        iMax = 140
                                    End If

                                    ' The LIN block is written once per pass, for the first
                                    ' payment written in it: the payment date, the CR reference,
                                    ' BUS, the total amount, optional currency exchange and the
                                    ' debit-account FII.
                                    If bFirstInGroup Then
                                        bFirstInGroup = False

                                        ' Set to zero before the first WriteSEQSegment under this
                                        ' LIN, so that SEQ numbering starts again with each LIN.
                                        lSEQCounter = 0
                                        WriteLINSegment()

                                        sCountryCode = oPayment.I_CountryCode

                                        ' Compares eight-digit yyyyMMdd strings, whose text order
                                        ' matches date order. A payment date already past is moved
                                        ' to today, while today and future dates are kept. The
                                        ' date is taken from the first payment only, so the whole
                                        ' group uses it.
                                        If oPayment.DATE_Payment < Format(Now, "yyyyMMdd") Then
                                            WriteDTMSegment("203", Format(Now, "yyyyMMdd"), "102", False)
                                        Else
                                            WriteDTMSegment("203", oPayment.DATE_Payment, "102", False)
                                        End If

                                        ' With a batch REF_Own the reference is that text plus
                                        ' "-1", cleaned of invalid characters. Without one it is
                                        ' the control reference, the message number padded to four
                                        ' digits and the LIN number padded to eight. For message 2
                                        ' and LIN 3 this gives sFilenameOut followed by
                                        ' "000200000003". WriteRFFSegment limits it to 35
                                        ' characters.
                                        If Len(oBatch.REF_Own) > 0 Then
                                            WriteRFFSegment("CR", CheckForValidCharacters(Trim(oBatch.REF_Own) & "-" & Trim(Str(iPaymentCounter)), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                        Else
                                            WriteRFFSegment("CR", sFilenameOut & PadLeft(Trim(Str(lUNHCounter)), 4, "0") & PadLeft(Trim(Str(lLINCounter)), 8, "0"), 35)
                                        End If

                                        ' Salary types S and M get a fixed BUS segment. Every
                                        ' other type is passed to WriteBUSSegment, which is given
                                        ' only PayType and the code list "ZZZ".
                                        If oPayment.PayType = "S" Or oPayment.PayType = "M" Then
                                            WriteSegment("BUS+1:SAL+DO", False)
                                        Else
                                            WriteBUSSegment(oPayment.PayType, "ZZZ", "")
                                        End If

                                        ' A transfer currency must be three characters once
                                        ' trimmed. An empty one is filled from the invoice
                                        ' currency, and the payment object keeps that value. Any
                                        ' other length raises 15130, with the beneficiary, amount
                                        ' and currency in the message. sPayCurrency is set only
                                        ' here, so the whole group uses the first payment's
                                        ' currency.
                                        If Not Len(Trim(oPayment.MON_TransferCurrency)) = 3 Then
                                            If EmptyString(oPayment.MON_TransferCurrency) Then
                                                oPayment.MON_TransferCurrency = oPayment.MON_InvoiceCurrency
                                                sPayCurrency = Trim(oPayment.MON_TransferCurrency)
                                            Else
                                                Err.Raise(15130, "CreateEDIFile", LRS(15130, Nothing, Nothing, Nothing) & vbCrLf & LRS(35003, oPayment.E_Name, Nothing, Nothing) & vbCrLf & LRS(35002, ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ","), Nothing, Nothing) & vbCrLf & LRS(40007, Nothing, Nothing, Nothing) & Trim(oPayment.MON_TransferCurrency) & vbCrLf & vbCrLf & LRS(10016, Nothing, Nothing, Nothing))
                                            End If
                                        Else
                                            sPayCurrency = Trim(oPayment.MON_TransferCurrency)
                                        End If

                                        ' Domestic and salary groups get the group total as MOA
                                        ' 347 with no currency. International groups that pay in
                                        ' the invoice currency get the group total with that
                                        ' currency.
                                        If oPayment.PayType = "D" Or oPayment.PayType = "S" Or oPayment.PayType = "M" Then
                                            ' MOA+347:25000.00'
                                            WriteMOASegment("347", paymentGroup.MON_InvoiceAmount, "", False)
                                        Else
                                            If oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency Then
                                                WriteMOASegment("347", paymentGroup.MON_InvoiceAmount, sPayCurrency, False)
                                            Else
                                                ' With a currency exchange, the amount is this
                                                ' payment's invoice amount, not the group total. An
                                                ' agreed rate takes precedence over a forward rate.
                                                ' A forward rate needs a contract number for RFF FX,
                                                ' otherwise 15132 is raised. An agreed rate needs
                                                ' ERA_DealMadeWith for RFF ACX, otherwise 15133 is
                                                ' raised. With neither rate, CUX is written without
                                                ' a rate.
                                                WriteMOASegment("57", oPayment.MON_InvoiceAmount, Nothing, False)
                                                If oPayment.ERA_ExchRateAgreed = 0 Then
                                                    If oPayment.FRW_ForwardContractRate = 0 Then
                                                        WriteCUXSegment(oPayment.MON_InvoiceCurrency, oPayment.MON_TransferCurrency, "")
                                                    Else
                                                        WriteCUXSegment(oPayment.MON_InvoiceCurrency, oPayment.MON_TransferCurrency, ConvertFromAmountToString(oPayment.FRW_ForwardContractRate, "", ","))
                                                        If Not EmptyString(oPayment.FRW_ForwardContractNo) Then
                                                            WriteRFFSegment("FX", Trim(oPayment.FRW_ForwardContractNo), 35)
                                                        Else
                                                            'Should have FW deal reference on FW transactions
                                                            Err.Raise(15132, "CreateEDIFile", LRS(15132, Nothing, Nothing, Nothing) & vbCrLf & LRS(35003, oPayment.E_Name, Nothing, Nothing) & vbCrLf & LRS(35002, ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ","), Nothing, Nothing) & vbCrLf & LRS(35070, ConvertFromAmountToString(oPayment.FRW_ForwardContractRate, "", ","), Nothing, Nothing) & vbCrLf & vbCrLf & LRS(10016, Nothing, Nothing, Nothing))
                                                        End If
                                                    End If
                                                Else
                                                    WriteCUXSegment(oPayment.MON_InvoiceCurrency, oPayment.MON_TransferCurrency, ConvertFromAmountToString(oPayment.ERA_ExchRateAgreed, "", ","))
                                                    If Not EmptyString(oPayment.ERA_DealMadeWith) Then
                                                        WriteRFFSegment("ACX", Trim(oPayment.ERA_DealMadeWith), 35)
                                                    Else
                                                        Err.Raise(15133, "CreateEDIFile", LRS(15133, Nothing, Nothing, Nothing) & vbCrLf & LRS(35003, oPayment.E_Name, Nothing, Nothing) & vbCrLf & LRS(35002, ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ","), Nothing, Nothing) & vbCrLf & vbCrLf & LRS(10016, Nothing, Nothing, Nothing))
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' The account is written with qualifier RB for another
                                        ' bank and for home-bank accounts outside DK, FI, NO and
                                        ' SE, and with OR otherwise.
                                        If bPayToDomesticAccount Or bOtherBank Then
                                            WriteSegment("FII+RB+" & Trim(oPayment.I_Account), False)
                                        Else
                                            WriteSegment("FII+OR+" & Trim(oPayment.I_Account), False)
                                        End If
                                    End If

                                    ' Only domestic payments with pay code 301 are structured.
                                    ' They later list their invoices as DOC lines, and sTxt is
                                    ' neither rebuilt nor used for them. All other payments join
                                    ' every qualifier-1 free text of every invoice, each
                                    ' right-trimmed and followed by a space, then cut to iMax. For
                                    ' example, three 70-character texts become 213 characters and
                                    ' are cut to 140.
                                    If oPayment.PayType = "D" And Trim(oPayment.PayCode) = "301" Then
                                        bStructured = True
                                    Else
                                        bStructured = False
                                        sTxt = Nothing
                                        sAvtalenummer = Nothing

                                        For Each oInvoice In oPayment.Invoices
                                            For Each oFreetext In oInvoice.Freetexts
                                                If oFreetext.Qualifier = "1" Then
                                                    sTxt = sTxt & RTrim(oFreetext.Text) & " "
                                                End If
                                            Next oFreetext
                                        Next oInvoice

                                        sTxt = RTrim(Left(sTxt, iMax))
                                    End If

                                    If oPayment.Invoices.Count > 0 Then
                                        sAvtalenummer = oPayment.Invoices(1).REF_Own
                                    End If

                                    ' Each payment gets its own SEQ with its own invoice amount as
                                    ' MOA 9, so the SEQ amounts of a group add up to the LIN total
                                    ' only when the group's amount is their sum.
                                    WriteSEQSegment()
                                    WriteMOASegment("9", oPayment.MON_InvoiceAmount, "", False)

                                    ' Every PAYMUL payment must have an own reference. The
                                    ' payment's REF_Own is used first, then the REF_Own of the
                                    ' first invoice (the collection is indexed from 1). With
                                    ' neither, or with no invoices, 15134 is raised and the export
                                    ' stops.
                                    If Len(Trim(oPayment.REF_Own)) > 0 Then
                                        WriteRFFSegment("AGN", CheckForValidCharacters(Trim(oPayment.REF_Own), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                    ElseIf oPayment.Invoices.Count > 0 Then
                                        If Len(Trim(oPayment.Invoices(1).REF_Own)) > 0 Then
                                            WriteRFFSegment("AGN", CheckForValidCharacters(Trim(oPayment.Invoices(1).REF_Own), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                        Else
                                            Err.Raise(15134, "CreateEDIFile", LRS(15134, Nothing, Nothing, Nothing) & vbCrLf & LRS(35003, oPayment.E_Name, Nothing, Nothing) & vbCrLf & LRS(35002, ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ","), Nothing, Nothing) & vbCrLf & vbCrLf & LRS(10016, Nothing, Nothing, Nothing))
                                        End If
                                    Else
                                        Err.Raise(15134, "CreateEDIFile", LRS(15134, Nothing, Nothing, Nothing) & vbCrLf & LRS(35003, oPayment.E_Name, Nothing, Nothing) & vbCrLf & LRS(35002, ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ","), Nothing, Nothing) & vbCrLf & vbCrLf & LRS(10016, Nothing, Nothing, Nothing))
                                    End If

                                    ' A salary payment gets PAI 21 only when it is a cheque or has
                                    ' pay code 160, and otherwise gets no PAI.
                                    If oPayment.PayType = "S" Or oPayment.PayType = "M" Then
                                        If oPayment.Cheque > 0 Or oPayment.PayCode = "160" Then
                                            WriteSegment("PAI+::21", False)
                                        End If
                                    Else
                                        'Definitions from CREMUL
                                        '   21  Cheque - Total amount to be returned to the payer
                                        '   23  Cheque - Total amount to be paid to a creditor
                                        '   26  Cheque - Payment to be guaranteed by bank. Beneficiary specified
                                        If oPayment.Cheque > 0 Then
                                            ' Cheque types map as follows: SendToPayer gives 23,
                                            ' SendToReceiver gives 21 for a domestic payment and
                                            ' 26 otherwise, and any other positive cheque value
                                            ' gives 26. A non-cheque with Priority set gives ZZ,
                                            ' and any other payment gets no PAI.
                                            If oPayment.Cheque = BabelFiles.ChequeType.SendToPayer Then
                                                WriteSegment("PAI+::23", False)
                                            ElseIf oPayment.Cheque = BabelFiles.ChequeType.SendToReceiver Then
                                                If oPayment.PayType = "D" Then
                                                    WriteSegment("PAI+::21", False)
                                                Else
                                                    WriteSegment("PAI+::26", False)
                                                End If
                                            Else
                                                WriteSegment("PAI+::26", False)
                                            End If
                                        ElseIf oPayment.Priority Then
                                            WriteSegment("PAI+::ZZ", False)
                                        End If
                                    End If

                                    ' Charge instructions are written only for international
                                    ' payments, from the two ChargeMe flags.
                                    If oPayment.PayType = "I" Then
                                        WriteFCASegment(oPayment.MON_ChargeMeDomestic, oPayment.MON_ChargeMeAbroad, True)
                                    End If

                                    ' Cheque payments get no bank FII at all. Every other payment
                                    ' gets the beneficiary bank, and an international one also
                                    ' gets the correspondent bank, when a SWIFT code or the first
                                    ' name-and-address line of that bank is present.
                                    If oPayment.Cheque > 0 Then
                                    Else
                                        If oPayment.PayType = "I" Then
                                            WriteFIISegment(0, True, oPayment.I_CountryCode, False, True, True, "", BabelFiles.Bank.No_Bank_Specified)
                                        Else
                                            WriteFIISegment(0, True, oPayment.I_CountryCode, False, True, True, "", BabelFiles.Bank.No_Bank_Specified)
                                        End If

                                        'Writing correspondent Bank
                                        If oPayment.PayType = "I" Then
                                            If Not EmptyString(oPayment.BANK_SWIFTCodeCorrBank) Or Not EmptyString(oPayment.BANK_NameAddressCorrBank1) Then
                                                WriteFIISegment(2, True, oPayment.I_CountryCode, False, True, True, "", BabelFiles.Bank.No_Bank_Specified)
                                            End If
                                        End If
                                    End If

                                    ' Runs before WriteNADSegment so that the beneficiary NAD is
                                    ' written from whatever zip and city this call sets on the
                                    ' payment. Its result is not checked.
                                    bResult = RetrieveZipAndCityFromTheAddress(oPayment, True)
                                    WriteNADSegment(True, True, "", False, False)

                                    ' The text for the beneficiary's statement is cleaned and
                                    ' passed to WriteFTXSegment with a limit of 70, under an INP
                                    ' segment that comes first.
                                    If Not EmptyString(oPayment.Text_E_Statement) Then
                                        WriteSegment("INP+BF:BE+1:SI", False)
                                        WriteFTXSegment("AAG", CheckForValidCharacters(Trim(oPayment.Text_E_Statement), True, True, True, True, " /-?:().,'+", False, "", False), Nothing, 70)
                                    End If

                                    ' For international payments the text and code are both taken
                                    ' from the first invoice that has a non-empty STATEBANK_Text.
                                    ' If no invoice has one, both come from the last invoice.
                                    ' Missing values fall back to code "14" and the fixed text.
                                    ' For example, invoices with (no text, code "22") then (no
                                    ' text, no code) end with no code, so "14" is written.
                                    If oPayment.PayType = "I" Then
                                        WriteSegment("GIS+10", False)

                                        ' Try to find Text/Code in
                                        ' ANY invoice. It is no rule that it is set on Invoice level
                                        sGIS_Text = Nothing
                                        sGIS_Code = Nothing
                                        For Each oInvoice In oPayment.Invoices
                                            sGIS_Text = oInvoice.STATEBANK_Text
                                            sGIS_Code = oInvoice.STATEBANK_Code
                                            If Not EmptyString(sGIS_Text) Then
                                                Exit For 'Use first found
                                            End If
                                        Next

                                        If EmptyString(sGIS_Text) Then
                                            If EmptyString(sGIS_Code) Then
                                                WriteFTXSegment("REG", "Export/Import av varer", "14", 70)
                                            Else
                                                WriteFTXSegment("REG", "Export/Import av varer", sGIS_Code, 70)
                                            End If
                                        Else
                                            If EmptyString(sGIS_Code) Then
                                                WriteFTXSegment("REG", sGIS_Text, "14", 70)
                                            Else
                                                WriteFTXSegment("REG", sGIS_Text, sGIS_Code, 70)
                                            End If
                                        End If
                                    End If

                                    ' Salary payments get no remittance block. Structured payments
                                    ' get PRC 8, then a DOC 999 with MOA 9 in the payment currency
                                    ' for every invoice, then GIS 37 and the payment total as MOA
                                    ' 128. Unstructured payments get PRC 11 with the free text
                                    ' only when sTxt is not empty.
                                    If oPayment.PayType <> "S" And oPayment.PayType <> "M" Then
                                        If bStructured Then
                                            WriteSegment("PRC+8", False)
                                            For Each oInvoice In oPayment.Invoices
                                                WriteDOCSegment("999", Trim(oInvoice.Unique_Id), 35)
                                                WriteMOASegment("9", oInvoice.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                            Next oInvoice
                                            WriteSegment("GIS+37", False)
                                            WriteMOASegment("128", oPayment.MON_InvoiceAmount, Nothing, False)
                                        Else
                                            If Not EmptyString(sTxt) Then
                                                WriteSegment("PRC+11", False)
                                                WriteFTXSegment("PMD", CheckForValidCharacters(sTxt, True, True, True, True, " /-?:().,'+", False, "", False), Nothing, 70)
                                                WriteSegment("GIS+37", False)
                                            End If
                                        End If
                                    End If

                                    ' Flagged so that later passes over this batch skip the
                                    ' payment and AllPaymentsMarkedAsExported can become True. The
                                    ' flag stays on the object for the caller.
                                    oPayment.Exported = True

                                    ' For another bank, or a home-bank account outside the four
                                    ' listed countries, only one payment is written per pass. The
                                    ' remaining marked payments stay unexported and are marked
                                    ' again in a later pass, each under its own LIN.
                                    If bPayToDomesticAccount Or bOtherBank Then
                                        Exit For
                                    End If

                                End If
                            Next oPayment

                            ' The marks must be cleared before the next pass, otherwise payments
                            ' from this group would still carry SpecialMark when
                            ' MarkIdenticalPayments runs again.
                            paymentGroup.RemoveSpecialMark()
                            If paymentGroup.AllPaymentsMarkedAsExported Then
                                Exit For
                            End If

                        Next iTmp

                    Next oBatch

                    'CNT+LI: total number of LIN segments in this message
                    WriteSegment("CNT+LI:" & Trim(Str(lLINCounter)), False)
                    WriteUNTSegment("")
                Next oBabelFile

                ' Uses the control reference taken from the first file, so it matches the single
                ' UNB of the interchange.
                WriteUNZSegment(sFilenameOut)

            Case "CREMUL"

                bFirstClient = False
                bFirstPayInGroup = True
                lUNHCounter = 0

                WriteSegment("UNA:+,? ", False)

                For Each oBabelFile In oBabelFiles

                    ' A file is written only when it has a payment still to export (of the
                    ' client, when filtered); the search stops at the first one. Files with
                    ' nothing to export get no UNH.
                    bFound = False
                    For Each oBatch In oBabelFile.Batches

                        For Each oPayment In oBatch.Payments
                            ' An empty sClientNoToBeExported means no client filter, and any
                            ' unexported payment counts. With a filter set, the payment's
                            ' VB_ClientNo must also equal it. The inner Exit For leaves only the
                            ' payment loop, and the check after the loop then leaves the batch
                            ' loop.
                            If sClientNoToBeExported <> "" Then
                                If Not oPayment.Exported And oPayment.VB_ClientNo = sClientNoToBeExported Then
                                    bFound = True
                                    Exit For
                                Else
                                    bFound = False
                                End If
                            Else
                                If Not oPayment.Exported Then
                                    bFound = True
                                    Exit For
                                End If
                            End If
                        Next

                        If bFound Then
                            'exit if we found a payment to be exported
                            Exit For
                        End If

                    Next

                    If bFound Then
                        ' Unlike PAYMUL, the fixed identifier is the sender here, and the
                        ' recipient is the company number or else the file's IDENT_Receiver. Only
                        ' the last 14 characters of EDI_MessageNo are kept as control reference,
                        ' so a 20-character number loses its first six. There is no
                        ' acknowledgement-request element.
                        If Not bFirstClient Then
                            If EmptyString(oBabelFile.EDI_MessageNo) Then
                                sFilenameOut = "BAB" & Format(Now, "MMddHHmmss")
                            Else
                                sFilenameOut = Right(oBabelFile.EDI_MessageNo, 14)
                            End If

                            If Not EmptyString(sCompanyNo) Then
                                sUNB_ReceiverID = Trim(sCompanyNo)
                            Else
                                If EmptyString(oBabelFile.IDENT_Receiver) = False Then
                                    sUNB_ReceiverID = Trim(oBabelFile.IDENT_Receiver)
                                Else
                                    ' Raised with error number 1 and a literal English text, not
                                    ' an LRS message, and before any UNB is written.
                                    Err.Raise(1, "CreateEDIFile", "No receiver-ident is stated." & vbCrLf & "This may be entered in the company setup in the field 'CompanyNo'" & vbCrLf & vbCrLf & "Contact Your dealer.")
                                End If
                            End If

                            WriteSegment("UNB+UNOC:3+00810506482+" & sUNB_ReceiverID & "+" & Format(Now, "yyMMdd") & ":" & Format(Now, "HHmm") & "+" & sFilenameOut, False)
                            bFirstClient = True
                        End If

                        lSegmentCounter = 0
                        lLINCounter = 0
                        ' CREMUL takes its BGM 455 reference from CreateBGMReference, not from
                        ' CreateMessageReference as PAYMUL does.
                        sMessageReference = CreateBGMReference(oBabelFile, True)
                        lUNHCounter = lUNHCounter + 1
                        WriteSegment("UNH+" & Trim(Str(lUNHCounter)) & "+CREMUL:D:96A:UN", False)

                        WriteSegment("BGM+455+" & sMessageReference, False)

                        'Production date is relevant
                        If EmptyString(oBabelFile.DATE_Production) Or oBabelFile.DATE_Production = "19900101" Then
                            WriteDTMSegment("137", DateToString(Now), "102", False)
                        Else
                            'A productiondate is stated (from ProductionDateSetup)
                            WriteDTMSegment("137", oBabelFile.DATE_Production, "102", False)
                        End If

                        ' Only this sSpecial value adds a fixed NAD MR segment to the message
                        ' header, ahead of all LINs.
                        If sSpecial = "GARNOTO_FS" Then
                            'Writes a ordinary Bank-no
                            WriteSegment("NAD+MR+00000578096", False)
                        End If

                        For Each oBatch In oBabelFile.Batches
                            ' Only a batch with at least one payment that passes the same Exported
                            ' and client filter gets a LIN. The SEQ loop further down uses the
                            ' same filter, so a batch without such payments writes nothing.
                            bFromPaymentExportCollections = False

                            For Each oPayment In oBatch.Payments
                                If sClientNoToBeExported <> "" Then
                                    If Not oPayment.Exported And oPayment.VB_ClientNo = sClientNoToBeExported Then
                                        bFromPaymentExportCollections = True
                                        Exit For
                                    Else
                                        bFromPaymentExportCollections = False
                                    End If
                                Else
                                    If Not oPayment.Exported Then
                                        bFromPaymentExportCollections = True
                                        Exit For
                                    End If
                                End If
                            Next

                            If oBatch.Payments.Count > 0 And bFromPaymentExportCollections Then
                                lSEQCounter = 0
                                WriteLINSegment()
                                ' The LIN value date, BUS type and currency come from the batch's
                                ' first payment, even when that payment was exported earlier or
                                ' belongs to another client.
                                WriteDTMSegment("209", oBatch.Payments(1).DATE_Value, "102", False)

                                If oBatch.Payments(1).PayType = "I" Then
                                    WriteSegment("BUS++IN", False)
                                Else
                                    ' Domestic batches get the first payment's pay code converted
                                    ' for CREMUL by bbGetPayCode, followed by the fixed ":25:124"
                                    ' components.
                                    WriteSegment("BUS++DO++" & bbGetPayCode(oBatch.Payments(1).PayCode, "CREMUL", "", False, "", False) & ":25:124", False)
                                End If

                                ' The LIN total follows the same selection as the SEQ amounts
                                ' below. EVDEMEX_FEILINNBET sums the unexported payments.
                                ' DRANONEX_INCOMING sums the unexported invoices of unexported
                                ' payments. All others use the batch total.
                                If sSpecial = "EVDEMEX_FEILINNBET" Then
                                    dTotalAmount = 0
                                    For Each oPayment In oBatch.Payments
                                        If Not oPayment.Exported Then
                                            dTotalAmount = dTotalAmount + oPayment.MON_InvoiceAmount
                                        End If
                                    Next oPayment

                                ElseIf sSpecial = "DRANONEX_INCOMING" Then
                                    dTotalAmount = 0
                                    For Each oPayment In oBatch.Payments
                                        If Not oPayment.Exported Then
                                            For Each oInvoice In oPayment.Invoices
                                                If Not oInvoice.Exported Then
                                                    dTotalAmount = dTotalAmount + oInvoice.MON_InvoiceAmount
                                                End If
                                            Next
                                        End If
                                    Next oPayment

                                Else
                                    dTotalAmount = oBatch.MON_InvoiceAmount
                                End If

                                ' Only GARNOTO_FSXX writes MOA 349 with the batch total. Every
                                ' other case, GARNOTO_FS included, writes MOA 60 with dTotalAmount
                                ' in the first payment's currency.
                                If sSpecial = "GARNOTO_FSXX" Then
                                    WriteMOASegment("349", oBatch.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                Else
                                    WriteMOASegment("60", dTotalAmount, oBatch.Payments(1).MON_InvoiceCurrency, False)
                                End If

                                ' International batches give the bank reference as RFF AII and
                                ' domestic batches as RFF ACK. When REF_Bank is empty, the
                                ' qualifier is written alone.
                                If oBatch.Payments(1).PayType = "I" Then
                                    If EmptyString(oBatch.REF_Bank) Then
                                        WriteSegment("RFF+AII", False)
                                    Else
                                        WriteRFFSegment("AII", CheckForValidCharacters(oBatch.REF_Bank, True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                    End If
                                Else
                                    If EmptyString(oBatch.REF_Bank) Then
                                        WriteSegment("RFF+ACK", False)
                                    Else
                                        If sSpecial = "DRANONEX_INCOMING" Then
                                            'Ony 25 chars are used in answer back, 35 are used in order file.
                                            oBatch.REF_Bank = Left(oBatch.REF_Bank, 25)
                                        End If

                                        WriteRFFSegment("ACK", CheckForValidCharacters(oBatch.REF_Bank, True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                    End If
                                End If

                                ' The credited account in FII BF is a fixed number for
                                ' EVDEMEX_FEILINNBET. For DRANONEX_INCOMING it is the account that
                                ' FindOriginal_I_Account returns for the profile. Otherwise it is
                                ' the first payment's trimmed I_Account.
                                If sSpecial = "EVDEMEX_FEILINNBET" Then
                                    WriteSegment("FII+BF+99999999995", False)
                                ElseIf sSpecial = "DRANONEX_INCOMING" Then
                                    'Must find original account as returned in answer
                                    WriteSegment("FII+BF+" & FindOriginal_I_Account(oBabelFile.VB_Profile, iFilesetupOut, oBatch.Payments(1).I_Account), False)
                                Else
                                    WriteSegment("FII+BF+" & Trim(oBatch.Payments(1).I_Account), False)
                                End If
                            End If

                            iPaymentCounter = 0
                            For Each oPayment In oBatch.Payments

                                ' Repeats the batch-level filter for each payment, so only
                                ' payments counted above get a SEQ, and a payment is never written
                                ' twice across repeated calls.
                                If sClientNoToBeExported <> "" Then
                                    If Not oPayment.Exported And oPayment.VB_ClientNo = sClientNoToBeExported Then
                                        bExportPayment = True
                                    Else
                                        bExportPayment = False
                                    End If
                                Else
                                    If Not oPayment.Exported Then
                                        bExportPayment = True
                                    Else
                                        bExportPayment = False
                                    End If
                                End If

                                If bExportPayment Then
                                    iPaymentCounter = iPaymentCounter + 1

                                    ' Cleaned in place before WriteNADSegment reads the names and
                                    ' addresses. The cleaned values stay on the payment.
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

                                    If oPayment.PayType = "D" And Trim(oPayment.PayCode) = "301" Then
                                        bStructured = True
                                    Else
                                        bStructured = False
                                    End If

                                    If oPayment.Invoices.Count > 0 Then
                                        sAvtalenummer = oPayment.Invoices(1).REF_Own
                                    End If

                                    ' International payments carry their value date as DTM 209.
                                    ' Domestic ones carry their payment date as DTM 193.
                                    WriteSEQSegment()

                                    If oPayment.PayType = "I" Then
                                        WriteDTMSegment("209", oPayment.DATE_Value, "102", False)
                                    Else
                                        WriteDTMSegment("193", oPayment.DATE_Payment, "102", False)
                                    End If

                                    ' An empty payer account still writes FII+OR, with the
                                    ' qualifier only.
                                    If EmptyString(oPayment.E_Account) Then
                                        WriteSegment("FII+OR", False)
                                    Else
                                        WriteSegment("FII+OR+" & Trim(oPayment.E_Account), False)
                                    End If

                                    ' Cut to 25 characters on the payment object itself, before
                                    ' RFF ACK is written, so later readers of REF_Bank1 also see
                                    ' the shorter value.
                                    If sSpecial = "DRANONEX_INCOMING" Then
                                        oPayment.REF_Bank1 = Left(oPayment.REF_Bank1, 25)
                                    End If

                                    ' RFF ACK comes first when both bank references exist, and
                                    ' either one alone is still written. Unlike the batch
                                    ' reference, neither goes through CheckForValidCharacters.
                                    If Not EmptyString(oPayment.REF_Bank1) Then
                                        WriteRFFSegment("ACK", oPayment.REF_Bank1, 35)
                                        If Not EmptyString(oPayment.REF_Bank2) Then
                                            WriteRFFSegment("ACD", oPayment.REF_Bank2, 35)
                                        End If
                                    Else
                                        If Not EmptyString(oPayment.REF_Bank2) Then
                                            WriteRFFSegment("ACD", oPayment.REF_Bank2, 35)
                                        End If
                                    End If

                                    ' International payments get the booked amount as MOA 60 and
                                    ' the originally paid amount as MOA 98, with CUX from the
                                    ' original currency to the booked one. When no original amount
                                    ' is stored, MOA 98 repeats the booked amount and CUX names
                                    ' the same currency twice.
                                    If oPayment.PayType = "I" Then
                                        WriteMOASegment("60", oPayment.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                        If oPayment.MON_OriginallyPaidAmount = 0 Then
                                            WriteMOASegment("98", oPayment.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                            WriteCUXSegment(oPayment.MON_InvoiceCurrency, oPayment.MON_InvoiceCurrency, "")
                                        Else
                                            WriteMOASegment("98", oPayment.MON_OriginallyPaidAmount, oPayment.MON_OriginallyPaidCurrency, False)
                                            WriteCUXSegment(oPayment.MON_OriginallyPaidCurrency, oPayment.MON_InvoiceCurrency, "")
                                        End If
                                    Else
                                        ' With DRANONEX_INCOMING the domestic MOA 119 counts only
                                        ' unexported invoices. Invoices of 100 (exported) and 250
                                        ' give 250. All other cases use the payment's invoice
                                        ' amount.
                                        If sSpecial = "DRANONEX_INCOMING" Then
                                            dPaymentAmount = 0
                                            For Each oInvoice In oPayment.Invoices
                                                If Not oInvoice.Exported Then
                                                    dPaymentAmount = dPaymentAmount + oInvoice.MON_InvoiceAmount
                                                End If
                                            Next
                                            WriteMOASegment("119", dPaymentAmount, "", False)
                                        Else
                                            WriteMOASegment("119", oPayment.MON_InvoiceAmount, "", False)
                                        End If
                                    End If

                                    ' The payee (I_Name) is written as party BE and the payer
                                    ' (E_Name) as party PL, each only when the name is present.
                                    ' The second argument is True only when that party's zip is
                                    ' present.
                                    If Not EmptyString(oPayment.I_Name) Then
                                        If EmptyString(oPayment.I_Zip) Then
                                            WriteNADSegment(False, False, "BE", False, True)
                                        Else
                                            WriteNADSegment(False, True, "BE", False, True)
                                        End If
                                    End If

                                    If Not EmptyString(oPayment.E_Name) Then
                                        If EmptyString(oPayment.E_Zip) Then
                                            WriteNADSegment(True, False, "PL", False, True)
                                        Else
                                            WriteNADSegment(True, True, "PL", False, True)
                                        End If
                                    End If

                                    ' The statement text goes to FTX AAG as stored, without the
                                    ' character cleaning PAYMUL applies.
                                    If Not EmptyString(oPayment.Text_E_Statement) Then
                                        WriteSegment("INP+BF+2:SI", False)
                                        WriteFTXSegment("AAG", oPayment.Text_E_Statement, Nothing, 70)
                                    End If

                                    ' FCA follows from the two charge flags. Abroad and domestic
                                    ' together give 13, domestic only gives 14, and neither gives
                                    ' 15. Abroad alone writes no FCA. A non-zero charge amount
                                    ' then goes into a hand-built MOA 131 with "," as decimal mark
                                    ' and ":::4" appended.
                                    If oPayment.PayType = "I" Then
                                        If oPayment.MON_ChargeMeAbroad Then
                                            If oPayment.MON_ChargeMeDomestic Then
                                                WriteSegment("FCA+13", False)
                                            End If
                                        Else
                                            If oPayment.MON_ChargeMeDomestic Then
                                                WriteSegment("FCA+14", False)
                                            Else
                                                WriteSegment("FCA+15", False)
                                            End If
                                        End If
                                        If Not oPayment.MON_ChargesAmount = 0 Then
                                            WriteSegment("MOA+131:" & ConvertFromAmountToString(oPayment.MON_ChargesAmount, Nothing, sDecimalSep) & ":::4", False)
                                        End If
                                    End If

                                    ' OCR pay codes list every invoice with DOC 998 when negative
                                    ' and 999 otherwise. Pay code 629 lists only unexported
                                    ' invoices, with DOC 381 or 380, using Unique_Id or else
                                    ' InvoiceNo, after CheckForSeperators. MOA 12 always carries
                                    ' the absolute amount, so -50 gives DOC 381 or 998 with MOA 12
                                    ' of 50.
                                    If IsOCR(oPayment.PayCode) Or oPayment.PayCode = "629" Then
                                        WriteSegment("PRC+8", False)
                                        If IsOCR(oPayment.PayCode) Then
                                            For Each oInvoice In oPayment.Invoices
                                                If oInvoice.MON_InvoiceAmount < 0 Then
                                                    WriteSegment("DOC+998+" & oInvoice.Unique_Id, False)
                                                Else
                                                    WriteSegment("DOC+999+" & oInvoice.Unique_Id, False)
                                                End If
                                                WriteMOASegment("12", Math.Abs(oInvoice.MON_InvoiceAmount), "", False)
                                            Next
                                        Else
                                            For Each oInvoice In oPayment.Invoices
                                                If Not oInvoice.Exported Then
                                                    If Not EmptyString(oInvoice.Unique_Id) Then
                                                        If oInvoice.MON_InvoiceAmount < 0 Then
                                                            WriteSegment("DOC+381+" & CheckForSeperators(oInvoice.Unique_Id), False)
                                                        Else
                                                            WriteSegment("DOC+380+" & CheckForSeperators(oInvoice.Unique_Id), False)
                                                        End If
                                                    Else
                                                        If oInvoice.MON_InvoiceAmount < 0 Then
                                                            WriteSegment("DOC+381+" & CheckForSeperators(oInvoice.InvoiceNo), False)
                                                        Else
                                                            WriteSegment("DOC+380+" & CheckForSeperators(oInvoice.InvoiceNo), False)
                                                        End If
                                                    End If
                                                    WriteMOASegment("12", Math.Abs(oInvoice.MON_InvoiceAmount), "", False)
                                                End If
                                            Next
                                        End If
                                        WriteSegment("GIS+37", False)
                                    Else
                                        ' Any other pay code gets PRC 11 with the joined
                                        ' qualifier-1 free texts. Unlike PAYMUL, the text is not
                                        ' cut to a maximum first, and FTX PMD is written even when
                                        ' the text is empty.
                                        WriteSegment("PRC+11", False)
                                        sTxt = Nothing
                                        For Each oInvoice In oPayment.Invoices
                                            For Each oFreetext In oInvoice.Freetexts
                                                If oFreetext.Qualifier = "1" Then
                                                    sTxt = sTxt & RTrim(oFreetext.Text) & " "
                                                End If
                                            Next oFreetext
                                        Next oInvoice
                                        WriteFTXSegment("PMD", sTxt, Nothing, 70)
                                    End If

                                    oPayment.Exported = True
                                End If
                            Next oPayment

                        Next oBatch

                        ' Written only for files that had something to export. If no file
                        ' qualified, no UNB or UNH is written, but UNZ still follows with the
                        ' control reference left empty.
                        WriteSegment("CNT+LI:" & Trim(Str(lLINCounter)), False)
                        WriteUNTSegment("")
                    End If
                Next oBabelFile

                WriteUNZSegment(sFilenameOut)

            Case "DEBMUL"
                WriteSegment("UNA:+,? ", False)

                bFirstClient = False
                bFirstPayInGroup = True
                lUNHCounter = 0
                sOldAccount = ""
                bExportOnlyCorrectFormatID = False

                For Each oBabelFile In oBabelFiles
                    ' The reply reuses the header of the incoming interchange stored on the file.
                    ' sUNH is read but not used after this.
                    sUNB = oBabelFile.UNBSegmentet
                    sUNH = oBabelFile.UNHSegmentet

                    If Not bFirstClient Then
                        ' After five rounds, iPos1 and iPos2 are the fourth and fifth plus signs.
                        ' The text between them is element four, the date and time, and the text
                        ' after the fifth plus sign is element five, the control reference.
                        ' "UNB+A+B+C+D+E+F" gives "D" and "E". A sixth plus sign must follow the
                        ' control reference, otherwise Mid gets a negative length and raises an
                        ' error.
                        iPos1 = 1
                        iPos2 = 1
                        sTemp = ""
                        For iCounter = 1 To 5
                            iPos1 = iPos2
                            iPos2 = iPos2 + 1
                            iPos2 = InStr(iPos2, sUNB, "+")
                        Next iCounter
                        sTemp = Mid(sUNB, iPos1 + 1, iPos2 - iPos1 - 1)
                        sFilenameOut = Mid(sUNB, iPos2 + 1, InStr(iPos2 + 1, sUNB, "+") - iPos2 - 1)

                        ' The recipient is the company number first, then the fixed value for
                        ' GALBEMEX_FOKUS, then the file's IDENT_Receiver. Only when all are
                        ' missing is 15121 raised.
                        If Not EmptyString(sCompanyNo) Then
                            sUNB_ReceiverID = Trim(sCompanyNo)
                        ElseIf sSpecial = "GALBEMEX_FOKUS" Then
                            sUNB_ReceiverID = "1438086569"
                        ElseIf Not EmptyString(oBabelFile.IDENT_Receiver) Then
                            sUNB_ReceiverID = Trim(oBabelFile.IDENT_Receiver)
                        Else
                            Err.Raise(15121, "CreateEDIFile", LRS(15121, Nothing, Nothing, Nothing))
                        End If

                        ' The outgoing UNB has the fixed identifier as sender and copies the
                        ' incoming date, time and control reference, so UNZ carries the incoming
                        ' reference too.
                        WriteSegment("UNB+UNOC:3+00810506482+" & sUNB_ReceiverID & "+" & sTemp & "+" & sFilenameOut, False)
                        bFirstClient = True
                    End If

                    lSegmentCounter = 0
                    lLINCounter = 0
                    lUNHCounter = lUNHCounter + 1
                    WriteSegment("UNH+" & Trim(Str(lUNHCounter)) & "+DEBMUL:D:96A:UN", False)

                    ' BGM 470 uses the file's EDI_MessageNo as stored, unlike CREMUL, which keeps
                    ' only its last 14 characters for the UNB. It falls back to
                    ' CreateMessageReference.
                    If Not EmptyString(oBabelFile.EDI_MessageNo) Then
                        sMessageReference = oBabelFile.EDI_MessageNo
                    Else
                        sMessageReference = CreateMessageReference(oBabelFile, 0)
                    End If
                    WriteSegment("BGM+470+" & sMessageReference, False)

                    If EmptyString(oBabelFile.DATE_Production) Or oBabelFile.DATE_Production = "19900101" Then
                        WriteDTMSegment("137", DateToString(Now), "102", False)
                    Else
                        WriteDTMSegment("137", oBabelFile.DATE_Production, "102", False)
                    End If

                    ' DEBMUL writes one LIN per batch, from the first payment, and every payment
                    ' is written whatever its Exported flag. Dates of 19900101 count as missing
                    ' and get no DTM. The LIN total is the batch amount in the first payment's
                    ' currency.
                    For Each oBatch In oBabelFile.Batches
                        bLINWritten = False
                        For Each oPayment In oBatch.Payments
                            If Not bLINWritten Then
                                WriteLINSegment()
                                If oPayment.DATE_Value = "19900101" Then
                                Else
                                    WriteDTMSegment("209", oPayment.DATE_Value, "102", False)
                                End If
                                If oPayment.DATE_Payment = "19900101" Then
                                Else
                                    WriteDTMSegment("202", oPayment.DATE_Payment, "102", False)
                                End If
                                If oPayment.PayType = "I" Then
                                    WriteSegment("BUS++IN", False)
                                Else
                                    WriteSegment("BUS++DO", False)
                                End If
                                WriteMOASegment("60", oBatch.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                If Not EmptyString(oBatch.REF_Bank) Then
                                    WriteRFFSegment("ACK", oBatch.REF_Bank, 35)
                                End If
                                If Not EmptyString(oBatch.REF_Own) Then
                                    WriteRFFSegment("CR", oBatch.REF_Own, 35)
                                End If
                                If Not EmptyString(oPayment.I_Account) Then
                                    WriteSegment("FII+OR+" & oPayment.I_Account, False)
                                End If
                                bLINWritten = True
                            End If

                            ' Each payment carries the beneficiary bank and, when present, the
                            ' correspondent bank. It also carries whichever references exist, the
                            ' invoice amount as MOA 60, and the transferred amount as MOA 98 when
                            ' a transfer currency is set.
                            WriteSEQSegment()
                            WriteFIISegment(0, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)
                            If Not EmptyString(oPayment.BANK_SWIFTCodeCorrBank) Or Not EmptyString(oPayment.BANK_NameAddressCorrBank1) Then
                                WriteFIISegment(2, True, oPayment.I_CountryCode, False, False, True, "", BabelFiles.Bank.No_Bank_Specified)
                            End If
                            If Not EmptyString(oPayment.REF_Own) Then
                                WriteRFFSegment("AGN", Trim(oPayment.REF_Own), 35)
                            End If
                            If Not EmptyString(oPayment.REF_Bank1) Then
                                WriteRFFSegment("ACK", Trim(oPayment.REF_Bank1), 35)
                            End If
                            If Not EmptyString(oPayment.REF_Bank2) Then
                                WriteRFFSegment("ACD", Trim(oPayment.REF_Bank2), 35)
                            End If
                            WriteMOASegment("60", oPayment.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                            If Not EmptyString(oPayment.MON_TransferCurrency) Then
                                WriteMOASegment("98", oPayment.MON_TransferredAmount, oPayment.MON_TransferCurrency, False)
                            End If
                            ' The rate text comes from CStr, so its decimal mark follows the
                            ' current culture rather than sDecimalSep.
                            If oPayment.MON_AccountExchRate > 0 Then
                                WriteCUXSegment(oPayment.MON_InvoiceCurrency, oPayment.MON_TransferCurrency, CStr(oPayment.MON_AccountExchRate))
                            End If
                            WriteNADSegment(True, True, "BE", False, False)
                            ' International payments add charge instructions. A positive charge
                            ' amount is written as MOA 23 in the charges currency.
                            If oPayment.PayType = "I" Then
                                WriteFCASegment(oPayment.MON_ChargeMeDomestic, oPayment.MON_ChargeMeAbroad, True)
                                If oPayment.MON_ChargesAmount > 0 Then
                                    WriteMOASegment("23", oPayment.MON_ChargesAmount, oPayment.MON_ChargesCurrency, False)
                                End If
                            End If
                            oPayment.Exported = True
                        Next oPayment
                    Next oBatch

                    WriteSegment("CNT+LI:" & Trim(Str(lLINCounter)), False)
                    WriteUNTSegment("")
                Next oBabelFile

                WriteUNZSegment(sFilenameOut)

            Case "BANSTA"
                WriteSegment("UNA:+,? ", False)

                bFirstClient = False
                bFirstPayInGroup = True
                lUNHCounter = 0
                sOldAccount = ""
                bExportOnlyCorrectFormatID = False

                For Each oBabelFile In oBabelFiles
                    sUNB = oBabelFile.UNBSegmentet
                    sUNH = oBabelFile.UNHSegmentet

                    If Not bFirstClient Then
                        iPos1 = 1
                        iPos2 = 1
                        sTemp = ""
                        For iCounter = 1 To 5
                            iPos1 = iPos2
                            iPos2 = iPos2 + 1
                            iPos2 = InStr(iPos2, sUNB, "+")
                        Next iCounter
                        sTemp = Mid(sUNB, iPos1 + 1, iPos2 - iPos1 - 1)
                        sFilenameOut = Mid(sUNB, iPos2 + 1, InStr(iPos2 + 1, sUNB, "+") - iPos2 - 1)

                        If Not EmptyString(sCompanyNo) Then
                            sUNB_ReceiverID = Trim(sCompanyNo)
                        ElseIf sSpecial = "GALBEMEX_FOKUS" Then
                            sUNB_ReceiverID = "1438086569"
                        ElseIf Not EmptyString(oBabelFile.IDENT_Receiver) Then
                            sUNB_ReceiverID = Trim(oBabelFile.IDENT_Receiver)
                        Else
                            Err.Raise(15121, "CreateEDIFile", LRS(15121, Nothing, Nothing, Nothing))
                        End If

                        WriteSegment("UNB+UNOC:3+00810506482+" & sUNB_ReceiverID & "+" & sTemp & "+" & sFilenameOut, False)
                        bFirstClient = True
                    End If

                    lSegmentCounter = 0
                    lLINCounter = 0
                    lUNHCounter = lUNHCounter + 1
                    WriteSegment("UNH+" & Trim(Str(lUNHCounter)) & "+BANSTA:D:96A:UN", False)

                    If Not EmptyString(oBabelFile.EDI_MessageNo) Then
                        sMessageReference = oBabelFile.EDI_MessageNo
                    Else
                        sMessageReference = CreateMessageReference(oBabelFile, 0)
                    End If
                    WriteSegment("BGM+77+" & sMessageReference, False)

                    If EmptyString(oBabelFile.DATE_Production) Or oBabelFile.DATE_Production = "19900101" Then
                        WriteDTMSegment("137", DateToString(Now), "102", False)
                    Else
                        WriteDTMSegment("137", oBabelFile.DATE_Production, "102", False)
                    End If

                    ' A fixed FII MS segment is written once per message, ahead of the first LIN.
                    WriteSegment("FII+MS++DNBANOKK:25:5", False)

                    ' BANSTA writes one LIN per payment, not per batch. Every payment is included
                    ' and marked Exported.
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            WriteLINSegment()
                            If Not EmptyString(oPayment.REF_Bank1) Then
                                ' The two bank references become RFF DM and RFF CR, and the own
                                ' reference RFF AGN. Each is cleaned and written only when
                                ' present.
                                WriteRFFSegment("DM", CheckForValidCharacters(Trim(oPayment.REF_Bank1), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                            End If
                            If Not EmptyString(oPayment.REF_Bank2) Then
                                WriteRFFSegment("CR", CheckForValidCharacters(Trim(oPayment.REF_Bank2), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                            End If
                            If Not EmptyString(oPayment.REF_Own) Then
                                WriteRFFSegment("AGN", CheckForValidCharacters(Trim(oPayment.REF_Own), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                            End If
                            WriteSEQSegment()
                            sTemp = oPayment.StatusCode
                            ' Every BANSTA status code goes through
                            ' GalbemexFokusConvertBANSTACode, whatever sSpecial holds.
                            sTemp = GalbemexFokusConvertBANSTACode(sTemp)
                            WriteSegment("GIS+" & sTemp, False)
                            If Not EmptyString(oPayment.StatusText) Then
                                ' The payment's status text goes to FTX AAO, limited to 70, and
                                ' only when present.
                                WriteFTXSegment("AAO", oPayment.StatusText, Nothing, 70)
                            End If
                            oPayment.Exported = True
                        Next oPayment
                    Next oBatch

                    WriteSegment("CNT+LI:" & Trim(Str(lLINCounter)), False)
                    WriteUNTSegment("")
                Next oBabelFile

                WriteUNZSegment(sFilenameOut)

            Case "CONTRL"
                WriteSegment("UNA:+,? ", False)

                ' With GALBEMEX_FOKUS, batches are grouped by the interchange reference stored in
                ' their UCIString, and one UCI is written per reference. The UCI is written only
                ' after the method has checked that every batch the reference announces is
                ' present. Otherwise each file gets its own message with one UCI per batch.
                If sSpecial = "GALBEMEX_FOKUS" Then
                    bFirstPayInGroup = True
                    lUNHCounter = 0
                    ' -1 matches no file or batch Index, so no UNT is written until a scan has
                    ' found the last batch of a reference.
                    iLastBabelFileIndex = -1
                    iLastBatchIndex = -1
                    sOldAccount = ""
                    bExportOnlyCorrectFormatID = False
                    sOldUCIRef = ""

                    For Each oBabelFile In oBabelFiles
                        sUNB = oBabelFile.UNBSegmentet
                        sUNH = oBabelFile.UNHSegmentet

                        For Each oBatch In oBabelFile.Batches
                            ' The element is split as follows: its first character is dropped, the
                            ' next three from the end are the message counter, and the last three
                            ' are the number of batches. For "XREF123002005", sUCIRef is "REF123",
                            ' sMsgCounter is "002" and sNoOfBatches is "005". After the first
                            ' character, the text must have at least six characters, or Left gets
                            ' a negative length.
                            sUCIRef = xDelim(oBatch.UCIString, "+", 2, "", "", "")
                            sUCIRef = Mid(sUCIRef, 2)
                            sMsgCounter = Mid(sUCIRef, Len(sUCIRef) - 5, 3)
                            sUCIRef = Left(sUCIRef, Len(sUCIRef) - 6)

                            ' A new reference starts a scan of every file and batch. It counts the
                            ' batches with the same reference until the announced number is
                            ' reached and records the Index of the file and batch where that
                            ' happens. Any batch of the reference whose fifth element starts with
                            ' "7" makes the whole reference count as not accepted.
                            If sUCIRef <> sOldUCIRef Then
                                sBatchCounter = 0
                                bFoundLastBatch = False
                                bAccepted = True
                                bFirstUCI = True
                                bFirstClient = False
                                sOldUCIRef = sUCIRef
                                sNoOfBatches = Right(xDelim(oBatch.UCIString, "+", 2, "", "", ""), 3)

                                'Find the last batch belonging to this interchange
                                For Each oBabelFileToCheck In oBabelFiles
                                    For Each oBatchToCheck In oBabelFileToCheck.Batches
                                        sUCIRefToCheck = xDelim(oBatchToCheck.UCIString, "+", 2, "", "", "")
                                        sUCIRefToCheck = Mid(sUCIRefToCheck, 2)
                                        sUCIRefToCheck = Left(sUCIRefToCheck, Len(sUCIRefToCheck) - 6)
                                        If sUCIRefToCheck = sUCIRef Then
                                            If Left(xDelim(oBatchToCheck.UCIString, "+", 5, "", "", ""), 1) = "7" Then
                                                bAccepted = False
                                            End If
                                            sBatchCounter = sBatchCounter + 1
                                            If sBatchCounter = Val(sNoOfBatches) Then
                                                bFoundLastBatch = True
                                                iLastBabelFileIndex = oBabelFileToCheck.Index
                                                iLastBatchIndex = oBatchToCheck.Index
                                                Exit For
                                            End If
                                        End If
                                    Next oBatchToCheck
                                Next oBabelFileToCheck
                            End If

                            sUCI = oBatch.UCIString

                            ' A reference whose announced batch count is never reached raises
                            ' 15101. Nothing is written for it except what earlier references
                            ' already wrote.
                            If bFoundLastBatch Then
                                If bFirstUCI Then
                                    ' bFirstClient is reset with every new reference, so each
                                    ' reference writes a UNB carrying "CONTRL" as its application
                                    ' reference, and its own numbered UNH.
                                    If Not bFirstClient Then
                                        iPos1 = 1
                                        iPos2 = 1
                                        sTemp = ""
                                        For iCounter = 1 To 5
                                            iPos1 = iPos2
                                            iPos2 = iPos2 + 1
                                            iPos2 = InStr(iPos2, sUNB, "+")
                                        Next iCounter
                                        sTemp = Mid(sUNB, iPos1 + 1, iPos2 - iPos1 - 1)
                                        sFilenameOut = Mid(sUNB, iPos2 + 1, InStr(iPos2 + 1, sUNB, "+") - iPos2 - 1)

                                        If Not EmptyString(sCompanyNo) Then
                                            sUNB_ReceiverID = Trim(sCompanyNo)
                                        ElseIf sSpecial = "GALBEMEX_FOKUS" Then
                                            sUNB_ReceiverID = "1438086569"
                                        ElseIf Not EmptyString(oBabelFile.IDENT_Receiver) Then
                                            sUNB_ReceiverID = Trim(oBabelFile.IDENT_Receiver)
                                        Else
                                            Err.Raise(15121, "CreateEDIFile", LRS(15121, Nothing, Nothing, Nothing))
                                        End If

                                        WriteSegment("UNB+UNOC:3+00810506482+" & sUNB_ReceiverID & "+" & sTemp & "+" & sFilenameOut & "++CONTRL", False)
                                        bFirstClient = True

                                        lSegmentCounter = 0
                                        lUNHCounter = lUNHCounter + 1
                                        WriteSegment("UNH+" & Trim(Str(lUNHCounter)) & "+CONTRL:3:1:UN", False)
                                    End If

                                    ' After four rounds, the text between the first and second
                                    ' plus signs is the reference, trimmed the same way as
                                    ' sUCIRef. The next element is the sender, cut at its first
                                    ' colon, and the one after it is the recipient. UCIString must
                                    ' contain at least four plus signs.
                                    iPos1 = 1
                                    iPos2 = 1
                                    sTemp = ""
                                    For iCounter = 1 To 4
                                        iPos1 = iPos2
                                        iPos2 = iPos2 + 1
                                        iPos2 = InStr(iPos2, sUCI, "+")
                                        If iCounter = 2 Then
                                            sUCIReference = Mid(sUCI, iPos1 + 1, iPos2 - iPos1 - 1)
                                            sUCIReference = Mid(sUCIReference, 2)
                                            sUCIReference = Left(sUCIReference, Len(sUCIReference) - 6)
                                        ElseIf iCounter = 3 Then
                                            sUNB_SenderID = Mid(sUCI, iPos1 + 1, iPos2 - iPos1 - 1)
                                            If InStr(1, sUNB_SenderID, ":") > 0 Then
                                                sUNB_SenderID = Left(sUNB_SenderID, InStr(1, sUNB_SenderID, ":") - 1)
                                            End If
                                        ElseIf iCounter = 4 Then
                                            sUNB_ReceiverID = Mid(sUCI, iPos1 + 1, iPos2 - iPos1 - 1)
                                            ' The parsed recipient is overwritten at once, so the
                                            ' UCI always names the same fixed identifier that the
                                            ' UNB uses as sender.
                                            sUNB_ReceiverID = "00810506482"
                                        End If
                                    Next iCounter

                                    If sSpecial = "GALBEMEX_FOKUS" Then
                                        ' Inside this branch sSpecial always equals
                                        ' GALBEMEX_FOKUS, so the sender parsed above is always
                                        ' replaced by this fixed value.
                                        sUNB_SenderID = "1438086569"
                                    End If

                                    ' The action code is 4 when no batch of the reference had a
                                    ' fifth element starting with "7", and 7 otherwise.
                                    If bAccepted Then
                                        WriteSegment("UCI+" & sUCIReference & "+" & sUNB_SenderID & "+" & sUNB_ReceiverID & "+4", False)
                                    Else
                                        WriteSegment("UCI+" & sUCIReference & "+" & sUNB_SenderID & "+" & sUNB_ReceiverID & "+7", False)
                                    End If
                                    bFirstUCI = False
                                End If

                                ' When the reference is not accepted, every batch of it adds a UCM
                                ' with its own message counter, the PAYMUL message type and the
                                ' first character of its own fifth element.
                                If Not bAccepted Then
                                    WriteSegment("UCM+" & sMsgCounter & "+PAYMUL:D:96A:UN+" & Left(xDelim(sUCI, "+", 5, "", "", ""), 1), False)
                                End If
                            Else
                                Err.Raise(15101, "CreateDnBNOR_EDIFile", LRS(15101, Nothing, Nothing, Nothing))
                            End If

                            ' Every payment of the batch is marked Exported, whatever the outcome,
                            ' since CONTRL answers whole batches.
                            For Each oPayment In oBatch.Payments
                                oPayment.Exported = True
                            Next oPayment

                            ' UNT closes the message only at the batch recorded as the last one of
                            ' the reference, so all UCM segments of that reference fall inside one
                            ' UNH to UNT message.
                            If iLastBabelFileIndex = oBabelFile.Index Then
                                If iLastBatchIndex = oBatch.Index Then
                                    WriteUNTSegment("")
                                End If
                            End If
                        Next oBatch
                    Next oBabelFile

                    WriteUNZSegment(sFilenameOut)

                Else
                    ' Without GALBEMEX_FOKUS there is one UNB for the interchange and one CONTRL
                    ' message per file. Each batch gets a UCI with its reference untrimmed, the
                    ' sender cut at its first colon, the recipient as stored, and the file's
                    ' StatusCode as action.
                    bFirstClient = False
                    bFirstPayInGroup = True
                    lUNHCounter = 0
                    sOldAccount = ""
                    bExportOnlyCorrectFormatID = False

                    For Each oBabelFile In oBabelFiles
                        sUNB = oBabelFile.UNBSegmentet
                        sUNH = oBabelFile.UNHSegmentet

                        If Not bFirstClient Then
                            iPos1 = 1
                            iPos2 = 1
                            sTemp = ""
                            For iCounter = 1 To 5
                                iPos1 = iPos2
                                iPos2 = iPos2 + 1
                                iPos2 = InStr(iPos2, sUNB, "+")
                            Next iCounter
                            sTemp = Mid(sUNB, iPos1 + 1, iPos2 - iPos1 - 1)
                            sFilenameOut = Mid(sUNB, iPos2 + 1, InStr(iPos2 + 1, sUNB, "+") - iPos2 - 1)

                            If Not EmptyString(sCompanyNo) Then
                                sUNB_ReceiverID = Trim(sCompanyNo)
                            ElseIf Not EmptyString(oBabelFile.IDENT_Receiver) Then
                                sUNB_ReceiverID = Trim(oBabelFile.IDENT_Receiver)
                            Else
                                Err.Raise(15121, "CreateEDIFile", LRS(15121, Nothing, Nothing, Nothing))
                            End If

                            WriteSegment("UNB+UNOC:3+00810506482+" & sUNB_ReceiverID & "+" & sTemp & "+" & sFilenameOut & "++CONTRL", False)
                            bFirstClient = True
                        End If

                        lSegmentCounter = 0
                        lUNHCounter = lUNHCounter + 1
                        WriteSegment("UNH+" & Trim(Str(lUNHCounter)) & "+CONTRL:3:1:UN", False)

                        For Each oBatch In oBabelFile.Batches
                            sUCI = oBatch.UCIString
                            iPos1 = 1
                            iPos2 = 1
                            sTemp = ""
                            For iCounter = 1 To 4
                                iPos1 = iPos2
                                iPos2 = iPos2 + 1
                                iPos2 = InStr(iPos2, sUCI, "+")
                                If iCounter = 2 Then
                                    sUCIReference = Mid(sUCI, iPos1 + 1, iPos2 - iPos1 - 1)
                                ElseIf iCounter = 3 Then
                                    sUNB_SenderID = Mid(sUCI, iPos1 + 1, iPos2 - iPos1 - 1)
                                    If InStr(1, sUNB_SenderID, ":") > 0 Then
                                        sUNB_SenderID = Left(sUNB_SenderID, InStr(1, sUNB_SenderID, ":") - 1)
                                    End If
                                ElseIf iCounter = 4 Then
                                    sUNB_ReceiverID = Mid(sUCI, iPos1 + 1, iPos2 - iPos1 - 1)
                                End If
                            Next iCounter

                            WriteSegment("UCI+" & sUCIReference & "+" & sUNB_SenderID & "+" & sUNB_ReceiverID & "+" & oBabelFile.StatusCode, False)

                            For Each oPayment In oBatch.Payments
                                oPayment.Exported = True
                            Next oPayment
                        Next oBatch

                        WriteUNTSegment("")
                    Next oBabelFile

                    WriteUNZSegment(sFilenameOut)
                End If

        End Select

        ' Called once after whichever branch ran, even for an unrecognised format, with an empty
        ' segment and True as the second argument.
        WriteSegment("", True)

        ' Only the PAYMUL branch creates the group object. For the other formats it is Nothing,
        ' and this check skips it.
        If Not paymentGroup Is Nothing Then
            paymentGroup = Nothing
        End If
        On Error GoTo 0

        Exit Function

' Runs for every error raised after On Error GoTo L43. The group object is released before the
' error goes on to the caller.
L43:
        If Not paymentGroup Is Nothing Then
            paymentGroup = Nothing
        End If
        ' Number and description are passed on unchanged. Only the source becomes this method's
        ' name, replacing "CreateEDIFile" or whatever the raising code gave.
        Err.Raise(Err.Number, "CreateDnBNOR_EDIFile", Err.Description)
    End Function

    ''' <summary>
    ''' The GIS code of a payment's status in the BANSTA reply: 02 (processed) gives 1, and any other
    ''' status gives 3, as in the other BANSTA writer of this class.
    ''' </summary>
    Private Function GalbemexFokusConvertBANSTACode(ByVal sStatusCode As String) As String
        ' Compares as text, so only the exact string "02" gives "1". Values such as "2" or " 02"
        ' give "3".
        If sStatusCode = "02" Then
            GalbemexFokusConvertBANSTACode = "1"
        Else
            GalbemexFokusConvertBANSTACode = "3"
        End If
    End Function

End Class
