' Reads one payment from a TITO record stream, starting from the record already in
' sImportLineBuffer and reading further records with ReadRecords.ReadTITORecord. Each record is
' dispatched on its three-character type. T10 records fill this payment's reference, date, amount,
' paycode and counterpart fields, and create or reuse the current invoice in oInvoices. T11
' records then fill that invoice with numbers, dates, amounts and free texts. Local flags carried
' from one pass to the next decide whether a following T10 continues the same payment, and the
' record that stopped the loop is returned so the caller can continue from it.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment

    ''' <summary>
    ''' Works on class fields, not parameters: sImportLineBuffer must already hold the first record,
    ''' and oFile, oCargo, oInvoices and oProfile must be set. Each loop pass handles the buffered
    ''' record first and only then reads the next one.
    ''' </summary>
    Private Function ReadTITO() As String

        Dim oInvoice As Invoice
        Dim i As Integer
        Dim bOwnAccount As Boolean

        ' Set once a T10 has been handled. When the next T10 arrives, this flag is turned into
        ' bNewInvoice, which arms the exit test for that record.
        Dim bFirstLineRead As Boolean
        ' bNew_T10 records that the previous T10 had continuation indicator "1", and
        ' bNewInvoice_T11 that it had "0". Together they allow only the chain 0 → 1 → 2 to stay
        ' within one payment.
        Dim bNew_T10 As Boolean
        Dim bDiscountIn_T11 As Boolean
        Dim bNewInvoice_T11 As Boolean
        Dim bDiscountInText As Boolean
        ' True only in the pass that handled a T10 or a T11 sub-type 01. The bottom of the loop
        ' uses it to stop before a fresh T10, then clears it.
        Dim bContinue As Boolean
        Dim sContIndi As String
        Dim sTmpString As String
        ' Level-1 detail count read from a T11 sub-type 01 and reset by every T10. While it is
        ' above zero and the indicator is not "1", free texts from sub-types 00, 11 and 09 are
        ' skipped.
        Dim lTotalNoOfDetailsLevel1 As Integer
        Dim bNewInvoice As Boolean
        Dim bNew_T40 As Boolean
        Dim bNew_T70 As Boolean
        Dim bReadNext As Boolean

        bOwnAccount = False
        bContinue = False
        sContIndi = ""
        bDiscountInText = False
        bDiscountIn_T11 = False
        lTotalNoOfDetailsLevel1 = 0
        bNewInvoice_T11 = False
        bNew_T10 = False
        bFirstLineRead = False
        bNewInvoice = False

        Do While True

            ' These flags are cleared on every pass, so each record type must set again whatever
            ' it needs, such as reading on or running the account check.
            bReadNext = False
            bNew_T40 = False
            bNew_T70 = False

            Select Case Left(sImportLineBuffer, 3)

                Case "T10"

                    ' The continuation indicator at position 188 drives both the exit test below
                    ' and the flag updates at the end of this case.
                    sContIndi = Mid$(sImportLineBuffer, 188, 1)

                    ' bFirstLineRead is still set from the T10 handled earlier, so a second T10 in
                    ' the same call always reaches the exit test with bNewInvoice True.
                    If bFirstLineRead Then
                        bNewInvoice = True
                        bFirstLineRead = False
                    End If

                    ' And binds tighter than Or, so the loop continues only when indicator "1"
                    ' follows a "0", or "2" follows a "1". For example, the sequence 0, 1, 2 stays
                    ' in one payment, but 0, 1, 1 exits at the second "1" and leaves that record
                    ' in the buffer.
                    If Not (sContIndi = "1" And bNewInvoice_T11 Or sContIndi = "2" And bNew_T10) And bNewInvoice Then
                        Exit Do
                    End If

                    ' Resets the detail count for each T10, so a count from an earlier T11 01
                    ' never suppresses the free texts of a new payment record.
                    lTotalNoOfDetailsLevel1 = 0
                    bDiscountIn_T11 = True

                    If sContIndi = "0" Then
                        'First line in sequence
                        bDiscountInText = False
                    Else
                        'Continuation line
                        bDiscountIn_T11 = True
                    End If

                    bFirstLineRead = True
                    sFormatType = "TITO"
                    sI_Account = oCargo.I_Account
                    ' The 18-character reference is kept untrimmed here, while the invoice copy at
                    ' REF_Bank below is trimmed.
                    sREF_Bank1 = Mid$(sImportLineBuffer, 13, 18)
                    sREF_EndToEnd = sREF_Bank1
                    ' Six characters at position 31 are prefixed with "20", so a two-digit year is
                    ' read as 20xx before conversion.
                    dDate_Payment = StringToDate("20" & Mid(sImportLineBuffer, 31, 6))
                    dDATE_Value = dDate_Payment

                    ' Only for this oCargo.Special value, a transaction code of "705" makes the 13
                    ' characters from position 50 the reference, and a blank reference is stored
                    ' as "NOTPROVIDED".
                    If oCargo.Special = "GALRIVEL_OY" Then
                        If Mid$(sImportLineBuffer, 50, 3) = "705" Then
                            sREF_EndToEnd = Mid$(sImportLineBuffer, 50, 13)
                            sREF_Bank1 = Mid$(sImportLineBuffer, 50, 13)
                        End If
                        If EmptyString(sREF_Bank1) Then
                            sREF_Bank1 = "NOTPROVIDED"
                        End If
                    End If

                    ' The paycode chosen from position 49 is replaced straight after by the sign
                    ' test below, so only bOwnAccount keeps this result.
                    sTmpString = Mid$(sImportLineBuffer, 49, 1)
                    If sTmpString = "1" Or sTmpString = "3" Then
                        sPayCode = "601"
                        bOwnAccount = True
                    Else
                        sPayCode = "150"
                        bOwnAccount = False
                    End If

                    ' Eighteen digits from position 89 give the amount, and position 88 holds its
                    ' sign. For example, "-" with "000000000000012500" gives -12500.
                    nMON_InvoiceAmount = CDbl(Mid$(sImportLineBuffer, 89, 18))
                    If Mid$(sImportLineBuffer, 88, 1) = "-" Then
                        nMON_InvoiceAmount = nMON_InvoiceAmount * -1
                    End If

                    oCargo.MON_InvoiceAmount = nMON_InvoiceAmount
                    nMON_TransferredAmount = nMON_InvoiceAmount

                    ' Negative amounts get paycode 150 and zero or positive ones get 601. The
                    ' three-digit code at position 50 may then override this.
                    If nMON_InvoiceAmount < 0 Then
                        sPayCode = "150"
                    Else
                        sPayCode = "601"
                    End If

                    sTmpString = Mid$(sImportLineBuffer, 50, 3)

                    ' Codes without a branch keep the sign-based paycode. Codes 781 and 782 set
                    ' bToOwnAccount, which this method never sets back to False.
                    Select Case sTmpString
                        Case "700"

                        Case "701"
                            sPayCode = "511"

                        Case "702"

                        Case "703"

                        Case "704"
                            sPayCode = "515"

                        Case "705"

                        Case "706"

                        Case "710"

                        Case "720"
                            sPayCode = "413"

                        Case "721"
                            sPayCode = "617"

                        Case "722"
                            sPayCode = "160"

                        Case "723"
                            sPayCode = "105"

                        Case "730"

                        Case "740"
                            sPayCode = "402"

                        Case "750"
                            sPayCode = "637"

                        Case "760"

                        Case "761"

                        Case "770"
                            sPayCode = "150"

                        Case "780"

                        Case "781"
                            bToOwnAccount = True

                        Case "782"
                            bToOwnAccount = True
                    End Select

                    ' Name from positions 109 to 143. A blank field is stored as an empty string
                    ' before the character conversion.
                    If Not EmptyString(Mid$(sImportLineBuffer, 109, 35)) Then
                        sE_Name = Mid$(sImportLineBuffer, 109, 35)
                    Else
                        sE_Name = ""
                    End If

                    sE_Name = ConvertCharactersForNordeaeGateway_FI(sE_Name)

                    ' The counterpart account is only replaced when the field is non-blank, so a
                    ' blank field keeps whatever value was already there.
                    If Not EmptyString(Mid$(sImportLineBuffer, 145, 14)) Then
                        sE_Account = Mid$(sImportLineBuffer, 145, 14)
                    End If

                    ' Every currency comes from oCargo.MONCurrency, and both exchange rates are
                    ' fixed at 100 for this record. A T11 sub-type 05 may later replace
                    ' nMON_AccountExchRate.
                    sMON_TransferCurrency = oCargo.MONCurrency
                    sMON_InvoiceCurrency = oCargo.MONCurrency
                    sMON_AccountCurrency = oCargo.MONCurrency
                    nMON_AccountExchRate = 100
                    nMON_LocalExchRate = 100
                    bAmountSetTransferred = True
                    bAmountSetInvoice = True
                    bDiscountInText = True
                    ' bDiscountInText has just been set True, so this test depends only on the
                    ' invoice count. With exactly one invoice present, no new one is added, and
                    ' the values below go into the invoice already held in oInvoice.
                    If bDiscountInText And oInvoices.Count = 1 Then
                        'Do not add
                    Else
                        'Add invoice
                        oInvoice = oInvoices.Add("")
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile
                    End If
                    ' The invoice amount is parsed again from the same columns and sign, then
                    ' copied to the transferred and account amounts and to oCargo.
                    oInvoice.MON_InvoiceAmount = CDbl(Mid$(sImportLineBuffer, 89, 18))
                    If Mid$(sImportLineBuffer, 88, 1) = "-" Then
                        oInvoice.MON_InvoiceAmount = oInvoice.MON_InvoiceAmount * -1
                    End If
                    oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                    oCargo.MON_InvoiceAmount = oInvoice.MON_InvoiceAmount
                    oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                    oInvoice.ImportFormat = iImportFormat
                    oInvoice.Unique_Id = Mid$(sImportLineBuffer, 160, 20)
                    ' An all-zero identifier of twenty characters is treated as absent and stored
                    ' empty.
                    If oInvoice.Unique_Id = "00000000000000000000" Then
                        oInvoice.Unique_Id = ""
                    End If

                    oInvoice.REF_Bank = Trim(Mid$(sImportLineBuffer, 13, 18))

                    ' These branches store the flags that the next T10's exit test reads.
                    ' Indicator "1" allows a following "2", and any other value apart from "2"
                    ' allows a following "1".
                    If sContIndi = "1" Then
                        bDiscountInText = False
                        bNewInvoice_T11 = False
                        bNew_T10 = True
                    Else
                        If sContIndi = "2" Then
                            bDiscountInText = False
                            bNewInvoice_T11 = False
                            bNew_T10 = False
                        Else
                            bNewInvoice_T11 = True
                            bNew_T10 = False
                        End If
                    End If

                    ' Reads on after a T10. bNew_T70 triggers the profile account check after the
                    ' Select, and bContinue enables the fresh-T10 stop at the bottom.
                    bReadNext = True
                    bNew_T40 = False
                    bNew_T70 = True
                    bContinue = True

                Case "T11"
                    'Adding detailed information / invoice information from "second" Payment record;

                    If oInvoices.Count = 0 Then
                        ' A T11 with no invoice yet creates one, so the detail fields always have
                        ' a target.
                        oInvoice = oInvoices.Add("")
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile
                    End If

                    ' Uses the amount stored on oCargo by the last T10 and falls back to
                    ' nMON_InvoiceAmount only when that stored amount is zero.
                    If Not oCargo.MON_InvoiceAmount = 0 Then
                        oInvoice.MON_InvoiceAmount = oCargo.MON_InvoiceAmount
                    Else
                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                    End If
                    oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                    oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                    oInvoice.ImportFormat = iImportFormat

                    ' The two-character sub-type at position 7 selects which detail fields the
                    ' record carries.
                    Select Case Mid$(sImportLineBuffer, 7, 2)

                        Case "00", "11"

                            bDiscountIn_T11 = True
                            bFirstLineRead = False
                            ' Free texts are taken only when no level-1 count is active or the
                            ' payment record was a continuation with indicator "1".
                            If lTotalNoOfDetailsLevel1 = 0 Or sContIndi = "1" Then
                                For i = 1 To 12
                                    ' Twelve 35-character fields start at position 9. For example,
                                    ' i = 12 reads from 9 + 11 × 35 = 394.
                                    sTmpString = Mid$(sImportLineBuffer, 9 + (i - 1) * 35, 35).Trim

                                    If oCargo.Special = "GALRIVEL_OY" Then
                                        sTmpString = ConvertCharactersForNordeaeGateway_FI(sTmpString)
                                        ' After character conversion, a space is inserted after
                                        ' this word. The fixed-prefix tests that follow blank out
                                        ' fields matching those patterns, and an 8-character field
                                        ' with "FI" at positions 5 and 6 is blanked too.
                                        sTmpString = Replace(sTmpString, "POSTILOKERO", "POSTILOKERO ")

                                        If Left(sTmpString, 9) = "ORG:PRTRY" Then
                                            sTmpString = ""
                                        End If

                                        If Left(sTmpString, 11) = "NOTPROVIDED" Then
                                            sTmpString = ""
                                        End If

                                        If Mid(sTmpString, 5, 2) = "FI" And Len(sTmpString) = 8 Then
                                            sTmpString = ""
                                        End If

                                        If Left(sTmpString, 7) = "BKPTYID" Then
                                            sTmpString = ""
                                        End If

                                    End If

                                    ' Blank fields and fields starting "C1-" or "C2-" are skipped.
                                    ' Every stored text gets " -" appended.
                                    If Not EmptyString(sTmpString) And Not Left(sTmpString, 3) = "C1-" And Not Left(sTmpString, 3) = "C2-" Then
                                        With oInvoice.Freetexts.Add("")
                                            .Text = sTmpString & " -"
                                        End With
                                    End If
                                Next i
                            End If

                        Case "01"
                            sTmpString = Mid$(sImportLineBuffer, 9, 9)
                            ' Nine digits at position 9 give the level-1 detail count. If it is
                            ' positive on an indicator "0" payment, all free texts gathered so far
                            ' are dropped.
                            lTotalNoOfDetailsLevel1 = Int(sTmpString)
                            If lTotalNoOfDetailsLevel1 > 0 And sContIndi = "0" Then
                                If oInvoice.Freetexts.Count > 0 Then
                                    ' Removes from the last index down, so the lower indices stay
                                    ' valid during removal.
                                    For i = oInvoice.Freetexts.Count To 1 Step -1
                                        oInvoice.Freetexts.Remove(i)
                                    Next i
                                End If
                            End If
                            bDiscountIn_T11 = False
                            ' Lets the bottom check stop the loop if the very next record is a T10
                            ' with indicator "0".
                            bContinue = True

                        Case "02"
                            bDiscountIn_T11 = True
                            bFirstLineRead = False
                            With oInvoice
                                .CustomerNo = Mid$(sImportLineBuffer, 9, 10)
                                .InvoiceNo = Mid$(sImportLineBuffer, 20, 15)
                                sTmpString = Mid$(sImportLineBuffer, 36, 6)
                                ' The invoice date is stored as "20" followed by six characters
                                ' from position 36, just as the payment date is built.
                                .InvoiceDate = "20" & sTmpString
                            End With

                        Case "03"
                            bDiscountIn_T11 = True
                            bFirstLineRead = False
                            With oInvoice
                                .CustomerNo = Mid$(sImportLineBuffer, 9, 10)
                                .InvoiceNo = Mid$(sImportLineBuffer, 20, 14)
                            End With

                        Case "04"
                            bDiscountIn_T11 = True
                            bFirstLineRead = False
                            oInvoice.InvoiceNo = Mid$(sImportLineBuffer, 9, 18)

                        Case "05"
                            bDiscountIn_T11 = True
                            bFirstLineRead = False
                            ' Eighteen digits from position 10 give the original amount, position
                            ' 9 holds its sign, and the currency is at positions 29 to 31.
                            nMON_OriginallyPaidAmount = CDbl(Mid(sImportLineBuffer, 10, 18))
                            If Mid$(sImportLineBuffer, 9, 1) = "-" Then
                                nMON_OriginallyPaidAmount = nMON_OriginallyPaidAmount * -1
                            End If
                            sMON_OriginallyPaidCurrency = Mid$(sImportLineBuffer, 29, 3)
                            ' An 11-digit rate is divided by 10^7. For example, "00012345000"
                            ' gives 12345000 / 10000000 = 1.2345.
                            nMON_AccountExchRate = CDbl(Mid$(sImportLineBuffer, 34, 11)) / 10000000

                            If oCargo.Special = "GALRIVEL_OY" Then
                                ' The original amount is shown divided by 100, so 12550 appears as
                                ' 125.5.
                                sTmpString = "Orig.amount: " & (nMON_OriginallyPaidAmount / 100).ToString & " " & sMON_OriginallyPaidCurrency & " Ex.rate: " & nMON_AccountExchRate.ToString
                                With oInvoice.Freetexts.Add("")
                                    .Text = sTmpString & " "
                                End With
                            End If

                        Case "06"
                            bDiscountIn_T11 = True
                            bFirstLineRead = False
                            ' The first field at position 9 is added even when blank, giving the
                            ' text " -". The second field at position 44 is added only when it is
                            ' non-blank.
                            If Not Mid$(sImportLineBuffer, 9, 3) = "C1-" And Not Mid$(sImportLineBuffer, 9, 3) = "C2-" Then
                                With oInvoice.Freetexts.Add("")
                                    .Text = Trim(Mid$(sImportLineBuffer, 9, 35)) & " -"
                                End With
                            End If
                            If Not EmptyString(Mid$(sImportLineBuffer, 44, 35)) And Not Mid$(sImportLineBuffer, 44, 3) = "C1-" And Not Mid$(sImportLineBuffer, 44, 3) = "C2-" Then
                                With oInvoice.Freetexts.Add("")
                                    .Text = Trim(Mid$(sImportLineBuffer, 44, 35)) & " -"
                                End With
                            End If

                        Case "07"
                            bDiscountIn_T11 = True
                            bFirstLineRead = False
                            For i = 1 To 12
                                sTmpString = Mid$(sImportLineBuffer, 9 + (i - 1) * 35, 35).Trim
                                ' Unlike sub-types 00 and 11, character conversion runs here for
                                ' every special setting, and no prefix filtering beyond "C1-" and
                                ' "C2-" is applied.
                                sTmpString = ConvertCharactersForNordeaeGateway_FI(sTmpString)
                                If Not EmptyString(sTmpString) Then
                                    If Not Left(sTmpString, 3) = "C1-" And Not Left(sTmpString, 3) = "C2-" Then
                                        With oInvoice.Freetexts.Add("")
                                            .Text = sTmpString & " -"
                                        End With
                                    End If

                                End If
                            Next i

                        Case "08"
                            bDiscountIn_T11 = True
                            bFirstLineRead = False
                            oInvoice.STATEBANK_Code = Mid$(sImportLineBuffer, 9, 3)
                            oInvoice.STATEBANK_Text = Mid$(sImportLineBuffer, 13, 31)

                        Case "09"
                            ' Sub-type 09 follows the same free-text gate as 00 and 11: no active
                            ' detail count, or indicator "1".
                            If lTotalNoOfDetailsLevel1 = 0 Or sContIndi = "1" Then
                                bDiscountIn_T11 = True
                                bFirstLineRead = False
                                If Not Mid$(sImportLineBuffer, 9, 3) = "C1-" And Not Mid$(sImportLineBuffer, 9, 3) = "C2-" Then
                                    With oInvoice.Freetexts.Add("")
                                        .Text = Trim(Mid$(sImportLineBuffer, 9, 35)) & " -"
                                    End With
                                End If
                            End If

                        Case Else
                            bDiscountIn_T11 = True
                            bFirstLineRead = False
                            If Not Mid$(sImportLineBuffer, 9, 3) = "C1-" And Not Mid$(sImportLineBuffer, 9, 3) = "C2-" Then
                                sTmpString = Mid$(sImportLineBuffer, 9, 35)
                            End If

                    End Select

                    ' After any T11, bNewInvoice is True, so the next T10 is checked against the
                    ' continuation rule.
                    bNewInvoice = True
                    bReadNext = True
                    bNew_T40 = False
                    bNew_T70 = False

                Case "T40"
                    ' The T40 record is left in the buffer and returned to the caller.
                    Exit Do

                Case "T50"
                    bReadNext = True
                    bNew_T40 = False
                    bNewInvoice = True
                    ' Exits before the read below runs, so the T50 record itself is returned
                    ' despite bReadNext.
                    Exit Do

                ' T51, T60, T80 and T81 are skipped: nothing is stored and the next record is
                ' read.
                Case "T51"
                    bReadNext = True
                    bNew_T40 = False
                    bNewInvoice = True

                Case "T60"
                    bReadNext = True
                    bNew_T40 = False
                    bNewInvoice = True

                Case "T70"
                    bReadNext = False
                    bNew_T40 = False
                    bNewInvoice = True
                    ' T70 ends the payment without reading, so the T70 record is returned.
                    Exit Do

                Case "T80"
                    bReadNext = True
                    bNew_T40 = False
                    bNewInvoice = True

                Case "T81"
                    bReadNext = True
                    bNew_T40 = False
                    bNewInvoice = True

                Case Else
                    ' Unknown record types go to BabelImportError with the file name, the record
                    ' and error code "10010-011". bReadNext stays False, so no new record is read
                    ' in this pass.
                    BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-011", "", "", "", 0)

            End Select

            ' bNew_T70 is set only by the T10 case, so the account check runs once for each
            ' handled T10 when a profile is in use.
            If bNew_T70 Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            ' Checked before reading, so at end of file the buffer still holds the record just
            ' handled.
            If oFile.AtEndOfStream = True Then
                Exit Do
            End If

            If bReadNext Then
                sImportLineBuffer = ReadRecords.ReadTITORecord(oFile)
            End If

            ' Directly after a T10 or a T11 01, a following T10 with indicator "0" starts a new
            ' payment. If no invoice exists yet, one is created from nMON_TransferredAmount before
            ' exiting.
            If bContinue And Left(sImportLineBuffer, 3) = "T10" Then
                If Mid$(sImportLineBuffer, 188, 1) = "0" Then
                    If oInvoices.Count = 0 Then
                        oInvoice = oInvoices.Add("")
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile
                        oInvoice.MON_InvoiceAmount = nMON_TransferredAmount
                        oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                        oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                        oInvoice.ImportFormat = iImportFormat
                    End If
                    Exit Do
                End If
            End If
            bContinue = False

        Loop

        ' The payment-level amounts are zeroed before the two totalling calls, which run after
        ' every invoice for this payment is in place.
        nMON_InvoiceAmount = 0
        nMON_TransferredAmount = 0

        AddInvoiceAmountOnPayment()
        AddTransferredAmountOnPayment()

        ' Returns the record that ended this payment, normally the next T10, T40, T50 or T70, for
        ' the caller to continue from.
        ReadTITO = sImportLineBuffer

    End Function

End Class
