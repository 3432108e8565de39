' Turns the rows a user has typed into the matched grid of the manual matching form into postings
' on the current payment, then either saves them or, when they do not balance, offers a difference
' posting. MatchItem first refuses a payment that another user has locked. It then counts the
' payment's old final invoices and undoes the old match. Next it reads each grid row into
' oPayment's MATCH_ properties and into local arrays, applying the rules that sSpecial selects.
' After MATCH_OnInvoiceNo, or MATCH_SaveData in only-save mode, per-installation checks can reject
' the result; a successful save copies the arrays onto the final invoices, corrects the form's
' counters and controls and moves to the next item. A failed match opens frmMATCH_DiffNew, which
' may insert a DIFF row, and every raised error lands in one handler that reports the lErrorLine
' marker and resets the payment's match state.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.IO
Imports System.Data.SqlClient

Partial Friend Class frmMATCH_Manual
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' bOnlySave stores the rows without the invoice-number match and never opens the difference
    ''' dialog. The result is bAMATCH_Matched. It is False when the payment is locked, when
    ''' MATCH_Undo fails or when an error reaches the handler, so a rejected match that raises no
    ''' error still returns True. The method relies on form-level state: oPayment, oBatch,
    ''' oBabelFiles, sSpecial, the lColMatched column indexes, and gridMatched laid out with data
    ''' rows from index 1 followed by a total row and an empty row.
    ''' </summary>
    Private Function MatchItem(Optional ByRef bOnlySave As Boolean = False) As Boolean

        ' Set only by the matching or saving calls and the sSpecial checks that follow them; it
        ' decides whether the final invoices are updated and whether the form moves on.
        Dim bSaveOK As Boolean
        ' Counts of final and matched invoices taken before the undo, so the form totals can be
        ' corrected by the difference once the new match is saved.
        Dim lOldNoOfPayments As Integer
        Dim lOldNoOfMatched As Integer
        Dim aUniqueCustomerNo() As String
        Dim bFound As Boolean
        Dim bDoMatching As Boolean
        Dim iFoundColumn As Short
        Dim sTmp As String
        Dim sTmpKID As String
        Dim sErrorString As String
        Dim bValidatePaymentOK As Boolean
        Dim bAMATCH_Matched As Boolean
        Dim oInvoice As valdeNia.Invoice
        Dim bDoMatching_SplitAccounts As Boolean
        Dim lCounter As Integer
        Dim InvoiceAmount As Double
        Dim dDiffAmount As Double
        Dim iColCounter As Integer
        Dim sFoundValue As String
        Dim bFoundInClient As Boolean
        Dim sMyClientNo As String
        Dim sMissingAccount As String
        Dim sMissingInvoice As String
        Dim bJumpToNext As Boolean
        Dim bShowMessageLine As Boolean
        Dim lMATCH_PaymentPreset As Double
        Dim lErrorLine As Integer
        Dim bContinue As Boolean
        Dim iAnswer As Short
        Dim sSQL As String
        Dim bArchiveOK As Boolean
        Dim aAllocationArray(,) As String
        ' The second index of these arrays is the grid row number. Row 0 of aInvoiceAmountArray
        ' holds the amount in hundredths as text and row 1 its currency. aInvoiceDimensions uses
        ' indexes 1 to 10 and aInvoiceMyFieldArray only indexes 2 and 3, so index 0 stays empty in
        ' both.
        Dim aInvoiceAmountArray(,) As String = New String(1, 0) {}
        Dim aInvoiceDimensions(,) As String = New String(10, 0) {}
        Dim aInvoiceMyFieldArray(,) As String = New String(3, 0) {}
        Dim aInvoiceBackPaymentAccount(,) As String = New String(0, 0) {}
        ' Holds the ID read from MyField3 of grid row 1, so that every NY_ORDRE row in this call
        ' gets the same value; it starts empty on each call.
        Dim sSantCustomerID As String = ""
        Dim bSantCustomerIDChecked As Boolean = False
        Dim bFound_Paid As Boolean
        Dim lPos_Paid As Long
        ' Pool of invoices already seen by the duplicate checks: index 0 external client, 1
        ' customer number, 2 invoice number, 3 grid row of the first occurrence. It starts with
        ' one empty slot 0, and bOKToInsert records whether that slot has been used yet.
        Dim aPaidArray(,) As String = New String(3, 0) {}
        Dim bOKToInsert As Boolean
        Dim sPreferredClientNo As String
        Dim sAmountInfo As String = ""
        Dim bOKToContinue As Boolean
        Dim myGrid As MyDataGridView

        If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = "20230508" Then
            sSpecial = "GARTEVO"
        End If

        ' From here every run-time error, including the validation errors raised with Err.Raise
        ' below, jumps to MatchItem_Err, which still knows how far the method got through
        ' lErrorLine.
        On Error GoTo MatchItem_Err

        ' lErrorLine is a progress marker that only the handler reads. For example, it reports
        ' ErrorNo: 40 when a row's debit, credit or discount text cannot be converted to a number.
        lErrorLine = 0

        ' This becomes the return value, and only the lock check and a failed undo turn it False
        ' before the handler.
        bAMATCH_Matched = True

        ' Commits a cell that is still in edit mode, so its typed value is in Cells().Value before
        ' the rows are read.
        gridMatched.EndEdit()

        ' The payment is identified by the Index of the first BabelFile, its first batch and that
        ' batch's first payment, with bManMatchFromERP passed along. A locked payment skips all
        ' matching and only shows LRS(60183) at the end.
        If IsPaymentLockedByAnotherUser(oBabelFiles.Item(1).Index, oBabelFiles.Item(1).Batches.Item(1).Index, oBabelFiles.Item(1).Batches.Item(1).Payments.Item(1).Index, bManMatchFromERP) Then
            bAMATCH_Matched = False
        End If

        lErrorLine = 10
        lMATCH_PaymentPreset = 0

        If bAMATCH_Matched Then

            ' Starts from the setup choice; a successful save below forces it True so that the
            ' form steps on to the next item.
            bJumpToNext = bJumpToNextFromSetup

            bShowMessageLine = False

            ' Only a payment that is already matched or partly matched has old counts. Example:
            ' two final invoices, one of them matched, give lOldNoOfPayments 2 and lOldNoOfMatched
            ' 1. For any other status both stay 0.
            If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.PartlyMatched Or oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched Then
                lErrorLine = 20
                lOldNoOfPayments = 0
                lOldNoOfMatched = 0

                For Each oInvoice In oPayment.Invoices
                    If oInvoice.MATCH_Final Then
                        lOldNoOfPayments = lOldNoOfPayments + 1
                        If oInvoice.MATCH_Matched Then
                            lOldNoOfMatched = lOldNoOfMatched + 1
                        End If
                    End If
                Next oInvoice
            End If

            'First, delete the existing invoice(s)
            If Not oPayment.MATCH_Undo() Then
                ' If the old invoices cannot be removed, the grid is not read, nothing is matched
                ' and the method returns False.
                MsgBox(LRS(60171), MsgBoxStyle.Exclamation)
                bAMATCH_Matched = False
            End If

            If bAMATCH_Matched Then
                ' myGrid is only an alias for gridMatched inside the loop and is released right
                ' after it.
                myGrid = gridMatched

                lErrorLine = 30

                ' Each pass rebuilds the arrays from the grid, stages the rows on oPayment, tries
                ' to match or save, runs the sSpecial checks and then reaches one of the Exit Do
                ' statements: after a save attempt, in only-save mode, after a validation outcome,
                ' when the difference is zero, or once the difference dialog has closed.
                Do While True
                    ' ReDim without Preserve empties the arrays, so nothing from an earlier pass
                    ' survives; they grow again row by row below.
                    ReDim aInvoiceAmountArray(1, 0)
                    ReDim aInvoiceDimensions(10, 0)
                    ReDim aInvoiceMyFieldArray(3, 0)
                    ReDim aInvoiceBackPaymentAccount(0, 0)
                    ' Cleared on each pass so the NY_ORDRE check below is evaluated again.
                    bSantCustomerIDChecked = False

                    ' Rows 1 to RowCount - 3 hold postings, row 0 is not read, and the last two
                    ' rows are the total line and an empty row. Example: with RowCount 6, rows 1,
                    ' 2 and 3 are read.
                    For lCounter = 1 To myGrid.RowCount - 3 'The last lines are the Totalline and empty.

                        ' Rows marked TOT are skipped as well, and a skipped row gets no values in
                        ' the arrays.
                        If myGrid.Rows(lCounter).Cells(0).Value.ToString <> "GL" And myGrid.Rows(lCounter).Cells(0).Value.ToString <> "TOT" Then
                            ' Don't match lines with 'GL' in the firstcolumn
                            ReDim Preserve aInvoiceAmountArray(1, lCounter)
                            ' ReDim Preserve can only change the last dimension, which is why the
                            ' grid row is the second index of every array.
                            ReDim Preserve aInvoiceDimensions(10, lCounter)
                            ReDim Preserve aInvoiceMyFieldArray(3, lCounter)
                            ReDim Preserve aInvoiceBackPaymentAccount(0, lCounter)

                            'Populate the arrays
                            'Make sure that there always is a number in lColMatchedCurrencyAmount
                            If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedCurrencyAmount).Value)) = "" Then
                                ' CDbl throws on an empty string, so an empty currency amount is
                                ' written back to the grid as 0 before it is converted.
                                myGrid.Rows(lCounter).Cells(lColMatchedCurrencyAmount).Value = 0
                            End If

                            ' The amount is stored as hundredths in text form, so 50 becomes 5000.
                            ' These values reach the final invoices only after a successful match.
                            aInvoiceAmountArray(0, lCounter) = CDbl(Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedCurrencyAmount).Value))) * 100 'Amount
                            aInvoiceAmountArray(1, lCounter) = Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedCurrency2).Value))
                            aInvoiceDimensions(1, lCounter) = Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension1).Value))
                            aInvoiceDimensions(2, lCounter) = Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension2).Value))
                            aInvoiceDimensions(3, lCounter) = Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension3).Value))
                            aInvoiceDimensions(4, lCounter) = Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension4).Value))
                            aInvoiceDimensions(5, lCounter) = Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension5).Value))
                            aInvoiceDimensions(6, lCounter) = Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension6).Value))
                            aInvoiceDimensions(7, lCounter) = Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension7).Value))
                            aInvoiceDimensions(8, lCounter) = Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension8).Value))
                            aInvoiceDimensions(9, lCounter) = Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension9).Value))
                            aInvoiceDimensions(10, lCounter) = Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension10).Value))
                            aInvoiceMyFieldArray(2, lCounter) = Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedMyField2).Value))
                            aInvoiceMyFieldArray(3, lCounter) = Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedMyField3).Value))

                            aInvoiceBackPaymentAccount(0, lCounter) = Trim(CStr(myGrid.Rows(lCounter).Cells(lColBackPaymentAccount).Value))

                            ' Per-row state. bDoMatching records whether some rule found enough on
                            ' the row to post it. The account, client number and invoice number
                            ' collected here feed FindMatchingInfo when no rule did.
                            bDoMatching = False
                            bFoundInClient = False
                            sMissingAccount = ""
                            sMyClientNo = ""
                            sMissingInvoice = ""

                            ' Starts a new possible invoice on oPayment for this row. The MATCH_
                            ' properties set from here until the next row describe that invoice,
                            ' and MATCH_InvoiceIndex is set to 1 right after.
                            oPayment.MATCH_CreatePossibleInvoice()

                            InvoiceAmount = 0
                            oPayment.MATCH_InvoiceIndex = 1
                            lErrorLine = 40
                            ' A debit counts as negative and a credit as positive, both in
                            ' hundredths, and they add up when a row has both. Example: debit 250
                            ' and credit 100 give -25000 + 10000 = -15000. The debit text is
                            ' passed through Strip with a list of signs and letters before
                            ' conversion, and is kept in sAmountInfo for the error message.
                            If myGrid.Rows(lCounter).Cells(lColMatchedAmountDebit).Value <> "" Then
                                sAmountInfo = "Beløp = " & Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedAmountDebit).Value))
                                InvoiceAmount = CDbl(Strip(Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedAmountDebit).Value)), "-+abcdefghijklmnopqrstuvwxyzæøåABCDEFGHIJKLMNOPQRSTUVWXYZÆØÅ")) * -100
                            End If

                            If Not EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedAmountCredit).Value) Then
                                InvoiceAmount = InvoiceAmount + CDbl(Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedAmountCredit).Value))) * 100
                            End If

                            ' This applies only when the discount column exists. The discount is
                            ' added to the amount and rounded to whole hundredths, and is also
                            ' stored on its own. Example: -15000 with a discount of 5 gives -14500
                            ' and MATCH_DiscountAmount 500. When the column is missing or empty,
                            ' MATCH_DiscountAmount is 0.
                            If lColMatchedDiscountAmount > 0 Then
                                ' The cleaned discount text is written back into the cell, so the
                                ' grid shows the value that was used.
                                myGrid.Rows(lCounter).Cells(lColMatchedDiscountAmount).Value = Strip(myGrid.Rows(lCounter).Cells(lColMatchedDiscountAmount).Value, "+abcdefghijklmnopqrstuvwxyzæøåABCDEFGHIJKLMNOPQRSTUVWXYZÆØÅ ")

                                If myGrid.Rows(lCounter).Cells(lColMatchedDiscountAmount).Value <> "" Then
                                    InvoiceAmount = Math.Round(InvoiceAmount + CDbl(Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDiscountAmount).Value))) * 100, 0)
                                    oPayment.MATCH_DiscountAmount = CDbl(Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDiscountAmount).Value))) * 100
                                Else
                                    oPayment.MATCH_DiscountAmount = 0
                                End If

                                oPayment.MATCH_InvoiceAmount = InvoiceAmount

                            Else
                                oPayment.MATCH_InvoiceAmount = InvoiceAmount
                                oPayment.MATCH_DiscountAmount = 0

                            End If

                            ' The currency is set only when the cell holds one. For KEYSTONE the
                            ' payment is matched on its original amount whenever the account
                            ' currency differs from the originally paid currency, for example NOK
                            ' against EUR.
                            If myGrid.Rows(lCounter).Cells(lColMatchedCurrency).Value <> "" Then
                                If sSpecial = "KEYSTONE" Then
                                    If oPayment.MON_AccountCurrency = oPayment.MON_OriginallyPaidCurrency Then
                                        oPayment.MATCH_UseoriginalAmountInMatching = False
                                    Else
                                        oPayment.MATCH_UseoriginalAmountInMatching = True
                                    End If
                                End If
                                oPayment.MATCH_Currency = CStr(myGrid.Rows(lCounter).Cells(lColMatchedCurrency).Value)
                            End If

                            'Set the matched invoice
                            lErrorLine = 50
                            ' An empty free-text cell leaves the payment's free text as it was.
                            If myGrid.Rows(lCounter).Cells(lColMatchedFreetext).Value <> "" Then
                                oPayment.MATCH_Freetext = CStr(myGrid.Rows(lCounter).Cells(lColMatchedFreetext).Value)
                            End If

                            ' A customer number takes precedence over a supplier number. Whichever
                            ' is used also becomes sMyClientNo for the lookup further down.
                            If Len(myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value) > 0 Then
                                oPayment.MATCH_InvoiceCustomerNo = CStr(myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value)
                                sMyClientNo = CStr(myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value)
                            Else
                                oPayment.MATCH_InvoiceVendorNo = CStr(myGrid.Rows(lCounter).Cells(lColMatchedSupplierNo).Value)
                                sMyClientNo = CStr(myGrid.Rows(lCounter).Cells(lColMatchedSupplierNo).Value)
                            End If

                            ' For a row whose customer number is NY_ORDRE, the MyField3 column
                            ' must be shown and row 1 must carry the ID. The value is read from
                            ' row 1 only and copied onto every such row through sSantCustomerID.
                            ' Either failure raises an error that ends the method in
                            ' MatchItem_Err.
                            If sSpecial = "EVDEMEX_FASE2" Then
                                ' check if the new CustomerNo is NY_ORDRE, if so, MyField3 must be filled
                                If myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value = "NY_ORDRE" Then
                                    If lColMatchedMyField3 > 0 Then
                                        ' we only need to perform this code once for each batch
                                        If Not bSantCustomerIDChecked Then
                                            ' will only check on first row
                                            If EmptyString(myGrid.Rows(1).Cells(lColMatchedMyField3).Value) And EmptyString(sSantCustomerID) Then
                                                Err.Raise(1934, "MatchItem", "Du må angi en Sant Kunde-ID når det skal opprettes en ny ordre.")
                                                bSantCustomerIDChecked = True
                                            Else
                                                ' save value for all lines
                                                sSantCustomerID = myGrid.Rows(1).Cells(lColMatchedMyField3).Value.trim
                                            End If
                                            oPayment.MATCH_MyField3 = sSantCustomerID
                                        End If
                                    Else
                                        Err.Raise(1934, "MatchItem", "Du må vise kolonnen Sant Kunde-ID for å kunne angi denne, når det skal opprettes en ny ordre.")
                                    End If
                                End If
                            End If

                            ' A client number is set only when the external-client cell is
                            ' non-empty.
                            If Len(myGrid.Rows(lCounter).Cells(lColMatchedExternalClientNo).Value) > 0 Then
                                oPayment.MATCH_ClientNo = CStr(myGrid.Rows(lCounter).Cells(lColMatchedExternalClientNo).Value)
                            End If

                            ' The invoice number is set on every row, even when it is empty, and
                            ' is kept in sMissingInvoice for the lookup.
                            oPayment.MATCH_InvoiceNumber = CStr(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value)
                            sMissingInvoice = CStr(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value)

                            ' An invoice number is accepted when it is exactly 8 characters long
                            ' or starts with GL: 12345678 and GL12 pass, while 1234567 raises an
                            ' error. The MatchID cell is then set to 999.
                            If sSpecial = "DRANONEX_INCOMING" Then
                                If Len(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value) <> 8 And VB.Left(CStr(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value), 2) <> "GL" Then
                                    Err.Raise(1, "Fakturanumer", "Feil lengde i fakturanummer, eller starter ikke med GL - " & myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value)
                                End If

                                myGrid.Rows(lCounter).Cells(lColMatchedMatchID).Value = "999"

                            End If

                            ' A payment allows only one exchange rate. The first non-empty rate is
                            ' kept in lMATCH_PaymentPreset, and a later row with a different rate
                            ' raises an error except for EVSAREL. Example: 10.5 and then 10.5
                            ' passes, but 10.5 and then 11 raises. A first rate of 0 leaves the
                            ' preset at 0, so the next rate counts as the first. The kept rate is
                            ' put on the payment only after a successful match.
                            lErrorLine = 60
                            If Not EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedExchangeRate).Value) Then
                                If lMATCH_PaymentPreset = 0 Then
                                    lMATCH_PaymentPreset = CDbl(Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedExchangeRate).Value)))
                                Else
                                    If lMATCH_PaymentPreset = CDbl(myGrid.Rows(lCounter).Cells(lColMatchedExchangeRate).Value) Then
                                    Else
                                        If sSpecial <> "EVSAREL" Then
                                            Err.Raise(1, "Validation error!", "Two exchangerates are entered," & vbCrLf & "you can't enter more than one per payment.")
                                        End If

                                    End If
                                End If
                            End If

                            ' A row without an invoice number must carry a ledger account, or an
                            ' error is raised before the row is staged further.
                            If sSpecial = "TELNOFEN" Then
                                If EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value) Then
                                    If EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedLedgerAccount).Value) Then
                                        Err.Raise(1, "Valideringsfeil", "Det må legges inn en målgruppe eller et fakturanummer på føringen." & vbCrLf & vbCrLf & "Vennligst korriger dette!")
                                    End If
                                End If

                            End If

                            sMissingAccount = CStr(myGrid.Rows(lCounter).Cells(lColMatchedLedgerAccount).Value)

                            ' A non-empty ledger account is enough to post the row. ZENRITIX also
                            ' requires exactly six hyphens, counted as the length lost when they
                            ' are removed: 1000-20-30-40-50-60-70 has six and passes. A wrong
                            ' account string only shows a message, so the row still goes on to the
                            ' lookup below.
                            If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedLedgerAccount).Value)) <> "" Then

                                If sSpecial = "ZENRITIX" Then
                                    ' The account string must contain 6 hyphens
                                    If Len(myGrid.Rows(lCounter).Cells(lColMatchedLedgerAccount).Value) - Len(Replace(CStr(myGrid.Rows(lCounter).Cells(lColMatchedLedgerAccount).Value), "-", "", , , CompareMethod.Text)) <> 6 Then

                                        MsgBox("Det er lagt inn feil kontostreng på hovedbokskontoen." & vbCrLf & vbCrLf & "Vennligst korriger dette!", MsgBoxStyle.Critical + MsgBoxStyle.OkCancel, "FEIL KONTOSTRENG!")
                                        bDoMatching = False
                                    Else
                                        oPayment.MATCH_InvoiceGLAccount = CStr(myGrid.Rows(lCounter).Cells(lColMatchedLedgerAccount).Value)
                                        bDoMatching = True
                                    End If
                                Else
                                    oPayment.MATCH_InvoiceGLAccount = CStr(myGrid.Rows(lCounter).Cells(lColMatchedLedgerAccount).Value)
                                    bDoMatching = True
                                End If

                            End If

                            ' A row without a MatchID takes its free text as MatchID; with
                            ' neither, an error is raised.
                            If sSpecial = "RENLABEX_FACTORING" Then
                                If EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedMatchID).Value) Then
                                    If EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedFreetext).Value) Then
                                        bDoMatching = False
                                        Err.Raise(2492, "MatchItem", "Du må angi en fritekst dersom du ikke fører mot faktura.")
                                    Else
                                        myGrid.Rows(lCounter).Cells(lColMatchedMatchID).Value = myGrid.Rows(lCounter).Cells(lColMatchedFreetext).Value
                                    End If
                                End If

                            End If

                            ' An empty MatchID falls back to the invoice number already set on the
                            ' payment.
                            If sSpecial = "TCG" Then
                                If Len(myGrid.Rows(lCounter).Cells(lColMatchedMatchID).Value) = 0 Then
                                    myGrid.Rows(lCounter).Cells(lColMatchedMatchID).Value = oPayment.MATCH_InvoiceNumber
                                End If
                            End If

                            ' ISWAP in MyField is enough to post the row. Otherwise an invoice
                            ' number is copied into the MatchID cell, then a ledger account is
                            ' accepted, and a row with none of these raises an error.
                            If sSpecial = "KN" Then

                                oPayment.MATCH_InvoiceNumber = CStr(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value)
                                sMissingInvoice = CStr(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value)

                                If myGrid.Rows(lCounter).Cells(lColMatchedMyField).Value = "ISWAP" Then
                                    bDoMatching = True
                                Else
                                    If Not EmptyString((oPayment.MATCH_InvoiceNumber)) Then
                                        bDoMatching = True
                                        myGrid.Rows(lCounter).Cells(lColMatchedMatchID).Value = oPayment.MATCH_InvoiceNumber
                                    Else
                                        If Not EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedLedgerAccount).Value) Then
                                            bDoMatching = True
                                        Else
                                            If sSpecial = "TELNOFEN" Or sSpecial = "NORSK_FENRATIA" Then
                                                Err.Raise(26262, "MatchItem", "Du må enten legge inn målgruppe eller rk_id på innbetalingen.")
                                            ElseIf sSpecial = "KN" Then
                                                Err.Raise(26262, "MatchItem", "Du må enten legge inn målgruppe eller ext_id på innbetalingen.")
                                            End If

                                        End If
                                    End If
                                End If
                            End If

                            ' Only rows whose MyField is M are checked, in this order: an invoice
                            ' number becomes the MatchID; otherwise a ledger account is enough;
                            ' otherwise an existing MatchID is copied into the invoice cell. A row
                            ' with none of these raises an error.
                            If sSpecial = "NORSK_FENRATIA" Then
                                If myGrid.Rows(lCounter).Cells(lColMatchedMyField).Value = "M" Then
                                    If Not EmptyString((oPayment.MATCH_InvoiceNumber)) Then
                                        myGrid.Rows(lCounter).Cells(lColMatchedMatchID).Value = oPayment.MATCH_InvoiceNumber
                                        oPayment.MATCH_InvoiceMatchID = oPayment.MATCH_InvoiceNumber
                                        bDoMatching = True
                                    Else
                                        If Not EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedLedgerAccount).Value) Then
                                            bDoMatching = True
                                        Else
                                            If Not EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedMatchID).Value) Then
                                                bDoMatching = True
                                                ' copy Målgruppe to Fakturanr
                                                myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value = myGrid.Rows(lCounter).Cells(lColMatchedMatchID).Value
                                            Else
                                                Err.Raise(26262, "MatchItem", "Du må legge inn målgruppe på innbetalingen.")
                                            End If
                                        End If
                                    End If

                                End If
                            End If

                            lErrorLine = 70
                            ' A MatchID, whether typed in or filled in by the rules above, is
                            ' enough to post the row, and so is an AKonto ID.
                            If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedMatchID).Value)) <> "" Then
                                oPayment.MATCH_InvoiceMatchID = CStr(myGrid.Rows(lCounter).Cells(lColMatchedMatchID).Value)
                                bDoMatching = True
                            End If

                            If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedAKontoID).Value)) <> "" Then
                                oPayment.MATCH_InvoiceAKontoID = CStr(myGrid.Rows(lCounter).Cells(lColMatchedAKontoID).Value)
                                bDoMatching = True
                            End If

                            ' The column index is only positive when the column exists in this
                            ' layout, so the name is read only then.
                            If lColMatchedARName > 0 Then
                                If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedARName).Value)) <> "" Then
                                    oPayment.MATCH_InvoiceERPName = CStr(myGrid.Rows(lCounter).Cells(lColMatchedARName).Value)
                                End If
                            End If

                            lErrorLine = 80
                            ' The pay code goes to MATCH_Extra1. When the role column is visible,
                            ' a role whose first two displayed characters are digits, together
                            ' with an invoice number, makes that invoice number the MatchID and
                            ' marks the row as a split-account posting.
                            If sSpecial = "EVDAREL" Then
                                If myGrid.Rows(lCounter).Cells(lColMatchedPayCode).Value <> "" Then
                                    oPayment.MATCH_Extra1 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedPayCode).Value)
                                End If

                                If myGrid.Rows(lCounter).Cells(lColMatchedRole).Visible Then

                                    bDoMatching_SplitAccounts = False
                                    If Len(myGrid.Rows(lCounter).Cells(lColMatchedRole).FormattedValue) > 1 Then
                                        ' Example: a role shown as 12 followed by text yields
                                        ' MyField 12, while a role starting with a letter leaves
                                        ' MyField unset.
                                        If vbIsNumeric(VB.Left(CStr(myGrid.Rows(lCounter).Cells(lColMatchedRole).FormattedValue), 2), "0123456789") Then
                                            oPayment.MATCH_MyField = VB.Left(CStr(myGrid.Rows(lCounter).Cells(lColMatchedRole).FormattedValue), 2)
                                            If Len(Trim(oPayment.MATCH_MyField)) = 2 Then
                                                If Len(Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value))) > 0 Then
                                                    oPayment.MATCH_InvoiceMatchID = CStr(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value)
                                                    bDoMatching = True
                                                    bDoMatching_SplitAccounts = True
                                                End If
                                            End If
                                        End If
                                    End If

                                    ' Only-save mode accepts the row as it is. Otherwise a row
                                    ' needs exactly one of a role posting or a ledger account.
                                    ' Neither raises an error naming the missing case number or
                                    ' role, and both together raise an error too.
                                    If bOnlySave Then
                                        bDoMatching = True
                                    Else
                                        If Not bDoMatching_SplitAccounts Then
                                            If EmptyString(sMissingAccount) Then
                                                If Len(Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value))) = 0 Then
                                                    Err.Raise(1000, "MatchItem", "Det er ikke angitt noe saksnummer på en av postene." & vbCrLf & "Skyldner: " & myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value & vbCrLf & vbCrLf & "Posten lar seg ikke avstemme.")
                                                Else
                                                    Err.Raise(1000, "MatchItem", "Det er ikke angitt noe gyldig rolle på en av postene." & vbCrLf & "Skyldner: " & myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value & vbCrLf & vbCrLf & "Posten lar seg ikke avstemme.")
                                                End If
                                            Else
                                                bDoMatching = True
                                            End If
                                        Else
                                            If Not EmptyString(sMissingAccount) Then
                                                Err.Raise(1000, "MatchItem", "Det er angitt både et saksnummer og en hovedbokspost på kontoen." & vbCrLf & "Skyldner: " & myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value & vbCrLf & vbCrLf & "Posten lar seg ikke avstemme.")
                                            Else
                                                bDoMatching = True
                                            End If

                                        End If
                                    End If
                                End If

                            Else
                                ' Role 00 means the invoice column holds a KID. 11 or 23
                                ' characters must pass IsModulus11 and 9 characters IsModulus10,
                                ' while 10 characters get a modulus-11 check digit appended and
                                ' become the invoice number. Any other length, including an empty
                                ' value, only shows a message.
                                If sSpecial = "GARTEVO" Then

                                    If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedRole).Value)) = "00" Then
                                        ' If Role (Trans type) = 00 then check KID

                                        If Len(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value) = 11 Then
                                            If IsModulus11(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value) Then
                                                'OK
                                                bDoMatching = True
                                            Else
                                                ' The message suggests a corrected KID built from
                                                ' all characters but the last, followed by a newly
                                                ' computed check digit.
                                                sTmp = AddCDV11digit(VB.Left(CStr(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value), 10))
                                                MsgBox("KID på rad " & Str(lCounter) & " med verdi " & myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value & " er ikke gyldig!" & vbCrLf & "Rett kontrollsiffer for inntastet KID er " & sTmp & ".", MsgBoxStyle.Exclamation, "Feil i KID")
                                                bDoMatching = False
                                            End If
                                        Else
                                            If Len(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value) = 10 Then
                                                ' The completed 11-character KID is written back to
                                                ' the grid and to the payment, so both show the same
                                                ' value.
                                                myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value = myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value & AddCDV11digit(CStr(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value))
                                                oPayment.MATCH_InvoiceNumber = CStr(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value)
                                                bDoMatching = True
                                            Else
                                                If Len(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value) = 23 Then
                                                    If IsModulus11(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value) Then
                                                        'OK
                                                        bDoMatching = True
                                                    Else
                                                        sTmp = AddCDV11digit(VB.Left(CStr(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value), 22))
                                                        MsgBox("KID på rad " & Str(lCounter) & " med verdi " & myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value & " er ikke gyldig!" & vbCrLf & "Rett kontrollsiffer for inntastet KID er " & sTmp & ".", MsgBoxStyle.Exclamation, "Feil i KID")
                                                        bDoMatching = False
                                                    End If
                                                Else
                                                    If Len(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value) = 9 Then
                                                        If IsModulus10(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value) Then
                                                            'OK
                                                            bDoMatching = True
                                                        Else
                                                            sTmp = AddCDV11digit(VB.Left(CStr(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value), 8))
                                                            MsgBox("KID på rad " & Str(lCounter) & " med verdi " & myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value & " er ikke gyldig!" & vbCrLf & "Rett kontrollsiffer for inntastet KID er " & sTmp & ".", MsgBoxStyle.Exclamation, "Feil i KID")
                                                            bDoMatching = False
                                                        End If
                                                    Else
                                                        If EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value) Then
                                                            MsgBox("Ingen KID angitt på rad " & Str(lCounter) & " for behandlingskode 00!", MsgBoxStyle.Exclamation, "Feil i KID")
                                                            bDoMatching = False
                                                        Else
                                                            MsgBox("Feil lengde på KID på rad " & Str(lCounter) & " med verdi " & myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value, MsgBoxStyle.Exclamation, "Feil i KID")
                                                            bDoMatching = False
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                        ' On success MyField takes the role and MatchID is set to
                                        ' 9. A failure raises an error with an empty description,
                                        ' which the handler keeps silent for GARTEVO because a
                                        ' message has already been shown.
                                        If bDoMatching Then
                                            oPayment.MATCH_MyField = CStr(myGrid.Rows(lCounter).Cells(lColMatchedRole).Value)
                                            oPayment.MATCH_InvoiceMatchID = "9"
                                        Else
                                            Err.Raise(1, "", "")
                                        End If
                                    Else
                                        ' For roles other than 00, an empty role or one that is
                                        ' not two characters long is accepted only with a ledger
                                        ' account. A two-character role needs an 11-character
                                        ' customer number that passes IsModulus11.
                                        If EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedRole).Value) Then
                                            If EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedLedgerAccount).Value) Then
                                                MsgBox("Ingen behandlingskode angitt på rad " & Str(lCounter), MsgBoxStyle.Critical, "Feil i KID")
                                                bDoMatching = False
                                            Else
                                                bDoMatching = True
                                            End If
                                            If Not bDoMatching Then
                                                Err.Raise(1, "", "")
                                            End If
                                        Else
                                            If Len(Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedRole).Value))) <> 2 Then
                                                ' Trans type = 2 pos
                                                If EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedLedgerAccount).Value) Then
                                                    MsgBox("Feil behandlingskode angitt på rad " & Str(lCounter), MsgBoxStyle.Critical, "Feil behandlingskode")
                                                    bDoMatching = False
                                                Else
                                                    bDoMatching = True
                                                End If
                                                If Not bDoMatching Then
                                                    Err.Raise(1, "", "")
                                                End If
                                            Else
                                                If Len(myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value) = 11 Then
                                                    If IsModulus11(myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value) Then
                                                        'OK
                                                        bDoMatching = True
                                                    Else
                                                        MsgBox("Angitt fødselsnummer på rad " & Str(lCounter) & " med verdi " & myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value & " er ikke gyldig!", MsgBoxStyle.Exclamation, "Feil i fødselsnummer")
                                                        bDoMatching = False
                                                    End If
                                                Else
                                                    If EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value) Then
                                                        MsgBox("Fødselsnummer er ikke angitt på rad " & Str(lCounter) & " for behandlingskode som krever dette!", MsgBoxStyle.Exclamation, "Feil i fødselsnummer")
                                                        bDoMatching = False
                                                    Else
                                                        MsgBox("Feil lengde på oppgitt fødselsnummer på rad " & Str(lCounter) & " med verdi " & myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value, MsgBoxStyle.Exclamation, "Feil i fødselsnummer")
                                                        bDoMatching = False
                                                    End If
                                                End If
                                                If bDoMatching Then
                                                    oPayment.MATCH_MyField = CStr(myGrid.Rows(lCounter).Cells(lColMatchedRole).Value)
                                                    oPayment.MATCH_InvoiceMatchID = "9"
                                                Else
                                                    Err.Raise(1, "", "")
                                                End If
                                            End If
                                        End If
                                    End If

                                    ' GARTEVO copies only the ten dimensions onto the payment, and
                                    ' only from non-empty cells.
                                    If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension1).Value)) <> "" Then
                                        oPayment.MATCH_Dim1 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension1).Value)
                                    End If
                                    If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension2).Value)) <> "" Then
                                        oPayment.MATCH_Dim2 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension2).Value)
                                    End If
                                    If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension3).Value)) <> "" Then
                                        oPayment.MATCH_Dim3 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension3).Value)
                                    End If
                                    If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension4).Value)) <> "" Then
                                        oPayment.MATCH_Dim4 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension4).Value)
                                    End If
                                    If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension5).Value)) <> "" Then
                                        oPayment.MATCH_Dim5 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension5).Value)
                                    End If
                                    If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension6).Value)) <> "" Then
                                        oPayment.MATCH_Dim6 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension6).Value)
                                    End If
                                    If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension7).Value)) <> "" Then
                                        oPayment.MATCH_Dim7 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension7).Value)
                                    End If
                                    If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension8).Value)) <> "" Then
                                        oPayment.MATCH_Dim8 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension8).Value)
                                    End If
                                    If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension9).Value)) <> "" Then
                                        oPayment.MATCH_Dim9 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension9).Value)
                                    End If
                                    If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension10).Value)) <> "" Then
                                        oPayment.MATCH_Dim10 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension10).Value)
                                    End If

                                Else
                                    ' This applies only to rows without a ledger account. The
                                    ' MyField cell is read as a check box and picks one of two
                                    ' MyField labels.
                                    If sSpecial = "AKTIV_KAPITAL" Then
                                        If EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedLedgerAccount).Value) Then
                                            If myGrid.Rows(lCounter).Cells(lColMatchedMyField).Value = True Then
                                                oPayment.MATCH_MyField = "AVDRAGSKID"
                                            Else
                                                oPayment.MATCH_MyField = "SAKSKID"
                                            End If
                                        End If
                                    Else
                                        ' A row with both debit and credit at 0 only shows a
                                        ' message. No error is raised, so bDoMatching stays False
                                        ' and the row goes on to the lookup.
                                        If sSpecial = "TORSATIA" Then
                                            ' In case both debit and credit are 0 then show warning
                                            If myGrid.Rows(lCounter).Cells(lColMatchedAmountDebit).Value = 0 Then
                                                If myGrid.Rows(lCounter).Cells(lColMatchedAmountCredit).Value = 0 Then
                                                    MsgBox("Det er ikke lov å foreta posteringer med beløp på null kroner. Rad: " & Str(lCounter), MsgBoxStyle.Exclamation, "FEIL I BELØP")
                                                    bDoMatching = False

                                                End If
                                            End If

                                        Else

                                            ' default
                                            If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedMyField).Value)) <> "" Then
                                                ' Only this default branch copies MyField, MyField2,
                                                ' MyField3, the ten dimensions and the back-payment
                                                ' account onto the payment; EVDAREL, AKTIV_KAPITAL
                                                ' and TORSATIA get none of them here. Empty cells
                                                ' leave the payment's values as they were.
                                                oPayment.MATCH_MyField = CStr(myGrid.Rows(lCounter).Cells(lColMatchedMyField).Value)
                                            End If
                                            If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedMyField2).Value)) <> "" Then
                                                oPayment.MATCH_MyField2 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedMyField2).Value)
                                            End If
                                            If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedMyField3).Value)) <> "" Then
                                                oPayment.MATCH_MyField3 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedMyField3).Value)
                                            End If

                                            If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension1).Value)) <> "" Then
                                                oPayment.MATCH_Dim1 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension1).Value)
                                            End If
                                            If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension2).Value)) <> "" Then
                                                oPayment.MATCH_Dim2 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension2).Value)
                                            End If
                                            If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension3).Value)) <> "" Then
                                                oPayment.MATCH_Dim3 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension3).Value)
                                            End If
                                            If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension4).Value)) <> "" Then
                                                oPayment.MATCH_Dim4 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension4).Value)
                                            End If
                                            If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension5).Value)) <> "" Then
                                                oPayment.MATCH_Dim5 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension5).Value)
                                            End If
                                            If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension6).Value)) <> "" Then
                                                oPayment.MATCH_Dim6 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension6).Value)
                                            End If
                                            If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension7).Value)) <> "" Then
                                                oPayment.MATCH_Dim7 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension7).Value)
                                            End If
                                            If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension8).Value)) <> "" Then
                                                oPayment.MATCH_Dim8 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension8).Value)
                                            End If
                                            If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension9).Value)) <> "" Then
                                                oPayment.MATCH_Dim9 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension9).Value)
                                            End If
                                            If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension10).Value)) <> "" Then
                                                oPayment.MATCH_Dim10 = CStr(myGrid.Rows(lCounter).Cells(lColMatchedDimension10).Value)
                                            End If

                                            If Trim(CStr(myGrid.Rows(lCounter).Cells(lColBackPaymentAccount).Value)) <> "" Then
                                                oPayment.MATCH_BackPaymentAccount = CStr(myGrid.Rows(lCounter).Cells(lColBackPaymentAccount).Value)
                                            End If
                                        End If

                                    End If
                                End If
                            End If

                            ' A P in the partly-matched column is passed on as the text TRUE.
                            lErrorLine = 90
                            If myGrid.Rows(lCounter).Cells(lColMatchedPartlyMatched).Value = "P" Then
                                oPayment.MATCH_PartlyPaid = "TRUE"
                            End If

                            ' A row with both a customer number and an invoice number gets the
                            ' trimmed invoice number as its MatchID, in the grid and on the
                            ' payment. The external client number does not change this outcome.
                            If sSpecial = "NFR" Then
                                If Not EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedExternalClientNo).Value) Then
                                    If Not EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value) Then
                                        If Not EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value) Then
                                            bDoMatching = True
                                            sTmp = Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value))
                                            ' Set the MatchID the same as the invoiceno
                                            myGrid.Rows(lCounter).Cells(lColMatchedMatchID).Value = sTmp
                                            oPayment.MATCH_InvoiceMatchID = sTmp
                                        End If
                                    End If
                                Else
                                    If Not EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value) Then
                                        If Not EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value) Then
                                            bDoMatching = True
                                            sTmp = Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value))
                                            ' Set the MatchID the same as the invoiceno
                                            myGrid.Rows(lCounter).Cells(lColMatchedMatchID).Value = sTmp
                                            oPayment.MATCH_InvoiceMatchID = sTmp
                                        End If
                                    End If

                                End If

                            End If

                            ' A row with neither an invoice number nor a ledger account raises an
                            ' error here.
                            If sSpecial = "TELNOFEN" Then
                                If EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value) Then
                                    If EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedLedgerAccount).Value) Then
                                        bDoMatching = False
                                        Err.Raise(2491, "MatchItem", "Du må angi målgruppe, fakturanummer eller en hovedbokskonto for å postere.")
                                    End If
                                End If
                            End If

                            ' This applies when a row has no customer or supplier number and the
                            ' AR-name column exists. A name is enough to post the row. Rows not
                            ' marked GL, DIFF or REG get the placeholder missing as customer
                            ' number and AKonto ID in the grid and on the payment, and sMyClientNo
                            ' changes with them.
                            If sSpecial = "XLEDGER" Then

                                If EmptyString(sMyClientNo) Then
                                    If lColMatchedARName > 0 Then
                                        If Trim(CStr(myGrid.Rows(lCounter).Cells(lColMatchedARName).Value)) <> "" Then
                                            bDoMatching = True
                                        End If
                                        If myGrid.Rows(lCounter).Cells(0).Value.ToString <> "GL" And myGrid.Rows(lCounter).Cells(0).Value.ToString <> "DIFF" And myGrid.Rows(lCounter).Cells(0).Value.ToString <> "REG" Then
                                            sMyClientNo = "missing"
                                            myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value = "missing"
                                            oPayment.MATCH_InvoiceCustomerNo = "missing"
                                            oPayment.MATCH_InvoiceAKontoID = "missing"

                                        End If
                                    End If

                                End If
                            End If

                            ' Every row is accepted; the checks above already raised errors for
                            ' invalid invoice numbers.
                            If sSpecial = "DRANONEX_INCOMING" Then
                                bDoMatching = True
                            End If

                            ' Rows that no rule made postable are looked up through
                            ' FindMatchingInfo, using the account, client number and invoice
                            ' number gathered above. GARTEVO is excluded because its own checks
                            ' have already accepted the row or raised an error.
                            If Not bDoMatching And sSpecial <> "GARTEVO" Then 'GARTEVO checks for role, not account.
                                lErrorLine = 100
                                ' bFoundInClient and iFoundColumn are reset for each row before
                                ' this call, so their values after it describe this row only.
                                sFoundValue = FindMatchingInfo(oClient, bFoundInClient, sMissingAccount, sMyClientNo, sMissingInvoice, iFoundColumn)

                                lErrorLine = 110
                                ' iFoundColumn tells what the lookup found: lColMatchedMatchID
                                ' an AKonto account made from the customer, lColMatchedAKontoID
                                ' the invoice as the MatchID; a ledger hit changes nothing.
                                If iFoundColumn > 0 Then
                                    Select Case iFoundColumn
                                        ' A ledger hit leaves the payment as it is; the Case Else
                                        ' branch ignores any other column.
                                        Case lColMatchedLedgerAccount

                                        Case lColMatchedMatchID
                                            oPayment.MATCH_InvoiceAKontoID = sFoundValue

                                        Case lColMatchedAKontoID
                                            myGrid.Rows(lCounter).Cells(lColMatchedMatchID).Value = sFoundValue
                                            oPayment.MATCH_InvoiceMatchID = sFoundValue

                                        Case Else

                                    End Select

                                End If
                            End If

                        End If

                    Next lCounter

                    ' The special mark is written only while the check box is enabled; a disabled
                    ' check box leaves SpecialMark unchanged.
                    If chkSpecialMark.Enabled Then
                        If chkSpecialMark.CheckState = System.Windows.Forms.CheckState.Checked Then
                            oPayment.SpecialMark = True
                        Else
                            oPayment.SpecialMark = False
                        End If
                    End If

                    lErrorLine = 120
                    ' The first three characters of the selected code, trimmed and in upper case,
                    ' go to ExtraD1.
                    If sSpecial = "QUANERIA" Then
                        oPayment.ExtraD1 = UCase(Trim(VB.Left(cmbGARTEVOSetCode.Text, 3)))
                    End If

                    ' Only-save mode asks before storing the rows. The question collects
                    ' LRS(60228) when debit minus credit is not zero and LRS(60229) when the form
                    ' was not opened from the ERP. A No answer stores nothing.
                    If bOnlySave Then
                        ' Read the amount from the screen
                        If Not IsEqualAmount(TotalDebit() - TotalCredit(), 0) Then
                            sTmp = LRS(60228) & vbCrLf 'Differansen er ikke null
                        End If
                        If Not bManMatchFromERP Then
                            sTmp = sTmp & LRS(60229) & vbCrLf & vbCrLf
                        End If

                        If Not EmptyString(sTmp) Then
                            sTmp = sTmp & LRS(60230)
                            bContinue = False
                            iAnswer = MsgBox(sTmp, MsgBoxStyle.YesNo + MsgBoxStyle.Question, LRS(60227))
                            If iAnswer = MsgBoxResult.Yes Then
                                bContinue = True
                            Else
                                bContinue = False
                            End If
                        Else
                            bContinue = True
                        End If

                        If bContinue Then
                            ' Every branch below leaves bSaveOK False in this mode, so the final
                            ' invoices are not updated and the loop ends through the bOnlySave
                            ' exit. Only failures are shown in lblError.
                            bSaveOK = oPayment.MATCH_SaveData
                            lErrorLine = 130
                            If bSaveOK Then
                                If oBabelFiles.MATCH_SavePayment Then
                                    bSaveOK = False
                                Else
                                    lblError.Text = oBabelFiles.MATCH_ErrorText
                                    bSaveOK = False
                                End If
                            Else
                                lblError.Text = oPayment.MATCH_ErrorText
                                MsgBox(oPayment.MATCH_ErrorText, MsgBoxStyle.Exclamation, "Feil i postering")
                                bSaveOK = False
                            End If
                        Else
                            'Do nothing
                        End If
                    Else
                        lErrorLine = 140
                        ' KEYSTONE decides again, by comparing currencies, whether to match on the
                        ' original amount, and it differs from the other case only in the last
                        ' argument passed to MATCH_OnInvoiceNo.
                        If sSpecial = "KEYSTONE" Then
                            If oPayment.MON_AccountCurrency = oPayment.MON_OriginallyPaidCurrency Then
                                oPayment.MATCH_UseoriginalAmountInMatching = False
                            Else
                                oPayment.MATCH_UseoriginalAmountInMatching = True
                            End If
                            bSaveOK = oPayment.MATCH_OnInvoiceNo(True, "", True, 0, True)
                        Else
                            ' PayCode 629 and MatchID 999 are set just before matching.
                            If sSpecial = "DRANONEX_INCOMING" Then
                                sTmp = ""
                                oPayment.PayCode = "629"
                                oPayment.MATCH_InvoiceMatchID = "999"
                            End If
                            bSaveOK = oPayment.MATCH_OnInvoiceNo(True, "", True, 0, False)
                        End If
                        lErrorLine = 150
                    End If

                    ' A non-empty sErrorString from QuaneRiaCreateAllocArray fails the save. The
                    ' returned allocation array is discarded straight away.
                    If bSaveOK And sSpecial = "QUANERIA" Then
                        ReDim aAllocationArray(4, 0)
                        ' When bValidatePaymentOK stays True while bSaveOK turns False, for
                        ' instance because of duplicates found below, the loop ends without the
                        ' difference dialog.
                        bValidatePaymentOK = True
                        sErrorString = ""
                        sPreferredClientNo = ""
                        aAllocationArray = QuaneRiaCreateAllocArray(oPayment, sErrorString, False, True, False, oERPDal, sSGValidateCurrencySQL, False, 0, sPreferredClientNo)

                        ReDim aAllocationArray(4, 0)
                        If Not EmptyString(sErrorString) Then
                            bSaveOK = False
                            bValidatePaymentOK = False
                            MsgBox(sErrorString, MsgBoxStyle.Exclamation, "FEIL I POSTERING")
                        End If

                        ' Check whether the same invoice is paid more than once on this payment
                        bOKToInsert = False

                        ' Duplicate check: a row whose external client, customer number and
                        ' invoice number equal an entry already in aPaidArray gets a note in
                        ' MyField2, so does the first row with those values, and the save fails.
                        ' When the fifth dash-separated part of MyField is 5040 or 5042, the row
                        ' is not flagged.
                        For lCounter = 1 To myGrid.RowCount - 3
                            If myGrid.Rows(lCounter).Cells(0).Value.ToString <> "GL" And myGrid.Rows(lCounter).Cells(0).Value.ToString <> "TOT" Then
                                ' MyField2 is cleared first, so notes from an earlier attempt do
                                ' not remain.
                                myGrid.Rows(lCounter).Cells(lColMatchedMyField2).Value = ""
                                bFound_Paid = True
                                For lPos_Paid = 0 To aPaidArray.GetUpperBound(1)
                                    If myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value = aPaidArray(2, lPos_Paid) Then
                                        If myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value = aPaidArray(1, lPos_Paid) Then
                                            If myGrid.Rows(lCounter).Cells(lColMatchedExternalClientNo).Value = aPaidArray(0, lPos_Paid) Then
                                                bFound_Paid = False
                                                If xDelim(myGrid.Rows(lCounter).Cells(lColMatchedMyField).Value, "-", 5) = CShort(5040).ToString Then
                                                Else

                                                    If xDelim(myGrid.Rows(lCounter).Cells(lColMatchedMyField).Value, "-", 5) = CShort(5042).ToString Then
                                                        ' Continue For moves on to the next entry of the
                                                        ' pool, not to the next grid row.
                                                        Continue For
                                                    End If
                                                    myGrid.Rows(lCounter).Cells(lColMatchedMyField2).Value = "Faktura er dobbeltbetalt"
                                                    myGrid.Rows(CInt(aPaidArray(3, lPos_Paid))).Cells(lColMatchedMyField2).Value = "Faktura er dobbeltbetalt"
                                                    bSaveOK = False

                                                End If
                                            End If
                                        End If
                                    End If
                                Next lPos_Paid

                                If bFound_Paid Then
                                    If EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value) Then
                                        'Just skip it, this is a DIFF-row
                                    Else
                                        'Add the invoice to the list
                                        lPos_Paid = aPaidArray.GetUpperBound(1)
                                        ' Slot 0 is filled first, and after that each new invoice
                                        ' grows the pool by one. Example: the first invoice goes
                                        ' to slot 0 and the second to slot 1.
                                        If lPos_Paid = 0 And Not bOKToInsert Then
                                            'No need to increase
                                        Else
                                            lPos_Paid = lPos_Paid + 1
                                            ReDim Preserve aPaidArray(3, lPos_Paid)
                                        End If
                                        bOKToInsert = True
                                        aPaidArray(0, lPos_Paid) = CStr(myGrid.Rows(lCounter).Cells(lColMatchedExternalClientNo).Value)
                                        aPaidArray(1, lPos_Paid) = CStr(myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value)
                                        aPaidArray(2, lPos_Paid) = CStr(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value)
                                        aPaidArray(3, lPos_Paid) = lCounter.ToString
                                    End If
                                End If

                                ' If sPreferredClientNo holds a value after the allocation call,
                                ' rows for that external client with a non-zero debit get a note
                                ' added to MyField2.
                                If Not EmptyString(sPreferredClientNo) Then
                                    If myGrid.Rows(lCounter).Cells(lColMatchedExternalClientNo).Value = sPreferredClientNo Then
                                        If myGrid.Rows(lCounter).Cells(lColMatchedAmountDebit).Value <> 0 Then
                                            myGrid.Rows(lCounter).Cells(lColMatchedMyField2).Value = myGrid.Rows(lCounter).Cells(lColMatchedMyField2).Value & "Sum for kunde er negativ."
                                        End If
                                    End If

                                End If
                            End If
                        Next lCounter
                        ' The pool shrinks back to one slot before this branch ends.
                        ReDim Preserve aPaidArray(3, 0)

                    ElseIf bSaveOK And sSpecial = "NORDEAFINANCE_MELNOVEL" Then
                        ' A failed validation shows its error text and fails the save, but the
                        ' payment stays matched.
                        If Not ValidateMiderelFinance_APTIC_Postings(oPayment, sErrorString, False, True, False) Then
                            MsgBox(sErrorString)
                            bSaveOK = False
                        End If

                    ElseIf bSaveOK And sSpecial = "GARDAVEX_MELNOVEL" Then
                        If Not ValidateGardavex_APTIC_Postings(oPayment, sErrorString, False, True, False) Then
                            MsgBox(sErrorString)
                            bSaveOK = False
                        End If

                    ElseIf bSaveOK And sSpecial = "CYVERIO" Then
                        ' A Yes answer to the partly-matched warning rejects the save. No keeps it
                        ' and sets lMatched_Height to -1.
                        If Not ValidateCyverioPartlyMatched(oPayment, sErrorString, False, True, False) Then
                            If MsgBox(sErrorString, MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Delavstemt faktura") = MsgBoxResult.Yes Then
                                bSaveOK = False
                            Else
                                lMatched_Height = -1
                            End If
                        End If

                    ElseIf bSaveOK And sSpecial = "SGF_EQ" Then
                        ' The connection in oDAL_DoubleMatch is created once and kept on the form
                        ' for later calls. A failed connect throws, which ends in the handler.
                        bOKToContinue = True
                        If oDAL_DoubleMatch Is Nothing Then
                            bOKToContinue = False
                        End If

                        If Not bOKToContinue Then
                            oDAL_DoubleMatch = New valdeNia.DAL
                            oDAL_DoubleMatch.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
                            If Not oDAL_DoubleMatch.ConnectToDB() Then
                                Throw New System.Exception(oDAL_DoubleMatch.ErrorMessage)
                            End If
                        End If

                        bOKToInsert = False

                        ' This duplicate check compares only the invoice number and the customer
                        ' number, and it writes its note into the free-text column of both rows.
                        For lCounter = 1 To myGrid.RowCount - 3
                            If myGrid.Rows(lCounter).Cells(0).Value.ToString <> "GL" And myGrid.Rows(lCounter).Cells(0).Value.ToString <> "TOT" Then
                                myGrid.Rows(lCounter).Cells(lColMatchedMyField2).Value = ""

                                If Not EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value) Then
                                    If Not EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value) Then
                                        bFound_Paid = True
                                        For lPos_Paid = 0 To aPaidArray.GetUpperBound(1)
                                            If myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value = aPaidArray(2, lPos_Paid) Then
                                                If myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value = aPaidArray(1, lPos_Paid) Then
                                                    bFound_Paid = False
                                                    myGrid.Rows(lCounter).Cells(lColMatchedFreetext).Value = "Fakturanr er dobbelt"
                                                    myGrid.Rows(CInt(aPaidArray(3, lPos_Paid))).Cells(lColMatchedFreetext).Value = "Fakturanr er dobbelt"
                                                    bSaveOK = False
                                                End If
                                            End If
                                        Next lPos_Paid

                                        If bFound_Paid Then
                                            If EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value) Then
                                                'Just skip it, this is a DIFF-row
                                            Else
                                                'Add the invoice to the list
                                                lPos_Paid = aPaidArray.GetUpperBound(1)
                                                If lPos_Paid = 0 And Not bOKToInsert Then
                                                    'No need to increase
                                                Else
                                                    lPos_Paid = lPos_Paid + 1
                                                    ReDim Preserve aPaidArray(3, lPos_Paid)
                                                End If
                                                bOKToInsert = True
                                                aPaidArray(1, lPos_Paid) = CStr(myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value)
                                                aPaidArray(2, lPos_Paid) = CStr(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value)
                                                aPaidArray(3, lPos_Paid) = lCounter.ToString
                                            End If
                                        End If
                                    End If
                                End If

                                'Check if the invoice is already matched in the database
                                If Not EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value) Then
                                    ' Looks for final invoices on payments with Match_Matched 3
                                    ' whose Match_ID equals this row's MatchID cell, with single
                                    ' quotes doubled so the value stays one SQL literal. Each hit
                                    ' writes the other payment's name and amount into the free
                                    ' text and fails the save. A failed query throws to the
                                    ' handler.
                                    sSQL = "SELECT P.MON_InvoiceAmount, P.E_Name From Payment P INNER JOIN Invoice I ON I.Company_ID = P.Company_ID AND I.BabelFile_ID = P.BabelFile_ID AND I.Batch_ID = P.Batch_ID AND I.Payment_ID = P.Payment_ID "
                                    sSQL = sSQL & "WHERE P.Company_ID = 1"
                                    sSQL = sSQL & " AND P.Match_Matched = 3" & " AND I.Match_Final = True" & " AND I.Match_ID = '" & Replace(CStr(myGrid.Rows(lCounter).Cells(lColMatchedMatchID).Value), "'", "''") & "'"

                                    oDAL_DoubleMatch.SQL = sSQL
                                    If oDAL_DoubleMatch.Reader_Execute(-1) Then
                                        Do While oDAL_DoubleMatch.Reader_ReadRecord
                                            bSaveOK = False
                                            myGrid.Rows(lCounter).Cells(lColMatchedFreetext).Value = "Faktura er krysset i annen betaling: " & oDAL_DoubleMatch.Reader_GetString("E_Name", True) & " - " & ConvertFromAmountToString(CDbl(oDAL_DoubleMatch.Reader_GetString("MON_InvoiceAmount", True)), " ", ",")
                                        Loop

                                    Else
                                        Throw New System.Exception(oDAL_DoubleMatch.ErrorMessage)
                                    End If
                                End If

                                ' A row with a customer number but no invoice number needs an
                                ' A-konto type in MyField.
                                If EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value) Then
                                    If Not EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value) Then
                                        ' No invoiceno but customerno
                                        If EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedMyField).Value) Then
                                            ' No A-Konto type
                                            myGrid.Rows(lCounter).Cells(lColMatchedFreetext).Value = "A-konto type må angis."
                                            bSaveOK = False
                                        End If
                                    End If
                                End If

                                ' No postings with amount zero
                                bOKToContinue = True
                                ' A row with both debit and credit at 0 is marked as a zero
                                ' posting and fails the save.
                                If myGrid.Rows(lCounter).Cells(lColMatchedAmountDebit).Value = 0 Then
                                    If myGrid.Rows(lCounter).Cells(lColMatchedAmountCredit).Value = 0 Then
                                        myGrid.Rows(lCounter).Cells(lColMatchedFreetext).Value = "Nullpostering."
                                        bSaveOK = False

                                    End If
                                End If
                            End If

                        Next lCounter
                        ReDim Preserve aPaidArray(3, 0)
                        ' One summary message points the user to the free-text notes written
                        ' above.
                        If bSaveOK = False Then
                            MsgBox("Det ble funnet posteringsfeil på innbetalingen, sjekk fritekstskolonne og poster om!")
                        End If

                    ElseIf bSaveOK And sSpecial = "SERGELNORGE" Then
                        ' Check that only one creditor is charged
                        If TreatDorvatra.Zaltevo_CheckMatching(oPayment) Then
                            'OK
                        Else
                            ' Matching against more than one creditor is allowed only if the user
                            ' answers Yes.
                            Beep()

                            iAnswer = MsgBox("Innbetalingen er postert mot minst to forskjellige kreditorer." & vbCrLf & "Ønsker du allikevel å postere innbetalingen?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, LRS(19720))
                            If iAnswer = MsgBoxResult.Yes Then
                            Else
                                bSaveOK = False
                            End If

                        End If

                    ElseIf bSaveOK And sSpecial = "VISMA_COLLECTORS" Then
                        ' A payment that fails Validate_GalriNoPostingPayment is unmatched and
                        ' saved in that state. bValidatePaymentOK False then sends the loop to the
                        ' difference path unless this is only-save mode.
                        bValidatePaymentOK = True
                        'If not valid, reset the match
                        If Not Validate_GalriNoPostingPayment(oPayment, False, False) Then
                            bSaveOK = False
                            bValidatePaymentOK = False
                            oPayment.MATCH_Undo()
                            oBabelFiles.MATCH_SavePayment()
                        End If

                    ElseIf bSaveOK And sSpecial = "ALRETIX_D365" Then
                        ' Every non-empty invoice number must be at least 4 characters long: 1234
                        ' passes and 123 fails. Each short number shows a message, undoes the
                        ' match and saves the payment.
                        For lCounter = 1 To myGrid.RowCount - 3
                            'The invoice number must have at least 4 digits
                            If Not EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value) Then
                                If myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value.length < 4 Then
                                    MsgBox("Angitt fakturanummer, " & myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value & ", er for kort." & vbCrLf & "Vennligst legg inn korrekt fakturanummer", MsgBoxStyle.Information, "Feil Fakturanummer.")
                                    bSaveOK = False
                                    oPayment.MATCH_Undo()
                                    oBabelFiles.MATCH_SavePayment()
                                End If
                            End If

                        Next lCounter
                    End If

                    ' The second ReDim discards what ValidateCreditnotes returned, so only
                    ' sErrorString is used. An error text undoes the match and saves the payment
                    ' unmatched.
                    If bSaveOK And sSpecial = "GARDAVEX_OP" Then
                        ReDim aAllocationArray(4, 0)
                        bValidatePaymentOK = True
                        sErrorString = Nothing
                        aAllocationArray = ValidateCreditnotes(oPayment, sErrorString, False, True, False, False, 0)

                        ReDim aAllocationArray(4, 0)
                        If Not EmptyString(sErrorString) Then
                            bSaveOK = False
                            bValidatePaymentOK = False
                            MsgBox(sErrorString, MsgBoxStyle.Exclamation, "FEIL I POSTERING")
                            oPayment.MATCH_Undo()
                            oBabelFiles.MATCH_SavePayment()
                        End If
                    End If

                    ' A failed TreatVelvirelGLPostings returns its message in sTmp, which is shown
                    ' before the match is undone and the payment is saved.
                    If bSaveOK And sSpecial = "VELVIREL" Then
                        sTmp = ""
                        If TreatVelvirelGLPostings(oPayment, False, sTmp) Then

                        Else
                            bSaveOK = False
                            MsgBox(sTmp, MsgBoxStyle.Exclamation, "FEIL I POSTERING")
                            oPayment.MATCH_Undo()
                            oBabelFiles.MATCH_SavePayment()
                        End If
                    End If

                    ' A payment that fails Galrator_CheckNegativeAmounts is unmatched and saved in
                    ' that state.
                    If bSaveOK And sSpecial = "GALRATOR" Then
                        If Not Galrator_CheckNegativeAmounts(oPayment) Then
                            bSaveOK = False
                            MsgBox("Man kan ikke postere negative beløp mot VILE/BOSF.", MsgBoxStyle.Exclamation, "FEIL I POSTERING")
                            oPayment.MATCH_Undo()
                            oBabelFiles.MATCH_SavePayment()
                        End If
                    End If

                    ' A payment that fails Matched_CheckNegativeAmounts is unmatched and saved in
                    ' that state.
                    If bSaveOK And sSpecial = "GARDAVEX_AF" Then
                        If Not Matched_CheckNegativeAmounts(oPayment) Then
                            bSaveOK = False
                            MsgBox(LRS(15606), MsgBoxStyle.Information, LRS(15607))
                            oPayment.MATCH_Undo()
                            oBabelFiles.MATCH_SavePayment()
                        End If
                    End If

                    ' Each successful manual match adds a line built from LRS(60212) and the
                    ' Windows user name, so earlier entries are kept.
                    If bSaveOK Then
                        If EmptyString((oPayment.MATCH_HowMatched)) Then
                            oPayment.MATCH_HowMatched = LRS(60212, Environ("Username"))
                        Else
                            oPayment.MATCH_HowMatched = oPayment.MATCH_HowMatched & vbCrLf & LRS(60212, Environ("Username"))
                        End If

                        lErrorLine = 160
                        ' The exchange rate collected from the rows is put on the payment only if
                        ' one was entered.
                        If Not lMATCH_PaymentPreset = 0 Then
                            oPayment.MON_LocalExchRate = lMATCH_PaymentPreset
                            oPayment.MON_LocalExchRateSet = True
                        End If

                        lErrorLine = 170

                    Else
                        ' Outside only-save mode a failed match raises the payment's error text,
                        ' which ends in the handler. XLEDGER with bDoMatching set never raises
                        ' here, and an empty error text raises nothing.
                        If Not bOnlySave Then
                            If sSpecial = "XLEDGER" And bDoMatching Then
                            Else
                                If Len(oPayment.MATCH_ErrorText) > 0 Then
                                    Err.Raise(1, , oPayment.MATCH_ErrorText)
                                End If

                            End If
                        End If
                    End If

                    lErrorLine = 200
                    ' The staged MATCH_ values are cleared after every attempt, whatever its
                    ' outcome.
                    oPayment.MATCH_Reset()
                    lErrorLine = 210

                    If bSaveOK = True Then

                        bJumpToNext = True

                        lErrorLine = 220

                        ' At least one is subtracted from lTotalNoOfPayments below, even when the
                        ' payment had no final invoice before.
                        If lOldNoOfPayments = 0 Then
                            lOldNoOfPayments = 1
                        End If

                        lErrorLine = 230

                        ' Pairs the n-th final invoice with array slot n, which was filled from
                        ' grid row n. The writeback therefore relies on the final invoices
                        ' following the grid order from row 1. A non-empty back-payment account
                        ' also sets BackPayment.
                        lCounter = 0
                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.MATCH_Final Then
                                lCounter = lCounter + 1
                                oInvoice.MON_CurrencyAmount = aInvoiceAmountArray(0, lCounter)
                                oInvoice.MON_Currency = aInvoiceAmountArray(1, lCounter)
                                oInvoice.Dim1 = aInvoiceDimensions(1, lCounter)
                                oInvoice.Dim2 = aInvoiceDimensions(2, lCounter)
                                oInvoice.Dim3 = aInvoiceDimensions(3, lCounter)
                                oInvoice.Dim4 = aInvoiceDimensions(4, lCounter)
                                oInvoice.Dim5 = aInvoiceDimensions(5, lCounter)
                                oInvoice.Dim6 = aInvoiceDimensions(6, lCounter)
                                oInvoice.Dim7 = aInvoiceDimensions(7, lCounter)
                                oInvoice.Dim8 = aInvoiceDimensions(8, lCounter)
                                oInvoice.Dim9 = aInvoiceDimensions(9, lCounter)
                                oInvoice.Dim10 = aInvoiceDimensions(10, lCounter)

                                oInvoice.MyField2 = aInvoiceMyFieldArray(2, lCounter)
                                oInvoice.MyField3 = aInvoiceMyFieldArray(3, lCounter)
                                oInvoice.BackPaymentAccount = aInvoiceBackPaymentAccount(0, lCounter)
                                If Not EmptyString(oInvoice.BackPaymentAccount) Then
                                    oInvoice.BackPayment = True
                                End If

                            End If
                        Next oInvoice

                        ' The amounts, dimensions and fields written above are stored only if this
                        ' save succeeds.
                        If oBabelFiles.MATCH_SavePayment = True Then

                            ' The BabelFiles are copied to the archive database and committed. A
                            ' failed copy only shows a message, and the match stays saved.
                            If sSpecial = "ODIN" Then
                                If bUseArchive Then
                                    bArchiveOK = False
                                    bArchiveOK = oArchive.CopyDataToArchiveDB(oBabelFiles, False, False, False, "")
                                    oArchive.CommitCopiedDataToArchiveDB(False)
                                    If Not bArchiveOK Then
                                        MsgBox("En feil oppstod under oppdatering av arkivdatabasen. Riktig status på betaling ble ikke oppdatert.", MsgBoxStyle.Exclamation, "Feil i arkivdatabase.")
                                    End If
                                End If
                            End If

                            lErrorLine = 240
                            ' The old counts are replaced by the new ones. Example: before, 2
                            ' final and 1 matched; after, 3 final and 3 matched.
                            ' lTotalNoOfPayments then grows by 1 and lNoOfMatched by 2.
                            lTotalNoOfPayments = lTotalNoOfPayments - lOldNoOfPayments
                            lNoOfMatched = lNoOfMatched - lOldNoOfMatched
                            For Each oInvoice In oPayment.Invoices
                                If oInvoice.MATCH_Final Then
                                    lTotalNoOfPayments = lTotalNoOfPayments + 1
                                    If oInvoice.MATCH_Matched Then
                                        lNoOfMatched = lNoOfMatched + 1
                                    End If
                                    ' Each final invoice is forced to matched on invoice with
                                    ' MATCH_ID 99999.
                                    If sSpecial = "DRANONEX_INCOMING" Then
                                        oInvoice.MATCH_ID = "99999"
                                        oInvoice.MATCH_Matched = True
                                        oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice
                                        oInvoice.InvoiceNo = CStr(myGrid.Rows(lCounter).Cells(lColMatchedInvoice).Value)
                                    End If
                                End If
                            Next oInvoice

                            lErrorLine = 250
                            ' The payment is finished in the UI: both grids are disabled, the
                            ' matched grid is emptied and the search buttons are turned off. Free
                            ' search buttons are disabled only when they are visible.
                            gridERP.Enabled = False
                            gridMatched.Rows.Clear()
                            gridMatched.Enabled = False
                            lblMatchedHeading.ForeColor = System.Drawing.ColorTranslator.FromOle(&H1599FE)
                            lblMatchedHeading.Text = LRS(60094)
                            lErrorLine = 260
                            ShowProgressInHeading()
                            ToolbarMatchManual.Items.Item(6).Enabled = False
                            ToolbarMatchManual.Items.Item(BtnFindAmount).Enabled = False
                            ToolbarMatchManual.Items.Item(BtnFindAccount).Enabled = False
                            ToolbarMatchManual.Items.Item(BtnFindInvoice).Enabled = False
                            If ToolbarMatchManual.Items.Item(BtnSeekFree1).Visible Then ToolbarMatchManual.Items.Item(BtnSeekFree1).Enabled = False
                            If ToolbarMatchManual.Items.Item(BtnSeekFree2).Visible Then ToolbarMatchManual.Items.Item(BtnSeekFree2).Enabled = False
                            If ToolbarMatchManual.Items.Item(BtnSeekFree3).Visible Then ToolbarMatchManual.Items.Item(BtnSeekFree3).Enabled = False
                            If ToolbarMatchManual.Items.Item(BtnSeekFree4).Visible Then ToolbarMatchManual.Items.Item(BtnSeekFree4).Enabled = False
                            If ToolbarMatchManual.Items.Item(BtnSeekFree5).Visible Then ToolbarMatchManual.Items.Item(BtnSeekFree5).Enabled = False
                            If ToolbarMatchManual.Items.Item(BtnSeekFree6).Visible Then ToolbarMatchManual.Items.Item(BtnSeekFree6).Enabled = False
                            If ToolbarMatchManual.Items.Item(BtnSeekFree7).Visible Then ToolbarMatchManual.Items.Item(BtnSeekFree7).Enabled = False

                            lErrorLine = 270
                            Call UpdateProgress()

                            ' Remembers the indexes of the payment just matched, taken from the
                            ' same path used by the lock check.
                            If Not oBabelFiles.Item(1) Is Nothing Then
                                lLastMatchedBabelIndex = oBabelFiles.Item(1).Index
                                lLastMatchedBatchIndex = oBabelFiles.Item(1).Batches.Item(1).Index
                                lLastMatchedPaymentIndex = oBabelFiles.Item(1).Batches.Item(1).Payments.Item(1).Index
                            End If
                        Else
                            ' When the save fails, its error text is shown in the label and in a
                            ' message box, and bSaveOK turns False.
                            lblError.Text = oBabelFiles.MATCH_ErrorText
                            MsgBox(oBabelFiles.MATCH_ErrorText, MsgBoxStyle.Exclamation, "Feil i lagring")
                            bSaveOK = False
                        End If

                        Exit Do

                    Else

                        ' Only a failed match outside only-save mode, and one that no validation
                        ' has already handled, reaches the difference handling.
                        If bOnlySave Or bValidatePaymentOK Then
                            Exit Do
                        Else
                            lErrorLine = 280

                            'Reset Matched info on the payment
                            bDoMatching_SplitAccounts = oPayment.MATCH_Reset

                            'Get totals from grids and check if there is a diff
                            dDiffAmount = Math.Round(TotalDebit() - TotalCredit(), 2)

                            ' dDiffAmount is total debit minus total credit, rounded to 2
                            ' decimals. A zero difference only shows LRS(60430) and ends the loop.
                            If Not IsEqualAmount(dDiffAmount, 0) Then

                                lErrorLine = 290
                                ' Builds the distinct customer keys offered by the dialog. With
                                ' the external-client column visible the key is the external
                                ' client, then an ampersand, then the customer number, with
                                ' MyField appended for QUANERIA; for example C1 and 1001 give C1 &
                                ' 1001. Fewer than 4 grid rows give a single empty key.
                                If gridMatched.RowCount < 4 Then
                                    ReDim aUniqueCustomerNo(0)
                                    aUniqueCustomerNo(0) = ""
                                Else

                                    lErrorLine = 300
                                    For lCounter = 1 To gridMatched.RowCount - 3
                                        If lCounter = 1 Then
                                            If bColMatchedExternalClientNoVisible Then
                                                sTmpKID = CStr(myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value)
                                                If Not EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedExternalClientNo).Value) Then
                                                    sTmpKID = myGrid.Rows(lCounter).Cells(lColMatchedExternalClientNo).Value & " & " & sTmpKID
                                                End If
                                                If sSpecial = "QUANERIA" Then
                                                    sTmpKID = sTmpKID & " & " & myGrid.Rows(lCounter).Cells(lColMatchedMyField).Value
                                                End If
                                            Else
                                                sTmpKID = CStr(myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value)
                                            End If
                                            ReDim aUniqueCustomerNo(0)
                                            aUniqueCustomerNo(0) = sTmpKID
                                        Else
                                            If bColMatchedExternalClientNoVisible Then
                                                sTmpKID = CStr(myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value)
                                                If Not EmptyString(myGrid.Rows(lCounter).Cells(lColMatchedExternalClientNo).Value) Then
                                                    sTmpKID = myGrid.Rows(lCounter).Cells(lColMatchedExternalClientNo).Value & " & " & sTmpKID
                                                End If
                                                If sSpecial = "QUANERIA" Then
                                                    sTmpKID = sTmpKID & " & " & myGrid.Rows(lCounter).Cells(lColMatchedMyField).Value
                                                End If
                                            Else
                                                sTmpKID = CStr(myGrid.Rows(lCounter).Cells(lColMatchedCustomerNo).Value)
                                            End If
                                            ' A linear search keeps only the first occurrence of
                                            ' each key, in grid order.
                                            For iColCounter = 0 To UBound(aUniqueCustomerNo)
                                                bFound = False
                                                If aUniqueCustomerNo(iColCounter) = sTmpKID Then
                                                    bFound = True
                                                    Exit For
                                                End If
                                            Next iColCounter
                                            If Not bFound Then
                                                ' add this new item
                                                ReDim Preserve aUniqueCustomerNo(UBound(aUniqueCustomerNo) + 1)
                                                aUniqueCustomerNo(UBound(aUniqueCustomerNo)) = sTmpKID
                                            End If

                                        End If
                                    Next lCounter
                                End If

                                lErrorLine = 310

                                ' The dialog receives the quick posting accounts, the customer
                                ' keys and the rest amount before ShowDialog. Its Action, Account,
                                ' AccountType and SpreadText values are read after it closes.
                                frmMATCH_DiffNew.QuickPostingAccounts(aQuickPostingAccounts)
                                frmMATCH_DiffNew.Customers(aUniqueCustomerNo)
                                frmMATCH_DiffNew.RestAmount(dDiffAmount)

                                frmMATCH_DiffNew.ShowDialog(Me)

                                lErrorLine = 320
                                bJumpToNext = False

                                ' Actions 0 and 1 end the loop without changing the grid. Actions
                                ' 2 to 4 insert a DIFF row that carries the difference.
                                Select Case frmMATCH_DiffNew.Action()

                                    Case 0 'Cancel
                                        Exit Do

                                    Case 1 'Mark as total
                                        Exit Do

                                    Case 2 'Mark as diff
                                        lErrorLine = 330
                                        'Insert a line for the Diff
                                        sprMatched_Melt()
                                        ' Inserting at RowCount - 2 puts the DIFF row just above
                                        ' the total and empty rows, so after the insert it sits at
                                        ' RowCount - 3. Example: with 6 rows the insert is at 4,
                                        ' there are then 7 rows, and 7 - 3 = 4. sprMatched_Melt
                                        ' and sprMatched_Freeze enclose the insert.
                                        myGrid.Rows.Insert(myGrid.RowCount - 2, 1)
                                        myGrid.Rows(myGrid.RowCount - 3).Cells(0).Value = "DIFF"
                                        sprMatched_Freeze()

                                        ' A negative difference becomes a debit and a positive one
                                        ' a credit of the same size, which brings debit minus
                                        ' credit to zero. Example: debit 100 and credit 150 give
                                        ' -50, so the DIFF row gets a debit of 50 with two
                                        ' decimals.
                                        If dDiffAmount < 0 Then
                                            myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedAmountDebit).Value = VB6.Format((dDiffAmount * -1), "##,##0.00")
                                        Else
                                            myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedAmountCredit).Value = VB6.Format(dDiffAmount, "##,##0.00")
                                        End If

                                        ' The DIFF row takes the originally paid currency when
                                        ' matching on original amounts, and the invoice currency
                                        ' otherwise.
                                        If bUseOriginalAmount Then
                                            myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedCurrency).Value = oPayment.MON_OriginallyPaidCurrency
                                        Else
                                            myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedCurrency).Value = oPayment.MON_InvoiceCurrency
                                        End If

                                        sTmp = CStr(frmMATCH_DiffNew.Account())

                                        ' An account with a slash after its first character is
                                        ' split on slashes. With QUANERIA as the first part, part
                                        ' 4 becomes AKonto ID and customer number, part 2 the
                                        ' external client, and MyField is built as
                                        ' part3-part4-part5-888888. Otherwise parts 2 to 11 fill
                                        ' dimensions 1 to 10. Example: 3000/10/20 sets dimension 1
                                        ' to 10 and dimension 2 to 20.
                                        If sTmp.IndexOf("/") > 0 Then
                                            If xDelim(sTmp, "/", 1).ToUpper.Trim = "QUANERIA" Then
                                                myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedAKontoID).Value = xDelim(sTmp, "/", 4)
                                                myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedExternalClientNo).Value = xDelim(sTmp, "/", 2)
                                                myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedMyField).Value = xDelim(sTmp, "/", 3) & "-" & xDelim(sTmp, "/", 4) & "-" & xDelim(sTmp, "/", 5) & "-888888"
                                                myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedCustomerNo).Value = xDelim(sTmp, "/", 4)

                                            Else
                                                myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedDimension1).Value = xDelim(sTmp, "/", 2)
                                                myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedDimension2).Value = xDelim(sTmp, "/", 3)
                                                myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedDimension3).Value = xDelim(sTmp, "/", 4)
                                                myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedDimension4).Value = xDelim(sTmp, "/", 5)
                                                myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedDimension5).Value = xDelim(sTmp, "/", 6)
                                                myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedDimension6).Value = xDelim(sTmp, "/", 7)
                                                myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedDimension7).Value = xDelim(sTmp, "/", 8)
                                                myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedDimension8).Value = xDelim(sTmp, "/", 9)
                                                myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedDimension9).Value = xDelim(sTmp, "/", 10)
                                                myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedDimension10).Value = xDelim(sTmp, "/", 11)
                                            End If
                                        End If

                                        ' Any other account type makes the first part the customer
                                        ' number and the whole account string the AKonto ID,
                                        ' unless the first part is QUANERIA.
                                        If Val(frmMATCH_DiffNew.AccountType()) = 2 Then ' Hovedbokskonto
                                            myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedLedgerAccount).Value = xDelim(sTmp, "/", 1)
                                        ElseIf Val(frmMATCH_DiffNew.AccountType()) = 6 Then ' Leverandør
                                            myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedSupplierNo).Value = xDelim(sTmp, "/", 1)
                                        Else
                                            If xDelim(sTmp, "/", 1).ToUpper.Trim = "QUANERIA" Then
                                                'Do nothing
                                            Else
                                                myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedCustomerNo).Value = xDelim(sTmp, "/", 1)
                                                myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedAKontoID).Value = frmMATCH_DiffNew.Account()
                                            End If

                                        End If

                                        ' The dialog's text goes through ReplaceTextString with
                                        ' the current batch and payment before it becomes the DIFF
                                        ' row's free text.
                                        myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedFreetext).Value = ReplaceTextString(CStr(frmMATCH_DiffNew.SpreadText()), oBatch, oPayment)

                                        lErrorLine = 340
                                    Case 3 'Mark as interest
                                        'Insert a line for the Diff
                                        sprMatched_Melt()

                                        myGrid.Rows.Insert(myGrid.RowCount - 2, 1)
                                        myGrid.Rows(myGrid.RowCount - 3).Cells(0).Value = "DIFF"
                                        sprMatched_Freeze()

                                        lErrorLine = 350
                                        ' Interest uses sObservationAccount: types 1 and 3 set it
                                        ' as customer number and AKonto ID, and type 2, further
                                        ' down, as ledger account.
                                        If sObservationType = 3 Or sObservationType = 1 Then
                                            myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedCustomerNo).Value = sObservationAccount
                                            myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedAKontoID).Value = sObservationAccount

                                        End If

                                        If dDiffAmount < 0 Then
                                            myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedAmountDebit).Value = VB6.Format((dDiffAmount * -1), "##,##0.00")
                                        Else
                                            myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedAmountCredit).Value = VB6.Format(dDiffAmount, "##,##0.00")
                                        End If

                                        If bUseOriginalAmount Then
                                            myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedCurrency).Value = oPayment.MON_OriginallyPaidCurrency
                                        Else
                                            myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedCurrency).Value = oPayment.MON_InvoiceCurrency
                                        End If

                                        myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedFreetext).Value = ReplaceTextString(CStr(frmMATCH_DiffNew.SpreadText()), oBatch, oPayment)
                                        If sObservationType = 2 Then
                                            myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedLedgerAccount).Value = sObservationAccount
                                        End If

                                        ' For TELNOFEN the payment's ExtraD3, if present, becomes
                                        ' the invoice number on the interest row.
                                        If sSpecial = "TELNOFEN" Then
                                            If Not EmptyString(oPayment.ExtraD3) Then
                                                myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedInvoice).Value = oPayment.ExtraD3.Trim
                                            End If
                                        End If

                                        lErrorLine = 360

                                    Case 4 'Mark as foreign exchange posting
                                        'Insert a line for the Diff
                                        sprMatched_Melt()

                                        myGrid.Rows.Insert(myGrid.RowCount - 2, 1)
                                        myGrid.Rows(myGrid.RowCount - 3).Cells(0).Value = "DIFF"
                                        sprMatched_Freeze()

                                        lErrorLine = 370

                                        ' An account such as C1 & 1001 is split on the ampersand:
                                        ' C1 goes to the external client, 1001 to customer number
                                        ' and AKonto ID, and a third part to MyField for QUANERIA.
                                        ' Any other account fills customer number and AKonto ID
                                        ' whole.
                                        If bColMatchedExternalClientNoVisible Then
                                            If InStr(1, CStr(frmMATCH_DiffNew.Account()), " & ", CompareMethod.Text) > 0 Then
                                                myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedExternalClientNo).Value = Trim(xDelim(CStr(frmMATCH_DiffNew.Account()), "&", 1))
                                                myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedCustomerNo).Value = Trim(xDelim(CStr(frmMATCH_DiffNew.Account()), "&", 2))
                                                myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedAKontoID).Value = Trim(xDelim(CStr(frmMATCH_DiffNew.Account()), "&", 2))
                                                If sSpecial = "QUANERIA" Then
                                                    myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedMyField).Value = Trim(xDelim(CStr(frmMATCH_DiffNew.Account()), "&", 3))
                                                End If
                                            Else
                                                myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedCustomerNo).Value = frmMATCH_DiffNew.Account()
                                                myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedAKontoID).Value = frmMATCH_DiffNew.Account()
                                            End If
                                        Else
                                            myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedCustomerNo).Value = frmMATCH_DiffNew.Account()
                                            myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedAKontoID).Value = frmMATCH_DiffNew.Account()
                                        End If

                                        If dDiffAmount < 0 Then
                                            myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedAmountDebit).Value = VB6.Format((dDiffAmount * -1), "##,##0.00")
                                        Else
                                            myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedAmountCredit).Value = VB6.Format(dDiffAmount, "##,##0.00")
                                        End If

                                        If bUseOriginalAmount Then
                                            myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedCurrency).Value = oPayment.MON_OriginallyPaidCurrency
                                        Else
                                            myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedCurrency).Value = oPayment.MON_InvoiceCurrency
                                        End If

                                        ' The currency-adjustment row always gets the fixed text
                                        ' LRS(60143) rather than the dialog's text.
                                        myGrid.Rows(myGrid.RowCount - 3).Cells(lColMatchedFreetext).Value = LRS(60143) 'Valutareguleringer

                                        lErrorLine = 380

                                End Select

                                ' The dialog is closed, the total line is recomputed to include
                                ' the DIFF row, and focus returns to the matched grid.
                                frmMATCH_DiffNew.Close()
                                sprMatchedUpdateTotalLine()
                                Me.Focus()
                                gridMatched.Focus()
                                lErrorLine = 390
                                If Not (bJumpToNext And frmMATCH_DiffNew.Action() > 0) Then
                                    Exit Do
                                End If
                            Else
                                lblError.Text = LRS(60430) 'Differansen er null
                                Exit Do
                            End If

                        End If

                    End If

                Loop

                myGrid = Nothing

                ' Before NextItem, lRealInvoiceCounter is set to the payment's invoice count. If
                ' NextItem(True) returns False, the counter is lowered by one when it is above 1.
                If bSaveOK Then
                    lErrorLine = 400
                    If bJumpToNext Then
                        lErrorLine = 410
                        lRealInvoiceCounter = oPayment.Invoices.Count
                        If NextItem(True) Then
                        Else
                            lErrorLine = 420
                            If lRealInvoiceCounter > 1 Then
                                lRealInvoiceCounter = lRealInvoiceCounter - 1
                            End If
                        End If
                        lErrorLine = 430
                    Else
                        ' All invoices on the active payment are closed
                        bActivePaymentIsMatched = True
                    End If

                    lErrorLine = 440

                    'Set focus inside grid
                    If bNoERPConnection Then
                        ' Without an ERP connection focus goes back into the matched grid;
                        ' otherwise it goes to the invoice search box on the toolbar.
                        Call SetFocusInsprMatched()
                    Else
                        Call ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Select()
                    End If
                    lErrorLine = 450
                End If

            End If

        Else
            MsgBox(LRS(60183), MsgBoxStyle.Information, "MatchItem")
        End If

        lErrorLine = 460

        ' The return value is set here and is not affected by the sort that follows.
        MatchItem = bAMATCH_Matched

        ' After any QUANERIA attempt, a note in MyField2 on a row triggers a descending sort of
        ' the visible grid by MyField2, then external client, then customer number, using
        ' gridMatchedSort.
        If sSpecial = "QUANERIA" Then
            Dim bFoundPaid As Boolean = False
            Dim iLine As Integer

            For iLine = 1 To gridMatched.Rows.Count - 3
                If gridMatched.Rows(iLine).Cells(lColMatchedMyField2).Value IsNot Nothing And gridMatched.Rows(iLine).Cells(lColMatchedMyField2).Value <> "" Then
                    bFoundPaid = True
                    Exit For
                End If
            Next iLine

            If bFoundPaid Then
                If Not gridMatched Is Nothing Then
                    If gridMatched.Visible Then
                        Dim ygridMatchedSort As gridMatchedSort
                        ygridMatchedSort = New gridMatchedSort
                        ygridMatchedSort.SetmyGrid = gridMatched
                        ygridMatchedSort.SetSortOrder = System.Windows.Forms.SortOrder.Descending
                        ygridMatchedSort.SortCol1 = lColMatchedMyField2
                        ygridMatchedSort.SortCol2 = lColMatchedExternalClientNo
                        ygridMatchedSort.SortCol3 = lColMatchedCustomerNo

                        gridMatched.Sort(ygridMatchedSort)
                        ygridMatchedSort = Nothing
                    End If

                End If

            End If
        End If

        ' Error handling is switched off before the cleanup, and the reference to the difference
        ' dialog is released.
        On Error GoTo 0
        frmMATCH_DiffNew = Nothing

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Function

' Reached from any error after On Error was set, including every Err.Raise used for validation
' above.
MatchItem_Err:

        ' GARTEVO errors raised with an empty description stay silent because their message has
        ' already been shown. Every other error shows the lErrorLine marker, the last debit text
        ' read and the description, then puts focus back on the ERP grid if its search result is
        ' showing.
        If sSpecial = "GARTEVO" And EmptyString(Err.Description) Then
            'Do not show this on screen
        Else
            MsgBox("ErrorNo: " & Trim(Str(lErrorLine)) & " - MatchItem" & vbCrLf & sAmountInfo & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, LRS(60151)) 'Feil ved MatchItem
            If gridERP.Enabled And frameSeekResult.Visible Then
                gridERP.Focus()
            End If
        End If

        ' The staged MATCH_ values are cleared so a half-built match does not carry over, and the
        ' method reports False.
        oPayment.MATCH_Reset()
        MatchItem = False

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Function

    End Function

End Class
