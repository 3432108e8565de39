' Builds per-client matching statistics from a set of payment files and passes them to
' Statistics_StoreArray. Statistics_Update walks every file, batch and payment. It picks the
' payments to count according to the structured, manual-only or automatic mode, and sums payments,
' invoices, amount and proposed and final counts into running totals. Whenever the client or the
' grouping value (the match description, "Open item", "OCR" or "AG") changes, the totals are
' flushed through Statistics_UpdateArray. That function either appends a new column to a shared
' string array or adds the numbers onto an existing column with the same key. After the loop the
' last totals are flushed and the array is stored once.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Interaction
Imports Microsoft.VisualBasic.Compatibility

Partial Module Statistics
    ''' <summary>
    ''' Returns True when the statistics were collected, or when no payment qualified. Returns False
    ''' and stops at the first payment whose account has no client. Any exception is rethrown as a
    ''' new one carrying the method name and the original message. bStructured takes precedence over
    ''' bOnlyManuallyMatched. sSpecial "QUANERIA" makes OCR and Autogiro payments follow the non-OCR
    ''' rules.
    ''' </summary>
    Public Function Statistics_Update(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef bStructured As Boolean, ByRef bOnlyManuallyMatched As Boolean, ByRef bSilent As Boolean, ByVal bUseLog As Boolean, ByVal oLog As vbLog.vbLogging, ByVal sSpecial As String) As Boolean

        Dim oBabelFile As valdeNia.BabelFile
        Dim oClient As valdeNia.Client
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim sLastClientNo, sLastAccount As String
        Dim iCompany_ID As Short
        Dim iClientNo As Short
        Dim sERPID As String
        Dim iClientFormatID As Short
        Dim sLastERPID As String
        Dim sDate As String
        ' The payment, invoice and amount counters are Doubles despite their prefixes, and are
        ' turned into text with Str only when they are flushed.
        Dim lNoOfPayments, lNoOfInvoices, dTotalAmount As Double
        Dim iProposed, iFinally, iInError As Double
        ' Left unallocated here; Statistics_UpdateArray sizes it with ReDim Preserve on its first
        ' call, and its second dimension grows by one per distinct key.
        Dim aStatistics(,) As String

        Dim bNewBreak, bOK, bChanged As Boolean
        Dim bFirst As Boolean
        Dim sHowMatched As String
        Dim bSendPayment As Boolean
        Dim sTypeOfUpdate As String
        Dim bPaymentUpdated As Boolean

        Statistics_Update = True

        Try

            iCompany_ID = 0
            sLastClientNo = ""
            sLastAccount = ""
            sLastERPID = ""
            iClientFormatID = -1
            ' Placeholder only: the first sent payment always forces a break that overwrites it
            ' with today's date before anything is flushed.
            sDate = "19900101"
            lNoOfPayments = 0
            lNoOfInvoices = 0
            dTotalAmount = 0
            iProposed = 0
            iFinally = 0
            iInError = 0
            bNewBreak = False
            bFirst = True
            bPaymentUpdated = False
            sHowMatched = ""
            sTypeOfUpdate = ""
            bChanged = False

            ' The resulting text is stored in row 11 of each statistics column and is part of the
            ' key used to merge columns.
            If bStructured Then
                sTypeOfUpdate = "Struct"
            ElseIf bOnlyManuallyMatched Then
                sTypeOfUpdate = "Manual"
            Else
                sTypeOfUpdate = "Auto"
            End If

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Reset per payment; True marks an unmatched (or, in manual mode, manually
                        ' matched) payment that is grouped under "Open item".
                        bPaymentUpdated = False
                        If bStructured Then
                            ' In structured mode only OCR and Autogiro payments are counted, and
                            ' whatever MATCH_HowMatched holds becomes their grouping value.
                            If IsOCR(oPayment.PayCode) Or IsAutogiro(oPayment.PayCode) Then
                                'OCR - must be structured, no need to check MATCH_Final or not
                                bSendPayment = True
                                sHowMatched = oPayment.MATCH_HowMatched
                            Else
                                bSendPayment = False
                            End If
                        Else
                            ' And binds tighter than Or, so this reads (not OCR and not Autogiro)
                            ' Or QUANERIA. With QUANERIA, OCR and Autogiro payments also take this
                            ' path.
                            If Not IsOCR(oPayment.PayCode) And Not IsAutogiro(oPayment.PayCode) Or sSpecial = "QUANERIA" Then
                                bSendPayment = True
                                If bOnlyManuallyMatched Then
                                    ' In manual-only mode, unmatched and manually matched payments
                                    ' are both treated as open items. Their invoices are later
                                    ' filtered on the invoice's own MATCH_Matched.
                                    If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.NotMatched Or oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Manually Then
                                        'Open items, add unmatched
                                        bPaymentUpdated = True
                                        bSendPayment = True
                                    Else
                                        'Passes if "Manuelt avstemt av:" is found
                                        sHowMatched = oPayment.MATCH_HowMatched
                                        ' InStrRev finds the last marker, so Mid keeps only the
                                        ' text from that marker to the end. For example, "auto;
                                        ' Manuelt avstemt av: ..." becomes "Manuelt avstemt av:
                                        ' ...", which is then used as the grouping value.
                                        If InStrRev(sHowMatched, "Manuelt avstemt av:") > 0 Then
                                            sHowMatched = Mid(sHowMatched, InStrRev(sHowMatched, "Manuelt avstemt av:"))
                                            bSendPayment = True
                                        Else
                                            bSendPayment = False
                                        End If
                                    End If
                                Else
                                    'Open items
                                    If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.NotMatched Then
                                        'Open items, so we will add unmatched
                                        bPaymentUpdated = True
                                        bSendPayment = True
                                    Else
                                        sHowMatched = oPayment.MATCH_HowMatched
                                    End If
                                End If
                            Else
                                bSendPayment = False
                            End If

                        End If

                        If bSendPayment Then
                            bChanged = True

                            ' The lookup is repeated only when the account differs from the one
                            ' remembered at the last break; otherwise oClient from the previous
                            ' lookup is reused. An empty account on the very first payment
                            ' therefore skips the lookup and leaves oClient Nothing.
                            If oPayment.I_Account <> sLastAccount Then
                                oClient = FindClient(oBabelFile.VB_Profile, oBabelFile.VB_FileSetupID, oPayment.I_Account, oBabelFile.FilenameIn, oBabelFile.VB_FilenameInNo, False)
                            End If

                            ' A missing client aborts the whole run without flushing or storing
                            ' any totals gathered so far. The warning goes to the log and, unless
                            ' silent, to a message box.
                            If oClient Is Nothing Then
                                If bUseLog Then
                                    oLog.Heading = "PelnoVik Warning: " & LRS(60018)
                                    oLog.AddLogEvent((LRS(15701, oPayment.I_Account)), 4)
                                End If

                                If Not bSilent Then
                                    MsgBox(LRS(15701, oPayment.I_Account), MsgBoxStyle.Exclamation, LRS(60018))
                                End If
                                Statistics_Update = False
                                Exit Function
                            End If

                            ' The first client seen is only remembered; any later change of client
                            ' number requests a flush of the totals of the previous group.
                            If oClient.ClientNo <> sLastClientNo Then
                                If sLastClientNo = "" Then
                                    sLastClientNo = oClient.ClientNo
                                Else
                                    'New client
                                    bNewBreak = True
                                End If
                            End If

                            If bPaymentUpdated Then
                                ' Open items share one fixed grouping value. A run of unmatched
                                ' payments stays in one group and breaks only against a different
                                ' value.
                                sHowMatched = "Open item"
                                If sHowMatched <> sLastERPID Then
                                    If sLastERPID <> "" Then
                                        bNewBreak = True
                                    Else
                                        sLastERPID = sHowMatched
                                    End If
                                Else
                                    'SAme, do nothing
                                    sLastERPID = sHowMatched
                                End If
                            Else
                                ' Same test as in the selection above. Matched non-OCR payments
                                ' (and all payments with QUANERIA) break whenever their match
                                ' description differs from the current group's.
                                If Not IsOCR(oPayment.PayCode) And Not IsAutogiro(oPayment.PayCode) Or sSpecial = "QUANERIA" Then
                                    If sHowMatched <> sLastERPID Then
                                        If sLastERPID <> "" Then
                                            bNewBreak = True
                                        Else
                                            sLastERPID = sHowMatched
                                        End If
                                    Else
                                        'SAme, do nothing
                                        sLastERPID = sHowMatched
                                    End If
                                Else
                                    'OCR or AG
                                    If EmptyString(sLastERPID) Then
                                        ' OCR and Autogiro payments group as "OCR" or "AG".
                                        ' Switching between the two, or from a description group
                                        ' to either, forces a break.
                                        If IsOCR(oPayment.PayCode) Then
                                            sLastERPID = "OCR"
                                        Else
                                            sLastERPID = "AG"
                                        End If
                                    Else
                                        If IsOCR(oPayment.PayCode) And sLastERPID = "OCR" Then
                                            'OK
                                        ElseIf IsAutogiro(oPayment.PayCode) And sLastERPID = "AG" Then
                                            'OK
                                        Else
                                            bNewBreak = True
                                        End If
                                    End If
                                End If
                            End If
                            ' The first sent payment always opens a group, so the totals are
                            ' initialised from a real client before anything is accumulated.
                            If bFirst Then bNewBreak = True

                            ' A break first flushes the previous group's totals (skipped on the
                            ' first break), then restarts all counters for the current payment's
                            ' client.
                            If bNewBreak Then
                                'Here the break takes place
                                If Not bFirst Then
                                    'Store values from prior client
                                    bOK = Statistics_UpdateArray(aStatistics, Trim(Str(iCompany_ID)), Trim(Str(iClientNo)), sLastERPID, Trim(Str(iClientFormatID)), sDate, Trim(Str(lNoOfPayments)), Trim(Str(lNoOfInvoices)), Trim(Str(dTotalAmount)), Trim(Str(iProposed)), Trim(Str(iFinally)), Trim(Str(iInError)), sTypeOfUpdate)

                                Else
                                    bFirst = False
                                End If
                                ' CShort throws if the client number is not numeric or lies
                                ' outside the Short range; the Catch below then rethrows it.
                                iCompany_ID = oBabelFile.VB_Profile.Company_ID
                                iClientNo = CShort(oClient.ClientNo)
                                sERPID = ""
                                iClientFormatID = -1
                                ' Each flushed group is dated with today's date, not a payment
                                ' date, so runs on the same day merge in the statistics array.
                                sDate = VB6.Format(Now(), "YYYYMMDD")
                                lNoOfPayments = 0
                                lNoOfInvoices = 0
                                dTotalAmount = 0
                                iProposed = 0
                                iFinally = 0
                                iInError = 0
                                sLastClientNo = oClient.ClientNo

                                ' The group value set here must match what the checks above
                                ' compute for the next payment. Otherwise the next payment would
                                ' break again at once.
                                If (IsOCR(oPayment.PayCode) And sSpecial <> "QUANERIA") Then
                                    sLastERPID = "OCR"
                                ElseIf (IsAutogiro(oPayment.PayCode) And sSpecial <> "QUANERIA") Then
                                    sLastERPID = "AG"
                                Else
                                    sLastERPID = sHowMatched
                                End If
                                sLastAccount = oPayment.I_Account

                                bNewBreak = False

                            End If

                            ' With QUANERIA, OCR and Autogiro payments use the MATCH_Final rules
                            ' below instead, in structured runs too. Here each payment adds one
                            ' even with no invoices, and every invoice counts as finally matched
                            ' whatever its MATCH_Final.
                            If (IsOCR(oPayment.PayCode) Or IsAutogiro(oPayment.PayCode)) And sSpecial <> "QUANERIA" Then
                                ' OCR and Autogiro payments (without QUANERIA) count one payment,
                                ' every invoice, its amount, and one final match per invoice.
                                lNoOfPayments = lNoOfPayments + 1
                                'Not tested added special
                                For Each oInvoice In oPayment.Invoices
                                    lNoOfInvoices = lNoOfInvoices + 1
                                    dTotalAmount = dTotalAmount + oInvoice.MON_InvoiceAmount
                                    iFinally = iFinally + 1
                                Next oInvoice
                            Else
                                ' On the other path one payment is added even when none of its
                                ' invoices qualifies, so a payment can count with zero invoices
                                ' and zero amount.
                                lNoOfPayments = lNoOfPayments + 1
                                For Each oInvoice In oPayment.Invoices
                                    ' Only invoices flagged MATCH_Final contribute to invoice
                                    ' count, amount and match counts on this path.
                                    If oInvoice.MATCH_Final Then

                                        ' Automatic mode: a fully matched payment counts as
                                        ' proposed and an unmatched one as final. Any other
                                        ' payment status counts as final only for invoices that
                                        ' are themselves matched.
                                        If Not bOnlyManuallyMatched Then
                                            lNoOfInvoices = lNoOfInvoices + 1
                                            dTotalAmount = dTotalAmount + oInvoice.MON_InvoiceAmount
                                            'New 02.04.2019 - changed from Proposed fo Claimed
                                            'Changed back to Proposed 05.05.2019
                                            If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched Then
                                                ' Example: a Matched payment with three final
                                                ' invoices adds 3 to iProposed and 3 to
                                                ' lNoOfInvoices.
                                                iProposed = iProposed + 1
                                            ElseIf oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.NotMatched Then
                                                iFinally = iFinally + 1
                                            Else
                                                If oInvoice.MATCH_Matched Then
                                                    iFinally = iFinally + 1
                                                End If
                                            End If
                                        Else
                                            'Statistics of manually matched or changed in receipt and/or account_proposed
                                            If sHowMatched = "Open item" Then
                                                ' For open items only unmatched invoices are
                                                ' counted. So the inner check on
                                                ' oInvoice.MATCH_Matched below is never true and
                                                ' adds nothing.
                                                If Not oInvoice.MATCH_Matched Then
                                                    lNoOfInvoices = lNoOfInvoices + 1
                                                    dTotalAmount = dTotalAmount + oInvoice.MON_InvoiceAmount
                                                    If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched Then
                                                        iProposed = iProposed + 1
                                                    ElseIf oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.NotMatched Then
                                                        iFinally = iFinally + 1
                                                    Else
                                                        If oInvoice.MATCH_Matched Then
                                                            iFinally = iFinally + 1
                                                        End If
                                                    End If
                                                End If
                                            ElseIf oInvoice.MATCH_Matched Then
                                                'Not open, must be invoicematched
                                                lNoOfInvoices = lNoOfInvoices + 1
                                                ' Invoices of a manually reconciled payment are
                                                ' counted only when matched, using the same proposed
                                                ' and final split as in automatic mode.
                                                dTotalAmount = dTotalAmount + oInvoice.MON_InvoiceAmount
                                                If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched Then
                                                    iProposed = iProposed + 1
                                                ElseIf oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.NotMatched Then
                                                    iFinally = iFinally + 1
                                                Else
                                                    If oInvoice.MATCH_Matched Then
                                                        iFinally = iFinally + 1
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next oInvoice
                            End If

                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile

            ' bChanged is True only if some payment was sent, and then a break has already set up
            ' valid totals for the last group.
            If bChanged Then
                'Store data for last client
                bOK = Statistics_UpdateArray(aStatistics, Trim(Str(iCompany_ID)), Trim(Str(iClientNo)), sLastERPID, Trim(Str(iClientFormatID)), sDate, Trim(Str(lNoOfPayments)), Trim(Str(lNoOfInvoices)), Trim(Str(dTotalAmount)), Trim(Str(iProposed)), Trim(Str(iFinally)), Trim(Str(iInError)), sTypeOfUpdate)
                ' The array holds every group merged during this run and is handed to
                ' Statistics_StoreArray once; its result is not checked.
                bOK = Statistics_StoreArray(aStatistics)
            End If

        Catch ex As Exception
            ' Only the message text is carried over; the original exception is not attached as an
            ' inner exception.
            Throw New Exception("Statistics_Update" & vbNewLine & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Adds one group's totals to the statistics array, keyed on rows 0, 1, 2, 4 and 11 (company,
    ''' client, third argument, date, update type). The caller passes the group value as sType and
    ''' the client format id (always "-1") as sERP_ID. All values are passed as strings, and the
    ''' function always returns True.
    ''' </summary>
    Private Function Statistics_UpdateArray(ByRef aStatistics(,) As String, ByRef sCompany_ID As String, ByRef sClient_ID As String, ByRef sType As String, ByRef sERP_ID As String, ByRef sDate As String, ByRef sNoOfPayments As String, ByRef sNoOfInvoices As String, ByRef sTotalAmount As String, ByRef sProposed As String, ByRef sFinally As String, ByRef sInError As String, ByRef sTypeOfUpdate As String) As Boolean
        Dim bNewBreak As Boolean
        Dim i, iInvoiceNo As Integer

        If Array_IsEmpty(aStatistics) Then
            ' ReDim with bounds (12, 0) gives rows 0 to 12 and one column; rows 0 to 11 are filled
            ' and row 12 stays empty. Only the last dimension can be resized with Preserve, which
            ' is why columns are records.
            ReDim Preserve aStatistics(12, 0)
            aStatistics(0, 0) = sCompany_ID
            aStatistics(1, 0) = sClient_ID
            aStatistics(2, 0) = sType
            aStatistics(3, 0) = sERP_ID
            aStatistics(4, 0) = sDate
            aStatistics(5, 0) = sNoOfPayments
            aStatistics(6, 0) = sNoOfInvoices
            aStatistics(7, 0) = sTotalAmount
            aStatistics(8, 0) = sProposed
            aStatistics(9, 0) = sFinally
            aStatistics(10, 0) = sInError
            aStatistics(11, 0) = sTypeOfUpdate
        Else
            ' Linear search for a column with the same five key values; the first match wins, so
            ' duplicates are never created by this function.
            bNewBreak = True
            For i = 0 To UBound(aStatistics, 2)
                If aStatistics(0, i) = sCompany_ID Then
                    If aStatistics(1, i) = sClient_ID Then
                        If aStatistics(2, i) = sType Then
                            If aStatistics(4, i) = sDate Then
                                If aStatistics(11, i) = sTypeOfUpdate Then
                                    bNewBreak = False
                                    iInvoiceNo = i
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            Next i

            If bNewBreak Then
                ' No match: the array grows by one column at the end and the record is copied in
                ' unchanged.
                iInvoiceNo = UBound(aStatistics, 2) + 1
                ReDim Preserve aStatistics(12, iInvoiceNo)
                aStatistics(0, iInvoiceNo) = sCompany_ID
                aStatistics(1, iInvoiceNo) = sClient_ID
                aStatistics(2, iInvoiceNo) = sType
                aStatistics(3, iInvoiceNo) = sERP_ID
                aStatistics(4, iInvoiceNo) = sDate
                aStatistics(5, iInvoiceNo) = sNoOfPayments
                aStatistics(6, iInvoiceNo) = sNoOfInvoices
                aStatistics(7, iInvoiceNo) = sTotalAmount
                aStatistics(8, iInvoiceNo) = sProposed
                aStatistics(9, iInvoiceNo) = sFinally
                aStatistics(10, iInvoiceNo) = sInError
                aStatistics(11, iInvoiceNo) = sTypeOfUpdate
            Else
                'Allready exists
                aStatistics(3, iInvoiceNo) = sERP_ID
                ' Existing key: row 3 is overwritten with the newest value while rows 5 to 10 are
                ' summed as numbers. For example, "12.5" plus "7" gives Val sums 19.5, and Str
                ' gives " 19.5", which Trim turns into "19.5". Str and Val both use a period as
                ' decimal separator, so this does not depend on the culture.
                aStatistics(5, iInvoiceNo) = Trim(Str(Val(aStatistics(5, iInvoiceNo)) + Val(sNoOfPayments)))
                aStatistics(6, iInvoiceNo) = Trim(Str(Val(aStatistics(6, iInvoiceNo)) + Val(sNoOfInvoices)))
                aStatistics(7, iInvoiceNo) = Trim(Str(Val(aStatistics(7, iInvoiceNo)) + Val(sTotalAmount)))
                aStatistics(8, iInvoiceNo) = Trim(Str(Val(aStatistics(8, iInvoiceNo)) + Val(sProposed)))
                aStatistics(9, iInvoiceNo) = Trim(Str(Val(aStatistics(9, iInvoiceNo)) + Val(sFinally)))
                aStatistics(10, iInvoiceNo) = Trim(Str(Val(aStatistics(10, iInvoiceNo)) + Val(sInError)))
            End If
        End If

        ' No failure path exists, so the caller's bOK always receives True.
        Statistics_UpdateArray = True

    End Function

End Module
