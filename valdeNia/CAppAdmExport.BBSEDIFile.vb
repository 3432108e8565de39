' Writes an EDIFACT interchange from the loaded files: a CREMUL incoming-payment report or a
' PAYMUL payment order, chosen by sFormat. Both branches write UNA and a single UNB. They then
' write one UNH message per file (in CREMUL, only files with qualifying payments), with LIN groups
' per batch in CREMUL or per group of payments marked as identical in PAYMUL, each followed by
' per-payment SEQ groups. Each message closes with CNT and UNT, and the interchange closes with a
' UNZ that reuses the UNB reference. The segment writers rely on the separator fields set at the
' start, on the UNH, LIN, SEQ and segment counters, and on the oBabelFile, oBatch, oPayment and
' oInvoice variables that the loops here advance, none of which are declared in this method.
' Written payments are flagged Exported, and missing mandatory data raises numbered errors whose
' texts come from LRS.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class CAppAdmExport

    ''' <summary>
    ''' When sCompanyNo is not empty, it becomes the sender identification in UNB and takes
    ''' precedence over the file's own identifiers. sFormat picks the branch; a value other than
    ''' CREMUL or PAYMUL skips both branches and only reaches the closing WriteSegment call.
    ''' </summary>
    Private Function CreateBBSEDIFile(ByRef sCompanyNo As String, ByRef sFormat As String) As Boolean

        ' Holds the last sender account looked up. Comparing against it means FindAccSWIFTAddr
        ' runs only when the account changes from one payment to the next, and sI_SWIFTAddress
        ' keeps the BIC found for that account in between.
        Dim sOldI_Account As String
        Dim bAccountOK As Boolean
        Dim sMessageReference As String
        Dim sCompanyReference As String
        Dim sTmp As String
        Dim i As Integer
        Dim bDomestic As Boolean
        Dim bDNBNORDenmark As Boolean
        Dim bIBANPayments As Boolean
        Dim iFreetextLength As Integer
        ' Set at the start of each batch in CREMUL and of each grouping pass in PAYMUL, then
        ' cleared once the LIN-level segments are out. This way those segments appear once per LIN
        ' while the SEQ group repeats for every payment.
        Dim bExportThisPayment As Boolean
        Dim bFileStartWritten As Boolean
        Dim bBatchStartWritten As Boolean
        Dim bUNHWritten As Boolean
        ' Counts the marked, not yet exported payments met in the current PAYMUL pass; its value
        ' is appended to the batch REF_Own in the AEK reference.
        Dim iPaymentNoToAdd As Integer
        Dim sSpecialIntRefNo As String
        Dim sSpecialSendersRef As String
        Dim sTmp2 As String
        Dim bAllPaymentsExported As Boolean
        ' Amount written in the CREMUL LIN-level MOA: either the sum over the batch's payments
        ' that match the client filter, or the batch's own invoice total.
        Dim nDetailtext As Double
        Dim sCurrency As String
        Dim bOCREInvoice As Boolean
        Dim oGroupPayments As GroupPayments
        Dim sPartyQual As String
        Dim sNarrative As String
        Dim nTmp As Double
        Dim sCountryCode As String
        Dim i1 As Integer
        Dim sOldFormat As String
        Dim sI_SWIFTAddress As String
        ' Running RALNOFEN sequence used in the CR reference. It is read from the profile, kept
        ' between 0 and 9999 so it fits four padded digits, and written back to the profile when
        ' the interchange is done.
        Dim nMaxNoOfPaymentsInFile As Double
        Dim sStateBankText As String
        Dim sStateBankCode As String
        Dim oFreeText As Freetext

        ' Any error, including the numbered ones raised below, jumps to generate_EDI_Error.
        On Error GoTo generate_EDI_Error

        sOldFormat = sFormat

        'This function contains the following formats: "PAYMUL", "CREMUL"

        If sOldFormat = "CREMUL" Then

            ' Message numbers restart at 1 for each interchange. bFileStartWritten and
            ' bBatchStartWritten make UNA and UNB appear only once, even though the checks sit
            ' inside the file loop.
            lUNHCounter = 0
            bFileStartWritten = False
            bBatchStartWritten = False
            bAllPaymentsExported = True
            For Each oBabelFile In oBabelFiles
                ' Reset for every file, so each file that has qualifying payments opens its own
                ' UNH message; files without them write nothing.
                bUNHWritten = False
                '------------------- Set Setupinfo ------------------------------------------------
                If oBabelFile.BabelfileContainsPaymentsAccordingToQualifiers(iFilenameInNo, iFilesetupOut, False, sClientNoToBeExported, True, "") Then

                    ' The separator fields set here are read by WriteSegment and the other
                    ' writers, so they must be in place before the first segment goes out.
                    If Not bFileStartWritten Then
                        '----------- Writes UNA -------------
                        sElementSep = ":"
                        sSegmentSep = "'"
                        sGroupSep = "+"
                        sDecimalSep = ","
                        sEscape = "?"
                        sSegmentLen = 3 'set the length here...
                        ' Service string advice built from the separators just set, giving UNA:+,?
                        ' followed by a space: element separator, group separator, decimal mark,
                        ' escape character, then the blank position.
                        WriteSegment("UNA" & sElementSep & sGroupSep & sDecimalSep & sEscape & " ", False)
                        bFileStartWritten = True
                    End If

                    '----------- Writes UNB -------------
                    If Not bBatchStartWritten Then

                        ' When the input was itself CREMUL and kept its UNB, that segment is
                        ' written again without its final character. The interchange reference is
                        ' taken from after its last plus sign, also without the final character,
                        ' so a stored value ending in +ABC12' gives the reference ABC12.
                        If oBabelFile.ImportFormat = BabelFiles.FileType.CREMUL And Not EmptyString(oBabelFile.UNBSegmentet) Then
                            WriteSegment(Left(oBabelFile.UNBSegmentet, Len(oBabelFile.UNBSegmentet) - 1), False)
                            sTmp = Right$(oBabelFile.UNBSegmentet, Len(oBabelFile.UNBSegmentet) - InStrRev(oBabelFile.UNBSegmentet, "+", , vbTextCompare))
                            sTmp = Left(sTmp, Len(sTmp) - 1)
                        Else
                            ' Without a stored UNB, the reference comes from CreateBGMReference
                            ' when the file has no message number, and otherwise from the message
                            ' number itself.
                            If EmptyString(oBabelFile.EDI_MessageNo) Then
                                sTmp = CreateBGMReference(oBabelFile, True)
                            Else
                                ' The loop scans the message number from its end, keeps only
                                ' characters accepted as digits and stops once five are collected,
                                ' so AB12-345678 yields 45678. Both helper strings are cleared
                                ' afterwards.
                                If sSpecial = "VALROBEX_FDC" Then
                                    ' Use only the last 5 digits of the message number
                                    sSpecialIntRefNo = oBabelFile.EDI_MessageNo
                                    sSpecialSendersRef = ""
                                    For i = Len(sSpecialIntRefNo) To 1 Step -1
                                        If vbIsNumeric(Mid(sSpecialIntRefNo, i, 1), "0123456789") Then
                                            sSpecialSendersRef = Mid(sSpecialIntRefNo, i, 1) & sSpecialSendersRef
                                        End If
                                        If Len(sSpecialSendersRef) > 4 Then Exit For
                                    Next i
                                    sTmp = sSpecialSendersRef
                                    sSpecialIntRefNo = ""
                                    sSpecialSendersRef = ""
                                Else
                                    ' Other message numbers are trimmed and cut to 35 characters
                                    ' before serving as the interchange reference.
                                    sTmp = Left(Trim(oBabelFile.EDI_MessageNo), 35)
                                End If
                            End If
                        End If

                        ' Sender identification precedence: the sCompanyNo argument, then
                        ' IDENT_Receiver for Camt054 inputs, then IDENT_Sender. If IDENT_Sender is
                        ' also empty, error 15121 stops the export before any UNB is written.
                        If Not EmptyString(sCompanyNo) Then
                            ' Overstyrt som property sCompanyNo
                            sCompanyReference = Trim(sCompanyNo)
                        ElseIf oBabelFile.ImportFormat = BabelFiles.FileType.Camt054 Or oBabelFile.ImportFormat = BabelFiles.FileType.Camt054_Incoming Then
                            sCompanyReference = oBabelFile.IDENT_Receiver
                        Else
                            If Not EmptyString(oBabelFile.IDENT_Sender) Then
                                ' use CompanyID as set in Connections part of profile
                                sCompanyReference = oBabelFile.IDENT_Sender
                            Else
                                Err.Raise(15121, "CreateEDIFile", LRS(15121, Nothing, Nothing, Nothing))
                                ' #E_15121 NAD+QU is mandatory. Please check company no in the connection
                            End If
                        End If

                        ' The GARNOTO_FS variant uses a different sender identification and omits
                        ' the trailing "++++1" of the standard UNB.
                        If oBabelFile.ImportFormat = BabelFiles.FileType.CREMUL And Not EmptyString(oBabelFile.UNBSegmentet) Then
                            ' The stored UNB has already been written above
                        ElseIf sSpecial = "GARNOTO_FS" Then
                            ' The UNB date and time use YYMMDD and HHMM from the current clock,
                            ' and sTmp is the interchange reference that UNZ repeats at the end.
                            WriteSegment("UNB+UNOC:3+00810506482+" & sCompanyReference & "+" & VB6.Format(Now, "YYMMDD") & ":" & VB6.Format(Now, "HHMM") & "+" & sTmp, False)
                        Else
                            ' Standard sender UNB with the same date, time and reference layout,
                            ' plus the trailing ++++1.
                            WriteSegment("UNB+UNOC:3+00008080+" & sCompanyReference & "+" & VB6.Format(Now, "YYMMDD") & ":" & VB6.Format(Now, "HHMM") & "+" & sTmp & "++++1", False)
                        End If
                        bBatchStartWritten = True
                    End If

                    '----------- Writes UNH -------------
                    If Not bUNHWritten Then
                        ' Segment and LIN counters restart for each message, while lUNHCounter
                        ' keeps rising across files, so the second qualifying file is written as
                        ' UNH+2.
                        lSegmentCounter = 0
                        lLINCounter = 0
                        lUNHCounter = lUNHCounter + 1

                        ' Str puts a leading blank before positive numbers, which Trim removes, so
                        ' the counter appears as plain digits.
                        WriteSegment("UNH+" & Trim(Str(lUNHCounter)) & "+CREMUL:D:96A:UN", False)

                        ' Message reference for BGM: CreateMessageReference when the file has no
                        ' message number, otherwise the number itself, which is trimmed only in
                        ' the VALROBEX_FDC case.
                        If EmptyString(oBabelFile.EDI_MessageNo) Then
                            sMessageReference = CreateMessageReference(oBabelFile, 0)
                        ElseIf sSpecial = "VALROBEX_FDC" Then
                            If Not EmptyString(oBabelFile.EDI_MessageNo) Then
                                sMessageReference = Trim(oBabelFile.EDI_MessageNo)
                            Else
                                sMessageReference = Right(sTmp & oBabelFile.Index.ToString, 5)
                            End If
                        Else
                            sMessageReference = oBabelFile.EDI_MessageNo
                        End If

                        WriteSegment("BGM+435+" & sMessageReference, False)
                        ' An empty production date, or the fixed placeholder the code uses for an
                        ' unset date, is replaced by today's date; DTM format 102 expects
                        ' CCYYMMDD.
                        If EmptyString(oBabelFile.DATE_Production) Or oBabelFile.DATE_Production = "19900101" Then
                            WriteDTMSegment("137", DateToString(Now), "102", False)
                        Else
                            WriteDTMSegment("137", oBabelFile.DATE_Production, "102", False)
                        End If
                        WriteSegment("NAD+MR+" & oBabelFile.IDENT_Receiver, False)

                        bUNHWritten = True

                    End If

                    '------------------- Start looping through all payments in all batches ------------------------------------
                    For Each oBatch In oBabelFile.Batches
                        ' Only batches holding payments that match the file setup and client
                        ' filter get a LIN. The batch is then walked again, payment by payment,
                        ' with the same filter.
                        If oBatch.BatchContainsPaymentsAccordingToQualifiers(iFilesetupOut, True, sClientNoToBeExported, nTmp, True, "") Then

                            ' We don't check each payment here, assume that the whole batch is exported
                            bExportThisPayment = True

                            ' With a client filter on a CREMUL input, the batch total would
                            ' include other clients, so the total is recomputed from the matching
                            ' payments. For payments of 100 and 250.50 the LIN MOA shows 350.50.
                            ' The currency is taken from the last matching payment with a
                            ' three-letter invoice currency, or else its three-letter transfer
                            ' currency.
                            If oBabelFile.ImportFormat = BabelFiles.FileType.CREMUL And Not EmptyString(sClientNoToBeExported) Then
                                ' Find DetailTotal for the actual clientno
                                nDetailtext = 0
                                sCurrency = ""
                                For Each oPayment In oBatch.Payments
                                    If oPayment.PaymentIsAccordingToQualifiers(iFilesetupOut, True, sClientNoToBeExported, True, "") Then
                                        nDetailtext = nDetailtext + oPayment.MON_InvoiceAmount
                                        If Len(oPayment.MON_InvoiceCurrency) = 3 Then
                                            sCurrency = oPayment.MON_InvoiceCurrency
                                        ElseIf Len(oPayment.MON_TransferCurrency) = 3 Then
                                            sCurrency = oPayment.MON_TransferCurrency
                                        End If
                                    End If
                                Next oPayment

                            Else
                                ' Without a client filter, the batch's stored invoice total is
                                ' used as is.
                                nDetailtext = oBatch.MON_InvoiceAmount
                            End If
                            For Each oPayment In oBatch.Payments
                                If oPayment.PaymentIsAccordingToQualifiers(iFilesetupOut, True, sClientNoToBeExported, True, "") Then

                                    '---- Sjekker om avsenderkonto er endret og finner BIC
                                    If sSpecial = "GARNOTO_FS" Then
                                        ' GARNOTO_FS uses a fixed BIC whenever the sender account
                                        ' changes, instead of looking it up.
                                        If sOldI_Account <> Trim(oPayment.I_Account) Then
                                            sI_SWIFTAddress = "ESSENOKX"
                                            sOldI_Account = Trim(oPayment.I_Account)
                                        End If
                                    Else
                                        If sOldI_Account <> Trim(oPayment.I_Account) Then
                                            ' kontonr korresponderer ikke med kontonr på forrige oppdrag. Sjekk om kontonr må legges i .BANK_Account
                                            If oBabelFile.VB_ProfileInUse Then
                                                ' The lookup fills sI_SWIFTAddress only when the
                                                ' file has a profile; otherwise the BIC from the
                                                ' previous account remains.
                                                bAccountOK = FindAccSWIFTAddr(oPayment.I_Account, oPayment.VB_Profile, iFilesetupOut, sI_SWIFTAddress, False, "", "")
                                            End If
                                            sOldI_Account = Trim(oPayment.I_Account)
                                        End If
                                    End If

                                    ' True only for the first matching payment of the batch, so
                                    ' the LIN group below describes the batch using that payment's
                                    ' dates and codes.
                                    If bExportThisPayment Then
                                        'This part is written once for each batch
                                        lSEQCounter = 0
                                        WriteLINSegment()

                                        '3 DTM
                                        If sSpecial = "GARNOTO_FS" Then
                                            ' A payment date equal to the placeholder falls back
                                            ' to the value date, and if that is also unset, to
                                            ' today in YYYYMMDD.
                                            If oPayment.DATE_Payment = "19900101" Then
                                                If oPayment.DATE_Value = "19900101" Then
                                                    WriteDTMSegment("209", VB6.Format(Now, "YYYYMMDD"), "102", False)
                                                Else
                                                    WriteDTMSegment("209", oPayment.DATE_Value, "102", False)
                                                End If
                                            Else
                                                WriteDTMSegment("209", oPayment.DATE_Payment, "102", False)
                                            End If
                                        Else
                                            ' Qualifier 202 prefers the payment date and 209
                                            ' prefers the value date. Each falls back to the other
                                            ' and then to today, so when only the value date is
                                            ' set, both segments carry it.
                                            If oPayment.DATE_Payment = "19900101" Then
                                                If oPayment.DATE_Value = "19900101" Then
                                                    WriteDTMSegment("202", VB6.Format(Now, "YYYYMMDD"), "102", False)
                                                Else
                                                    WriteDTMSegment("202", oPayment.DATE_Value, "102", False)
                                                End If
                                            Else
                                                WriteDTMSegment("202", oPayment.DATE_Payment, "102", False)
                                            End If
                                            If oPayment.DATE_Value = "19900101" Then
                                                If oPayment.DATE_Payment = "19900101" Then
                                                    WriteDTMSegment("209", VB6.Format(Now, "YYYYMMDD"), "102", False)
                                                Else
                                                    WriteDTMSegment("209", oPayment.DATE_Payment, "102", False)
                                                End If
                                            Else
                                                WriteDTMSegment("209", oPayment.DATE_Value, "102", False)
                                            End If
                                        End If

                                        '4 BUS
                                        WriteBUSSegment(oPayment.PayType, bbGetPayCode(oPayment.PayCode, "CREMUL", "", False, "", False), ":25:124")

                                        '5 MOA
                                        If sSpecial = "GARNOTO_FS" Then
                                            ' GARNOTO_FS reports the batch total under qualifier
                                            ' 349, with the currency of the batch's first exported
                                            ' payment.
                                            WriteMOASegment("349", nDetailtext, oPayment.MON_InvoiceCurrency, False)
                                        Else
                                            ' Batch total under qualifier 60, with the currency
                                            ' worked out above.
                                            WriteMOASegment("60", nDetailtext, sCurrency, False)
                                        End If

                                        ' The LIN-level ACK reference is the batch's bank
                                        ' reference, filtered to the allowed characters.
                                        If Len(oBatch.REF_Bank) > 0 Then
                                            WriteRFFSegment("ACK", CheckForValidCharacters(Trim(oBatch.REF_Bank), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                        Else
                                            ' Without a bank reference, ACK is built from the
                                            ' interchange reference, the message number padded to
                                            ' four digits and the LIN counter padded to eight.
                                            ' Reference REF, message 1 and LIN 3 give
                                            ' REF000100000003, limited to 35 characters.
                                            WriteRFFSegment("ACK", sTmp & PadLeft(Trim(Str(lUNHCounter)), 4, "0") & PadLeft(Trim(Str(lLINCounter)), 8, "0"), 35)
                                        End If

                                        ' The value date is repeated under 171 only when it is
                                        ' really set.
                                        If oPayment.DATE_Value <> "19900101" Then
                                            WriteDTMSegment("171", oPayment.DATE_Value, "102", False)
                                        End If

                                        ' The beneficiary account is mandatory at LIN level; error
                                        ' 15136 carries the payer name, amount and currency in its
                                        ' message.
                                        If EmptyString(oPayment.I_Account) Then
                                            ' 15136: Mangler firmaets konto i Norge i oppdragsfilen.
                                            Err.Raise(15136, "CreateEDIFile", LRS(15136, Nothing, Nothing, Nothing) & vbCrLf & LRS(35071, oPayment.E_Name, Nothing, Nothing) & vbCrLf & _
                                                LRS(35002, ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ","), Nothing, Nothing) & vbCrLf & LRS(40007, Nothing, Nothing, Nothing) & " " & _
                                                Trim$(oPayment.MON_TransferCurrency) & vbCrLf & vbCrLf & LRS(10016, Nothing, Nothing, Nothing))
                                        Else
                                            WriteSegment("FII+BF+" & Trim(oPayment.I_Account), False)
                                        End If

                                        bExportThisPayment = False

                                    End If

                                    'This part is written for each payment

                                    WriteSEQSegment()
                                    '6 DTM
                                    If oPayment.DATE_Value <> "19900101" Then
                                        ' Per-payment value date under 203, omitted when unset.
                                        WriteDTMSegment("203", oPayment.DATE_Value, "102", False)
                                    Else
                                        ' Do not send date
                                    End If

                                    '3 FII
                                    WriteFIISegment(0, True, oPayment.I_CountryCode, False, True, True, "OR", BabelFiles.Bank.No_Bank_Specified)

                                    ' The second bank reference is sent as AEK when present,
                                    ' filtered to the allowed character set.
                                    If Not EmptyString(oPayment.REF_Bank2) Then
                                        WriteRFFSegment("AEK", CheckForValidCharacters(Trim(oPayment.REF_Bank2), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                    End If

                                    '2 RFF
                                    If Not EmptyString(oPayment.REF_Bank1) Then
                                        ' ACD uses the first bank reference. Without it, the batch
                                        ' reference plus the SEQ counter padded to four digits is
                                        ' sent as AEK, so B77 and the second SEQ give B770002.
                                        ' With neither reference, error 15137 stops the export.
                                        WriteRFFSegment("ACD", CheckForValidCharacters(Trim(oPayment.REF_Bank1), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                    Else
                                        If Not EmptyString(oBatch.REF_Bank) Then
                                            WriteRFFSegment("AEK", oBatch.REF_Bank & PadLeft(Trim(Str(lSEQCounter)), 4, "0"), 35)
                                        Else
                                            Err.Raise(15137, "CreateEDIFile", LRS(15137, Nothing, Nothing, Nothing) & vbCrLf & vbCrLf & LRS(35071, oPayment.E_Name, Nothing, Nothing) & vbCrLf & _
                                                LRS(35002, ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ","), Nothing, Nothing) & vbCrLf & LRS(40007, Nothing, Nothing, Nothing) & " " & _
                                                Trim$(oPayment.MON_TransferCurrency) & vbCrLf & vbCrLf & LRS(10016, Nothing, Nothing, Nothing))
                                        End If
                                    End If

                                    '4 MOA
                                    If sSpecial = "GARNOTO_FS" Then
                                        ' Each payment's invoice amount goes under 143 for
                                        ' GARNOTO_FS or 98 otherwise.
                                        WriteMOASegment("143", oPayment.MON_InvoiceAmount, "", True)
                                    Else
                                        WriteMOASegment("98", oPayment.MON_InvoiceAmount, "", True)
                                    End If

                                    '2 NAD     (PL Posted payer)
                                    WriteNADSegment(True, True, "PL", False, False)

                                    ' A beneficiary NAD is added only when the payment has I_Name.
                                    If Not EmptyString(oPayment.I_Name) Then
                                        WriteNADSegment(False, True, "BE", False, False)
                                    End If

                                    ' Statement text is sent as INP+BF+2:SI followed by FTX AAG,
                                    ' with 70 passed as the text width.
                                    If Not EmptyString(oPayment.Text_I_Statement) Then
                                        ' 7 INP
                                        WriteSegment("INP+BF+2:SI", False)
                                        WriteFTXSegment("AAG", oPayment.Text_I_Statement, Nothing, 70)
                                    End If
                                    bOCREInvoice = False
                                    If IsOCR(oPayment.PayCode) Or IsAutogiro(oPayment.PayCode) Then
                                        If oPayment.Invoices.Count > 0 Then
                                            If Not EmptyString(oPayment.Invoices.Item(1).Unique_Id) Then bOCREInvoice = True
                                        End If
                                    End If

                                    '2 PRC
                                    If IsOCR(oPayment.PayCode) Or oPayment.PayCode = "629" Then

                                        ' OCR payments and pay code 629 carry structured
                                        ' remittance: PRC+8, one DOC and MOA per invoice, closed
                                        ' by GIS+37. All other payments get free text under
                                        ' PRC+11.
                                        WriteSegment("PRC+8", False)
                                        If IsOCR(oPayment.PayCode) Then
                                            For Each oInvoice In oPayment.Invoices
                                                ' For OCR, the DOC code carries the sign (998 for a
                                                ' negative invoice amount, 999 otherwise) and MOA 12
                                                ' holds the absolute value, so an invoice of -50 is
                                                ' sent as DOC+998 with 50.
                                                If oInvoice.MON_InvoiceAmount < 0 Then
                                                    WriteSegment("DOC+998+" & oInvoice.Unique_Id, False)
                                                Else
                                                    WriteSegment("DOC+999+" & oInvoice.Unique_Id, False)
                                                End If
                                                WriteMOASegment("12", Math.Abs(oInvoice.MON_InvoiceAmount), "", False)
                                            Next oInvoice
                                        Else
                                            For Each oInvoice In oPayment.Invoices
                                                ' For code 629, only invoices not yet exported are
                                                ' listed. The identifier is Unique_Id when present,
                                                ' otherwise InvoiceNo, passed through
                                                ' CheckForSeperators, with 381 for negative amounts
                                                ' and 380 otherwise.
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
                                            Next oInvoice
                                        End If
                                        WriteSegment("GIS+37", False)

                                    Else
                                        WriteSegment("PRC+11", False)

                                        sNarrative = Nothing

                                        ' The narrative joins every qualifier 1 free text of every
                                        ' invoice, each right-trimmed and followed by one space,
                                        ' so the texts Rent and May give Rent May with a trailing
                                        ' blank.
                                        For Each oInvoice In oPayment.Invoices
                                            For Each oFreeText In oInvoice.Freetexts
                                                If oFreeText.Qualifier = "1" Then
                                                    sNarrative = sNarrative & RTrim$(oFreeText.Text) & " "
                                                End If
                                            Next oFreeText
                                        Next oInvoice

                                        WriteFTXSegment("PMD", sNarrative, Nothing, 70)
                                    End If

                                    oPayment.Exported = True

                                End If
                            Next oPayment
                        End If
                    Next oBatch

                    ' CNT+LI reports how many LIN groups this message holds, read from
                    ' lLINCounter, before UNT closes the message.
                    WriteSegment("CNT+LI:" & Trim(Str(lLINCounter)), False)
                    WriteUNTSegment("")
                End If
            Next oBabelFile
            ' UNZ repeats sTmp, the reference written in UNB, as EDIFACT requires both to match.
            WriteUNZSegment(sTmp)

        ElseIf sOldFormat = "PAYMUL" Then

            ' writes message-info so that message contains updated(possessed) payment-information
            sElementSep = ":"
            ' PAYMUL uses the same separators as CREMUL. The UNA below is written as a literal
            ' rather than assembled from them, so changing these fields also needs that string
            ' changed.
            sSegmentSep = "'"
            sGroupSep = "+"
            sDecimalSep = ","
            sEscape = "?"
            sSegmentLen = 3 'set the length here...

            WriteSegment("UNA" & ":+,? ", False)
            bBatchStartWritten = False
            bAllPaymentsExported = True
            ' Message numbers restart for each interchange.
            lUNHCounter = 0

            ' The grouping helper is reused for every batch. Cross-border grouping is off, and the
            ' flags passed to SetGroupingParameters decide which payments MarkIdenticalPayments
            ' treats as identical.
            oGroupPayments = New GroupPayments

            oGroupPayments.GroupCrossBorderPayments = False
            oGroupPayments.SetGroupingParameters(True, True, True, True, False, True, False, False, False)

            'Dette settes for hver fil:
            ' Før vi sjekker fil for fil, mark og group alle betalinger som krysser lands/valuta/"norsk/utenlands" innen hver batch

            sOldI_Account = ""

            ' bIBANPayments serves here only as a guard, so the RALNOFEN sequence is read from the
            ' first file's profile and not again for later files.
            bIBANPayments = False

            For Each oBabelFile In oBabelFiles

                ' special setting needed for RalnoFen
                If sSpecial = "RALNOFEN" And Not bIBANPayments Then
                    ' SeqNoTotal from the outgoing file setup gives the last number used; the
                    ' counter is raised before each use in the CR reference.
                    nMaxNoOfPaymentsInFile = oBabelFile.VB_Profile.FileSetups(iFilesetupOut).SeqNoTotal

                    ' The sequence number has at most 4 digits
                    If nMaxNoOfPaymentsInFile > 9999 Then
                        nMaxNoOfPaymentsInFile = 0
                    End If
                    bIBANPayments = True
                End If

                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If sOldI_Account <> Trim(oPayment.I_Account) Then
                            ' kontonr korresponderer ikke med kontonr på forrige oppdrag. Sjekk om kontonr må legges i .BANK_Account
                            If oBabelFile.VB_ProfileInUse Then
                                bAccountOK = FindAccSWIFTAddr(oPayment.I_Account, oPayment.VB_Profile, iFilesetupOut, sI_SWIFTAddress, False, "", "")
                            End If
                            sOldI_Account = Trim(oPayment.I_Account)
                        End If

                        ' IsPaymentDomestic judges each payment using the BIC of its sender
                        ' account, and the result overwrites any PayType the payment had.
                        If IsPaymentDomestic(oPayment, sI_SWIFTAddress, False, True, True, "") Then
                            oPayment.PayType = "D"
                        Else
                            oPayment.PayType = "I"
                        End If

                    Next oPayment
                Next oBatch
            Next oBabelFile

            ' Clearing the cache forces a fresh BIC lookup for the first payment of the writing
            ' pass.
            sOldI_Account = ""
            For Each oBabelFile In oBabelFiles

                ' Setupinfo: Writes UNB once and UNH for each separate file
                If Not bBatchStartWritten Then
                    ' Interchange reference: BAB plus a timestamp when the first file has no
                    ' message number, otherwise that number untrimmed.
                    If EmptyString(oBabelFile.EDI_MessageNo) Then
                        sTmp = "BAB" & VB6.Format(Now, "MMDDHHMMSS")
                    Else
                        sTmp = oBabelFile.EDI_MessageNo
                    End If

                    ' In PAYMUL the company number is the only sender source; without it, error
                    ' 15121 stops the export before UNB.
                    If Not EmptyString(sCompanyNo) Then
                        ' Overstyrt som property sCompanyNo
                        sCompanyReference = Trim(sCompanyNo)
                    Else
                        Err.Raise(15121, "CreateEDIFile", LRS(15121, Nothing, Nothing, Nothing))
                        ' #E_15121 NAD+QU is mandatory. Please check company no in the connection
                    End If

                    ' UNB goes from the company number to a fixed receiver identifier, with
                    ' today's YYMMDD and HHMM and the reference in sTmp. It is written once for
                    ' all files.
                    WriteSegment("UNB+UNOC:3+" & sCompanyReference & "+DNBANOKK+" & VB6.Format(Now, "YYMMDD") & ":" & VB6.Format(Now, "HHMM") & "+" & sTmp & "++++1", False)

                    bBatchStartWritten = True

                End If

                ' Each file becomes one PAYMUL message, with segment and LIN counts restarting
                ' while lUNHCounter keeps rising.
                lSegmentCounter = 0
                lLINCounter = 0
                sMessageReference = CreateMessageReference(oBabelFile, 0)

                lUNHCounter = lUNHCounter + 1
                WriteSegment("UNH+" & Trim(Str(lUNHCounter)) & "+PAYMUL:D:96A:UN:INPS05", False)

                ' BGM 452 carries a reference from CreateMessageReference, whether or not the file
                ' has a stored message number.
                WriteSegment("BGM+452+" & sMessageReference, False)

                If EmptyString(oBabelFile.DATE_Production) Or oBabelFile.DATE_Production = "19900101" Then
                    WriteDTMSegment("137", DateToString(Now), "102", False)
                Else
                    WriteDTMSegment("137", oBabelFile.DATE_Production, "102", False)
                End If

                ' FII+MR names a fixed bank for the whole message.
                WriteSegment("FII+MR++DNBANOKK:25:5", False)

                'Loop to do each payment
                For Each oBatch In oBabelFile.Batches

                    ' Each pass marks one group of identical payments, writes them under one LIN
                    ' and clears the marks. The number of passes is capped at the batch's payment
                    ' count, and the loop ends early once all payments are exported.
                    For i1 = 1 To oBatch.Payments.Count
                        bExportThisPayment = True
                        oGroupPayments.Batch = oBatch
                        ' Only payments that carry SpecialMark after this call and are not yet
                        ' exported are written in the current pass.
                        oGroupPayments.MarkIdenticalPayments(True)
                        iPaymentNoToAdd = 0
                        For Each oPayment In oBatch.Payments

                            If oPayment.SpecialMark And Not oPayment.Exported Then
                                ' The count rises for every payment of the pass; the LIN-level
                                ' block runs on the first one, when the count is 1.
                                iPaymentNoToAdd = iPaymentNoToAdd + 1

                                '---- Sjekker om avsenderkonto er endret og finner BIC
                                If sOldI_Account <> Trim(oPayment.I_Account) Then
                                    ' Same cached BIC lookup as in the first pass, refreshed only
                                    ' when the sender account changes.
                                    If oBabelFile.VB_ProfileInUse Then
                                        bAccountOK = FindAccSWIFTAddr(oPayment.I_Account, oPayment.VB_Profile, iFilesetupOut, sI_SWIFTAddress, False, "", "")
                                    End If
                                    sOldI_Account = Trim(oPayment.I_Account)
                                End If

                                '---- Sjekker om oppdragsgiver landkode er oppgitt
                                If EmptyString(oPayment.I_CountryCode) Then
                                    ' A missing sender country code is taken from characters 5 and
                                    ' 6 of a BIC, where ISO 9362 places the country. The payment's
                                    ' own sender BIC is used first, else the looked-up one;
                                    ' ABCDNOKK gives NO.
                                    If Not EmptyString(oPayment.BANK_I_SWIFTCode) Then
                                        oPayment.I_CountryCode = Mid(oPayment.BANK_I_SWIFTCode, 5, 2)
                                    Else
                                        oPayment.I_CountryCode = Mid(sI_SWIFTAddress, 5, 2)
                                    End If
                                End If

                                ' The payment's sender BIC is then replaced by the looked-up one.
                                ' bDNBNORDenmark is set when its first four characters differ from
                                ' the fixed prefix tested next.
                                oPayment.BANK_I_SWIFTCode = sI_SWIFTAddress
                                '---- Oppdragsgivers bank må være ZENMETRO NOR
                                If Left$(oPayment.BANK_I_SWIFTCode, 4) <> "DNBA" Then
                                    bDNBNORDenmark = True
                                Else
                                    bDNBNORDenmark = False
                                End If

                                If sSpecial = "RALNOFEN" Then
                                    'Sjekk om tomme postnr/City og legg inn tekst fra E_Adr3 hvis mulig
                                    RetrieveZipAndCityFromTheAddress(oPayment, False)
                                End If

                                'Legg de forskjellige feltene gjennom godkjenningsprosedyre
                                oPayment.E_Name = CheckForValidCharacters(oPayment.E_Name, True, True, True, True, " /-?:().,'+", False, "", False)
                                ' Names and addresses of the beneficiary, the beneficiary bank and
                                ' I_Name are rewritten on the payment itself through the allowed
                                ' character set, so every later NAD and FII writer sees the
                                ' filtered text.
                                oPayment.E_Adr1 = CheckForValidCharacters(oPayment.E_Adr1, True, True, True, True, " /-?:().,'+", False, "", False)
                                oPayment.E_Adr2 = CheckForValidCharacters(oPayment.E_Adr2, True, True, True, True, " /-?:().,'+", False, "", False)
                                oPayment.E_Adr3 = CheckForValidCharacters(oPayment.E_Adr3, True, True, True, True, " /-?:().,'+", False, "", False)
                                oPayment.E_City = CheckForValidCharacters(oPayment.E_City, True, True, True, True, " /-?:().,'+", False, "", False)

                                oPayment.BANK_Name = CheckForValidCharacters(oPayment.BANK_Name, True, True, True, True, " /-?:().,'+", False, "", False)
                                oPayment.BANK_Adr1 = CheckForValidCharacters(oPayment.BANK_Adr1, True, True, True, True, " /-?:().,'+", False, "", False)
                                oPayment.BANK_Adr2 = CheckForValidCharacters(oPayment.BANK_Adr2, True, True, True, True, " /-?:().,'+", False, "", False)
                                oPayment.BANK_Adr3 = CheckForValidCharacters(oPayment.BANK_Adr3, True, True, True, True, " /-?:().,'+", False, "", False)

                                oPayment.I_Name = CheckForValidCharacters(oPayment.I_Name, True, True, True, True, " /-?:().,'+", False, "", False)

                                'Antall tegn i fritekstmeldinger til Bank er avhengig av MottakerLand
                                If bDNBNORDenmark Then
                                    ' When the sender bank does not carry the fixed prefix, the
                                    ' free text limit is 140 whatever the country.
                                    iFreetextLength = 140
                                Else
                                    ' Free text limit by sender country code. International
                                    ' payments get 140. DK gets 1435, and DK cheques keep 1435
                                    ' even when international; FI and NO get 420; SE gets 1050.
                                    ' Any other country code gets 140 and sets bDomestic, which
                                    ' routes the payment to the simpler BUS, MOA and FII forms.
                                    Select Case oPayment.I_CountryCode
                                        Case "DK"
                                            bDomestic = False
                                            If oPayment.Cheque > 0 Then
                                                iFreetextLength = 1435
                                            ElseIf oPayment.PayType = "I" Then
                                                iFreetextLength = 140
                                            Else
                                                iFreetextLength = 1435
                                            End If
                                        Case "FI"
                                            bDomestic = False
                                            If oPayment.PayType = "I" Then
                                                iFreetextLength = 140
                                            Else
                                                iFreetextLength = 420
                                            End If
                                        Case "NO"
                                            bDomestic = False
                                            If oPayment.PayType = "I" Then
                                                iFreetextLength = 140
                                            Else
                                                iFreetextLength = 420
                                            End If
                                        Case "SE"
                                            bDomestic = False
                                            If oPayment.PayType = "I" Then
                                                iFreetextLength = 140
                                            Else
                                                iFreetextLength = 1050
                                            End If
                                        Case Else
                                            bDomestic = True
                                            iFreetextLength = 140
                                    End Select
                                End If
                                If iFreetextLength = 0 Then iFreetextLength = 140

                                ' The first payment of the pass writes the LIN group: date, AEK,
                                ' BUS, FCA, MOA with any CUX, and the sender FII.
                                If bExportThisPayment Then

                                    bExportThisPayment = False

                                    'This part is written for each IdenticalPayment
                                    lSEQCounter = 0

                                    WriteLINSegment()

                                    sCountryCode = oPayment.I_CountryCode

                                    '3 DTM
                                    If oPayment.DATE_Payment < VB6.Format(Now, "YYYYMMDD") Then
                                        ' Dates compare as YYYYMMDD strings, so a payment date
                                        ' already past is replaced by today's date.
                                        WriteDTMSegment("203", VB6.Format(Now, "YYYYMMDD"), "102", False)
                                    Else
                                        WriteDTMSegment("203", oPayment.DATE_Payment, "102", False)
                                    End If

                                    ' AEK Own.ref
                                    If Len(oBatch.REF_Own) > 0 Then
                                        ' AEK is the batch REF_Own plus a hyphen and the pass
                                        ' counter, for example ORD-1. Without REF_Own, the same
                                        ' 35-character layout as the CREMUL ACK fallback is used.
                                        WriteRFFSegment("AEK", CheckForValidCharacters(Trim(oBatch.REF_Own) & "-" & Trim(Str(iPaymentNoToAdd)), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                    Else
                                        WriteRFFSegment("AEK", sTmp & PadLeft(Trim(Str(lUNHCounter)), 4, "0") & PadLeft(Trim(Str(lLINCounter)), 8, "0"), 35)
                                    End If

                                    '4 BUS
                                    If bDomestic Or bDNBNORDenmark Then
                                        ' Domestic and other-bank payments use a fixed BUS++TRF;
                                        ' the rest let WriteBUSSegment decide from PayType.
                                        WriteSegment("BUS++TRF", False)
                                    Else
                                        WriteBUSSegment(oPayment.PayType, "", "")
                                    End If

                                    '6 FCA
                                    WriteFCASegment(oPayment.MON_ChargeMeDomestic, oPayment.MON_ChargeMeAbroad, True)

                                    '5 MOA
                                    If Len(Trim(oPayment.MON_TransferCurrency)) <> 3 Then
                                        ' A transfer currency that is not three characters is
                                        ' filled from the invoice currency when empty; any other
                                        ' value raises 15130.
                                        If EmptyString(oPayment.MON_TransferCurrency) Then
                                            oPayment.MON_TransferCurrency = oPayment.MON_InvoiceCurrency
                                            sTmp2 = Trim(oPayment.MON_TransferCurrency)
                                        Else
                                            Err.Raise(15130, "CreateEDIFile", LRS(15130, Nothing, Nothing, Nothing) & vbCrLf & LRS(35071, oPayment.E_Name, Nothing, Nothing) & vbCrLf & _
                                                LRS(35002, ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ","), Nothing, Nothing) & vbCrLf & LRS(40007, Nothing, Nothing, Nothing) & " " & _
                                                Trim$(oPayment.MON_TransferCurrency) & vbCrLf & vbCrLf & LRS(10016, Nothing, Nothing, Nothing))
                                        End If
                                    Else
                                        sTmp2 = Trim(oPayment.MON_TransferCurrency)
                                    End If

                                    ' With one currency, MOA 9 holds the single payment's amount
                                    ' for domestic or other-bank cases. Otherwise it holds the
                                    ' group total from oGroupPayments, since a grouped LIN covers
                                    ' several payments.
                                    If oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency Then
                                        If bDomestic Or bDNBNORDenmark Then
                                            WriteMOASegment("9", oPayment.MON_InvoiceAmount, sTmp2, False)
                                        Else
                                            WriteMOASegment("9", oGroupPayments.MON_InvoiceAmount, sTmp2, False)
                                        End If
                                    Else
                                        ' A currency change sends the amount under 57 plus a CUX.
                                        ' With neither an agreed nor a forward rate, no rate is
                                        ' given, and a forward rate raises 15140. An agreed rate
                                        ' is sent with an FX reference naming the counterparty, or
                                        ' 15133 is raised when that name is missing.
                                        WriteMOASegment("57", oPayment.MON_InvoiceAmount, "", False)
                                        If oPayment.ERA_ExchRateAgreed = 0 Then
                                            If oPayment.FRW_ForwardContractRate = 0 Then
                                                WriteCUXSegment(oPayment.MON_InvoiceCurrency, oPayment.MON_TransferCurrency, "")
                                            Else
                                                Err.Raise(15140, "CreateEDIFile", LRS(15140, Nothing, Nothing, Nothing) & vbCrLf & LRS(35071, oPayment.E_Name, Nothing, Nothing) & vbCrLf & _
                                                    LRS(35002, ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ","), Nothing, Nothing) & vbCrLf & LRS(40007, Nothing, Nothing, Nothing) & " " & _
                                                    Trim$(oPayment.MON_TransferCurrency) & vbCrLf & LRS(35070, ConvertFromAmountToString(oPayment.FRW_ForwardContractRate, "", ","), Nothing, Nothing) & vbCrLf & vbCrLf & LRS(10016, Nothing, Nothing, Nothing))

                                                WriteCUXSegment(oPayment.MON_InvoiceCurrency, oPayment.MON_TransferCurrency, ConvertFromAmountToString(oPayment.FRW_ForwardContractRate, "", ","))

                                                If Not EmptyString(oPayment.FRW_ForwardContractNo) Then
                                                    WriteRFFSegment("ACX", Trim(oPayment.FRW_ForwardContractNo), 35)
                                                Else
                                                    Err.Raise(15132, "CreateEDIFile", LRS(15132, Nothing, Nothing, Nothing) & vbCrLf & LRS(35071, oPayment.E_Name, Nothing, Nothing) & vbCrLf & _
                                                        LRS(35002, ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ","), Nothing, Nothing) & vbCrLf & LRS(40007, Nothing, Nothing, Nothing) & " " & _
                                                        Trim$(oPayment.MON_TransferCurrency) & vbCrLf & LRS(35070, ConvertFromAmountToString(oPayment.FRW_ForwardContractRate, "", ","), Nothing, Nothing) & vbCrLf & vbCrLf & LRS(10016, Nothing, Nothing, Nothing))
                                                End If
                                            End If
                                        Else
                                            WriteCUXSegment(oPayment.MON_InvoiceCurrency, oPayment.MON_TransferCurrency, ConvertFromAmountToString(oPayment.ERA_ExchRateAgreed, "", ","))

                                            If Not EmptyString(oPayment.ERA_DealMadeWith) Then
                                                WriteRFFSegment("FX", Trim(oPayment.ERA_DealMadeWith), 35)
                                            Else
                                                Err.Raise(15133, "CreateEDIFile", LRS(15133, Nothing, Nothing, Nothing) & vbCrLf & LRS(35071, oPayment.E_Name, Nothing, Nothing) & vbCrLf & _
                                                    LRS(35002, ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ","), Nothing, Nothing) & vbCrLf & LRS(40007, Nothing, Nothing, Nothing) & " " & _
                                                    Trim$(oPayment.MON_TransferCurrency) & vbCrLf & LRS(35070, ConvertFromAmountToString(oPayment.ERA_ExchRateAgreed, "", ","), Nothing, Nothing) & vbCrLf & vbCrLf & LRS(10016, Nothing, Nothing, Nothing))
                                            End If
                                        End If
                                    End If

                                    ' 2 FII betalers, remitent
                                    If bDomestic Or bDNBNORDenmark Then
                                        ' Rekvirentkonto intern i DNBNOR
                                        WriteSegment("FII+RB+" & Trim(oPayment.I_Account) & "+" & oPayment.BANK_I_SWIFTCode & ":25:5", False)
                                    Else
                                        ' Sender account and BIC go under RB for domestic or
                                        ' other-bank payments and under OR otherwise.
                                        WriteSegment("FII+OR+" & Trim(oPayment.I_Account) & "+" & oPayment.BANK_I_SWIFTCode & ":25:5", False)
                                    End If

                                End If

                                ' This part is written for each Payment
                                If oPayment.I_CountryCode = "NO" And Trim(oPayment.PayCode) = "301" Then
                                    ' Sender country NO with pay code 301 is treated as OCR and
                                    ' sent with structured remittance; all other payments collect
                                    ' a free text narrative instead.
                                    bOCREInvoice = True
                                Else
                                    bOCREInvoice = False

                                    sNarrative = ""
                                    sPartyQual = ""
                                    For Each oInvoice In oPayment.Invoices
                                        For Each oFreeText In oInvoice.Freetexts
                                            If oFreeText.Qualifier = "1" Then
                                                sNarrative = sNarrative & RTrim$(oFreeText.Text) & " "
                                            End If
                                        Next oFreeText
                                    Next oInvoice

                                    ' The narrative is cut to the limit chosen above and
                                    ' right-trimmed, so 150 characters with a 140 limit keep the
                                    ' first 140.
                                    sNarrative = RTrim$(Left$(sNarrative, iFreetextLength))
                                End If

                                If oPayment.Invoices.Count > 0 Then
                                    sPartyQual = oPayment.Invoices.Item(1).REF_Own
                                End If

                                ' The per-payment SEQ group starts here and repeats for each
                                ' marked payment under the same LIN.
                                WriteSEQSegment()

                                ' MOA 9 with a currency when no conversion is involved, otherwise
                                ' MOA 57 without one.
                                If oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency Then
                                    WriteMOASegment("9", oPayment.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                Else
                                    WriteMOASegment("57", oPayment.MON_InvoiceAmount, "", False)
                                End If

                                'The RFF segment should only be submitted if it has a value because of possible Duplicate ref error
                                'If it has a value it has to be unique
                                If Len(Trim(oPayment.REF_Own)) > 0 And sSpecial <> "RALNOFEN" Then
                                    ' CR carries the payment's REF_Own when it has one, except for
                                    ' RALNOFEN, which goes straight to the first invoice
                                    ' reference. With no usable reference, error 15134 is raised.
                                    WriteRFFSegment("CR", CheckForValidCharacters(Trim(oPayment.REF_Own), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                ElseIf oPayment.Invoices.Count > 0 Then

                                    If Len(Trim(oPayment.Invoices.Item(1).REF_Own)) > 0 Then
                                        If sSpecial = "RALNOFEN" Then
                                            ' The counter rises before use and wraps from 9999 to
                                            ' 0, so it stays within four padded digits.
                                            nMaxNoOfPaymentsInFile = nMaxNoOfPaymentsInFile + 1
                                            If nMaxNoOfPaymentsInFile > 9999 Then
                                                nMaxNoOfPaymentsInFile = 0
                                            End If
                                            sSpecialIntRefNo = ""
                                            ' Example: invoice reference INV7, counter 42, amount
                                            ' 100 and NOK give INV7- followed by YYMMDD and 0042,
                                            ' then -100-NOK. The amount becomes text by plain
                                            ' concatenation.
                                            sSpecialIntRefNo = sSpecialIntRefNo & VB6.Format(Now, "YYMMDD") & PadLeft(Trim$(Str(nMaxNoOfPaymentsInFile)), 4, "0")
                                            ' The RALNOFEN reference is built from the invoice
                                            ' reference, YYMMDD plus the counter, the amount and
                                            ' the currency, joined by hyphens, and is limited to
                                            ' 35 characters.
                                            WriteRFFSegment("CR", CheckForValidCharacters(Trim(oPayment.Invoices.Item(1).REF_Own) & "-" & _
                                                sSpecialIntRefNo & "-" & oPayment.MON_InvoiceAmount & "-" & _
                                                    Trim$(oPayment.MON_InvoiceCurrency), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                        Else
                                            WriteRFFSegment("CR", CheckForValidCharacters(Trim(oPayment.Invoices.Item(1).REF_Own), True, True, True, True, " /-?:().,'+", False, "", False), 35)
                                        End If
                                    Else
                                        Err.Raise(15134, "CreateEDIFile", LRS(15134, Nothing, Nothing, Nothing) & vbCrLf & LRS(35071, oPayment.E_Name, Nothing, Nothing) & vbCrLf & _
                                            LRS(35002, ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ","), Nothing, Nothing) & vbCrLf & LRS(40007, Nothing, Nothing, Nothing) & " " & _
                                            Trim$(oPayment.MON_TransferCurrency) & vbCrLf & vbCrLf & LRS(10016, Nothing, Nothing, Nothing))
                                        ' #E_15134 RFF without reference not allowed. Please check for missing reference in the connection or Batch receiver level
                                    End If
                                Else
                                    Err.Raise(15134, "CreateEDIFile", LRS(15134, Nothing, Nothing, Nothing) & vbCrLf & LRS(35071, oPayment.E_Name, Nothing, Nothing) & vbCrLf & _
                                        LRS(35002, ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ","), Nothing, Nothing) & vbCrLf & LRS(40007, Nothing, Nothing, Nothing) & " " & _
                                        Trim$(oPayment.MON_TransferCurrency) & vbCrLf & vbCrLf & LRS(10016, Nothing, Nothing, Nothing))
                                    ' #E_15134 RFF without reference not allowed. Please check for missing reference in the connection or Batch receiver level
                                End If

                                If oPayment.Cheque > 0 Then
                                    ' Cheques get PAI code 20 when sent to the payer, 23 when sent
                                    ' to the receiver and 26 otherwise. Priority payments get ZZ,
                                    ' DK domestic transfers UUA, and ordinary transfers no PAI.
                                    If oPayment.Cheque = BabelFiles.ChequeType.SendToPayer Then
                                        WriteSegment("PAI+::20", False)
                                    ElseIf oPayment.Cheque = BabelFiles.ChequeType.SendToReceiver Then
                                        WriteSegment("PAI+::23", False)
                                    Else
                                        WriteSegment("PAI+::26", False)
                                    End If
                                ElseIf oPayment.Priority Then
                                    WriteSegment("PAI+::ZZ", False)
                                ElseIf oPayment.PayType = "D" And oPayment.I_CountryCode = "DK" Then
                                    WriteSegment("PAI+::UUA", False)
                                Else
                                    ' Do not write any code for CreditTransfer (Normal transfer)
                                End If

                                ' Cheque payments skip the beneficiary bank FII segments.
                                If oPayment.Cheque > 0 Then
                                Else
                                    If bDomestic Or bDNBNORDenmark Then
                                        ' Domestic or other-bank payments write the beneficiary
                                        ' FII with the bank-specific variant. For pay type D, an
                                        ' account recognised as IBAN is first split into the
                                        ' payment's fields by ExtractInfoFromIBAN.
                                        If oPayment.PayType = "I" Then
                                            WriteFIISegment(0, True, oPayment.I_CountryCode, False, True, True, "", BabelFiles.Bank.DnBNOR_INPS)
                                        Else
                                            If IsIBANNumber(oPayment.E_Account, True, False, "") Then
                                                ' ExtractInfoFromIBAN sets the values on the payment
                                                If ExtractInfoFromIBAN(oPayment, False, "") Then
                                                End If
                                            End If
                                            WriteFIISegment(0, True, oPayment.I_CountryCode, False, True, True, "", BabelFiles.Bank.DnBNOR_INPS)
                                        End If
                                    ElseIf oPayment.PayType = "I" Then
                                        WriteFIISegment(0, True, oPayment.I_CountryCode, False, True, True, "", BabelFiles.Bank.DnBNOR_INPS)
                                    ElseIf oPayment.I_CountryCode = "SE" Then
                                        ' For RALNOFEN Swedish non-IBAN accounts, the account type
                                        ' is derived from BANK_SWIFTCode. A missing or
                                        ' unrecognised code falls back to Bankgiro for
                                        ' BANK_SWIFTCode missing, or to Bankaccount for other
                                        ' codes.
                                        If sSpecial = "RALNOFEN" Then
                                            ' An account recognised as IBAN is set to Bankgiro as
                                            ' well.
                                            If Not IsIBANNumber(oPayment.E_Account, False, False, "") Then
                                                If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                    Select Case oPayment.BANK_SWIFTCode
                                                        Case "BANKGIRO"
                                                            oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                                                        Case "NDEASESS"
                                                            'In a plusgiro account the clearing number (the first four digits) is sent separately
                                                            oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro
                                                            ' The first four characters become BANK_BranchNo and
                                                            ' are cut from the account, so 12345678901 becomes
                                                            ' branch 1234 and account 5678901.
                                                            oPayment.E_Account = Trim(oPayment.E_Account)
                                                            oPayment.BANK_BranchNo = Left$(oPayment.E_Account, 4)
                                                            oPayment.E_Account = Mid$(oPayment.E_Account, 5)
                                                        Case Else
                                                            ' For other BIC values, the first four characters
                                                            ' are copied to BANK_BranchNo but the account keeps
                                                            ' them.
                                                            oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount
                                                            oPayment.E_Account = Trim(oPayment.E_Account)
                                                            oPayment.BANK_BranchNo = Left$(oPayment.E_Account, 4)
                                                    End Select
                                                Else
                                                    'Default to Bankgiro
                                                    oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                                                End If
                                            Else
                                                'Default to Bankgiro
                                                oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                                            End If
                                        End If
                                        WriteFIISegment(0, True, oPayment.I_CountryCode, False, True, True, "", BabelFiles.Bank.No_Bank_Specified)

                                    ElseIf oPayment.I_CountryCode = "DK" Or oPayment.I_CountryCode = "FI" Then
                                        ' DK and FI beneficiary IBANs are split into the payment's
                                        ' fields before the FII is written.
                                        If IsIBANNumber(oPayment.E_Account, True, False, "") Then
                                            ' ExtractInfoFromIBAN sets the values on the payment
                                            If ExtractInfoFromIBAN(oPayment, False, "") Then
                                            End If
                                        End If
                                        WriteFIISegment(0, True, oPayment.I_CountryCode, False, True, True, "", BabelFiles.Bank.No_Bank_Specified)

                                    Else
                                        WriteFIISegment(0, True, oPayment.I_CountryCode, False, True, True, "", BabelFiles.Bank.No_Bank_Specified)
                                    End If

                                    ' A correspondent bank FII follows when either its BIC or its
                                    ' first name line is present.
                                    If Not EmptyString(oPayment.BANK_SWIFTCodeCorrBank) Or Not EmptyString(oPayment.BANK_NameAddressCorrBank1) Then
                                        '2 FII correspondent BIC
                                        WriteFIISegment(2, True, oPayment.I_CountryCode, False, True, True, "", BabelFiles.Bank.No_Bank_Specified)
                                    End If
                                End If

                                ' Missing ZIP code and city are not reported
                                bAccountOK = RetrieveZipAndCityFromTheAddress(oPayment, True)

                                '2 NAD Mottaker
                                WriteNADSegment(True, True, "", False, False)

                                ' Cheques add an RV NAD; the first argument is False only for
                                ' cheques sent to the payer.
                                If oPayment.Cheque > 0 Then
                                    If oPayment.Cheque = BabelFiles.ChequeType.SendToPayer Then
                                        WriteNADSegment(False, True, "RV", False, False)
                                    ElseIf oPayment.Cheque = BabelFiles.ChequeType.SendToReceiver Then
                                        WriteNADSegment(True, True, "RV", False, False)
                                    Else
                                        WriteNADSegment(True, True, "RV", False, False)
                                    End If
                                End If
                                ' Swedish domestic payments add INP+3:4+1:AD.
                                If oPayment.PayType = "D" And oPayment.I_CountryCode = "SE" Then
                                    WriteSegment("INP+3:4+1:AD", False)
                                End If
                                If oPayment.I_CountryCode = "NO" And oPayment.PayType = "I" Then
                                    '3 GIS fritekst til Statistisk Sentralbyrå / avsenderbank
                                    '10 STATISTICAL INFORMATION Statistical report informs the statistical
                                    'value for balance of payments reporting.
                                    WriteSegment("GIS+10", False)
                                    'Statebank_code er betalingsformålskoden, 14 hvis ikke oppgitt
                                    sStateBankText = ""
                                    sStateBankCode = ""

                                    ' The first invoice with a statistics text supplies both text
                                    ' and code; if none has one, the values of the last invoice
                                    ' remain.
                                    For Each oInvoice In oPayment.Invoices
                                        sStateBankText = oInvoice.STATEBANK_Text
                                        sStateBankCode = oInvoice.STATEBANK_Code
                                        If Not EmptyString(sStateBankText) Then Exit For
                                    Next oInvoice

                                    ' A missing text falls back to the fixed goods text and a
                                    ' missing code to 14, each independently of the other.
                                    If EmptyString(sStateBankText) Then
                                        If EmptyString(sStateBankCode) Then
                                            WriteFTXSegment("REG", "Export/Import av varer", 14, 70)
                                        Else
                                            WriteFTXSegment("REG", "Export/Import av varer", sStateBankCode, 70)
                                        End If
                                    Else
                                        If EmptyString(sStateBankCode) Then
                                            WriteFTXSegment("REG", sStateBankText, 14, 70)
                                        Else
                                            WriteFTXSegment("REG", sStateBankText, sStateBankCode, 70)
                                        End If
                                    End If
                                End If

                                ' OCR remittance repeats PRC+8 before every invoice's DOC YW3 and
                                ' MOA 12, then closes with GIS+37 and MOA 128 holding the payment
                                ' total.
                                If bOCREInvoice Then
                                    'Betaling med OCR - meldingstekst med egen struktur
                                    For Each oInvoice In oPayment.Invoices
                                        WriteSegment("PRC+8", False)
                                        WriteDOCSegment("YW3", Trim$(oInvoice.Unique_Id), 35)
                                        WriteMOASegment("12", oInvoice.MON_InvoiceAmount, oPayment.MON_InvoiceCurrency, False)
                                    Next oInvoice
                                    'Slutt på betaling med OCR
                                    WriteSegment("GIS+37", False)
                                    '2 MOA Monetary amount of the invoice
                                    WriteMOASegment("128", oPayment.MON_InvoiceAmount, "", False)
                                Else
                                    'Free text
                                    If Not EmptyString(sNarrative) Then
                                        ' Free text is written only when a narrative exists,
                                        ' filtered again to the allowed characters.
                                        WriteSegment("PRC+11", False)
                                        WriteFTXSegment("PMD", CheckForValidCharacters(sNarrative, True, True, True, True, " /-?:().,'+", False, "", False), Nothing, 70)
                                        WriteSegment("GIS+37", False)
                                    End If

                                End If

                                ' Flagging the payment exported keeps later passes from writing it
                                ' again.
                                oPayment.Exported = True
                                If bDomestic Or bDNBNORDenmark Then
                                    'Stop the foreach loop - don't group identical payments
                                    Exit For
                                End If
                            End If
                        Next
                        ' Marks are cleared so the next MarkIdenticalPayments call can form the
                        ' next group from the payments that are left.
                        oGroupPayments.RemoveSpecialMark()
                        If oGroupPayments.AllPaymentsMarkedAsExported Then
                            Exit For
                        End If
                    Next
                Next oBatch
                ' CNT qualifier 2 carries the LIN count for the message, then UNT closes it.
                WriteSegment("CNT+2:" & Trim(Str(lLINCounter)), False)
                WriteUNTSegment("")
            Next oBabelFile
            ' avslutt med en UNZ-record
            WriteUNZSegment(sTmp)

            ' special setting needed for RalnoFen
            If sSpecial = "RALNOFEN" Then
                ' Store the sequence number in the profile
                For Each oBabelFile In oBabelFiles
                    ' Only the first file's profile receives the updated sequence. Its status
                    ' flags mark the profile and file setup as changed so the new value can be
                    ' saved.
                    oBabelFile.VB_Profile.FileSetups(iFilesetupOut).SeqNoTotal = nMaxNoOfPaymentsInFile
                    oBabelFile.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                    oBabelFile.VB_Profile.FileSetups(iFilesetupOut).Status = Profile.CollectionStatus.SeqNoChange
                    Exit For
                Next
            End If

        End If

        ' Final WriteSegment call with its flag set, made after either branch and also when
        ' sFormat matched neither.
        WriteSegment("", True)
        If Not oGroupPayments Is Nothing Then
            oGroupPayments = Nothing
        End If

        On Error GoTo 0
        Exit Function

generate_EDI_Error:

        If Not oGroupPayments Is Nothing Then
            oGroupPayments = Nothing
        End If

        ' The error is re-raised with this function's name as its source, so callers see the
        ' original number and description.
        Err.Raise(Err.Number, "CreateBBSEDIFile", Err.Description)

    End Function

End Class
