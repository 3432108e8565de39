' Manages two parts of the manual matching form. One part shows the plus and minus icons beside
' the notification box and rebuilds the box's text from the freetexts of the current payment's
' invoices. The other part decides whether the matched grid differs from the match state stored on
' the payment, and asks the user before continuing if it does. The remaining members compute the
' rest amount and lay out the incoming-payment frame. All of them read form-level state: the
' payment oPayment, the grid gridMatched with its lColMatched* column indexes, and the customer
' switch sSpecial. Option Strict Off allows grid cell Values (Object) to be trimmed, multiplied
' and compared with strings and numbers without casts.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports valdeNia.BabelFiles

Partial Friend Class frmMATCH_Manual
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Switches the notification box between two states. In the plus state (bPlus True), notes that
    ''' name a grid invoice are filtered out. In the minus state, every note is kept. bShowIcon only
    ''' matters in the plus state. bNewPayment forces the minus icon and leaves the notification
    ''' text untouched. The method reads oPayment.Invoices without a Nothing check, so a payment
    ''' must be loaded first.
    ''' </summary>
    Private Sub ShowHidePlusMinus(ByRef bPlus As Boolean, Optional ByRef bShowIcon As Boolean = True, Optional ByRef bNewPayment As Boolean = False)
        ' Needed to let user know if note is used for several payments, and one of them are unmatched
        Dim bShow As Boolean
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim sNotification As String
        Dim bShallWeShow As Boolean
        Dim bFirst As Boolean
        Dim sInvoiceNo As String
        Dim dAmount As Double
        Dim iCounter, iCount As Integer
        Dim sString1 As String
        Dim lStartPos As Long
        Dim lLength As Long

        ' Number of lines in the notification
        iCount = Len(txtNotification.Text) - Len(Replace(txtNotification.Text, vbLf, ""))
        ' And binds tighter than Or, so this reads (iCount > BtnNote And bShowIcon) Or Not bPlus.
        ' The minus state always enters. The plus state enters only when bShowIcon is True and the
        ' text has more line feeds than BtnNote. iCount counts vbLf characters, and each vbCrLf
        ' holds one, so three lines joined by two vbCrLf give 2.
        If iCount > BtnNote And bShowIcon Or Not bPlus Then
            sString1 = ""
            bFirst = True
            ' bShow drives the minus icon and is always the opposite of bPlus. It is also the
            ' switch, further down, that turns note filtering on.
            If bPlus Then
                bShow = False
            Else
                bShow = True
            End If
            ' Both icons share one spot: 4200 twips across, converted to pixels, and BtnSave above
            ' the notification box. Outside the new-payment case exactly one of them is visible,
            ' because plus follows bPlus and minus follows its negation.
            imgPlus.Left = VB6.TwipsToPixelsX(4200)
            imgMinus.Left = VB6.TwipsToPixelsX(4200)
            imgMinus.Top = txtNotification.Top - BtnSave
            imgPlus.Top = txtNotification.Top - BtnSave

            ' A new payment shows only the minus icon and skips the whole rebuild and colouring
            ' below, so whatever text is already in the box stays.
            If bNewPayment Then
                imgPlus.Visible = False
                imgPlus.Enabled = False
                imgMinus.Visible = True
                imgMinus.Enabled = True
            Else
                imgPlus.Visible = bPlus
                imgPlus.Enabled = bPlus
                imgMinus.Visible = bShow
                imgMinus.Enabled = bShow
                For Each oInvoice In oPayment.Invoices
                    sNotification = ""
                    ' Original invoices give every freetext except qualifier 5. Qualifiers 3 and 4
                    ' count as notes and keep their trailing spaces. Any other qualifier is
                    ' right-trimmed. Non-original invoices give only their qualifier 3 and 4
                    ' notes.
                    If oInvoice.MATCH_Original Then
                        For Each oFreetext In oInvoice.Freetexts
                            ' Invoice, not credit-invoice
                            If oFreetext.Qualifier <> 5 Then
                                If oFreetext.Qualifier = 4 Or oFreetext.Qualifier = 3 Then
                                    ' Note
                                    If bFirst Then
                                        ' bFirst is shared across all invoices for the whole call,
                                        ' so the header is written at most once. It goes into the
                                        ' text of the first invoice that has a note. If that
                                        ' invoice's text is filtered out in the plus state, the
                                        ' header is dropped with it.
                                        sNotification = sNotification & LRS(19736) & vbCrLf ' Notat fra faktura:
                                        bFirst = False
                                    End If
                                    sNotification = sNotification & oFreetext.Text & vbCrLf
                                Else
                                    sNotification = sNotification & RTrim$(oFreetext.Text) & vbCrLf
                                End If
                            End If
                        Next
                    Else
                        For Each oFreetext In oInvoice.Freetexts
                            If oFreetext.Qualifier = 3 Or oFreetext.Qualifier = 4 Then
                                If bFirst Then
                                    sNotification = sNotification & LRS(19736) & vbCrLf ' Notat fra faktura:
                                    bFirst = False
                                End If
                                sNotification = sNotification & oFreetext.Text & vbCrLf
                            End If
                        Next oFreetext
                    End If
                    ' Each invoice's text starts out included. Only a match found in the grid
                    ' search below can exclude it.
                    bShallWeShow = True
                    ' Notes are filtered only in the plus state. A note naming any grid invoice is
                    ' left out, and for TORSATIA it must also contain that row's amount. In the
                    ' minus state every note is kept.
                    If Not bShow Then
                        ' If not bShow, check if any of the unmatched invoices are mentioned in the Note
                        ' if not, don't show the +-icon.
                        bShallWeShow = True
                        With gridMatched
                            ' Rows 1 to RowCount-1 are searched. The first row whose invoice
                            ' number (and, for TORSATIA, amount) is found ends the row loop
                            ' through Exit For.
                            For iCounter = 1 To .RowCount - 1
                                sInvoiceNo = Trim(.Rows(iCounter).Cells(lColMatchedInvoice).Value)
                                If sSpecial = "TORSATIA" Then
                                    ' Invoiceamount is equal to credit amount * 100, Matchedamount is debit
                                    dAmount = .Rows(iCounter).Cells(lColMatchedAmountCredit).Value * 100
                                    ' TORSATIA turns the row amount into hundredths from the
                                    ' credit cell. For example, credit 125.50 gives 12550. Only
                                    ' when that is 0 does it use the debit cell, negated: debit 40
                                    ' gives -4000.
                                    If dAmount = 0 Then
                                        dAmount = .Rows(iCounter).Cells(lColMatchedAmountDebit).Value * -100
                                    End If
                                End If
                                If Not EmptyString(sInvoiceNo) Then
                                    ' We now have the invoicenumber, search for it in the notification
                                    If InStr(1, Replace(sNotification, vbCrLf, ""), sInvoiceNo) > 0 Then
                                        ' The search runs on the text with every vbCrLf removed,
                                        ' so a number split across two freetext lines still
                                        ' matches. For TORSATIA, an invoice number found without
                                        ' its amount does not stop the loop; the next row is
                                        ' tried.
                                        If sSpecial = "TORSATIA" Then
                                            ' search for amount also
                                            If InStr(1, Replace(sNotification, vbCrLf, ""), ConvertFromAmountToString(dAmount, ".", ",")) > 0 Then
                                                ' Found both invoice and amount
                                                bShallWeShow = False
                                                Exit For
                                            End If
                                        Else
                                            ' Has been found!
                                            bShallWeShow = False
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next iCounter
                        End With
                    End If
                    If bShallWeShow Then
                        ' Kept invoice texts are concatenated in invoice order, with nothing added
                        ' between them beyond each line's own vbCrLf.
                        sString1 = sString1 & sNotification
                    End If
                Next oInvoice
                ' The box is overwritten with the kept texts. If every invoice was filtered out,
                ' or none had freetexts, it becomes empty.
                txtNotification.Text = sString1
                ' Find textstart to colour noted invoices
                With gridMatched
                    ' whole grid
                    For iCounter = 1 To .RowCount - 2
                        ' for each row in within the grid, starting with the first (1 is withheader)
                        sString1 = txtNotification.Text
                        ' The colouring pass covers rows 1 to RowCount-2, one row fewer than the
                        ' filter loop above. sString1 is reused here as a copy of the new box
                        ' text.
                        sInvoiceNo = Trim(.Rows(iCounter).Cells(lColMatchedInvoice).Value)
                        ' lLength is filled through the ByRef argument. A positive result is used
                        ' as a 1-based position, hence the -1 for the 0-based SelectionStart: a
                        ' match at 5 selects from index 4 for lLength characters.
                        lStartPos = FindSelStartAndLength(sString1, sInvoiceNo, lLength, False)
                        If lStartPos > 0 Then
                            txtNotification.SelectionStart = lStartPos - 1
                            txtNotification.SelectionLength = lLength
                            txtNotification.SelectionColor = Color.Blue
                            ' Collapsing the selection after setting its colour keeps the text
                            ' from staying highlighted between rows. The caret is moved home once
                            ' the loop ends.
                            txtNotification.SelectionLength = 0
                        End If
                    Next iCounter
                    txtNotification.SelectionStart = 0
                End With
            End If

        Else
            ' Reached in the plus state when bShowIcon is False or the text has no more line feeds
            ' than BtnNote. Both icons are hidden and the text is left as it is.
            imgPlus.Visible = False
            imgPlus.Enabled = False
            imgMinus.Visible = False
            imgMinus.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Returns True only when a difference is found and the user answers Yes. No difference, a No
    ''' answer, a Nothing payment or DRANONEX_INCOMING all return False.
    ''' </summary>
    Private Function CheckIfChangesAreDoneInSPRMatched() As Boolean
        Dim bHasBeenUpdated() As Boolean
        Dim dAmount As Double
        Dim iRow As Integer
        Dim bContinue As Boolean
        Dim bContinueSG As Boolean
        Dim bCheck As Boolean
        Dim oInvoice As valdeNia.Invoice
        Dim bFoundInvoice As Boolean
        Dim bPartlyMatched As Boolean
        Dim iMsgBoxResult As Short
        Dim bOriginalIsLedgerAccount As Boolean

        ' With no payment, nothing is compared or saved and no prompt appears.
        If Not oPayment Is Nothing Then

            ' For EVDAREL payments whose ExtraD1 is "RTV", this flag lets invoices marked
            ' MATCH_Final be compared as well as matched ones.
            If sSpecial = "EVDAREL" And oPayment.ExtraD1 = "RTV" Then
                bOriginalIsLedgerAccount = True
            End If

            ' Default: Lagre!
            bContinue = True
            ' bContinue gates the grid comparison. bPartlyMatched alone decides whether the user
            ' is asked. Every check below can only set bPartlyMatched True, apart from the status
            ' branches.
            bPartlyMatched = False

            ' Check if note is edited:
            If Len(Trim$(txtNote.Text)) > 0 Then
                ' The note is stored before any decision and is kept whatever the user answers.
                ' Match_Note gets the trimmed text, while Match_SaveNote receives txtNote.Text
                ' untrimmed, keyed by the file, batch and payment indexes.
                oPayment.Match_Note = Trim$(txtNote.Text)
                oPayment.Match_SaveNote(txtNote.Text, oBabelFile.Index, oBatch.Index, oPayment.Index)
            End If

            With gridMatched
                ' Both the NotMatched and the Matched branch clear bContinue. So the grid
                ' comparison runs only for other statuses. A NotMatched payment with four or more
                ' grid rows is flagged without any comparison.
                If oPayment.MATCH_Matched = MatchStatus.NotMatched Then
                    ' Unmatched payment
                    If .RowCount < 4 Then
                        ' IF NO items are added, don't check if changes are done
                        bContinue = False
                        bPartlyMatched = False
                    Else
                        ' Means that user has started match the payment, we should enable the save button
                        bContinue = False
                        bPartlyMatched = True
                    End If
                ElseIf oPayment.MATCH_Matched = MatchStatus.Matched Then
                    ' Matched/changed
                    bContinue = False
                    bPartlyMatched = False
                End If

                ' Control if COACode is changed
                If cmbGARTEVOSetCode.Visible Then
                    If sSpecial = "QUANERIA" Then
                        ' Only the first three characters of the combo text, trimmed and
                        ' upper-cased, are compared with ExtraD1. With ExtraD1 "INN", choosing a
                        ' "VAN" code is not flagged but any other new code is. With any other
                        ' ExtraD1, every change is flagged.
                        If Not oPayment.ExtraD1 = UCase(Trim(Microsoft.VisualBasic.Left(cmbGARTEVOSetCode.Text, 3))) Then
                            If oPayment.ExtraD1 = "INN" Then
                                ' The default COACode is "INN".
                                ' When the case officer sets the Dimension to "VAN", it means
                                ' that there is an error on the invoice, and no payment should be recorded for the time being.
                                If Not UCase(Trim(Microsoft.VisualBasic.Left(cmbGARTEVOSetCode.Text, 3))) = "VAN" Then
                                    bContinue = False
                                    bPartlyMatched = True
                                End If
                            Else
                                bContinue = False
                                bPartlyMatched = True
                            End If
                        End If
                    End If
                End If

                ' Bank/client - SpecialMark
                If chkSpecialMark.Visible Then
                    ' A difference between the checkbox and the payment's SpecialMark is flagged
                    ' in either direction.
                    If chkSpecialMark.CheckState = System.Windows.Forms.CheckState.Checked Then
                        If Not oPayment.SpecialMark Then
                            bContinue = False
                            bPartlyMatched = True
                        End If
                    Else
                        If oPayment.SpecialMark Then
                            bContinue = False
                            bPartlyMatched = True
                        End If
                    End If
                End If

                ' check if grid is populated
                If .RowCount = 0 Then
                    bContinue = False
                End If

                ' Reached only for a status other than NotMatched or Matched with a populated
                ' grid. A flag already raised by the code or special-mark checks still stands.
                If bContinue Then
                    ' Look for changes in grid
                    ReDim bHasBeenUpdated(.RowCount)
                    bHasBeenUpdated(0) = True
                    bHasBeenUpdated(1) = True
                    For iRow = 1 To .RowCount - 1
                        bFoundInvoice = False
                        bCheck = False
                        ' GL and TOT rows are not compared. Column 0 must hold a value on each
                        ' compared row, since ToString is called on it.
                        If Not (.Rows(iRow).Cells(0).Value.ToString = "GL") And Not (.Rows(iRow).Cells(0).Value.ToString = "TOT") Then
                            ' A grid row counts as unchanged when any one invoice passes every
                            ' check below. The first invoice that passes ends this search.
                            For Each oInvoice In oPayment.Invoices
                                bContinueSG = True
                                ' Kept it (do..while), but 'while'-condition is set to false to exit FIRST CaseofficerGeneratedInvoice
                                Do While bContinueSG
                                    ' Clearing the flag on entry makes the body run exactly once.
                                    ' Each Exit Do below therefore abandons this invoice at its
                                    ' first mismatch, with bCheck False.
                                    bContinueSG = False
                                    ' Only matched invoices are candidates, or final ones when the
                                    ' EVDAREL RTV case set bOriginalIsLedgerAccount. Any other
                                    ' invoice leaves bCheck False.
                                    If oInvoice.MATCH_Matched Or (bOriginalIsLedgerAccount And oInvoice.MATCH_Final) Then
                                        bCheck = True
                                        ' Supplier matches compare the supplier column and all
                                        ' other match types the customer column. Both are compared
                                        ' with oInvoice.CustomerNo.
                                        If Not oInvoice.MATCH_MatchType = MatchType.MatchedOnSupplier Then

                                            ' CustomerNo?
                                            If Not (.Rows(iRow).Cells(lColMatchedCustomerNo).Value) = oInvoice.CustomerNo Then
                                                bCheck = False
                                                Exit Do ' exit FIRST CaseOfficerGenerated...
                                            End If

                                        Else
                                            ' Only for Supplier
                                            If Not (.Rows(iRow).Cells(lColMatchedSupplierNo).Value) = oInvoice.CustomerNo Then
                                                bCheck = False
                                                Exit Do ' exit FIRST CaseOfficerGenerated...
                                            End If

                                        End If

                                        ' The external client column is compared only when it is
                                        ' shown.
                                        If bColMatchedExternalClientNoVisible Then
                                            ' property ExternalClientNo
                                            If Not (.Rows(iRow).Cells(lColMatchedExternalClientNo).Value) = oInvoice.MATCH_ClientNo Then
                                                bCheck = False
                                                Exit Do ' exit FIRST CaseOfficerGenerated...
                                            End If
                                        End If

                                        If Not (.Rows(iRow).Cells(lColMatchedInvoice).Value) = oInvoice.InvoiceNo Then
                                            bCheck = False
                                            Exit Do ' exit FIRST CaseOfficerGenerated...
                                        End If
                                        ' Remark - what happens if one payment consists of equal invoices?
                                        dAmount = 0
                                        ' The row total in hundredths is credit minus debit, with
                                        ' empty cells skipped. For example, debit empty and credit
                                        ' 150 gives 15000. Debit 20 and credit 0 gives -2000. The
                                        ' trimmed cell strings are converted implicitly, so a
                                        ' non-numeric amount cell raises a conversion error.
                                        If Not (.Rows(iRow).Cells(lColMatchedAmountDebit).Value) = "" Then
                                            dAmount = Trim(.Rows(iRow).Cells(lColMatchedAmountDebit).Value) * -100
                                        End If
                                        If Not (.Rows(iRow).Cells(lColMatchedAmountCredit).Value) = "" Then
                                            dAmount = dAmount + Trim(.Rows(iRow).Cells(lColMatchedAmountCredit).Value) * 100
                                        End If
                                        ' A discount column index of 0 or less means the column is
                                        ' absent. When present, the discount is both added to the
                                        ' total and compared on its own. For example, credit 100
                                        ' with discount 5 gives 10500 against invoice amount plus
                                        ' discount, and 500 against MON_DiscountAmount.
                                        If lColMatchedDiscountAmount > 0 Then
                                            If Not (.Rows(iRow).Cells(lColMatchedDiscountAmount).Value) = "" Then
                                                dAmount = dAmount + Trim(.Rows(iRow).Cells(lColMatchedDiscountAmount).Value) * 100
                                                ' tolerance for rounding errors 0,01
                                                If Not IsEqualAmount(oInvoice.MON_DiscountAmount, Trim(.Rows(iRow).Cells(lColMatchedDiscountAmount).Value) * 100) Then
                                                    bCheck = False
                                                    Exit Do ' exit FIRST CaseOfficerGenerated...
                                                End If

                                            End If
                                        End If
                                        If Not IsEqualAmount(dAmount, (oInvoice.MON_InvoiceAmount + oInvoice.MON_DiscountAmount)) Then
                                            bCheck = False
                                            Exit Do ' exit FIRST CaseOfficerGenerated...
                                        End If

                                        ' The currency column must equal the originally paid
                                        ' currency when bUseOriginalAmount is set. Otherwise it
                                        ' must equal the payment's invoice currency.
                                        If bUseOriginalAmount Then
                                            ' Amounts in original currency
                                            If Not (.Rows(iRow).Cells(lColMatchedCurrency).Value = oPayment.MON_OriginallyPaidCurrency) Then
                                                bCheck = False
                                                Exit Do ' exit FIRST CaseOfficerGenerated...
                                            End If
                                        Else
                                            ' Default: Amounts in invoice currency
                                            If Not (.Rows(iRow).Cells(lColMatchedCurrency).Value = oPayment.MON_InvoiceCurrency) Then
                                                bCheck = False
                                                Exit Do ' exit FIRST CaseOfficerGenerated...
                                            End If
                                        End If
                                        ' The column compared with MATCH_ID depends on the match
                                        ' type. GL uses the ledger account, customer uses the
                                        ' customer number, and invoice and supplier both use the
                                        ' match ID column.
                                        If oInvoice.MATCH_MatchType = MatchType.MatchedOnGL Then
                                            If Not (.Rows(iRow).Cells(lColMatchedLedgerAccount).Value = oInvoice.MATCH_ID) Then
                                                ' Check on LedgerAccount
                                                bCheck = False
                                                Exit Do ' exit FIRST CaseOfficerGenerated...
                                            End If
                                        ElseIf oInvoice.MATCH_MatchType = MatchType.MatchedOnInvoice Then
                                            If Not (.Rows(iRow).Cells(lColMatchedMatchID).Value = oInvoice.MATCH_ID) Then
                                                ' Check on MatchID
                                                bCheck = False
                                                Exit Do ' exit FIRST CaseOfficerGenerated...
                                            End If
                                        ElseIf oInvoice.MATCH_MatchType = MatchType.MatchedOnCustomer Then
                                            If Not (.Rows(iRow).Cells(lColMatchedCustomerNo).Value = oInvoice.MATCH_ID) Then
                                                ' Check on CustomerNo
                                                bCheck = False
                                                Exit Do ' exit FIRST CaseOfficerGenerated...
                                            End If

                                        ElseIf oInvoice.MATCH_MatchType = MatchType.MatchedOnSupplier Then
                                            If Not (.Rows(iRow).Cells(lColMatchedMatchID).Value = oInvoice.MATCH_ID) Then
                                                ' Check on MatchID
                                                bCheck = False
                                                Exit Do ' exit FIRST CaseOfficerGenerated...
                                            End If
                                        Else
                                            If bOriginalIsLedgerAccount Then
                                            End If
                                        End If
                                        ' BELSATRA skips the MyField comparison. Setting bCheck
                                        ' True here changes nothing, because any earlier mismatch
                                        ' has already left the loop.
                                        If sSpecial = "BELSATRA" Then
                                            ' the MyField-check SHOULD NOT be done!
                                            bCheck = True
                                        Else
                                            If Not (.Rows(iRow).Cells(lColMatchedMyField).Value = oInvoice.MyField) Then
                                                ' Check on oInvoice.MyField
                                                bCheck = False
                                                Exit Do ' exit FIRST CaseOfficerGenerated...
                                            End If
                                        End If
                                        ' From here on a mismatch clears bCheck without leaving
                                        ' the loop. The remaining fields are still compared, but
                                        ' the invoice fails, because nothing later sets bCheck
                                        ' True again.
                                        If Not (.Rows(iRow).Cells(lColMatchedMyField2).Value = oInvoice.MyField2) Then
                                            ' A second check on MyField
                                            bCheck = False
                                        End If
                                        If Not (.Rows(iRow).Cells(lColMatchedMyField3).Value = oInvoice.MyField3) Then
                                            ' A third check on MyField
                                            bCheck = False
                                        End If
                                        ' Check dimensions, all 10 !
                                        If Not (.Rows(iRow).Cells(lColMatchedDimension1).Value = oInvoice.Dim1) Then
                                            bCheck = False
                                        End If
                                        If Not (.Rows(iRow).Cells(lColMatchedDimension2).Value = oInvoice.Dim2) Then
                                            bCheck = False
                                        End If
                                        If Not (.Rows(iRow).Cells(lColMatchedDimension3).Value = oInvoice.Dim3) Then
                                            bCheck = False
                                        End If
                                        If Not (.Rows(iRow).Cells(lColMatchedDimension4).Value = oInvoice.Dim4) Then
                                            bCheck = False
                                        End If
                                        If Not (.Rows(iRow).Cells(lColMatchedDimension5).Value = oInvoice.Dim5) Then
                                            bCheck = False
                                        End If
                                        If Not (.Rows(iRow).Cells(lColMatchedDimension6).Value = oInvoice.Dim6) Then
                                            bCheck = False
                                        End If
                                        If Not (.Rows(iRow).Cells(lColMatchedDimension7).Value = oInvoice.Dim7) Then
                                            bCheck = False
                                        End If
                                        If Not (.Rows(iRow).Cells(lColMatchedDimension8).Value = oInvoice.Dim8) Then
                                            bCheck = False
                                        End If
                                        If Not (.Rows(iRow).Cells(lColMatchedDimension9).Value = oInvoice.Dim9) Then
                                            bCheck = False
                                        End If
                                        If Not (.Rows(iRow).Cells(lColMatchedDimension10).Value = oInvoice.Dim10) Then
                                            bCheck = False
                                        End If
                                        If Not (.Rows(iRow).Cells(lColBackPaymentAccount).Value = oInvoice.BackPaymentAccount) Then
                                            bCheck = False
                                        End If

                                        ' Check role
                                        If sSpecial = "GARTEVO" Then
                                            ' For GARTEVO the Role column is compared with
                                            ' MyField.
                                            If Not (.Rows(iRow).Cells(lColMatchedRole).Value = oInvoice.MyField) Then
                                                ' For GARTEVO, the Role column must also equal
                                                ' MyField. This is a second comparison of MyField on
                                                ' top of the one above.
                                                bCheck = False
                                                Exit Do ' exit first invoice
                                            End If
                                        End If

                                    End If

                                Loop ' continue FIRST CaseOfficerGeneratedInvoice
                                If bCheck Then
                                    Exit For ' FOUND invoice
                                End If
                            Next oInvoice
                            ' One grid row with no passing invoice flags the payment and stops the
                            ' row loop. An invoice collection with no matched (or, in the RTV
                            ' case, final) invoice therefore flags the first compared row.
                            If Not bCheck Then
                                ' invoice not found!
                                bPartlyMatched = True
                                Exit For
                            Else
                                'Found Invoice
                                bFoundInvoice = True
                                bHasBeenUpdated(iRow) = True
                            End If
                        End If

                    Next iRow
                End If
            End With

        Else
            bPartlyMatched = False
        End If
        ' DRANONEX_INCOMING never prompts, though its note has already been saved above.
        If sSpecial = "DRANONEX_INCOMING" Then
            ' Clearing the flag here overrides every check above.
            bPartlyMatched = False
        End If
        If bPartlyMatched Then
            ' The prompt is built from four localized strings. Yes makes the function return True.
            ' No leaves through Exit Function with the default False.
            iMsgBoxResult = MsgBox(LRS(61012) & vbCrLf & LRS(61013) & vbCrLf & vbCrLf & LRS(61014), MsgBoxStyle.YesNo + MsgBoxStyle.Question, LRS(61015))
            If iMsgBoxResult = MsgBoxResult.Yes Then
                CheckIfChangesAreDoneInSPRMatched = True
            Else
                Exit Function
            End If
        End If

    End Function
    ''' <summary>
    ''' Returns TotalDebit minus TotalCredit, so debit 1000 against credit 400 gives 600. A negative
    ''' result means credit exceeds debit.
    ''' </summary>
    Public Function RestAmount() As Double
        RestAmount = TotalDebit() - TotalCredit()
    End Function

    ''' <summary>
    ''' The lIncoming_* fields are recomputed on every call. Top and Left come from the form's
    ''' current position, while Height and Width are fixed at 330 and 555. The frame itself is moved
    ''' and resized only when bInit is True.
    ''' </summary>
    Private Sub SizeIncoming(Optional ByRef bInit As Boolean = False)

        lIncoming_Top = Me.Top + 350
        lIncoming_Left = Me.Left + 3
        lIncoming_Height = 330
        lIncoming_Width = 555

        If bInit Then
            ' Place FFIncoming at start
            frameMATCH_Incoming.Top = ToolbarMatchManual.Top + ToolbarMatchManual.Height + 1
            frameMATCH_Incoming.Left = lIncoming_Left
            frameMATCH_Incoming.Height = lIncoming_Height
            frameMATCH_Incoming.Width = lIncoming_Width
        End If

    End Sub
End Class
