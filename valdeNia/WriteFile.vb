' Writes bank payment data from a BabelFiles collection to text files in three layouts: a readable
' report of bank-statement posts with their payments and free texts, fixed-width ledger journal
' lines with voucher numbering kept in the profile, and semicolon-separated lines whose columns
' depend on a special-mode string. Each writer opens its output file for appending, creating it if
' needed, walks BabelFile, Batch, Payment, Invoice and Freetext in nested loops, and closes the
' stream in a Finally block. The two filtered writers set Payment.Exported on each payment they
' write. Any failure is rethrown as a PaymentException carrying the payment being handled and the
' output file name. Option Compare Text makes every string equality test below case-insensitive,
' including the special-mode, currency and status-code comparisons.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic


Module WriteFile
    ''' <summary>
    ''' Appends a plain-text report with no filtering: every batch of every BabelFile is written,
    ''' whether or not its payments were exported before, and no payment is marked as exported.
    ''' Batch-level facts come from the batch's first payment, so every batch must hold at least one
    ''' payment. Each payment's free texts follow it, grouped under the invoices that own them.
    ''' </summary>
    Public Function WriteCREMULInternFile(ByRef oBabelFiles As BabelFiles, ByRef sFilenameOut As String) As Boolean

        ' The FileSystemObject and TextStream come from the Scripting runtime; the stream is held
        ' in oTs so the Finally block can close it whatever happens inside the loops.
        Dim oFs As Scripting.FileSystemObject
        Dim oTs As Scripting.TextStream
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sLine As String
        Dim sTransType As String

        Try

            ' A new FileSystemObject is created on every call; nothing is shared between calls
            ' except the output file itself.
            oFs = New Scripting.FileSystemObject
            ' ForAppending keeps whatever the file already holds and writes after it, and the True
            ' argument creates the file when it is missing, so repeated calls build up several
            ' reports in one file.
            oTs = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)
            ' A header with the file name and two blank lines is written on every call, so each
            ' appended report starts with its own header.
            oTs.WriteLine("Filename: " & sFilenameOut)
            oTs.WriteBlankLines(2)

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    ' oBatch.Index is the batch's position in its collection and numbers the post
                    ' the way the bank statement lists it.
                    sLine = "Post #" & oBatch.Index & " on the bank-statement"
                    oTs.WriteLine(sLine)
                    ' Payments.Item(1) is the first payment of the batch, and its I_Account stands
                    ' for the whole batch. A batch with no payments makes this call fail, and the
                    ' failure is rethrown as a PaymentException below.
                    sLine = "Payees accountnumber: " & oBatch.Payments.Item(1).I_Account
                    oTs.WriteLine(sLine)
                    ' Only the first payment's PayCode is used, so a batch whose payments carry
                    ' different pay codes is labelled by its first payment alone.
                    With oBatch.Payments.Item(1)
                        ' The PayCode goes through bbGetPayCode with the format name "CREMUL", and
                        ' the result is matched against the codes in the Select Case below.
                        sTransType = bb_utils.bbGetPayCode(.PayCode, "CREMUL", "", False, "", False)
                    End With
                    sLine = "Transactiontype: "
                    ' Because of Option Compare Text the match on "BKT" ignores case. The numeric
                    ' codes compare as strings, so "0230" would not match "230".
                    Select Case sTransType

                        Case "230"
                            sLine = sLine & "Total amount valid KID"
                        Case "231"
                            sLine = sLine & "Total amount invalid KID"
                        Case "232"
                            sLine = sLine & "Total amount AutoGiro"
                        Case "233"
                            sLine = sLine & "Total amount electronic payments"
                        Case "234"
                            sLine = sLine & "Total amount Giro notes"
                        Case "BKT"
                            sLine = sLine & "Single bank internal transactions"
                        ' Any other code leaves the line as the bare label "Transactiontype: "
                        ' with no description after it.
                        Case Else

                    End Select
                    oTs.WriteLine(sLine)
                    ' DATE_Production goes through StringToDate, and the result is joined to the
                    ' label by implicit string conversion.
                    sLine = "Date: " & StringToDate(oBatch.DATE_Production)
                    oTs.WriteLine(sLine)
                    ' Amounts are held in hundredths, so dividing by 100 gives the unit amount:
                    ' 12345 becomes 123.45. Str always uses a period as the decimal separator and
                    ' puts a leading space before non-negative numbers, giving "Amount:  123.45".
                    sLine = "Amount: " & Str(oBatch.MON_TransferredAmount / 100)
                    oTs.WriteLine(sLine)
                    ' Two blank lines separate the batch header from that batch's payment details.
                    oTs.WriteBlankLines(2)

                    ' Every payment in the batch is listed, including the first payment already
                    ' used for the batch header.
                    For Each oPayment In oBatch.Payments
                        ' Each payment block starts with its Index, numbered the same way as the
                        ' batch line above.
                        sLine = "Payment #" & oPayment.Index
                        oTs.WriteLine(sLine)
                        sLine = "Payers name: " & oPayment.E_Name
                        oTs.WriteLine(sLine)
                        ' Payer account and amount share one line, with a fixed run of spaces
                        ' between them. The amount is scaled and formatted by Str as in the batch
                        ' header.
                        sLine = "Payers accountnumber: " & oPayment.E_Account & "       Amount: " & Str(oPayment.MON_TransferredAmount / 100)
                        oTs.WriteLine(sLine)
                        For Each oInvoice In oPayment.Invoices
                            ' The "Freetext:" heading is written only for invoices that have at
                            ' least one free text, so invoices without text leave no trace in the
                            ' report.
                            If oInvoice.Freetexts.Count > 0 Then
                                oTs.WriteLine("Freetext:")
                                For Each oFreetext In oInvoice.Freetexts
                                    ' Free text lines are written exactly as stored, one per line,
                                    ' with no trimming or wrapping.
                                    oTs.WriteLine(oFreetext.Text)
                                Next oFreetext
                            End If
                        Next oInvoice
                    Next oPayment
                Next oBatch
            Next oBabelFile
        Catch ex As Exception
            ' Any error is wrapped with the function name and the original message. oPayment is
            ' the payment being written when the error occurred, or Nothing if it happened before
            ' the first payment loop started.
            Throw New Payment.PaymentException("Function: WriteCREMULInternFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)
        Finally
            ' Closing in Finally flushes the appended text and releases the file even when an
            ' exception is on its way out.
            If Not oTs Is Nothing Then
                oTs.Close()
                oTs = Nothing
            End If
            ' Setting oFs to Nothing only drops the reference; no file-system state depends on it.
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        ' This line runs only when no exception escaped, so the function returns True or throws;
        ' it never returns False.
        WriteCREMULInternFile = True

    End Function
    ''' <summary>
    ''' Appends fixed-width ledger journal lines for payments not yet exported. With bMultiFiles
    ''' set, only payments whose VB_ClientNo equals sClientNo are written. Each payment is written
    ''' either as one counter-posting line against its observation account, or as a batch header
    ''' line followed by one line per finally matched invoice, or as a single open-payment line.
    ''' Voucher numbers come from the profile's file setup or from the client's voucher number, are
    ''' incremented while writing, and are stored back into the profile afterwards. sI_Account is
    ''' overwritten with each payment's account as clients are looked up.
    ''' </summary>
    Public Function WriteNavision_for_SI_Data(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef bPostAgainstObservationAccount As Boolean, ByVal sSpecial As String) As Boolean

        'One file for all clients
        Dim oFs As Scripting.FileSystemObject
        Dim oTs As Scripting.TextStream
        ' i is only the character index used when scanning a voucher number from its end.
        Dim i As Double
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim iFreetextLines As Short
        Dim sFreetext As String
        Dim sLine As String
        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oPreviousClient As Client
        Dim oAccount As Account
        Dim bClientFound As Boolean, bExportBatch As Boolean, bExportPayment As Boolean
        Dim bExportoBabelFile As Boolean
        Dim sNonOCRFreetext As String, sGLAccount As String
        Dim sAmount As String
        ' sOldAccount holds the last receiving account whose client was looked up, so consecutive
        ' payments to the same account skip the profile search.
        Dim sOldAccount As String = ""
        ' bCorrectReskontroNo tells whether the batch header line has already been written for the
        ' current batch; it is reset when a batch qualifies.
        Dim bCorrectReskontroNo As Boolean
        ' bFirstOCRInvoice is True only until the first qualifying batch of the whole call, so the
        ' sequence settings are read from the profile just once.
        Dim bFirstOCRInvoice As Boolean
        ' nSeqNo is the running voucher sequence number. It is incremented before each
        ' counter-posting or header line, and its final value is written back to the profile or
        ' client.
        Dim nSeqNo As Double
        Dim sVoucherNo As String
        ' iSeqnoType selects numbering: 1 uses the file setup's SeqNoTotal, 2 uses each client's
        ' own voucher number, and any other value raises error 12002.
        Dim iSeqnoType As Short
        ' sSeqNoText and iSeqLength are the non-digit prefix and the digit count of a client
        ' voucher number, used to rebuild it after nSeqNo changes.
        Dim sSeqNoText As String
        Dim iSeqLength As Short
        Dim sDateToUse As String
        Dim sInvMatchID As String
        Dim bx As Boolean
        ' sVBCompanyNoOLD remembers the client number last used for per-client numbering, so a
        ' change of client can be detected and the previous client's voucher number saved.
        Dim sVBCompanyNoOLD As String
        Dim sSpecialStringB As String = ""
        ' bTekGPFekorObserv is False unless changed by the RestoreManualSetup call below. When
        ' True, an invoice's amount is derived from the payment amount in proportion to the
        ' invoice amounts.
        Dim bTekGPFekorObserv As Boolean = False
        Dim bDummy As Boolean = False
        ' nTotalTrf is the sum of finally matched invoice amounts, nTrfAmount one invoice's share,
        ' and nTemp the running total of the shares used for the rounding correction.
        Dim nTotalTrf As Double = 0, nTrfAmount As Double = 0, nTemp As Double = 0
        ' bFoundOCRInvoice starts True and is only ever set to True again, so the proportional
        ' amount branch depends on bTekGPFekorObserv alone.
        Dim bFoundOCRInvoice As Boolean = True

        Try

            ' The bDummy arguments are never read afterwards; of the flags passed here, only
            ' bTekGPFekorObserv is used later in this function.
            bb_utils.RestoreManualSetup(bDummy, bDummy, bDummy, bDummy, bDummy, bTekGPFekorObserv, "", False, True, False, "", "", "", False, False, True, True, False, False, "")

            bCorrectReskontroNo = False
            bFirstOCRInvoice = True

            oFs = New Scripting.FileSystemObject
            ' Output is appended, and the file is created if absent, as in the report writer
            ' above.
            oTs = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            For Each oBabelFile In oBabelFiles

                ' First pass: decide whether this BabelFile holds any payment to write at all. It
                ' stops at the first unexported payment that qualifies.
                bExportoBabelFile = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If Not oPayment.Exported Then
                            If Not bMultiFiles Then
                                bExportoBabelFile = True
                            Else
                                ' In this file-level test a payment with an empty client number
                                ' also qualifies in multi-file mode, unlike the batch-level and
                                ' payment-level tests below.
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bExportoBabelFile = True
                                    End If
                                Else
                                    bExportoBabelFile = True
                                End If
                            End If
                        End If
                        ' The two Exit For checks leave both loops once one qualifying payment is
                        ' found, since one is enough to export the file.
                        If bExportoBabelFile Then
                            Exit For
                        End If
                    Next oPayment

                    If bExportoBabelFile Then
                        Exit For
                    End If
                Next oBatch

                If bExportoBabelFile Then

                    ' Second pass: each batch is tested on its own, and only qualifying batches
                    ' produce output.
                    For Each oBatch In oBabelFile.Batches
                        bExportBatch = False

                        For Each oPayment In oBatch.Payments
                            If Not oPayment.Exported Then
                                If Not bMultiFiles Then
                                    bExportBatch = True
                                Else
                                    ' At batch level in multi-file mode, a payment qualifies only
                                    ' if it is unexported and has a non-empty client number equal
                                    ' to sClientNo.
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportBatch = True
                                        End If
                                    End If
                                End If
                            End If
                            ' The first qualifying payment settles the batch. The header flag is
                            ' cleared here, so each exported batch gets its own header line in the
                            ' non-observation path.
                            If bExportBatch Then
                                'Seqno for the output file
                                bCorrectReskontroNo = False
                                ' Sequence settings are read once per call, from the profile of
                                ' the first qualifying batch; later batches and BabelFiles
                                ' continue from the same nSeqNo.
                                If bFirstOCRInvoice Then
                                    ' first time in loop!
                                    bFirstOCRInvoice = False
                                    If oBatch.VB_ProfileInUse Then
                                        ' FileSetups is indexed by iFormat_ID, so the setup for
                                        ' the format being written decides how vouchers are
                                        ' numbered.
                                        iSeqnoType = oBatch.VB_Profile.FileSetups(iFormat_ID).SeqnoType
                                        Select Case iSeqnoType
                                            Case 1
                                                nSeqNo = oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal
                                                ' A stored total above eight digits restarts at 0,
                                                ' so the incremented value still fits the nine-digit
                                                ' field used with type 1, for example 99999999
                                                ' continues as 1.
                                                If nSeqNo > 99999999 Then
                                                    nSeqNo = 0
                                                End If
                                            ' For type 2 nSeqNo is left unset here; it is taken
                                            ' from the client's voucher number when the client is
                                            ' looked up below.
                                            Case 2
                                                'skip seqnototal
                                            Case Else
                                                ' An unknown numbering type stops the export before
                                                ' any line of this batch is written.
                                                Err.Raise(12002, "WriteNavision_for_SI_Data", LRS(12002, "Navision", sFilenameOut, Nothing))
                                        End Select
                                    End If

                                End If
                                ' Leaving after the first qualifying payment keeps this loop a
                                ' pure test; the payments themselves are written by the loop that
                                ' follows.
                                Exit For

                            End If

                        Next oPayment
                        If bExportBatch Then

                            ' Each payment in a qualifying batch is tested again, because a batch
                            ' may mix exported and unexported payments or payments of several
                            ' clients.
                            For Each oPayment In oBatch.Payments
                                ' bx marks a cross-currency payment and is worked out afresh for
                                ' every payment.
                                bx = False
                                ' A missing or malformed invoice currency leaves bx False, so the
                                ' payment is written in invoice amount with "NOK" as its currency.
                                If Not Len(oPayment.MON_InvoiceCurrency) = 3 Then
                                    sNonOCRFreetext = sNonOCRFreetext & "NOK"
                                Else
                                    ' Len returns a number, which Trim turns into text, so this
                                    ' compares the transfer currency's length with 3. bx is set
                                    ' only when both currencies are three characters and differ.
                                    If Trim(Len(oPayment.MON_TransferCurrency)) = 3 Then
                                        If Not Trim(oPayment.MON_InvoiceCurrency) = Trim(oPayment.MON_TransferCurrency) Then
                                            bx = True
                                        End If
                                    End If
                                End If

                                ' Check if we shall export this Payment
                                bExportPayment = False
                                ' The same client filter as at batch level: in multi-file mode an
                                ' empty client number does not qualify.
                                If Not oPayment.Exported Then
                                    If Not bMultiFiles Then
                                        bExportPayment = True
                                    Else
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExportPayment = True
                                            End If
                                        End If
                                    End If
                                End If

                                If bExportPayment Then

                                    ' The profile is searched only when the receiving account
                                    ' changes. Otherwise sGLAccount, the client and the numbering
                                    ' state from the previous payment stay in force, and so does
                                    ' bClientFound.
                                    If oPayment.I_Account <> sOldAccount Then
                                        ' When the payment has no profile in use, no search runs
                                        ' and bClientFound keeps its earlier value, which is False
                                        ' for the first payment of the call.
                                        If oPayment.VB_ProfileInUse Then
                                            sI_Account = oPayment.I_Account

                                            bClientFound = False
                                            ' The client from the previous search is kept so that
                                            ' per-client numbering can store its voucher number
                                            ' when the client changes.
                                            oPreviousClient = oClient
                                            ' The search covers every file setup of the
                                            ' BabelFile's profile, not only the one at iFormat_ID,
                                            ' and stops at the first account whose number equals
                                            ' the payment's receiving account.
                                            For Each oFileSetup In oBabelFile.VB_Profile.FileSetups
                                                For Each oClient In oFileSetup.Clients
                                                    For Each oAccount In oClient.Accounts
                                                        If sI_Account = oAccount.Account Then
                                                            ' sGLAccount is the ledger account used on the batch
                                                            ' header line; sOldAccount records the account so
                                                            ' the next payment to it skips this search.
                                                            sGLAccount = oAccount.GLAccount.Trim()
                                                            sOldAccount = oPayment.I_Account

                                                            bClientFound = True
                                                            Exit For
                                                        End If
                                                    Next oAccount
                                                    ' The Exit For above leaves only the account loop,
                                                    ' so the client found is handled here before the
                                                    ' client and file-setup loops are left.
                                                    If bClientFound Then
                                                        ' With per-client numbering, moving to a different
                                                        ' client first saves the number reached so far on
                                                        ' the previous client, then reloads numbering from
                                                        ' the new client.
                                                        If iSeqnoType = 2 Then
                                                            If sVBCompanyNoOLD <> oClient.ClientNo Then
                                                                ' On the first client found, sVBCompanyNoOLD is
                                                                ' still Nothing, so there is no previous client to
                                                                ' update.
                                                                If IsNothing(sVBCompanyNoOLD) Then
                                                                    sVBCompanyNoOLD = oClient.ClientNo
                                                                Else
                                                                    sVBCompanyNoOLD = oClient.ClientNo

                                                                    'Store the voucher number on the previous client
                                                                    sVoucherNo = sSeqNoText & PadLeft(Trim$(Str(nSeqNo)), iSeqLength, "0")
                                                                    oPreviousClient.VoucherNo = sVoucherNo
                                                                    ' The previous client, the profile and the file
                                                                    ' setup are flagged as changed so that the new
                                                                    ' voucher number is kept with the profile.
                                                                    oPreviousClient.Status = Profile.CollectionStatus.Changed
                                                                    oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                                                                    oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.ChangeUnder
                                                                End If
                                                            End If
                                                            ' The found client's voucher number is parsed into
                                                            ' prefix and counter. This runs for type 2 on every
                                                            ' account change, even when the client has not
                                                            ' changed.
                                                            sVoucherNo = Trim(oClient.VoucherNo)
                                                            ' oAccount still refers to the matched account,
                                                            ' because the account loop was left with Exit For.
                                                            sGLAccount = Trim(oAccount.GLAccount)

                                                            iSeqLength = 0
                                                            sSeqNoText = ""

                                                            ' Scanning from the end counts trailing digits. For
                                                            ' "BV00123" it counts 5 digits and stops at "V", so
                                                            ' the prefix is "BV" and nSeqNo is 123. A voucher
                                                            ' number with no trailing digits gives length 0 and
                                                            ' counter 0.
                                                            For i = Len(sVoucherNo) To 1 Step -1
                                                                If IsNumeric(Mid(sVoucherNo, i, 1)) Then
                                                                    iSeqLength = iSeqLength + 1
                                                                Else
                                                                    Exit For
                                                                End If
                                                            Next i
                                                            sSeqNoText = VB.Left$(sVoucherNo, Len(sVoucherNo) - iSeqLength)
                                                            nSeqNo = Val(Right$(sVoucherNo, iSeqLength))
                                                            ' An empty voucher number on the client stops the
                                                            ' export, since no voucher IDs can be built from it.
                                                            If sVoucherNo = "" Then
                                                                Err.Raise(12002, "WriteNavision_for_SI_Data", LRS(12002, "Navision", sFilenameOut, Nothing))
                                                            End If
                                                        End If
                                                        ' The client loop is left after a match whatever the
                                                        ' numbering type, and the file-setup loop follows
                                                        ' through the check below.
                                                        Exit For
                                                    End If
                                                Next oClient
                                                If bClientFound Then
                                                    Exit For
                                                End If
                                            Next oFileSetup

                                        End If
                                    End If

                                    ' A payment whose account matches no client account raises
                                    ' error 12003, and the payment is not written or marked as
                                    ' exported.
                                    If Not bClientFound Then
                                        Err.Raise(12003, "WriteNavision_for_SI_Data", LRS(12003, Nothing, Nothing, Nothing))
                                    End If

                                    ' In observation-account mode each payment becomes one
                                    ' counter-posting line against its observation account, and no
                                    ' batch header or invoice lines are written for it.
                                    If bPostAgainstObservationAccount Then

                                        sNonOCRFreetext = ""
                                        ' The line starts with the posting type "K" and four
                                        ' spaces, a five-character field like the handling codes
                                        ' on the invoice lines.
                                        sNonOCRFreetext = "K" & Space(4)

                                        ' In one special mode the ten-character voucher ID is left
                                        ' blank and nSeqNo is not advanced.
                                        If sSpecial = "KEYSTONE" Then
                                            sNonOCRFreetext = sNonOCRFreetext & Space(10)
                                        Else
                                            ' Type 1 IDs are "A" plus nine zero-padded digits:
                                            ' nSeqNo 41 becomes 42 and is written as "A000000042".
                                            ' The eight-digit wrap keeps the digits within nine
                                            ' places.
                                            If iSeqnoType = 1 Then
                                                nSeqNo = nSeqNo + 1
                                                If nSeqNo > 99999999 Then
                                                    nSeqNo = 0
                                                End If
                                                sNonOCRFreetext = sNonOCRFreetext & "A" & PadLeft(Trim$(Str(nSeqNo)), 9, "0")
                                            Else
                                                ' Otherwise the client's prefix and padded counter
                                                ' are written, padded on the right to ten
                                                ' characters. This path has no wrap, so a counter
                                                ' longer than iSeqLength digits is written at full
                                                ' length.
                                                nSeqNo = nSeqNo + 1
                                                sNonOCRFreetext = sNonOCRFreetext & PadRight(sSeqNoText & PadLeft(Trim$(Str(nSeqNo)), iSeqLength, "0"), 10, " ")
                                            End If
                                        End If

                                        ' The date stands in for a missing value date: the value
                                        ' date is used unless it holds the placeholder value, then
                                        ' the payment date, and otherwise today's date.
                                        If oPayment.DATE_Value <> "19900101" Then
                                            sDateToUse = oPayment.DATE_Value
                                        Else
                                            If oPayment.DATE_Payment <> "19900101" Then
                                                sDateToUse = oPayment.DATE_Payment
                                            Else
                                                sDateToUse = DateToString(Now)
                                            End If
                                        End If
                                        ' For one particular company name in the profile, the
                                        ' payment date replaces the value date, and today's date
                                        ' is used if the payment date is also the placeholder.
                                        If oBabelFile.VB_Profile.CompanyName = "Norvetec AS" Then
                                            If oPayment.DATE_Payment <> "19900101" Then
                                                sDateToUse = oPayment.DATE_Payment
                                            Else
                                                sDateToUse = DateToString(Now)
                                            End If
                                        End If

                                        ' Six spaces, then the date, then one space separate the
                                        ' ID field from the account field.
                                        sNonOCRFreetext = sNonOCRFreetext & Space(6) & sDateToUse & " "

                                        ' A payment without an observation account cannot be
                                        ' counter-posted, so the export stops with an error
                                        ' message instead of writing an incomplete line.
                                        If EmptyString(oPayment.VB_ObservationAccount) Then
                                            Err.Raise(1, "WriteNavision_for_SI_Data", "Det er ikke angitt noen feilreskontro som motpost på betalingen.")
                                        Else
                                            sNonOCRFreetext = sNonOCRFreetext & PadRight(oPayment.VB_ObservationAccount, 13, " ")
                                        End If
                                        ' Cross-currency payments are written in the transferred
                                        ' amount and transfer currency; all others in invoice
                                        ' amount and invoice currency, with "NOK" when the invoice
                                        ' currency is not three characters long.
                                        If bx Then
                                            sAmount = ConvertFromAmountToString(oPayment.MON_TransferredAmount, "", ".")
                                            ' The amount is right-aligned in 20 characters, with a
                                            ' period as the decimal separator as requested from
                                            ' ConvertFromAmountToString.
                                            sNonOCRFreetext = sNonOCRFreetext & PadLeft(sAmount, 20, " ")
                                            sNonOCRFreetext = sNonOCRFreetext & Trim(oPayment.MON_TransferCurrency)
                                        Else
                                            sAmount = ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ".")
                                            sNonOCRFreetext = sNonOCRFreetext & PadLeft(sAmount, 20, " ")
                                            If Not Len(oPayment.MON_InvoiceCurrency) = 3 Then
                                                sNonOCRFreetext = sNonOCRFreetext & "NOK"
                                            Else
                                                sNonOCRFreetext = sNonOCRFreetext & Trim(oPayment.MON_InvoiceCurrency)
                                            End If
                                        End If

                                        ' The second amount field repeats the same amount with its
                                        ' period removed, so a string "123.45" becomes "12345" in
                                        ' the 13-character field.
                                        sAmount = Replace(sAmount, ".", "")

                                        sNonOCRFreetext = sNonOCRFreetext & Space(5) & PadLeft(sAmount, 13, " ")
                                        ' The debit/credit marker follows the invoice amount even
                                        ' when the transferred amount was written: a negative
                                        ' amount gets " K ", zero or positive gets " D ".
                                        If oPayment.MON_InvoiceAmount < 0 Then
                                            sNonOCRFreetext = sNonOCRFreetext & " K "
                                        Else
                                            sNonOCRFreetext = sNonOCRFreetext & " D "
                                        End If

                                        ' The fixed run of spaces fills columns this line type
                                        ' leaves empty, keeping the later fields in the same
                                        ' positions as on the other line types.
                                        sNonOCRFreetext = sNonOCRFreetext & Space(36)

                                        ' The payer name appears twice: cut or padded to 13
                                        ' characters plus 17 spaces for the 30-character text
                                        ' field, and padded to 50 characters in the description
                                        ' field.
                                        sNonOCRFreetext = sNonOCRFreetext & PadRight(Trim(oPayment.E_Name), 13, " ") & Space(17) 'Fritext 13 + 17 = 30

                                        sNonOCRFreetext = sNonOCRFreetext & PadRight(Trim(oPayment.E_Name), 50, " ")
                                        sNonOCRFreetext = sNonOCRFreetext & Space(16)

                                        ' Every counter-posting must carry a matching ID against
                                        ' the observation account; a missing ID stops the export
                                        ' with the payer's name and amount in the message.
                                        If EmptyString(oPayment.MATCH_MatchingIDAgainstObservationAccount) Then
                                            Err.Raise(1, "WriteNavision_for_SI_Data", "Det er ikke angitt noen unik ID på posteringen mot observasjonskontoen." & vbCrLf & _
                                            "Betalers navn: " & oPayment.E_Name & vbCrLf & _
                                            "Beløp:      " & Str(oPayment.MON_InvoiceAmount) & vbCrLf & _
                                            "PelnoVik avsluttes")
                                        Else
                                            ' The matching ID fills a 25-character field, followed
                                            ' by 25 blank characters that end the record.
                                            sNonOCRFreetext = sNonOCRFreetext & PadRight(oPayment.MATCH_MatchingIDAgainstObservationAccount, 25, " ")
                                        End If
                                        sNonOCRFreetext = sNonOCRFreetext & Space(25)

                                        oTs.WriteLine(sNonOCRFreetext)

                                    Else
                                        ' OCR with same reskontronr
                                        If Not bCorrectReskontroNo Then

                                            ' have only written an headerline for reskontronr
                                            sNonOCRFreetext = ""
                                            If sSpecial = "KEYSTONE" Then
                                                ' The same special mode that blanks the voucher ID
                                                ' on counter-postings blanks it here, leaving nSeqNo
                                                ' unchanged.
                                                sNonOCRFreetext = "B" & Space(4)
                                                sNonOCRFreetext = sNonOCRFreetext & Space(10)
                                            Else
                                                sNonOCRFreetext = "B" & Space(4)
                                                ' The header takes a new voucher number. The invoice
                                                ' and open-payment lines that follow reuse this
                                                ' number without incrementing, so they share the
                                                ' header's ID.
                                                If iSeqnoType = 1 Then
                                                    nSeqNo = nSeqNo + 1
                                                    If nSeqNo > 99999999 Then
                                                        nSeqNo = 0
                                                    End If
                                                    sNonOCRFreetext = sNonOCRFreetext & "A" & PadLeft(Trim$(Str(nSeqNo)), 9, "0")
                                                Else
                                                    nSeqNo = nSeqNo + 1
                                                    sNonOCRFreetext = sNonOCRFreetext & PadRight(sSeqNoText & PadLeft(Trim$(Str(nSeqNo)), iSeqLength, "0"), 10, " ")
                                                End If
                                            End If

                                            If oPayment.DATE_Value <> "19900101" Then
                                                sDateToUse = oPayment.DATE_Value
                                            Else
                                                If oPayment.DATE_Payment <> "19900101" Then
                                                    sDateToUse = oPayment.DATE_Payment
                                                Else
                                                    sDateToUse = DateToString(Now)
                                                End If
                                            End If

                                            ' In that special mode the payment date is always
                                            ' used, even when it holds the placeholder value.
                                            If sSpecial = "KEYSTONE" Then
                                                sDateToUse = oPayment.DATE_Payment
                                            End If
                                            ' For the particular company name the payment date is
                                            ' preferred, as on the counter-posting line.
                                            If oBabelFile.VB_Profile.CompanyName = "Norvetec AS" Then
                                                If oPayment.DATE_Payment <> "19900101" Then
                                                    sDateToUse = oPayment.DATE_Payment
                                                Else
                                                    sDateToUse = DateToString(Now)
                                                End If
                                            End If

                                            sNonOCRFreetext = sNonOCRFreetext & Space(6) & sDateToUse & " "
                                            ' The header posts against the ledger account mapped
                                            ' to the receiving account in the client lookup above.
                                            sNonOCRFreetext = sNonOCRFreetext & PadRight(sGLAccount, 13, " ")
                                            ' The header uses the batch totals rather than the
                                            ' payment's amounts, while the currency comes from the
                                            ' first exported payment of the batch.
                                            If bx Then
                                                sAmount = ConvertFromAmountToString(oBatch.MON_TransferredAmount, "", ".")
                                                sNonOCRFreetext = sNonOCRFreetext & PadLeft(sAmount, 20, " ")
                                                sNonOCRFreetext = sNonOCRFreetext & Trim(oPayment.MON_TransferCurrency)
                                            Else
                                                sAmount = ConvertFromAmountToString(oBatch.MON_InvoiceAmount, "", ".")
                                                sNonOCRFreetext = sNonOCRFreetext & PadLeft(sAmount, 20, " ")
                                                If Not Len(oPayment.MON_InvoiceCurrency) = 3 Then
                                                    sNonOCRFreetext = sNonOCRFreetext & "NOK"
                                                Else
                                                    sNonOCRFreetext = sNonOCRFreetext & Trim(oPayment.MON_InvoiceCurrency)
                                                End If
                                            End If

                                            sAmount = Replace(sAmount, ".", "")

                                            sNonOCRFreetext = sNonOCRFreetext & Space(5) & PadLeft(sAmount, 13, " ")
                                            ' The marker is " K" or " D" followed by 37 spaces,
                                            ' which takes as many characters as the " K " plus 36
                                            ' spaces on the counter-posting line. Here a negative
                                            ' batch amount gives "K".
                                            If oBatch.MON_InvoiceAmount < 0 Then
                                                sNonOCRFreetext = sNonOCRFreetext & " K"
                                            Else
                                                sNonOCRFreetext = sNonOCRFreetext & " D"
                                            End If
                                            sNonOCRFreetext = sNonOCRFreetext & Space(37)

                                            ' The batch's bank reference fills the 30-character
                                            ' text field on the header line.
                                            sNonOCRFreetext = sNonOCRFreetext & PadRight(Trim(oBatch.REF_Bank), 13, " ") & Space(17) 'Fritext 13 + 17 = 30

                                            ' In the special mode the description is the payer
                                            ' name; otherwise it is the batch's bank reference
                                            ' again.
                                            If sSpecial = "KEYSTONE" Then
                                                sSpecialStringB = ""
                                                sSpecialStringB = Trim(oPayment.E_Name) & " " & sSpecialStringB
                                                sNonOCRFreetext = sNonOCRFreetext & PadRight(Trim(sSpecialStringB), 50, " ")
                                            Else
                                                sNonOCRFreetext = sNonOCRFreetext & PadRight(Trim(oBatch.REF_Bank), 50, " ")
                                            End If
                                            sNonOCRFreetext = sNonOCRFreetext & Space(16)
                                            sNonOCRFreetext = sNonOCRFreetext & Space(50)
                                            ' The trailing 35-character field, which on invoice
                                            ' lines holds the payer account, is added except in
                                            ' two special modes, so lines written in those modes
                                            ' are shorter.
                                            If sSpecial <> "KEYSTONE" And sSpecial <> "NORVETEC" Then
                                                sNonOCRFreetext = sNonOCRFreetext & Space(35)
                                            End If

                                            oTs.WriteLine(sNonOCRFreetext)

                                            ' Setting the flag stops further header lines for this
                                            ' batch; it is cleared again when the next batch
                                            ' qualifies.
                                            bCorrectReskontroNo = True

                                        End If
                                    End If

                                    ' Free text is collected for the payment: at most two lines,
                                    ' joined by a space, taken from invoices flagged
                                    ' MATCH_Original.
                                    iFreetextLines = 0
                                    sFreetext = ""
                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_Original Then
                                            For Each oFreetext In oInvoice.Freetexts
                                                iFreetextLines = iFreetextLines + 1
                                                ' The counter runs across all invoices of the
                                                ' payment, so once two lines are taken every further
                                                ' free text only leaves its loop.
                                                If iFreetextLines = 1 Then
                                                    sFreetext = RTrim(oFreetext.Text)
                                                ElseIf iFreetextLines = 2 Then
                                                    sFreetext = sFreetext & " " & RTrim(oFreetext.Text)
                                                Else
                                                    Exit For
                                                End If

                                            Next oFreetext

                                        End If
                                    Next oInvoice

                                    ' Ved skille: legg på navn først!
                                    If sSpecial = "KEYSTONE" Then
                                        sFreetext = Trim(oPayment.E_Name)
                                    Else
                                        sFreetext = Trim(oPayment.E_Name) & " " & sFreetext
                                    End If

                                    ' A payment left unmatched and flagged to have its amount
                                    ' written while open becomes a single open-item line rather
                                    ' than one line per invoice.
                                    If oPayment.MATCH_Matched = BabelFiles.MatchStatus.NotMatched And oPayment.VB_WritePaymentAmountIfOpen Then
                                        sNonOCRFreetext = ""
                                        ' Handling code "K", two spaces, "0", one space gives a
                                        ' five-character field, the same code used for
                                        ' open-invoice lines.
                                        sNonOCRFreetext = "K" & Space(2) & "0" & Space(1) 'Hendelsestype
                                        ' nSeqNo is not incremented here, so the ID repeats the
                                        ' number of the last header or counter-posting line.
                                        If iSeqnoType = 1 Then
                                            sNonOCRFreetext = sNonOCRFreetext & "A" & PadLeft(Trim$(Str(nSeqNo)), 9, "0") 'Unik ID
                                        Else
                                            sNonOCRFreetext = sNonOCRFreetext & PadRight(sSeqNoText & PadLeft(Trim$(Str(nSeqNo)), iSeqLength, "0"), 10, " ") 'Unik ID
                                        End If

                                        If oPayment.DATE_Value <> "19900101" Then
                                            sDateToUse = oPayment.DATE_Value
                                        Else
                                            If oPayment.DATE_Payment <> "19900101" Then
                                                sDateToUse = oPayment.DATE_Payment
                                            Else
                                                sDateToUse = DateToString(Now)
                                            End If
                                        End If

                                        If sSpecial = "KEYSTONE" Then
                                            sDateToUse = oPayment.DATE_Payment
                                        End If
                                        If oBabelFile.VB_Profile.CompanyName = "Norvetec AS" Then
                                            If oPayment.DATE_Payment <> "19900101" Then
                                                sDateToUse = oPayment.DATE_Payment
                                            Else
                                                sDateToUse = DateToString(Now)
                                            End If
                                        End If

                                        sNonOCRFreetext = sNonOCRFreetext & Space(6) & sDateToUse & " "
                                        sInvMatchID = ""
                                        ' The first invoice flagged MATCH_Final supplies the
                                        ' invoice reference. The loop is left on it, so oInvoice
                                        ' still refers to that invoice after the loop.
                                        For Each oInvoice In oPayment.Invoices
                                            If oInvoice.MATCH_Final Then
                                                sNonOCRFreetext = sNonOCRFreetext & PadRight(oInvoice.MATCH_ID, 13, " ") 'Fakt.nr
                                                sInvMatchID = oInvoice.MATCH_ID
                                                Exit For
                                            End If
                                        Next oInvoice
                                        ' Without a finally matched invoice there is no reference
                                        ' for the open line, and the export stops with error
                                        ' 12002.
                                        If EmptyString(sInvMatchID) Then
                                            Err.Raise(12002, "WriteNavision_for_SI_Data", LRS(12002, "Navision", sFilenameOut, Nothing))
                                        End If

                                        ' The amount is negated, so a received 500.00 is written
                                        ' as -500.00, using the same currency rules as the
                                        ' counter-posting line.
                                        If bx Then
                                            sAmount = ConvertFromAmountToString(oPayment.MON_TransferredAmount * -1, "", ".")
                                            sNonOCRFreetext = sNonOCRFreetext & PadLeft(sAmount, 20, " ")
                                            sNonOCRFreetext = sNonOCRFreetext & Trim(oPayment.MON_TransferCurrency)
                                        Else
                                            sAmount = ConvertFromAmountToString(oPayment.MON_InvoiceAmount * -1, "", ".")
                                            sNonOCRFreetext = sNonOCRFreetext & PadLeft(sAmount, 20, " ")
                                            If Not Len(oPayment.MON_InvoiceCurrency) = 3 Then
                                                sNonOCRFreetext = sNonOCRFreetext & "NOK"
                                            Else
                                                sNonOCRFreetext = sNonOCRFreetext & Trim(oPayment.MON_InvoiceCurrency)
                                            End If
                                        End If

                                        sAmount = Replace(sAmount, ".", "")

                                        sNonOCRFreetext = sNonOCRFreetext & Space(5) & PadLeft(sAmount, 13, " ")
                                        ' The marker is the reverse of the counter-posting rule: a
                                        ' negative invoice amount gives " D ", zero or positive
                                        ' gives " K ".
                                        If oPayment.MON_InvoiceAmount < 0 Then
                                            sNonOCRFreetext = sNonOCRFreetext & " D "
                                        Else
                                            sNonOCRFreetext = sNonOCRFreetext & " K "
                                        End If

                                        ' Eighteen blank characters leave the document-number
                                        ' field empty.
                                        sNonOCRFreetext = sNonOCRFreetext & Space(18) 'Navision-dokumentnr
                                        ' The invoice's matching ID fills an 18-character field,
                                        ' followed by 30 blank characters.
                                        sNonOCRFreetext = sNonOCRFreetext & PadRight(sInvMatchID, 18, " ") & Space(30)  'Fritext

                                        ' The description starts from the name-and-free-text
                                        ' string built above.
                                        sLine = sFreetext
                                        For Each oFreetext In oInvoice.Freetexts
                                            If oFreetext.Qualifier > 2 Then
                                                ' Each free text with qualifier above 2 is put in
                                                ' front of what is there, so texts A then B on the
                                                ' invoice end up as "B A " followed by the base
                                                ' text.
                                                sLine = RTrim(oFreetext.Text) & " " & sLine
                                            End If
                                        Next oFreetext

                                        sNonOCRFreetext = sNonOCRFreetext & PadRight(sLine, 50, " ")
                                        sNonOCRFreetext = sNonOCRFreetext & Space(16)
                                        ' The invoice-number field of 25 characters stays blank on
                                        ' this line type.
                                        sNonOCRFreetext = sNonOCRFreetext & Space(25) 'Navision-faknr
                                        ' The payment's Unique_ERPID ends the line, padded to 25
                                        ' characters.
                                        sNonOCRFreetext = sNonOCRFreetext & PadRight(oPayment.Unique_ERPID, 25, " ") 'Unik ID
                                        oTs.WriteLine(sNonOCRFreetext)
                                    Else
                                        ' With proportional amounts on, the finally matched
                                        ' invoice amounts are summed first, because each invoice's
                                        ' share of the payment amount depends on that total.
                                        If bTekGPFekorObserv Then
                                            nTotalTrf = 0
                                            For Each oInvoice In oPayment.Invoices
                                                If oInvoice.MATCH_Final Then
                                                    nTotalTrf = nTotalTrf + oInvoice.MON_InvoiceAmount
                                                End If
                                            Next oInvoice
                                        End If
                                        ' nTemp collects the shares written so far, so the last
                                        ' invoice can absorb the rounding remainder.
                                        nTemp = 0
                                        For Each oInvoice In oPayment.Invoices
                                            ' Only invoices flagged MATCH_Final get a line; other
                                            ' invoices of the payment are skipped.
                                            If oInvoice.MATCH_Final Then
                                                sNonOCRFreetext = ""

                                                'Set HandlingCode
                                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice Then
                                                    sNonOCRFreetext = "K" & Space(2) & "0" & Space(1) 'Hendelsestype
                                                ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                                    sNonOCRFreetext = "F" & Space(4) 'Transaksjonstype
                                                ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnSupplier Then
                                                    sNonOCRFreetext = "L" & Space(2) & "1" & Space(1) 'Hendelsestype
                                                Else
                                                    sNonOCRFreetext = "K" & Space(2) & "1" & Space(1) 'Hendelsestype
                                                End If

                                                ' All lines of one payment share the current nSeqNo,
                                                ' blank in the special mode, so they carry the same
                                                ' voucher ID as the header line before them.
                                                If sSpecial = "KEYSTONE" Then
                                                    sNonOCRFreetext = sNonOCRFreetext & Space(10)
                                                Else
                                                    If iSeqnoType = 1 Then
                                                        sNonOCRFreetext = sNonOCRFreetext & "A" & PadLeft(Trim$(Str(nSeqNo)), 9, "0") 'Unik ID
                                                    Else
                                                        sNonOCRFreetext = sNonOCRFreetext & PadRight(sSeqNoText & PadLeft(Trim$(Str(nSeqNo)), iSeqLength, "0"), 10, " ") 'Unik ID
                                                    End If
                                                End If

                                                If oPayment.DATE_Value <> "19900101" Then
                                                    sDateToUse = oPayment.DATE_Value
                                                Else
                                                    If oPayment.DATE_Payment <> "19900101" Then
                                                        sDateToUse = oPayment.DATE_Payment
                                                    Else
                                                        sDateToUse = DateToString(Now)
                                                    End If
                                                End If

                                                If sSpecial = "KEYSTONE" Then
                                                    sDateToUse = oPayment.DATE_Payment
                                                End If
                                                If oBabelFile.VB_Profile.CompanyName = "Norvetec AS" Then
                                                    If oPayment.DATE_Payment <> "19900101" Then
                                                        sDateToUse = oPayment.DATE_Payment
                                                    Else
                                                        sDateToUse = DateToString(Now)
                                                    End If
                                                End If

                                                sNonOCRFreetext = sNonOCRFreetext & Space(6) & sDateToUse & " "

                                                ' Open-invoice and general-ledger matches put the
                                                ' matching ID in the 13-character account field;
                                                ' every other match type puts the customer number
                                                ' there.
                                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice Then
                                                    sNonOCRFreetext = sNonOCRFreetext & PadRight(oInvoice.MATCH_ID, 13, " ") 'Fakt.nr
                                                ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                                    sNonOCRFreetext = sNonOCRFreetext & PadRight(oInvoice.MATCH_ID, 13, " ") 'gl.nr
                                                Else
                                                    sNonOCRFreetext = sNonOCRFreetext & PadRight(oInvoice.CustomerNo, 13, " ") 'Kundes.nr
                                                End If

                                                If sSpecial = "KEYSTONE" Then
                                                    bFoundOCRInvoice = True
                                                End If

                                                ' With proportional amounts on, a payment with a
                                                ' single invoice is written with the payment's
                                                ' invoice amount, negated, in the currency
                                                ' originally paid, and the second amount field takes
                                                ' the originally paid amount.
                                                If bTekGPFekorObserv And bFoundOCRInvoice Then
                                                    If oPayment.Invoices.Count = 1 Then
                                                        sAmount = ConvertFromAmountToString(oPayment.MON_InvoiceAmount * -1, "", ".")
                                                        sNonOCRFreetext = sNonOCRFreetext & PadLeft(sAmount, 20, " ")
                                                        sNonOCRFreetext = sNonOCRFreetext & Trim(oPayment.MON_OriginallyPaidCurrency)
                                                        sAmount = ConvertFromAmountToString(oPayment.MON_OriginallyPaidAmount * -1, "", ".")
                                                    Else
                                                        ' With several invoices, each share is the payment
                                                        ' amount times the invoice amount over nTotalTrf,
                                                        ' rounded to a whole number and negated. Payment 100
                                                        ' with three final invoices of 1 each gives -33 per
                                                        ' invoice.
                                                        nTrfAmount = Math.Round((oPayment.MON_InvoiceAmount * oInvoice.MON_InvoiceAmount) / (nTotalTrf), 0) * -1
                                                        nTemp = nTemp + nTrfAmount
                                                        'Round off error
                                                        If oInvoice.Index = oPayment.Invoices.Item(oPayment.Invoices.Count).Index Then
                                                            If oPayment.MON_InvoiceAmount + nTemp <> 0 Then
                                                                nTrfAmount = nTrfAmount - (oPayment.MON_InvoiceAmount + nTemp)
                                                            End If
                                                        End If

                                                        sAmount = ConvertFromAmountToString(nTrfAmount, "", ".")
                                                        sNonOCRFreetext = sNonOCRFreetext & PadLeft(sAmount, 20, " ")
                                                        sNonOCRFreetext = sNonOCRFreetext & Trim(oPayment.MON_OriginallyPaidCurrency)
                                                        ' In the split case the second amount field carries
                                                        ' the invoice's own amount, negated, not the share.
                                                        sAmount = ConvertFromAmountToString(oInvoice.MON_InvoiceAmount * -1, "", ".")
                                                    End If
                                                ElseIf bx Then
                                                    ' Without proportional amounts, cross-currency
                                                    ' payments use the invoice's transferred amount and
                                                    ' the transfer currency.
                                                    sAmount = ConvertFromAmountToString(oInvoice.MON_TransferredAmount * -1, "", ".")
                                                    sNonOCRFreetext = sNonOCRFreetext & PadLeft(sAmount, 20, " ")
                                                    sNonOCRFreetext = sNonOCRFreetext & Trim(oPayment.MON_TransferCurrency)
                                                Else
                                                    ' Otherwise the invoice amount is negated and
                                                    ' written in invoice currency, with "NOK" when that
                                                    ' currency is not three characters long.
                                                    sAmount = ConvertFromAmountToString(oInvoice.MON_InvoiceAmount * -1, "", ".")
                                                    sNonOCRFreetext = sNonOCRFreetext & PadLeft(sAmount, 20, " ")
                                                    If Not Len(oPayment.MON_InvoiceCurrency) = 3 Then
                                                        sNonOCRFreetext = sNonOCRFreetext & "NOK"
                                                    Else
                                                        sNonOCRFreetext = sNonOCRFreetext & Trim(oPayment.MON_InvoiceCurrency)
                                                    End If
                                                End If
                                                ' As on the other line types, the second amount is
                                                ' the first amount string with its period removed.
                                                sAmount = Replace(sAmount, ".", "")
                                                sNonOCRFreetext = sNonOCRFreetext & Space(5) & PadLeft(sAmount, 13, " ")

                                                ' The marker follows the invoice's own sign: a
                                                ' negative invoice amount gives " D ", otherwise " K
                                                ' ".
                                                If oInvoice.MON_InvoiceAmount < 0 Then
                                                    sNonOCRFreetext = sNonOCRFreetext & " D "
                                                Else
                                                    sNonOCRFreetext = sNonOCRFreetext & " K "
                                                End If

                                                ' The invoice number fills an 18-character field on
                                                ' every invoice line.
                                                sNonOCRFreetext = sNonOCRFreetext & PadRight(oInvoice.InvoiceNo, 18, " ") 'Navision-faknr
                                                ' Only open-invoice lines repeat the matching ID in
                                                ' the 18-character field; all other types leave the
                                                ' 48 characters blank.
                                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice Then
                                                    sNonOCRFreetext = sNonOCRFreetext & PadRight(oInvoice.MATCH_ID, 18, " ") & Space(30)  'Fritext
                                                Else
                                                    sNonOCRFreetext = sNonOCRFreetext & Space(48)
                                                End If

                                                ' The description is built as on the open-payment
                                                ' line, with this invoice's free texts of qualifier
                                                ' above 2 put in front.
                                                sLine = sFreetext
                                                For Each oFreetext In oInvoice.Freetexts
                                                    If oFreetext.Qualifier > 2 Then
                                                        sLine = RTrim(oFreetext.Text) & " " & sLine
                                                    End If
                                                Next oFreetext

                                                sNonOCRFreetext = sNonOCRFreetext & PadRight(sLine, 50, " ")
                                                ' One space and the invoice's MyField, padded to 15
                                                ' characters, follow the description.
                                                sNonOCRFreetext = sNonOCRFreetext & " " & PadRight(oInvoice.MyField, 15, " ")
                                                ' This 25-character field stays blank for
                                                ' open-invoice, general-ledger and customer matches.
                                                ' Supplier matches fill it only when both InvoiceNo
                                                ' and MATCH_ID are present, and any other type fills
                                                ' it whenever MATCH_ID is present.
                                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice Or oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Or oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer Then
                                                    sNonOCRFreetext = sNonOCRFreetext & Space(25)
                                                ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnSupplier Then
                                                    If Not EmptyString(oInvoice.InvoiceNo) Then
                                                        If EmptyString(oInvoice.MATCH_ID) Then
                                                            sNonOCRFreetext = sNonOCRFreetext & Space(25)
                                                        Else
                                                            sNonOCRFreetext = sNonOCRFreetext & PadRight(oInvoice.MATCH_ID, 25, " ")
                                                        End If
                                                    Else
                                                        sNonOCRFreetext = sNonOCRFreetext & Space(25)
                                                    End If
                                                Else
                                                    If EmptyString(oInvoice.MATCH_ID) Then
                                                        sNonOCRFreetext = sNonOCRFreetext & Space(25)
                                                    Else
                                                        sNonOCRFreetext = sNonOCRFreetext & PadRight(oInvoice.MATCH_ID, 25, " ")
                                                    End If
                                                End If

                                                ' Only open-invoice lines carry the payment's
                                                ' Unique_ERPID; all other types get 25 blank
                                                ' characters.
                                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice Then
                                                    If EmptyString(oPayment.Unique_ERPID) Then
                                                        sNonOCRFreetext = sNonOCRFreetext & Space(25)
                                                    Else
                                                        sNonOCRFreetext = sNonOCRFreetext & PadRight(oPayment.Unique_ERPID, 25, " ")
                                                    End If
                                                Else
                                                    sNonOCRFreetext = sNonOCRFreetext & Space(25)
                                                End If
                                                ' In two special modes the payer-account field is
                                                ' left off entirely, so those lines end after the
                                                ' ERP ID field.
                                                If sSpecial <> "KEYSTONE" And sSpecial <> "NORVETEC" Then
                                                    ' One specific payer account value is written as 35
                                                    ' blanks instead of the account.
                                                    If oPayment.E_Account = "119999" Then
                                                        'Do not export 119999, leave the field blank
                                                        sNonOCRFreetext = sNonOCRFreetext & Space(35)
                                                    Else
                                                        sNonOCRFreetext = sNonOCRFreetext & PadRight(oPayment.E_Account, 35, " ")
                                                    End If
                                                End If

                                                ' One line is written per finally matched invoice; a
                                                ' payment with no final invoice gets no line here
                                                ' but is still marked as exported.
                                                oTs.WriteLine(sNonOCRFreetext)

                                            End If
                                        Next oInvoice

                                    End If

                                    ' Marking the payment as exported keeps it out of later calls,
                                    ' since every filter above skips exported payments.
                                    oPayment.Exported = True
                                End If
                            Next oPayment

                        End If

                    Next oBatch

                    ' After all batches of this BabelFile, the numbering reached is stored back,
                    ' through the profile reached from oBatch as left by the batch loop.
                    If oBatch.VB_ProfileInUse Then

                        Select Case oBatch.VB_Profile.FileSetups(iFormat_ID).SeqnoType

                            ' Per-file-setup numbering saves nSeqNo as the new SeqNoTotal and
                            ' flags the profile and file setup as changed.
                            Case BabelFiles.SeqnoType.PerFilesetup
                                oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = nSeqNo
                                oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                                oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.SeqNoChange
                            ' Per-client numbering rebuilds the voucher number from prefix,
                            ' counter and length and stores it on oClient, the client found by the
                            ' last lookup.
                            Case BabelFiles.SeqnoType.PerClient
                                sVoucherNo = sSeqNoText & PadLeft(Trim$(Str(nSeqNo)), iSeqLength, "0")
                                oClient.VoucherNo = sVoucherNo
                                oClient.Status = Profile.CollectionStatus.Changed
                                oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                                oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.ChangeUnder
                            ' Any other numbering type raises error 12002, which reaches the
                            ' caller as a PaymentException.
                            Case Else
                                Err.Raise(12002, "WriteNavision_for_SI_Data", LRS(12002, "Navision", sFilenameOut, Nothing))
                        End Select

                    End If

                End If

            Next oBabelFile

        Catch ex As Exception
            ' Errors, including those raised on purpose above, are rethrown with the function name
            ' and the payment in hand; lines already written stay in the file, since the stream is
            ' still closed in Finally.
            Throw New Payment.PaymentException("Function: WriteNavision_for_SI_Data" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)
        Finally
            If Not oTs Is Nothing Then
                oTs.Close()
                oTs = Nothing
            End If
            ' oFs is only dereferenced here; the file itself was closed just above.
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        'OK, we finally succeded
        WriteNavision_for_SI_Data = True

    End Function
    ''' <summary>
    ''' Appends semicolon-separated lines whose header, per-batch lines and per-invoice columns are
    ''' chosen by sSpecial. Unlike the ledger writer it does not check Payment.Exported, but it does
    ''' skip payments whose pay code IsOCR reports as OCR. With bMultiFiles, a payment qualifies
    ''' when its receiving account equals sI_Account or sI_Account is empty, and its client number
    ''' is empty or equals sClientNo. Each payment that is written is marked as exported.
    ''' </summary>
    Public Function WriteExcelCSV_SDV(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sClientNo As String, ByVal sSpecial As String) As Boolean

        ' The FileSystemObject is created at declaration, so it exists even if opening the file
        ' fails; the Finally block then finds no stream to close.
        Dim oFs As Scripting.FileSystemObject = New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oAccount As Account
        Dim bExportoBabelFile As Boolean
        Dim bExportBatch As Boolean
        Dim bExportPayment As Boolean
        Dim sLine As String
        ' Despite its name, sOldFilenameOut holds the last receiving account whose ledger account
        ' was looked up, and it serves as the lookup cache.
        Dim sOldFilenameOut As String
        Dim bAccountFound As Boolean
        Dim bFindAccount As Boolean
        ' iTNo counts invoice lines across the whole call in some modes; only one mode writes it
        ' to the file, as a running line number.
        Dim iTNo As Integer = 0
        Dim sDato As String = ""
        ' bOrdreAdmin is never set to True here, so the OCR check in each filter always applies.
        Dim bOrdreAdmin As Boolean = False
        Dim sGLAccount As String = ""

        Try

            ' Two special modes write no account-based data, so the profile lookup and its
            ' "account not found" error are skipped for them.
            bFindAccount = True
            If sSpecial = "RALNEBEX_UTBETALING" Or sSpecial = "ELRORIA_RETURN" Then
                bFindAccount = False
            End If

            sOldFilenameOut = vbNullString

            ' The file is opened for appending and created if absent; a header line below is
            ' written on every call, so repeated calls repeat it.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            ' Three special modes write a column header as the first line of their output; the
            ' other modes write data lines only.
            If sSpecial = "ELNONEXLAND_INNBETCSV" Then
                sLine = "Dato;" & "Beløp;" & "Betalingsreferanse;" & "BetalingsID;" & "Beskrivelse;" & "Konto;" & "Betalers konto"
                oFile.WriteLine(sLine)
            End If

            If sSpecial = "EVRITOR_REVISOR" Then
                sLine = "Dato;" & "Beløp;" & "Valuta;" & "Fakturanr;" & "Fritekst"
                oFile.WriteLine(sLine)
            End If

            If sSpecial = "SEBOCR" Then
                ' This header mixes tab characters and semicolons in its column names, while the
                ' data lines use semicolons only.
                sLine = "Nr." & vbTab & ";" & "Ant " & ";" & "Tk. Kd" & ";" & "Re. Kd" & ";" & "Dist. Kd" & ";" & "Nets-dato " & ";" & "Id-nr" & vbTab & ";" _
                & "Debet kto" & vbTab & ";" & "Kredit kto" & vbTab & ";" & "Beløp" & vbTab & ";" & "KID REF"
                oFile.WriteLine(sLine)
            End If

            For Each oBabelFile In oBabelFiles

                ' First pass: the BabelFile is exported if any payment passes the client filter
                ' and is not OCR.
                bExportoBabelFile = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If Not bMultiFiles Then
                            bExportoBabelFile = True
                        Else
                            ' In multi-file mode an empty sI_Account accepts any receiving
                            ' account; an empty client number on the payment accepts any client.
                            If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bExportoBabelFile = True
                                    End If
                                Else
                                    bExportoBabelFile = True
                                End If
                            End If
                        End If
                        If bExportoBabelFile Then
                            If bOrdreAdmin Then
                            Else
                                ' OCR payments are dropped even after passing the client filter,
                                ' so a file holding only OCR payments writes nothing.
                                If vb_Utils.IsOCR(oPayment.PayCode) Then
                                    'Skip OCR-posts
                                    bExportoBabelFile = False
                                End If
                            End If
                        End If
                        If bExportoBabelFile Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportoBabelFile Then
                        Exit For
                    End If
                Next oBatch
                If bExportoBabelFile Then

                    ' In one special mode the file as a whole must carry status "01" or "02"; any
                    ' other status stops the export with the status code in the message.
                    If sSpecial = "RALNEBEX_UTBETALING" Then
                        If oBabelFile.StatusCode <> "01" And oBabelFile.StatusCode <> "02" Then
                            Err.Raise(5287, "WriteExcelCSV_SDV", "Feil på filnivå, kan ikke lage en gyldig fil til Genus." & vbCrLf & "Feilkode: " & oBabelFile.StatusCode)
                        End If
                    End If

                    For Each oBatch In oBabelFile.Batches
                        bExportBatch = False
                        ' In the account-statement mode each batch first gets a summary line,
                        ' written before the batch's payments are filtered, so a batch with no
                        ' exportable payments still gets one.
                        If sSpecial = "ELNONEXLAND_INNBETCSV" Then
                            bAccountFound = False
                            For Each oFileSetup In oBabelFile.VB_Profile.FileSetups
                                For Each oClient In oFileSetup.Clients
                                    For Each oAccount In oClient.Accounts
                                        ' The ledger account is looked up for the first payment's
                                        ' receiving account. If no account matches, sGLAccount
                                        ' keeps its previous value, which is empty only for the
                                        ' first batch.
                                        If oBatch.Payments.Item(1).I_Account = oAccount.Account Then
                                            sGLAccount = Trim(oAccount.GLAccount)
                                            sOldFilenameOut = oBatch.Payments.Item(1).I_Account
                                            bAccountFound = True
                                            Exit For
                                        End If
                                    Next oAccount
                                    If bAccountFound Then
                                        Exit For
                                    End If
                                Next oClient
                                If bAccountFound Then
                                    Exit For
                                End If
                            Next oFileSetup

                            sDato = oBatch.Payments.Item(1).DATE_Payment
                            ' The eight-character date string is rearranged as characters 7 to 8,
                            ' 5 to 6 and 1 to 4, joined by dots, so "abcdefgh" becomes
                            ' "gh.ef.abcd".
                            sLine = Right(sDato, 2) & "." & Mid(sDato, 5, 2) & "." & Left(sDato, 4) & ";"
                            ' The batch amount in hundredths is divided by 100, and joining the
                            ' Double to a string formats it with the current culture, so the
                            ' decimal separator follows regional settings.
                            sLine = sLine & oBatch.MON_InvoiceAmount / 100 & ";"
                            sLine = sLine & oBatch.REF_Bank & ";"
                            sLine = sLine & "Innbet;"
                            sLine = sLine & "Innbet " & oBatch.REF_Bank & ";"
                            sLine = sLine & sGLAccount & ";"
                            ' The trailing empty column leaves the payer-account column blank on
                            ' the summary line.
                            sLine = sLine & ";"

                            oFile.WriteLine(sLine)
                        End If
                        ' In another mode each batch also gets a summary line: batch index,
                        ' payment count, fixed code columns, production date, the first payment's
                        ' own reference and receiving account, and the batch amount.
                        If sSpecial = "SEBOCR" Then
                            sLine = oBatch.Index.ToString & ";"
                            ' The count column caps at ten: 7 payments give "[7]", while 11 or
                            ' more give "[+10]".
                            If oBatch.Payments.Count > 10 Then
                                sLine = sLine & "[+10];"
                            Else
                                sLine = sLine & "[" & oBatch.Payments.Count.ToString & "];"
                            End If
                            sLine = sLine & "182;"
                            sLine = sLine & "0;"
                            sLine = sLine & " ;"
                            sDato = oBatch.DATE_Production
                            sLine = sLine & Right(sDato, 2) & "." & Mid(sDato, 5, 2) & "." & Left(sDato, 4) & ";"
                            sLine = sLine & oBatch.Payments.Item(1).REF_Own & ";"
                            sLine = sLine & " ;"
                            sLine = sLine & oBatch.Payments.Item(1).I_Account & ";"
                            sLine = sLine & oBatch.MON_InvoiceAmount / 100 & ";"
                            sLine = sLine & ";"
                            oFile.WriteLine(sLine)
                        End If

                        ' The batch qualifies when any of its payments passes the same filter used
                        ' at file level.
                        For Each oPayment In oBatch.Payments
                            If Not bMultiFiles Then
                                bExportBatch = True
                            Else
                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportBatch = True
                                        End If
                                    Else
                                        bExportBatch = True
                                    End If
                                End If
                            End If
                            If bExportBatch Then
                                If bOrdreAdmin Then
                                Else
                                    If vb_Utils.IsOCR(oPayment.PayCode) Then
                                        bExportBatch = False
                                    End If
                                End If
                            End If
                            If bExportBatch Then
                                Exit For
                            End If
                        Next oPayment

                        If bExportBatch Then
                            If sSpecial = "RALNEBEX_UTBETALING" Then
                                ' In the file-status mode, each exported batch must also carry
                                ' status "01" or "02".
                                If oBatch.StatusCode <> "01" And oBatch.StatusCode <> "02" Then
                                    Err.Raise(5287, "WriteExcelCSV_SDV", "Feil på batchnivå, kan ikke lage en gyldig fil til Genus." & vbCrLf & "Feilkode: " & oBatch.StatusCode)
                                End If
                            End If

                            For Each oPayment In oBatch.Payments

                                bExportPayment = False
                                ' Without multi-file mode every payment is written except OCR
                                ' payments.
                                If Not bMultiFiles Then
                                    bExportPayment = True
                                    If Not bOrdreAdmin Then
                                        If vb_Utils.IsOCR(oPayment.PayCode) Then
                                            'Skip OCR-posts
                                            bExportPayment = False
                                        End If
                                    End If
                                Else
                                    If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExportPayment = True
                                            End If
                                        Else
                                            bExportPayment = True
                                        End If
                                        If bExportPayment Then
                                            If bOrdreAdmin Then
                                            Else
                                                If vb_Utils.IsOCR(oPayment.PayCode) Then
                                                    'Skip OCR-posts
                                                    bExportPayment = False
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                If bExportPayment Then
                                    ' For modes that need it, the receiving account is looked up
                                    ' only when it differs from the cached one; otherwise the
                                    ' earlier result, including bAccountFound, carries over.
                                    If bFindAccount Then
                                        If oPayment.I_Account <> sOldFilenameOut Then
                                            If oPayment.VB_ProfileInUse Then
                                                bAccountFound = False
                                                ' The search covers every file setup and client of
                                                ' the profile and stops at the first account equal
                                                ' to the payment's receiving account.
                                                For Each oFileSetup In oBabelFile.VB_Profile.FileSetups
                                                    For Each oClient In oFileSetup.Clients
                                                        For Each oAccount In oClient.Accounts
                                                            If oPayment.I_Account = oAccount.Account Then
                                                                sOldFilenameOut = oPayment.I_Account
                                                                sGLAccount = Trim(oAccount.GLAccount)
                                                                bAccountFound = True
                                                                Exit For
                                                            End If
                                                        Next oAccount
                                                        If bAccountFound Then
                                                            Exit For
                                                        End If
                                                    Next oClient
                                                    If bAccountFound Then
                                                        Exit For
                                                    End If
                                                Next oFileSetup
                                            End If
                                        End If
                                        ' A receiving account missing from the profile raises
                                        ' error 12003, except in two modes that write no ledger
                                        ' account for payments.
                                        If Not bAccountFound Then
                                            If sSpecial <> "MISALIO_REVISOR" And sSpecial <> "SEBOCR" Then
                                                Err.Raise(12003, "WriteExcelCSV_SDV", LRS(12003, Nothing, Nothing, Nothing))
                                            End If
                                        End If
                                    End If

                                    ' Each mode writes one line per invoice. Modes not listed
                                    ' below write nothing, yet the payment is still marked as
                                    ' exported.
                                    For Each oInvoice In oPayment.Invoices

                                        Select Case sSpecial

                                            Case "ELNONEXLAND_INNBETCSV"
                                                ' Each invoice line repeats the payment-level date
                                                ' and amount, so a payment with two invoices gives
                                                ' two lines with the same amount.
                                                sDato = oPayment.DATE_Payment
                                                sLine = Right(sDato, 2) & "." & Mid(sDato, 5, 2) & "." & Left(sDato, 4) & ";"
                                                ' Dividing by -100 scales hundredths and flips the
                                                ' sign: 12345 becomes -123.45, formatted with the
                                                ' current culture.
                                                sLine = sLine & oPayment.MON_InvoiceAmount / -100 & ";"
                                                sLine = sLine & oBatch.REF_Bank & ";"
                                                sDato = ""
                                                ' The invoice's free texts are joined without
                                                ' separators, leaving out those starting with
                                                ' "Beløp". Semicolons are removed so the text cannot
                                                ' add columns.
                                                For Each oFreetext In oInvoice.Freetexts
                                                    If Left(oFreetext.Text, 5) <> "Beløp" Then
                                                        sDato = sDato & Replace(oFreetext.Text.Trim(), ";", "")
                                                    End If
                                                Next oFreetext
                                                sLine = sLine & sDato & ";"
                                                ' Semicolons are also removed from the payer name;
                                                ' an empty column follows, and the payer account
                                                ' ends the line.
                                                sLine = sLine & Replace(oPayment.E_Name, ";", "") & ";"
                                                sLine = sLine & ";"
                                                sLine = sLine & oPayment.E_Account
                                                oFile.WriteLine(sLine)

                                            Case "RALNEBEX_UTBETALING"
                                                sLine = ""
                                                ' The first column is the invoice's own reference
                                                ' passed through xDelim with "-" and 1; the amount
                                                ' uses a comma as decimal separator.
                                                sLine = xDelim(Trim(oInvoice.REF_Own), "-", 1, "", "", "") & ";"
                                                sLine = sLine & ConvertFromAmountToString(oInvoice.MON_TransferredAmount, "", ",") & ";"
                                                ' A value date holding the placeholder value leaves
                                                ' the date column empty.
                                                If oPayment.DATE_Value = "19900101" Then
                                                    sLine = sLine & ";"
                                                Else
                                                    sLine = sLine & oPayment.DATE_Value & ";"
                                                End If

                                                ' The file status picks the column marker, "M" for
                                                ' "01" and "A" for "02". A status code column
                                                ' follows, empty when payment and invoice both match
                                                ' the file status.
                                                If oBabelFile.StatusCode = "01" Then
                                                    sLine = sLine & "M;"
                                                    If oPayment.StatusCode = "01" And oInvoice.StatusCode = "01" Then
                                                        sLine = sLine & ";"
                                                    ElseIf oInvoice.StatusCode <> "01" Then
                                                        ' The invoice's own status is reported before the
                                                        ' payment's; the status text is wrapped in single
                                                        ' quotes and ends the line with no trailing
                                                        ' semicolon.
                                                        sLine = sLine & oInvoice.StatusCode & ";'" & bb_utils.TelepayStatusTxts(oInvoice.StatusCode) & "'"
                                                    Else
                                                        sLine = sLine & oPayment.StatusCode & ";'" & bb_utils.TelepayStatusTxts(oPayment.StatusCode) & "'"
                                                    End If
                                                ElseIf oBabelFile.StatusCode = "02" Then
                                                    sLine = sLine & "A;"
                                                    If oPayment.StatusCode = "02" And oInvoice.StatusCode = "02" Then
                                                        sLine = sLine & ";"
                                                    ElseIf oInvoice.StatusCode <> "02" Then
                                                        sLine = sLine & oInvoice.StatusCode & ";'" & bb_utils.TelepayStatusTxts(oInvoice.StatusCode) & "'"
                                                    Else
                                                        sLine = sLine & oPayment.StatusCode & ";'" & bb_utils.TelepayStatusTxts(oPayment.StatusCode) & "'"
                                                    End If
                                                End If
                                                oFile.WriteLine(sLine)

                                            ' This mode reports each invoice as received,
                                            ' processed or cancelled. The status text comes from
                                            ' the same lookup as above, unquoted.
                                            Case "ELRORIA_RETURN"
                                                iTNo = iTNo + 1
                                                sLine = ""

                                                sLine = Trim(oInvoice.REF_Own) & ";"
                                                sLine = sLine & ConvertFromAmountToString(oInvoice.MON_TransferredAmount, "", ",") & ";"
                                                ' When the value date holds the placeholder value,
                                                ' the payment date is written instead.
                                                If oPayment.DATE_Value = "19900101" Then
                                                    sLine = sLine & oPayment.DATE_Payment & ";"
                                                Else
                                                    sLine = sLine & oPayment.DATE_Value & ";"
                                                End If

                                                If oBabelFile.StatusCode = "01" Then
                                                    If oPayment.StatusCode = "01" And oInvoice.StatusCode = "01" Then
                                                        sLine = sLine & "Received by bank;;"
                                                    ElseIf oInvoice.StatusCode <> "01" Then
                                                        sLine = sLine & "Cancelled;" & oInvoice.StatusCode & ";" & bb_utils.TelepayStatusTxts(oInvoice.StatusCode)
                                                    Else
                                                        sLine = sLine & "Cancelled;" & oPayment.StatusCode & ";" & bb_utils.TelepayStatusTxts(oPayment.StatusCode)
                                                    End If
                                                ElseIf oBabelFile.StatusCode = "02" Then
                                                    If oPayment.StatusCode = "02" And oInvoice.StatusCode = "02" Then
                                                        sLine = sLine & "Processed;;"
                                                    ElseIf oInvoice.StatusCode <> "02" Then
                                                        sLine = sLine & "Cancelled;" & oInvoice.StatusCode & ";" & bb_utils.TelepayStatusTxts(oInvoice.StatusCode)
                                                    Else
                                                        sLine = sLine & "Cancelled;" & oPayment.StatusCode & ";" & bb_utils.TelepayStatusTxts(oPayment.StatusCode)
                                                    End If
                                                End If
                                                oFile.WriteLine(sLine)

                                            ' This mode numbers its lines with iTNo, which runs on
                                            ' across batches and BabelFiles within one call.
                                            Case "DNBCREMULTEST"
                                                iTNo = iTNo + 1
                                                sLine = ""
                                                sLine = iTNo.ToString & ";"
                                                sLine = sLine & Trim(oInvoice.REF_Own) & ";"
                                                'Some payments have name of Client as payername, so export payname also.
                                                sLine = sLine & Trim(oPayment.E_Name) & ";"
                                                'Debitoknr.
                                                sLine = sLine & Trim(oPayment.REF_Bank1) & ";"
                                                'Kreditoknr.
                                                sLine = sLine & Trim(oPayment.REF_Bank2) & ";"
                                                sLine = sLine & ConvertFromAmountToString(oInvoice.MON_TransferredAmount, "", ",") & ";"
                                                sLine = sLine & Trim(oPayment.MON_InvoiceCurrency) & ";"
                                                If oPayment.DATE_Value = "19900101" Then
                                                    sLine = sLine & oPayment.DATE_Payment & ";"
                                                Else
                                                    sLine = sLine & oPayment.DATE_Value & ";"
                                                End If
                                                'Freetext
                                                For Each oFreetext In oInvoice.Freetexts
                                                    ' Every free text gets its own column followed by a
                                                    ' semicolon, so lines can have different numbers of
                                                    ' columns.
                                                    sLine = sLine & oFreetext.Text & ";"
                                                Next oFreetext
                                                oFile.WriteLine(sLine)

                                            ' The invoice column takes Unique_Id if present,
                                            ' otherwise InvoiceNo, otherwise stays empty.
                                            Case "EVRITOR_REVISOR"
                                                iTNo = iTNo + 1
                                                sLine = ""
                                                If oPayment.DATE_Value = "19900101" Then
                                                    sLine = sLine & oPayment.DATE_Payment & ";"
                                                Else
                                                    sLine = sLine & oPayment.DATE_Value & ";"
                                                End If
                                                sLine = sLine & ConvertFromAmountToString(oInvoice.MON_TransferredAmount, "", ",") & ";"
                                                sLine = sLine & Trim(oPayment.MON_InvoiceCurrency) & ";"
                                                If Not EmptyString(oInvoice.Unique_Id) Then
                                                    sLine = sLine & oInvoice.Unique_Id & ";"
                                                ElseIf Not EmptyString(oInvoice.InvoiceNo) Then
                                                    sLine = sLine & oInvoice.InvoiceNo & ";"
                                                Else
                                                    sLine = sLine & ";"
                                                End If

                                                'Freetext
                                                For Each oFreetext In oInvoice.Freetexts
                                                    ' Free texts are joined directly, with no separator
                                                    ' or trimming, in the last column.
                                                    sLine = sLine & oFreetext.Text
                                                Next oFreetext
                                                oFile.WriteLine(sLine)

                                            ' Same columns as the previous mode without the
                                            ' free-text column; no account lookup error is raised
                                            ' in this mode.
                                            Case "MISALIO_REVISOR"
                                                iTNo = iTNo + 1
                                                sLine = ""
                                                If oPayment.DATE_Value = "19900101" Then
                                                    sLine = sLine & oPayment.DATE_Payment & ";"
                                                Else
                                                    sLine = sLine & oPayment.DATE_Value & ";"
                                                End If
                                                sLine = sLine & ConvertFromAmountToString(oInvoice.MON_TransferredAmount, "", ",") & ";"
                                                sLine = sLine & Trim(oPayment.MON_InvoiceCurrency) & ";"
                                                If Not EmptyString(oInvoice.Unique_Id) Then
                                                    sLine = sLine & oInvoice.Unique_Id & ";"
                                                ElseIf Not EmptyString(oInvoice.InvoiceNo) Then
                                                    sLine = sLine & oInvoice.InvoiceNo & ";"
                                                Else
                                                    sLine = sLine & ";"
                                                End If
                                                oFile.WriteLine(sLine)

                                            ' This mode writes payment-level data for every
                                            ' invoice, so a payment with several invoices produces
                                            ' repeated lines differing only in position.
                                            Case "SEBOCR"
                                                sLine = oBatch.Index.ToString & ";"
                                                sLine = sLine & ">>" & ";"
                                                sLine = sLine & "371;"
                                                sLine = sLine & "0;"
                                                sLine = sLine & " ;"
                                                sDato = oPayment.DATE_Payment
                                                sLine = sLine & Right(sDato, 2) & "." & Mid(sDato, 5, 2) & "." & Left(sDato, 4) & ";"
                                                ' REF_Bank2 is used unless it holds nothing but
                                                ' zeros or is empty: "0000" falls back to REF_Bank1.
                                                If EmptyString(Replace(oPayment.REF_Bank2, "0", "")) Then
                                                    sLine = sLine & oPayment.REF_Bank1 & ";"
                                                Else
                                                    sLine = sLine & oPayment.REF_Bank2 & ";"
                                                End If
                                                sLine = sLine & oPayment.E_Account & ";"
                                                sLine = sLine & oPayment.I_Account & ";"
                                                ' The payment amount is scaled from hundredths and
                                                ' converted with ToString, which uses the current
                                                ' culture's decimal separator.
                                                sLine = sLine & (oPayment.MON_InvoiceAmount / 100).ToString & ";"
                                                ' The last column always comes from the payment's
                                                ' first invoice, whichever invoice this line is for.
                                                sLine = sLine & oPayment.Invoices(1).Unique_Id
                                                oFile.WriteLine(sLine)

                                        End Select

                                    Next oInvoice

                                    ' Each written payment is marked as exported. This writer does
                                    ' not test the flag itself, but the other writer in this
                                    ' module does.
                                    oPayment.Exported = True
                                End If
                            Next oPayment
                        End If

                    Next oBatch

                End If
            Next oBabelFile

        Catch ex As Exception
            ' As in the other writers, the error is rethrown with the function name, the payment
            ' being written and the output file name.
            Throw New Payment.PaymentException("Function: WriteExcelCSV_SDV" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)
        Finally
            ' Closing here keeps the lines written before a failure and releases the file in every
            ' case.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        ' Reached only without an exception, so callers see True or an exception, never False.
        WriteExcelCSV_SDV = True

    End Function
End Module
