' Reads the records of one incoming US bank payment from oFile into this Payment's fields and its
' oInvoices collection, starting from the record the caller has already placed in
' sImportLineBuffer. Records led by ":" are SWIFT statement tags (:13D, :61:, :65:, :86:). Other
' records are dispatched on their first character: "6" starts an ACH entry or an LBX item, "4"
' adds an invoice, and "7" collects ACH addenda and splits their X12 segments (DTM, RMR, REF, ADX,
' NTE) into invoices and freetexts. After the first payment-starting record, bMultiFiles is armed,
' so the next such record ends the call and stays unread for the following call. Option Compare
' Text makes every = and Select Case string test case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment

    ''' <summary>
    ''' Returns the record that stopped the loop, still unprocessed, so the caller can start the
    ''' next payment with it. That record is ":20:", "A", "1", "9", "8", a non-ACH "7", a second
    ''' ":61:" or "6" once bMultiFiles is set, or an unknown record after the error report. The loop
    ''' also stops at end of stream, and the buffer is emptied when the spool trailer is met inside
    ''' a :86: block.
    ''' </summary>
    Private Function Read_DnBNORUS_ACH_Incoming() As String

        ' Current invoice that :86: text, "7" addenda and RMR details are attached to. It is
        ' replaced each time a new invoice is added, so freetexts always go to the newest one.
        Dim oInvoice As Invoice
        ' Set only when a payment-level record (":61:" or "6") was parsed in this pass. It
        ' triggers the profile account lookup further down.
        Dim bContinue As Boolean
        ' Set when the record began a payment. After the next record is read it guarantees one
        ' invoice exists and arms bMultiFiles.
        Dim bNewBatch As Boolean
        ' False while the first payment record of this call is handled. Once true, the next ":61:"
        ' or "6" record exits without being consumed, so one call covers exactly one payment.
        Dim bMultiFiles As Boolean = False
        ' Tells the bottom of the loop whether to read a new record. It stays False when a branch
        ' has already read ahead and left an unprocessed record in the buffer.
        Dim bReadNextInvoice As Boolean
        ' Set from the flag character at position 79 of an ACH "6" record.
        Dim bIsLBXPayment As Boolean = False
        ' Sum of discount amounts for the current RMR invoice, subtracted from its amount. It is
        ' reset for each new invoice and also copied into the fallback invoice's
        ' MON_DiscountAmount.
        Dim nLBX_Max0 As Double
        ' When True, :86: text is not stored as freetext. It is set by :65: and, on :61:, follows
        ' bExported.
        Dim bInvPayments As Boolean

        Dim oFreetext As Freetext
        Dim sS As String
        Dim sTmp As String
        Dim iCounter As Integer
        Dim sTmpBuf As String
        Dim sS2 As String
        Dim sREF1 As String
        Dim sREF2 As String
        Dim sTmpDate As String, sTmpText As String
        ' Raised when a DTM segment was found, and cleared by the next RMR invoice once it has
        ' written the date line, so the date is written only once.
        Dim bFreetextContainsPaymentDate As Boolean

        Dim sBankRefNo As String
        Dim sKunderef As String
        Dim sKunderef_Label As String
        Dim sCustomerNo As String

        ' These four amounts use -1 to mean the RMR did not carry that field. They are reset to -1
        ' on each ACH "6" record.
        Dim nAmountPaid As Double
        Dim nAmountWaiting As Double
        Dim nDiscountAmount As Double
        Dim nPenaltyAmount As Double

        ' Every currency of this payment is fixed to USD, because the format carries no currency
        ' code.
        sMON_LocalCurrency = "USD"
        sMON_InvoiceCurrency = "USD"
        sMON_TransferCurrency = "USD"
        sMON_AccountCurrency = "USD"

        bMultiFiles = False
        ' The status code is set to "02" for every payment read here.
        sStatusCode = "02"

        ' New 01.09.2010
        Do While True

            ' Per-record flags start cleared, so each branch has to opt in to reading ahead,
            ' starting a batch or running the account lookup.
            bReadNextInvoice = False
            bNewBatch = False
            bContinue = False

            If Left(sImportLineBuffer, 1) = ":" Then

                'Transaction information
                bNewBatch = False

                ' The tag is taken from the first four characters, trimmed, so ":20:", ":13D",
                ' ":61:", ":65:" and ":86:" are matched on that width.
                Select Case Trim(Mid(sImportLineBuffer, 1, 4))

                    ' The sender's reference closes this payment. The record stays in the buffer
                    ' and is returned to the caller.
                    Case ":20:"
                        'Sender's Reference
                        Exit Do

                    ' The six characters after ":13D:" get "20" prefixed to form an
                    ' eight-character year-first string for StringToDate. bReadNextInvoice stays
                    ' False, so this line does not itself cause a read.
                    Case ":13D"
                        'Date/Time Indication
                        dDate_Payment = StringToDate("20" & Mid(sImportLineBuffer, 6, 6))
                        ' An MT942 statement is marked as exported. bExported later feeds
                        ' bInvPayments on :61:.
                        bExported = True
                        sDnBNORTBIPayType = "MT942"

                    Case ":61:"
                        'Statement Line
                        If bMultiFiles Then
                            If oInvoices.Count > 0 Then
                                If Not bInvPayments Then
                                    If oInvoices(1).Freetexts.Count = 0 Then
                                        oFreetext = oInvoices(1).Freetexts.Add()
                                        oFreetext.Text = "-"
                                    End If
                                End If
                            End If
                            Exit Do
                        Else
                            ' The date, amount and account come from oCargo, which the record
                            ' reader filled. They do not come from the :61: text itself.
                            dDate_Payment = StringToDate(oCargo.DATE_Payment)
                            nMON_InvoiceAmount = oCargo.MON_InvoiceAmount
                            nMON_TransferredAmount = nMON_InvoiceAmount
                            sI_Account = oCargo.I_Account

                            ' The record right after :61: is read here. A line that is not a tag
                            ' is taken as the payer name.
                            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                            If Left(sImportLineBuffer, 1) <> ":" Then
                                sE_Name = Trim(sImportLineBuffer)
                                ' A name starting with ABS, LBX or CHR followed by seven digits
                                ' has that 10-character prefix removed. For example, "LBX1234567
                                ' SOME NAME" gives "1234567" at positions 4-10, and Mid from 11
                                ' gives "SOME NAME" after trimming.
                                If Left(sE_Name, 3) = "ABS" Or Left(sE_Name, 3) = "LBX" Or Left(sE_Name, 3) = "CHR" Then
                                    If vbIsNumeric(Mid(sE_Name, 4, 7), "") Then
                                        sE_Name = Trim(Mid(sE_Name, 11))
                                    End If
                                End If
                                ' When the name line was consumed, a new record must be read. When
                                ' a tag came instead, it is already in the buffer and is handled
                                ' on the next pass.
                                bReadNextInvoice = True
                            Else
                                bReadNextInvoice = False
                            End If


                            ' oCargo.REF tells MT942 from MT940. Only MT942 sets bExported here.
                            If oCargo.REF = "MT942" Then
                                sDnBNORTBIPayType = "MT942"
                                bExported = True 'Export #942 but not #940
                            Else
                                sDnBNORTBIPayType = "MT940"
                            End If
                            bNewBatch = True
                            bContinue = True

                            ' bExported can also be True from an earlier :13D. In that case :86:
                            ' lines after this entry are skipped as freetext.
                            If bExported Then
                                bInvPayments = True
                            Else
                                bInvPayments = False
                            End If

                        End If

                    ' After the closing balance, :86: text is no longer stored, and the balance
                    ' line is skipped by reading on.
                    Case ":65:"
                        'The statement balances (clearing available balance)
                        bInvPayments = True
                        bReadNextInvoice = True
                        bNewBatch = False

                    Case ":86:"
                        'Information to the Account Owner
                        bNewBatch = False

                        ' This relies on oInvoice already existing. For MT940 the invoice added at
                        ' the bottom of the loop after :61: provides it.
                        If Not bInvPayments Then
                            oFreetext = oInvoice.Freetexts.Add()
                            oFreetext.Text = Trim(Mid(sImportLineBuffer, 5))
                        End If


                        ' Continuation lines without a leading ":" belong to the same :86: block.
                        ' The first tag line ends the block and stays in the buffer with
                        ' bReadNextInvoice False, so the next pass dispatches it.
                        Do While Not oFile.AtEndOfStream
                            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                            ' When the spool trailer line is met, the buffer is emptied and
                            ' reading of the block stops.
                            If sImportLineBuffer = " ÏÏ END OF JES SPOOL FILE ÏÏ" Then
                                sImportLineBuffer = vbNullString
                                Exit Do
                            End If

                            If Left(sImportLineBuffer, 1) <> ":" Then
                                If Not bInvPayments Then
                                    oFreetext = oInvoice.Freetexts.Add
                                    oFreetext.Text = Trim(sImportLineBuffer)
                                End If
                                bReadNextInvoice = True
                            Else
                                bReadNextInvoice = False
                                Exit Do
                            End If

                        Loop

                    ' Any other tag is skipped by reading the next record.
                    Case Else
                        bReadNextInvoice = True
                        bNewBatch = False


                End Select

            Else

                ' Non-tag records are dispatched on their first character.
                Select Case Left(sImportLineBuffer, 1)

                    ' "A", "1" and "9" records end this payment and are handed back to the caller
                    ' unconsumed.
                    Case "A"
                        Exit Do

                    Case "1"
                        Exit Do

                    Case "9"
                        Exit Do

                    ' A "4" record adds one invoice. InvoiceNo is at 14-29, the amount at 30-41
                    ' and the discount at 42-53, all in cents. For example, "000000012345" gives
                    ' Val 12345, shown as "123.45".
                    Case "4"
                        'Invoice information

                        oInvoice = oInvoices.Add()
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile
                        oInvoice.ImportFormat = iImportFormat
                        ' Only this import format marks the invoice as an original match. Every
                        ' other format leaves MATCH_Original False.
                        If iImportFormat = valdeNia.BabelFiles.FileType.CalviNo_SWIFT_LB_ITLApply Then
                            oInvoice.MATCH_Original = True
                        Else
                            oInvoice.MATCH_Original = False
                        End If
                        oInvoice.InvoiceNo = Trim(Mid(sImportLineBuffer, 14, 16))
                        oInvoice.MON_InvoiceAmount = Val(Trim(Mid(sImportLineBuffer, 30, 12)))
                        oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                        oInvoice.MON_DiscountAmount = Val(Trim(Mid(sImportLineBuffer, 42, 12)))

                        ' The text combines the invoice number, when present, with the check
                        ' number in sREF_Bank1, which a preceding "6" record set.
                        oFreetext = oInvoice.Freetexts.Add()
                        If Not EmptyString(oInvoice.InvoiceNo) Then
                            oFreetext.Text = "InvoiceNo: " & oInvoice.InvoiceNo & " "
                        End If
                        oFreetext.Text = oFreetext.Text & "CheckNo: " & sREF_Bank1

                        ' For that format, zero amounts are left out of the text. Other formats
                        ' always write both amounts, zeros included.
                        If iImportFormat = valdeNia.BabelFiles.FileType.CalviNo_SWIFT_LB_ITLApply Then
                            If Not oInvoice.MON_InvoiceAmount = 0 Then
                                oFreetext.Text = oFreetext.Text & " - Net Invoice Amount: " & Format(oInvoice.MON_InvoiceAmount / 100, "###0.00")
                            End If
                            If oInvoice.MON_DiscountAmount <> 0 Then
                                oFreetext.Text = oFreetext.Text & " - Invoice Deduction Amount: " & Format(oInvoice.MON_DiscountAmount / 100, "###0.00")
                            End If
                        Else
                            oFreetext.Text = oFreetext.Text & " - Net Invoice Amount: " & Format(oInvoice.MON_InvoiceAmount / 100, "###0.00")
                            oFreetext.Text = oFreetext.Text & " - Invoice Deduction Amount: " & Format(oInvoice.MON_DiscountAmount / 100, "###0.00")
                        End If

                        bReadNextInvoice = True

                    ' The "5" record is skipped by reading on.
                    Case "5"
                        'New with Telepay2, "Betalerrecord" after payment
                        bReadNextInvoice = True

                    ' A "6" record means an ACH entry when oCargo.REF starts with "ACH", and an
                    ' LBX item otherwise.
                    Case "6"

                        If Left(oCargo.REF, 3) = "ACH" Then

                            ' A second ACH entry ends this payment, and its record stays in the
                            ' buffer for the next call.
                            If bMultiFiles Then
                                Exit Do    'OBS! Hopper ut av DO WHILE True .....
                            End If

                            nAmountPaid = -1
                            nAmountWaiting = -1
                            nDiscountAmount = -1
                            nPenaltyAmount = -1

                            nLBX_Max0 = 0

                            ' Positions 2-3 hold the ACH transaction code. It is kept as
                            ' sVoucherType and tested again below.
                            sVoucherType = Mid(sImportLineBuffer, 2, 2)
                            sE_Account = oCargo.E_Account

                            ' Characters 4-6 of oCargo.REF give the ACH entry class. CTX and IAT
                            ' use their own column layouts, and every other class uses the layout
                            ' in the last branch.
                            If Mid(oCargo.REF, 4, 3) = "CTX" Then
                                ' CTX layout: name at 59-74, account at 13-29, own reference at
                                ' 40-54, bank reference 2 at 4-12, bank reference 1 at 80-94, and
                                ' amount in cents at 30-39.
                                sI_Name = RTrim(Mid(sImportLineBuffer, 59, 16))
                                sI_Account = Trim(Mid(sImportLineBuffer, 13, 17))
                                ' Unless Special is "ARCHER", any non-empty account keeps only its
                                ' last eight characters. For example, "123456789012" becomes
                                ' "56789012", while shorter values stay whole.
                                If oCargo.Special <> "ARCHER" Then
                                    ' Trim length
                                    If Len(sI_Account) Then
                                        sI_Account = Right(sI_Account, 8)
                                    End If
                                End If
                                ' Kundens ref:
                                sREF_Own = Mid(sImportLineBuffer, 40, 15)
                                sREF_Bank2 = Trim(Mid(sImportLineBuffer, 4, 9)) ' "Trim" added 26.oct. 2018 - changed from fixed 8 to 9 digits

                                sREF_Bank1 = Mid(sImportLineBuffer, 80, 15)
                                nMON_InvoiceAmount = Val(Trim(Mid(sImportLineBuffer, 30, 10)))
                                nMON_TransferredAmount = nMON_InvoiceAmount
                                ' Both branches set bReadNextInvoice and bNewBatch. Only
                                ' bIsLBXPayment depends on the "1" at position 79.
                                If Mid(sImportLineBuffer, 79, 1) = "1" Then
                                    bIsLBXPayment = True
                                    bReadNextInvoice = True
                                    bNewBatch = True
                                Else
                                    bIsLBXPayment = False
                                    bReadNextInvoice = True
                                    bNewBatch = True
                                End If

                            ElseIf Mid(oCargo.REF, 4, 3) = "IAT" Then
                                ' New code, International Payments
                                sI_Account = Trim(Mid(sImportLineBuffer, 40, 35))
                                ' IAT takes the account from 40-74, cut to its last eight
                                ' characters. It carries no payer name and no own reference.
                                If Len(sI_Account) > 8 Then
                                    sI_Account = Right(sI_Account, 8)
                                End If
                                sREF_Own = ""
                                sREF_Bank2 = Trim(Mid(sImportLineBuffer, 4, 8))
                                sREF_Bank1 = Mid(sImportLineBuffer, 80, 15)
                                nMON_InvoiceAmount = Val(Trim(Mid(sImportLineBuffer, 30, 10)))
                                nMON_TransferredAmount = nMON_InvoiceAmount
                                If Mid(sImportLineBuffer, 79, 1) = "1" Then
                                    bIsLBXPayment = True
                                    bReadNextInvoice = True
                                    bNewBatch = True
                                Else
                                    bIsLBXPayment = False
                                    bReadNextInvoice = True
                                    bNewBatch = True
                                End If

                            Else

                                ' For other classes the name is at 55-76, the account is cut to
                                ' eight characters whenever it is longer, and the branch type is
                                ' set to US ABA.
                                sI_Name = RTrim(Mid(sImportLineBuffer, 55, 22))
                                sI_Account = Trim(Mid(sImportLineBuffer, 13, 17)) ' 20 ->17, 13.10.2004
                                If Len(sI_Account) > 8 Then
                                    ' For å korte USA Acccounts ned til 8 tegn
                                    sI_Account = Right(sI_Account, 8)
                                End If
                                ' Kundens ref:
                                sREF_Own = Trim(Mid(sImportLineBuffer, 40, 15))
                                eBANK_BranchType = BabelFiles.BankBranchType.US_ABA
                                sREF_Bank2 = Trim(Mid(sImportLineBuffer, 4, 9))
                                sREF_Bank1 = Mid(sImportLineBuffer, 80, 15)
                                nMON_InvoiceAmount = Val(Trim(Mid(sImportLineBuffer, 30, 10)))
                                nMON_TransferredAmount = nMON_InvoiceAmount
                                If Mid(sImportLineBuffer, 79, 1) = "1" Then
                                    bIsLBXPayment = True
                                    bReadNextInvoice = True
                                    bNewBatch = True
                                Else
                                    bIsLBXPayment = False
                                    bReadNextInvoice = True
                                    bNewBatch = True
                                End If
                            End If

                            sDnBNORTBIPayType = "ACH"
                            ' The amount is kept only for transaction codes 22 and 32, the ACH
                            ' checking and savings credit codes. For any other code it is zeroed,
                            ' unless Special is "ARCHER".
                            If Mid(sImportLineBuffer, 2, 2) = "22" Or Mid(sImportLineBuffer, 2, 2) = "32" Then
                            ElseIf oCargo.Special <> "ARCHER" Then
                                nMON_InvoiceAmount = 0
                                nMON_TransferredAmount = 0
                            End If

                        Else
                            ' For LBX, a second "6" item ends the payment. If no invoice was
                            ' created yet, one is added first, carrying the payment amount and a
                            ' "-" freetext, so the payment never leaves without an invoice.
                            If bMultiFiles Then
                                If oInvoices.Count = 0 Then
                                    oInvoice = oInvoices.Add()
                                    oInvoice.objFile = oFile
                                    oInvoice.VB_Profile = oProfile
                                    oInvoice.ImportFormat = iImportFormat
                                    If iImportFormat = valdeNia.BabelFiles.FileType.CalviNo_SWIFT_LB_ITLApply Then
                                        oInvoice.MATCH_Original = True
                                    Else
                                        oInvoice.MATCH_Original = False
                                    End If
                                    oInvoice.InvoiceNo = ""
                                    oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                                    oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                                    oInvoice.MON_DiscountAmount = 0
                                    oFreetext = oInvoice.Freetexts.Add()
                                    oFreetext.Text = "-"
                                End If
                                Exit Do
                            Else
                                ' The payer account, payer name and bank name come from oCargo,
                                ' and the item fields come from the record itself.
                                sI_Account = oCargo.I_Account
                                sI_Name = oCargo.I_Name
                                sBANK_Name = oCargo.Temp

                                eBANK_BranchType = BabelFiles.BankBranchType.US_ABA
                                sExtraD3 = Mid(sImportLineBuffer, 6, 3)
                                ' The routing number at 21-29 fills both the branch number and
                                ' bank reference 2. The account at 30-42 fills both the own
                                ' reference and sE_Account, and the amount in cents is at 9-20.
                                sBANK_BranchNo = Trim(Mid(sImportLineBuffer, 21, 9))
                                nMON_InvoiceAmount = Val(Trim(Mid(sImportLineBuffer, 9, 12)))
                                nMON_TransferredAmount = nMON_InvoiceAmount
                                sREF_Bank2 = Mid(sImportLineBuffer, 21, 9)
                                sREF_Own = Mid(sImportLineBuffer, 30, 13)
                                sE_Account = Mid(sImportLineBuffer, 30, 13)
                                sREF_Bank1 = Mid(sImportLineBuffer, 43, 9)
                                sE_Name = Mid(sImportLineBuffer, 58, 23)
                                sExtraD1 = oCargo.FreeText
                                ' The six characters at 52-57 are reordered as 54-55, 56-57,
                                ' 52-53. For example, "ABCDEF" at position 52 becomes "CDEFAB".
                                sExtraD2 = Mid(sImportLineBuffer, 54, 2) & Mid(sImportLineBuffer, 56, 2) & Mid(sImportLineBuffer, 52, 2)
                                sDnBNORTBIPayType = "LBX"
                                bNewBatch = True
                                bReadNextInvoice = True

                            End If
                        End If
                        ' Every "6" record that did not exit requests the profile account lookup.
                        bContinue = True

                    Case "7"
                        If Left(oCargo.REF, 3) = "ACH" Then
                            If Left(sImportLineBuffer, 1) = "7" Then
                                ' CCD and CTX addenda take the 80 characters from position 4.
                                ' Other classes take the rest of the line.
                                If Mid(oCargo.REF, 4, 3) = "CCD" Or Mid(oCargo.REF, 4, 3) = "CTX" Then
                                    sS = sS & Mid(sImportLineBuffer, 4, 80)
                                Else
                                    sS = sS & Mid(sImportLineBuffer, 4)
                                End If
                            Else
                                sS = Left(sImportLineBuffer, 83)

                            End If
                            ' All following "7" records are appended to sS, each cut to 83
                            ' characters with the payload taken from position 4. The first non-"7"
                            ' record ends the loop and is left in the buffer, which is why
                            ' bReadNextInvoice is cleared below.
                            Do While True

                                sImportLineBuffer = ReadRecords.Read_DnBNORUS_ACH_IncomingRecord(oFile, oCargo)
                                If Left(sImportLineBuffer, 1) = "7" Then
                                    sImportLineBuffer = Left(sImportLineBuffer, 83)
                                    sS = sS & Mid(sImportLineBuffer, 4)
                                End If
                                If Not Left(sImportLineBuffer, 1) = "7" Then
                                    Exit Do
                                End If
                            Loop
                            'Temporary storage for Tag7
                            sTmpBuf = sS
                            ' The raw addenda are stored as 40-character freetext lines with "705"
                            ' removed, after one empty line. For example, 100 characters give
                            ' lines of 40, 40 and 20. oInvoice here is the invoice created at the
                            ' bottom of the loop after the "6" record.
                            oFreetext = oInvoice.Freetexts.Add()
                            Do While True
                                oFreetext = oInvoice.Freetexts.Add()
                                oFreetext.Text = Trim(Replace(Left(sTmpBuf, 40), "705", ""))
                                sTmpBuf = Mid(sTmpBuf, 41)
                                If EmptyString(sTmpBuf) Then
                                    Exit Do
                                End If
                            Loop


                            bReadNextInvoice = False

                            ' sTmp holds the addenda text still to be parsed. Each pass of the
                            ' loop below turns one RMR segment, or one block without RMR, into one
                            ' invoice.
                            sTmp = sS

                            Do While True
                                ' The first DTM found in the remaining text is parsed into a label
                                ' and text. The flag makes the next RMR invoice write them as a
                                ' date line.
                                If InStr(sTmp, "DTM*", CompareMethod.Text) > 0 Then
                                    'Get the date text
                                    sS = Mid(sTmp, InStr(sTmp, "DTM*", CompareMethod.Text))
                                    ACH_Interpret_DTM(sS, sTmpDate, sTmpText)
                                    bFreetextContainsPaymentDate = True
                                End If

                                ' Need to loop from first "RMR*" (could be lower case as well) or "NORMR" until
                                ' either end of line or "NTE"
                                ' NTE is processed after RMR segments
                                If InStr(sTmp, "\RMR", CompareMethod.Text) > 0 Or Left(sTmp, 3) = "RMR" Or InStr(sTmp, "NORMR", CompareMethod.Text) > 0 Then

                                    ' Any RMR or NORMR text marks the payment with "RMR" in
                                    ' sExtraD4.
                                    sExtraD4 = "RMR"
                                    If InStr(sTmp, "\RMR", CompareMethod.Text) > 0 Or Left(sTmp, 3) = "RMR" Then
                                        If Left(sTmp, 3) = "RMR" Then
                                            sS = sTmp
                                        Else
                                            sS = Mid(sTmp, InStr(sTmp, "\RMR", CompareMethod.Text))
                                            sTmp = Mid(sTmp, InStr(sTmp, "\RMR", CompareMethod.Text))
                                        End If
                                        'Handle multiple RMRs in one tag70
                                        If InStr(Mid(sTmp, 5), "\RMR", CompareMethod.Text) Then
                                            sS = Mid(sTmp, 1, InStr(4, sTmp, "\RMR", CompareMethod.Text) - 1)
                                            sTmp = Mid(sTmp, InStr(Mid(sTmp, 5), "\RMR", CompareMethod.Text))
                                        Else
                                            sTmp = ""
                                        End If

                                        'Create a new invoice
                                        oInvoice = oInvoices.Add()
                                        oInvoice.MATCH_Original = False
                                        oInvoice.objFile = oFile
                                        oInvoice.VB_Profile = oProfile
                                        oInvoice.ImportFormat = iImportFormat
                                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                                        oInvoice.Extra1 = "RMR"  'Jan 22, 2009

                                        nLBX_Max0 = 0 ' Reset

                                        oFreetext = oInvoice.Freetexts.Add()
                                        ' The raw segment, up to and including its first
                                        ' backslash, is stored as a qualifier-3 line. For example,
                                        ' "RMR*IV*123*PI*50.00\REF*..." is stored as
                                        ' "RMR*IV*123*PI*50.00\".
                                        oFreetext.Qualifier = 3
                                        If Left(sS, 1) = "\" Then sS = Mid(sS, 2)
                                        If InStr(sS, "\", CompareMethod.Text) > 0 Then
                                            oFreetext.Text = Left(sS, InStr(sS, "\", CompareMethod.Text))
                                        Else
                                            oFreetext.Text = sS
                                        End If

                                        'Write the date line (DTM)
                                        If bFreetextContainsPaymentDate Then
                                            bFreetextContainsPaymentDate = False
                                            oFreetext = oInvoice.Freetexts.Add()
                                            ' An empty DTM label is shown as "Date". When label
                                            ' and text together exceed 68 characters, they go on
                                            ' two lines.
                                            If EmptyString(sTmpDate) Then
                                                sTmpDate = "Date"
                                            End If
                                            If Len(sTmpDate) + Len(sTmpText) > 68 Then
                                                oFreetext.Text = sTmpDate & ":"
                                                oFreetext = oInvoice.Freetexts.Add()
                                                oFreetext.Text = sTmpText
                                            Else
                                                oFreetext.Text = sTmpDate & ": " & sTmpText
                                            End If
                                        End If

                                        ' 03.02.2006 - Added variables for discount and interestpenality
                                        vb_Utils.ACH_Interpret_RMR(sS, sBankRefNo, nAmountPaid, nAmountWaiting, nDiscountAmount, nPenaltyAmount, sKunderef, sKunderef_Label)
                                    End If

                                    ' A NORMR block gets a new invoice with the payment amount.
                                    ' sTmp is emptied, so this is the last pass, and sS keeps the
                                    ' text after the marker for the REF, ADX and NTE searches.
                                    If InStr(sTmp, "NORMR", CompareMethod.Text) > 0 Then
                                        sS = Mid(sTmp, InStr(sTmp, "NORMR", CompareMethod.Text) + 5)
                                        sTmp = vbNullString
                                        oInvoice = oInvoices.Add()
                                        oInvoice.MATCH_Original = False
                                        oInvoice.objFile = oFile
                                        oInvoice.VB_Profile = oProfile
                                        oInvoice.ImportFormat = iImportFormat
                                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                                        nLBX_Max0 = 0 ' Reset
                                    End If

                                    ' The invoice number is the reference held in sBankRefNo after
                                    ' the RMR parse.
                                    oInvoice.InvoiceNo = sBankRefNo

                                    ' 09.10.2006
                                    If Not (EmptyString(sBankRefNo) And EmptyString(sKunderef)) Then
                                        oFreetext = oInvoice.Freetexts.Add()
                                        oFreetext.Text = StrDup(40, "-")
                                        oFreetext = oInvoice.Freetexts.Add()
                                        oFreetext.Text = sKunderef_Label & ": " & sBankRefNo & " "
                                    End If

                                    If Not EmptyString(sKunderef) Then
                                        ' The customer reference is appended to that line, or
                                        ' moved onto a new line when the combined text would
                                        ' exceed 70 characters.
                                        If Len(oFreetext.Text & sKunderef) > 70 Then
                                            oFreetext = oInvoice.Freetexts.Add()
                                        End If
                                        oFreetext.Text = oFreetext.Text & " " & sKunderef
                                    End If


                                    ' A paid amount overrides everything else. Otherwise the
                                    ' invoice amount less the summed discounts is used; for
                                    ' example, 10000 minus 200 gives 9800, shown as 98.00. When
                                    ' only a discount is given, it is subtracted from the payment
                                    ' amount. The penalty is shown but never added.
                                    If nAmountPaid <> -1 Then
                                        oFreetext = oInvoice.Freetexts.Add()
                                        oFreetext.Text = "Amount Paid: " & Format(nAmountPaid / 100, "###0.00")
                                        oInvoice.MON_InvoiceAmount = nAmountPaid
                                        oInvoice.MON_TransferredAmount = nAmountPaid
                                    Else
                                        If nAmountWaiting <> -1 Or nDiscountAmount <> -1 Or nPenaltyAmount <> -1 Then
                                            If nAmountWaiting <> -1 Then
                                                oFreetext = oInvoice.Freetexts.Add()
                                                oFreetext.Text = "Amount of Invoice: " & Format(nAmountWaiting / 100, "###0.00")
                                                oInvoice.MON_InvoiceAmount = nAmountWaiting
                                                oInvoice.MON_TransferredAmount = nAmountWaiting
                                            End If
                                            If nDiscountAmount <> -1 Then
                                                oFreetext = oInvoice.Freetexts.Add()
                                                oFreetext.Text = "Amount of Discount or Adjustment: " & Format(nDiscountAmount / 100, "###0.00")
                                                nLBX_Max0 = nLBX_Max0 + nDiscountAmount
                                            End If
                                            If nPenaltyAmount <> -1 Then
                                                oFreetext = oInvoice.Freetexts.Add()
                                                oFreetext.Text = "Interest Penality Amount: " & Format(nPenaltyAmount / 100, "###0.00")
                                            End If

                                            oInvoice.MON_InvoiceAmount = oInvoice.MON_InvoiceAmount - nLBX_Max0
                                            oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                                        End If
                                    End If

                                    ' Each "\REF" in sS is parsed into a qualifier and a value. A
                                    ' "REF" found exactly at iCounter without a backslash gets one
                                    ' prepended so the search finds it.
                                    iCounter = 1
                                    Do While True
                                        If Mid(sS, iCounter, 3) = "REF" Then
                                            sS = "\" & sS
                                        End If
                                        If InStr(iCounter, sS, "\REF", CompareMethod.Text) > 0 Then
                                            'Get the reference
                                            sS2 = Mid(sS, InStr(iCounter, sS, "\REF", CompareMethod.Text))

                                            ACH_Interpret_REF(sS2, sREF1, sREF2)
                                            oFreetext = oInvoice.Freetexts.Add()
                                            ' When the qualifier and value together exceed 68
                                            ' characters, they are split over two lines.
                                            If Len(sREF1) + Len(sREF2) > 68 Then
                                                oFreetext.Text = "REF: " & sREF1 & ":"
                                                oFreetext = oInvoice.Freetexts.Add()
                                                oFreetext.Text = sREF2
                                            Else
                                                oFreetext.Text = "REF: " & sREF1 & ": " & sREF2
                                            End If

                                            ' 23.01.06
                                            sKunderef = sS2
                                            If InStr(sKunderef, "REF", CompareMethod.Text) > 0 Then
                                                sKunderef = Mid(sKunderef, InStr(sKunderef, "REF", CompareMethod.Text))
                                                If InStr(sKunderef, "\", CompareMethod.Text) > 0 Then
                                                    sKunderef = Left(sKunderef, InStr(sKunderef, "\", CompareMethod.Text))
                                                End If
                                                oFreetext = oInvoice.Freetexts.Add()
                                                oFreetext.Qualifier = 3
                                                oFreetext.Text = sKunderef
                                            End If

                                        Else
                                            Exit Do
                                        End If
                                        ' The search restarts 5 characters after the REF found, so
                                        ' the same segment is not matched again.
                                        iCounter = InStr(iCounter, sS, "\REF", CompareMethod.Text) + 5
                                    Loop

                                    ' Code to handle ADX lines inside RMR-segment
                                    iCounter = 1
                                    Do While True
                                        If InStr(iCounter, sS, "\ADX", CompareMethod.Text) > 0 Then
                                            ACH_Interpret_ADX(Mid(sS, iCounter), sREF1, sREF2, sKunderef)
                                            oFreetext = oInvoice.Freetexts.Add()
                                            ' When the three ADX parts together exceed 68
                                            ' characters, they are written on three labelled
                                            ' lines.
                                            If Len(sREF1) + Len(sREF2) + Len(sKunderef) > 68 Then
                                                oFreetext.Text = "ADX: " & sREF1 & ":"
                                                oFreetext = oInvoice.Freetexts.Add()
                                                oFreetext.Text = "Amount: " & sREF2
                                                oFreetext = oInvoice.Freetexts.Add()
                                                oFreetext.Text = "Ref. ID: " & sKunderef
                                            Else
                                                oFreetext.Text = "ADX: " & sREF1 & ": " & sREF2 & ": " & sKunderef
                                            End If

                                            sKunderef = Mid(sS, iCounter)
                                            If InStr(sKunderef, "ADX", CompareMethod.Text) > 0 Then
                                                sKunderef = Mid(sKunderef, InStr(sKunderef, "ADX", CompareMethod.Text))
                                                If InStr(sKunderef, "\", CompareMethod.Text) > 0 Then
                                                    sKunderef = Left(sKunderef, InStr(sKunderef, "\", CompareMethod.Text))
                                                End If
                                                oFreetext = oInvoice.Freetexts.Add()
                                                oFreetext.Qualifier = 3
                                                oFreetext.Text = sKunderef
                                            End If
                                        Else
                                            Exit Do
                                        End If
                                        ' The search resumes 5 characters past the ADX found.
                                        iCounter = InStr(iCounter, sS, "\ADX", CompareMethod.Text) + 5
                                    Loop


                                    ' NTE* segments
                                    If InStr(sS, "NTE*", CompareMethod.Text) > 0 Then
                                        sS2 = Mid(sS, InStr(sS, "NTE*", CompareMethod.Text))
                                        ACH_Interpret_NTE(sS2, sREF1, sREF2)
                                        If oInvoice.MATCH_Original Then
                                            oInvoice = oInvoices.Add()
                                            oInvoice.MATCH_Original = False
                                            oInvoice.objFile = oFile
                                            oInvoice.VB_Profile = oProfile
                                            oInvoice.ImportFormat = iImportFormat
                                            oInvoice.Extra1 = "NTE"  ' 31.01.2006
                                        End If
                                        oFreetext = oInvoice.Freetexts.Add()
                                        oFreetext.Qualifier = 3
                                        If Left(sS2, 1) = "\" Then
                                            sS = Mid(sS, 2)
                                        End If

                                        ' The raw NTE segment, up to its first backslash, is
                                        ' stored as a qualifier-3 line.
                                        If InStr(sS2, "\", CompareMethod.Text) > 0 Then
                                            oFreetext.Text = Left(sS2, InStr(sS2, "\", CompareMethod.Text))
                                        Else
                                            oFreetext.Text = sS2
                                        End If

                                        oFreetext = oInvoice.Freetexts.Add()
                                        ' The note is split over two lines when its two parts
                                        ' together exceed 64 characters.
                                        If Len(sREF1) + Len(sREF2) > 64 Then
                                            oFreetext.Text = "Note: " & sREF1
                                            oFreetext = oInvoice.Freetexts.Add()
                                            oFreetext.Text = sREF2
                                        Else
                                            oFreetext.Text = "Note: " & sREF1 & " " & sREF2
                                        End If

                                    End If

                                    ' The loop ends once no text is left to parse.
                                    If EmptyString(sTmp) Then
                                        Exit Do
                                    End If
                                Else
                                    sTmp = "NORMR" & sTmp
                                End If
                            Loop

                        Else
                            ' A "7" record outside an ACH payment ends the payment unconsumed.
                            bReadNextInvoice = False
                            bNewBatch = False
                            Exit Do
                        End If
                    ' An "8" record ends the payment and is returned to the caller.
                    Case "8"
                        'New with Telepay2, "Mottakerrecord" after payment
                        bReadNextInvoice = False
                        bNewBatch = False
                        Exit Do

                    Case Else
                        ' An unknown record type is reported with code "10010-025" and ends the
                        ' payment.
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-025", "", "", "", 0)
                        Exit Do

                End Select

            End If

            ' The loop stops at end of stream before any further read, so the record just handled
            ' is the last one.
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            If bContinue Then
                If bProfileInUse Then
                    ' After a payment record, the profile chooses the output file ID from the
                    ' payer account and the own reference.
                    iFilenameOut_ID = resource.CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bReadNextInvoice Then
                ' The next record is read here unless a branch already read ahead.
                sImportLineBuffer = ReadRecords.Read_DnBNORUS_ACH_IncomingRecord(oFile, oCargo)
            End If

            ' This runs after the next record has been read, so a "4" or "7" record that follows
            ' can still add invoices. When none exists yet for an ACH or MT940 payment, a fallback
            ' invoice with MATCH_Original True carries the whole amount.
            If bNewBatch Then
                If oInvoices.Count = 0 Then
                    ' New code 17.12.06 - Controll that we have at least one invoice per payment (cargo)
                    If sDnBNORTBIPayType = "ACH" Or sDnBNORTBIPayType = "MT940" Then
                        oInvoice = oInvoices.Add
                        oInvoice.MATCH_Original = True
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile
                        oInvoice.ImportFormat = iImportFormat
                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                        oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                        oInvoice.MON_DiscountAmount = nLBX_Max0
                        oInvoice.CustomerNo = sCustomerNo

                    End If
                End If
                ' From now on, the next payment-starting record ends this call.
                bMultiFiles = True
            End If

        Loop

        ' This flags that the invoice amounts have already been set.
        bAmountSetInvoice = True

        ' Hands back the record that ended the loop. It is empty when the spool trailer was met.
        Read_DnBNORUS_ACH_Incoming = sImportLineBuffer

    End Function

End Class
