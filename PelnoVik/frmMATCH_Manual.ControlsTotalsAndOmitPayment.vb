' Handles the manual matching form's toolbar and menu state, the totals row of gridMatched, the
' omit-payment toggle and the reading of roles for a case number. sprMatchedUpdateTotalLine uses
' TotalDebit and TotalCredit to keep a yellow read-only "TOT" row as the last grid row, then
' enables undo and delete only when enough lines exist. OmitPayment flips the shared bOmitPayment
' flag, saves the payment through oBabelFiles and then refreshes the caption and the position
' controls through ShowProgressInHeading. Both role readers run the same SQL template through
' oERPDal. One returns the roles as tab-separated text, and the other fills a grid combo cell.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.FileIO
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class frmMATCH_Manual
    Inherits System.Windows.Forms.Form

#Region "Enable/Disable move between payments"
    ''' <summary>
    ''' Shows or hides the frames and search controls, and enables or disables the matching
    ''' commands, all together from one flag. Free-search toolbar buttons are changed only when
    ''' visible, so hidden ones keep their state. mnuInvoiceMode ends up disabled whatever bActivate
    ''' is. The result is stored in bControlsDeactivated as the inverse of bActivate, and the
    ''' function always returns True.
    ''' </summary>
    Private Function DeActivate_Activate_Controls(ByRef bActivate As Boolean) As Boolean
        '------------------------------------------------------
        ' Sub to deactivate and activate different controls
        ' if 'the only payment is showed' or 'delivered payment
        '------------------------------------------------------

        frameMATCH_Incoming.Visible = bActivate
        frameSeekResult.Visible = bActivate
        gridERP.Visible = bActivate
        frame_Matched.Visible = bActivate
        PictureFilterOff.Visible = bActivate
        PictureFilterOn.Visible = bActivate
        lblSeek.Visible = bActivate

        ToolbarMatchManual.Items(6).Enabled = bActivate
        ToolbarMatchManual.Items(BtnFindAmount).Enabled = bActivate
        ToolbarMatchManual.Items(BtnFindAccount).Enabled = bActivate
        ToolbarMatchManual.Items(BtnFindInvoice).Enabled = bActivate
        If ToolbarMatchManual.Items(BtnSeekFree1).Visible Then
            ToolbarMatchManual.Items(BtnSeekFree1).Enabled = bActivate
        End If
        If ToolbarMatchManual.Items(BtnSeekFree2).Visible Then
            ToolbarMatchManual.Items(BtnSeekFree2).Enabled = bActivate
        End If
        If ToolbarMatchManual.Items(BtnSeekFree3).Visible Then
            ToolbarMatchManual.Items(BtnSeekFree3).Enabled = bActivate
        End If
        If ToolbarMatchManual.Items(BtnSeekFree4).Visible Then
            ToolbarMatchManual.Items(BtnSeekFree4).Enabled = bActivate
        End If
        If ToolbarMatchManual.Items(BtnSeekFree5).Visible Then
            ToolbarMatchManual.Items(BtnSeekFree5).Enabled = bActivate
        End If
        If ToolbarMatchManual.Items(BtnSeekFree6).Visible Then
            ToolbarMatchManual.Items(BtnSeekFree6).Enabled = bActivate
        End If
        If ToolbarMatchManual.Items(BtnSeekFree7).Visible Then
            ToolbarMatchManual.Items(BtnSeekFree7).Enabled = bActivate
        End If

        ToolbarMatchManual.Items(7).Enabled = bActivate
        ToolbarMatchManual.Items(8).Enabled = bActivate
        ToolbarMatchManual.Items(9).Enabled = bActivate
        ToolbarMatchManual.Items(BtnDeleteLine).Enabled = bActivate
        ToolbarMatchManual.Items(11).Enabled = bActivate
        ToolbarMatchManual.Items(BtneMail).Enabled = bActivate
        ToolbarMatchManual.Items(BtnSave).Enabled = bActivate
        ToolbarMatchManual.Items(BtnNote).Enabled = bActivate
        ToolbarMatchManual.Items(btnWhoLocked).Enabled = bActivate

        mnuDeleteLine.Enabled = bActivate
        mnuFindAmount.Enabled = bActivate
        mnuFindCustomer.Enabled = bActivate
        mnuFindAmount.Enabled = bActivate
        mnuFindInvoice.Enabled = bActivate
        mnuInvoiceMode.Enabled = False
        mnuMatchItemgridERP.Enabled = bActivate
        mnuNext.Enabled = bActivate
        mnuPrintThisItem.Enabled = bActivate
        mnuSeekFree1.Enabled = bActivate
        mnuSeekFree2.Enabled = bActivate
        mnuSeekFree3.Enabled = bActivate
        mnuSeekFree4.Enabled = bActivate
        mnuSeekFree5.Enabled = bActivate
        mnuSeekFree6.Enabled = bActivate
        mnuSeekFree7.Enabled = bActivate
        mnuSendeMail.Enabled = bActivate
        mnuUndoLast.Enabled = bActivate
        MnuMatch.Enabled = bActivate
        mnuInvoiceMode.Enabled = False
        mnuPaymentMode.Enabled = bActivate

        bControlsDeactivated = Not bActivate
        DeActivate_Activate_Controls = True

    End Function
#End Region

    Private Sub SetFocusInsprMatched()

        ' A column index above zero means that column exists in gridMatched. The first column
        ' found among external client number, customer number and invoice gets the selection. Row
        ' 1 is the second grid row, so the grid must already hold at least two rows.
        If lColMatchedExternalClientNo > 0 Then
            gridMatched.Rows(1).Cells(lColMatchedExternalClientNo).Selected = True
        ElseIf lColMatchedCustomerNo > 0 Then
            gridMatched.Rows(1).Cells(lColMatchedCustomerNo).Selected = True
        Else
            gridMatched.Rows(1).Cells(lColMatchedInvoice).Selected = True
        End If

    End Sub

    ''' <summary>
    ''' Reads every role for case sSaksnr and returns them as one tab-separated string, each entry
    ''' right-trimmed, with blank roles replaced by a fixed label. A tab and a space are appended
    ''' after the last entry. Example: rows "A" and "B" give "A&lt;tab&gt;B&lt;tab&gt; ". iSelection
    ''' returns the zero-based index of the row whose Kausjonistnr equals sRolle, or -1 if no row
    ''' matches. It returns "" when there are no rows or when an error is shown.
    ''' </summary>
    Private Function EvdarelGetDifferentRoles(ByRef sSaksnr As String, ByRef sRolle As String, ByRef iSelection As Short) As String
        Dim sMySQL As String = ""
        Dim lFirstRole As Integer
        Dim sReturnString As String = ""

        lFirstRole = -1
        sReturnString = ""
        Dim iCounter As Short = -1
        iSelection = -1

        Try
            ' The case number is inserted in place of BB_MyText in the query template, with each
            ' single quote doubled so that it stays inside an SQL string literal.
            sMySQL = Replace(sEvdarelSQLToGetRolle, "BB_MyText", Replace(sSaksnr, "'", "''"), 1, -1, CompareMethod.Text)
            oERPDal.SQL = sMySQL

            Dim sRole As String
            ' When vb_Utils.RunTime() is False, no database is read. Two fixed sample roles are
            ' returned and the first one is selected.
            If Not vb_Utils.RunTime() Then
                sRole = "00-Ola,Testveien 1-0001"
                sRole = sRole & vbTab & "01-Kari,Eksempelveien 2-0002"
                iSelection = 0
                sReturnString = sRole
            Else
                If oERPDal.Reader_Execute(-1) Then
                    If oERPDal.Reader_HasRows Then
                        ' iCounter starts at -1, so after the loop it holds the index of the last
                        ' row. It stays -1 when nothing was read.
                        Do While oERPDal.Reader_ReadRecord()
                            iCounter = iCounter + 1
                            If oERPDal.Reader_GetString("Kausjonistnr", True) = sRolle Then
                                ' A second row with the same role number shows a message, and the
                                ' later row's index replaces the earlier one.
                                If Not iSelection = -1 Then
                                    MsgBox("Det er definert to roller med samme rollenummer på saken!", MsgBoxStyle.Information)
                                End If
                                iSelection = iCounter
                            End If
                            If oERPDal.Reader_GetString("Rolle", True) = "" Then
                                sRole = "NB! Ukjent rolle"
                            Else
                                sRole = RTrim(oERPDal.Reader_GetString("Rolle", True))
                            End If
                            If lFirstRole <> 0 Then
                                sReturnString = sRole
                                lFirstRole = 0
                            Else
                                sReturnString = sReturnString & vbTab & sRole
                            End If
                        Loop
                        sReturnString = sReturnString & vbTab & " "
                    End If

                    ' With no role number given and no match, a case with exactly one role
                    ' (iCounter = 0) has that role preselected.
                    If vb_Utils.EmptyString(sRolle) Then
                        If iSelection = -1 Then
                            If iCounter = 0 Then
                                iSelection = 0
                            End If
                        End If
                    End If

                    ' iCounter above zero means at least two roles were read, so the user is
                    ' warned in lblError and with a beep.
                    If iCounter > 0 Then
                        lblError.Text = "Det finnes flere enn 1 rolle på saken!"
                        Beep()
                    End If
                Else
                    ' A failed query is raised as an exception so that the Catch below shows the
                    ' common error text with the DAL's message and returns an empty string.
                    Throw New Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oERPDal.ErrorMessage)
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "EvdarelGetDifferentRoles")
            EvdarelGetDifferentRoles = ""
            Exit Function
        End Try

        EvdarelGetDifferentRoles = sReturnString

    End Function

    ''' <summary>
    ''' Works like EvdarelGetDifferentRoles, but adds each non-blank role straight to the items of
    ''' the combo cell cbCell instead of building text. Rows with a blank role add no item. The
    ''' function always returns an empty string, so callers use cbCell's items and value, not the
    ''' result.
    ''' </summary>
    Private Function EvdarelGetDifferentRoles_New(ByRef cbCell As DataGridViewComboBoxCell, ByRef sSaksnr As String, ByRef sRolle As String) As String
        Dim sMySQL As String = ""
        Dim lFirstRole As Integer
        Dim sReturnString As String = ""
        Dim iCounter As Short
        Dim iSelection As Short
        Dim sSelectedRole As String = ""
        Dim sFirstRole As String = ""

        lFirstRole = -1
        sReturnString = ""
        iCounter = -1
        iSelection = -1

        Try
            sMySQL = Replace(sEvdarelSQLToGetRolle, "BB_MyText", Replace(sSaksnr, "'", "''"), 1, -1, CompareMethod.Text)
            oERPDal.SQL = sMySQL

            If Not vb_Utils.RunTime() Then
                cbCell.Items.Add("00-Ola,Testveien 1-0001")
                cbCell.Items.Add("01-Kari,Eksempelveien 2-0002")
                cbCell.Value = "00-Ola,Testveien 1-0001"
                sReturnString = ""
            Else
                Dim sRole As String
                If oERPDal.Reader_Execute(-1) Then
                    If oERPDal.Reader_HasRows Then
                        Do While oERPDal.Reader_ReadRecord()
                            iCounter = iCounter + 1
                            ' Matching on Kausjonistnr gives the same duplicate warning as the
                            ' older method. Only the first match's role text is kept in
                            ' sSelectedRole.
                            If oERPDal.Reader_GetString("Kausjonistnr", True) = sRolle Then
                                If Not iSelection = -1 Then
                                    MsgBox("Det er definert to roller med samme rollenummer på saken!", MsgBoxStyle.Information)
                                Else
                                    sSelectedRole = RTrim(oERPDal.Reader_GetString("Rolle", True))
                                End If
                                iSelection = iCounter
                            End If
                            ' The first row's role is remembered so it can become the cell value
                            ' when the case has just one role.
                            If iCounter = 0 Then
                                sFirstRole = RTrim(oERPDal.Reader_GetString("Rolle", True))
                            End If
                            If oERPDal.Reader_GetString("Rolle", True) = "" Then
                                sRole = "NB! Ukjent rolle"
                            Else
                                cbCell.Items.Add(RTrim(oERPDal.Reader_GetString("Rolle", True)))
                            End If
                            If lFirstRole <> 0 Then
                                sReturnString = ""
                                lFirstRole = 0
                            Else
                                sReturnString = ""
                            End If
                        Loop
                        sReturnString = ""
                    End If

                    ' The cell value is set only when no role number was passed, nothing matched
                    ' and exactly one row was read. Otherwise cbCell.Value is left as it was.
                    If vb_Utils.EmptyString(sRolle) Then
                        If iSelection = -1 Then
                            If iCounter = 0 Then
                                cbCell.Value = sFirstRole
                            End If
                        End If
                    End If

                    If iCounter > 0 Then
                        lblError.Text = "Det finnes flere enn 1 rolle på saken!"
                        Beep()
                    End If
                Else
                    Throw New Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oERPDal.ErrorMessage)
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "EvdarelGetDifferentRoles")
            EvdarelGetDifferentRoles_New = ""
            Exit Function
        End Try

        EvdarelGetDifferentRoles_New = sReturnString

    End Function

    ''' <summary>
    ''' Makes sure the last grid row is the "TOT" totals row, then refreshes its debit and credit
    ''' sums, the summary label and the undo and delete commands. It expects gridMatched to have at
    ''' least one row with a value in column 0, because it reads the last row before adding
    ''' anything.
    ''' </summary>
    Private Sub sprMatchedUpdateTotalLine()
        Dim nTotalDebit As Double
        Dim nTotalCredit As Double
        Dim myRow As DataGridViewRow

        With gridMatched
            ' The totals row is found only by "TOT" in column 0 of the last row. If the last row
            ' is anything else, a new totals row is appended. The add is wrapped in
            ' sprMatched_Melt and sprMatched_Freeze.
            If .Rows(.RowCount - 1).Cells(0).Value.ToString <> "TOT" Then
                sprMatched_Melt()
                .Rows.Add()
                myRow = .Rows(.RowCount - 1)
                myRow.Cells(0).Value = "TOT"
                myRow.DefaultCellStyle.BackColor = Color.LightGoldenrodYellow
                myRow.ReadOnly = True
                myRow.Cells(1).Value = "Total"
                sprMatched_Freeze()
            End If

            ' Both totals skip the TOT row, so the totals row never counts itself.
            nTotalDebit = TotalDebit()
            nTotalCredit = TotalCredit()

            ' Under the BELSATRA special setting, the invoice cell of the totals row is cleared.
            If sSpecial = "BELSATRA" Then
                .Rows(.RowCount - 1).Cells(lColMatchedInvoice).Value = ""
            End If
            .Rows(.RowCount - 1).Cells(lColMatchedAmountDebit).Value = VB6.Format(nTotalDebit, "##,##0.00")
            .Rows(.RowCount - 1).Cells(lColMatchedAmountCredit).Value = VB6.Format(nTotalCredit, "##,##0.00")
            ' Sorting value "9" is given to the totals row.
            .Rows(.RowCount - 1).Cells(lColMatchedSorting).Value = "9"
        End With

        gridMatched.Refresh()

        ' The label shows debit, credit and their difference, debit minus credit, all with the
        ' same "##,##0.00" format. Example: debit 1200 and credit 1000 show a difference of
        ' 200.00.
        lblSelectedAmount.Text = lrs_BBExe.LRS(60092, Nothing, Nothing, Nothing) & " " & vb_Utils.LRSCommon(41003, Nothing, Nothing, Nothing) & " " & VB6.Format(nTotalDebit, "##,##0.00") & "  " & vb_Utils.LRSCommon(41004, Nothing, Nothing, Nothing) & " " & VB6.Format(nTotalCredit, "##,##0.00") & "   " & lrs_BBExe.LRS(60093, Nothing, Nothing, Nothing) & " " & VB6.Format(nTotalDebit - nTotalCredit, "##,##0.00")

        ' RowCount - 1 is the number of rows above the totals row. With fewer than three, undo and
        ' delete are turned off. Toolbar item 8 is then enabled only while bOmitPaymentsActivated
        ' is set. With three or more such rows, item 8 is always disabled.
        If gridMatched.RowCount - 1 < 3 Then
            ToolbarMatchManual.Items(7).Enabled = False
            ToolbarMatchManual.Items(BtnDeleteLine).Enabled = False
            If bOmitPaymentsActivated Then
                ToolbarMatchManual.Items(8).Enabled = True
            Else
                ToolbarMatchManual.Items(8).Enabled = False
            End If
            mnuUndoLast.Enabled = False
            mnuDeleteLine.Enabled = False
        Else
            ToolbarMatchManual.Items(7).Enabled = True
            ToolbarMatchManual.Items(BtnDeleteLine).Enabled = True
            ToolbarMatchManual.Items(8).Enabled = False
            mnuUndoLast.Enabled = True
            mnuDeleteLine.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Adds up the debit amounts of every non-TOT row whose debit cell is numeric. It also adds
    ''' discounts that are negative, as a positive amount divided by 100. Example: a discount that
    ''' converts to -250 adds 2.5 to the debit total.
    ''' </summary>
    Private Function TotalDebit() As Double
        Dim lCounter As Integer
        Dim nTotal As Double

        With gridMatched
            For lCounter = 0 To .RowCount - 1
                If .Rows(lCounter).Cells(0).Value.ToString <> "TOT" Then
                    If IsNumeric(.Rows(lCounter).Cells(lColMatchedAmountDebit).Value) Then
                        nTotal = nTotal + CDbl(Trim(.Rows(lCounter).Cells(lColMatchedAmountDebit).Value))
                    End If
                    If lColMatchedDiscountAmount > 0 Then
                        ' Letters, '+' and spaces are removed from the discount cell and the
                        ' stripped text is written back into the grid. This means totalling also
                        ' cleans what the user typed.
                        .Rows(lCounter).Cells(lColMatchedDiscountAmount).Value = vb_Utils.Strip(.Rows(lCounter).Cells(lColMatchedDiscountAmount).Value, "+abcdefghijklmnopqrstuvwxyzæøåABCDEFGHIJKLMNOPQRSTUVWXYZÆØÅ ")
                        If IsNumeric(.Rows(lCounter).Cells(lColMatchedDiscountAmount).Value) Then
                            If CDbl(vb_Utils.ConvertToAmount(Trim(.Rows(lCounter).Cells(lColMatchedDiscountAmount).Value), "", ",.", True, False)) < 0 Then
                                nTotal = nTotal + CDbl(vb_Utils.ConvertToAmount(Trim(.Rows(lCounter).Cells(lColMatchedDiscountAmount).Value), "", ",.", True, False)) / 100 * -1
                            End If
                        End If
                    End If
                End If
            Next lCounter
        End With

        TotalDebit = nTotal

    End Function

    ''' <summary>
    ''' Mirrors TotalDebit for the credit side. A credit cell counts when it is not empty, rather
    ''' than when it passes IsNumeric, and only positive discounts are added, divided by 100. A
    ''' discount therefore lands on exactly one side: negative on debit and positive on credit.
    ''' </summary>
    Private Function TotalCredit() As Double
        Dim lCounter As Integer
        Dim nTotal As Double

        With gridMatched
            For lCounter = 0 To .RowCount - 1
                If .Rows(lCounter).Cells(0).Value.ToString <> "TOT" Then
                    If Not vb_Utils.EmptyString(.Rows(lCounter).Cells(lColMatchedAmountCredit).Value) Then
                        nTotal = nTotal + CDbl(Trim(.Rows(lCounter).Cells(lColMatchedAmountCredit).Value))
                    End If
                    If lColMatchedDiscountAmount > 0 Then
                        .Rows(lCounter).Cells(lColMatchedDiscountAmount).Value = vb_Utils.Strip(.Rows(lCounter).Cells(lColMatchedDiscountAmount).Value, "+abcdefghijklmnopqrstuvwxyzæøåABCDEFGHIJKLMNOPQRSTUVWXYZÆØÅ ")
                        If .Rows(lCounter).Cells(lColMatchedDiscountAmount).Value <> "" Then
                            If CDbl(vb_Utils.ConvertToAmount(Trim(.Rows(lCounter).Cells(lColMatchedDiscountAmount).Value), "", ",.", True, False)) > 0 Then
                                nTotal = nTotal + CDbl(vb_Utils.ConvertToAmount(Trim(.Rows(lCounter).Cells(lColMatchedDiscountAmount).Value), "", ",.", True, False)) / 100
                            End If
                        End If
                    End If
                End If
            Next lCounter
        End With

        TotalCredit = nTotal

    End Function

    ''' <summary>
    ''' Toggles or reapplies the omitted state of the current payment. With bOmitButtonPressed True,
    ''' bOmitPayment is flipped first and the change is saved. With it False, only the overlay image
    ''' is shown or hidden to match the current flag. Each change is refused while bb_utils reports
    ''' that printing of omitted payments is running for the company, and the flag is then set back.
    ''' </summary>
    Private Sub OmitPayment(Optional ByRef bOmitButtonPressed As Boolean = False)

        If bOmitButtonPressed Then
            If bOmitPayment Then
                bOmitPayment = False
            Else
                bOmitPayment = True
            End If
        End If

        Dim nDifference As Double

        If bOmitPayment Then
            ' Omitting is handled only while gridMatched has fewer than four rows. With more rows
            ' this block does nothing.
            If gridMatched.RowCount < 4 Then
                If bOmitButtonPressed Then
                    If Not bb_utils.IsFunctionPrintOmittedInProgress(oBabelFile.VB_Profile.Company_ID) Then
                        ' The overlay is placed 2000 twips below the top of Frame2 and 5300 twips
                        ' to the right of its left edge, with a 2000-twip square size. Each value
                        ' goes through twips so the offsets stay in VB6 units.
                        imgOmitCoveringPayment.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Frame2.Top) + 2000)
                        imgOmitCoveringPayment.Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Frame2.Left) + 5300)
                        imgOmitCoveringPayment.Width = VB6.TwipsToPixelsX(2000)
                        imgOmitCoveringPayment.Height = VB6.TwipsToPixelsY(2000)
                        imgOmitCoveringPayment.BringToFront()
                        imgOmitCoveringPayment.Visible = True

                        ' Any existing match on the payment is undone before it is marked omitted,
                        ' in both the ODIN branch and the status branch.
                        oPayment.MATCH_Undo()

                        ' For ODIN, the payment is not flagged. A balancing row is inserted at
                        ' RowCount - 2 and then addressed as RowCount - 3 once the grid has grown.
                        ' Example: with 3 rows it is inserted at index 1, and index 4 - 3 = 1.
                        If sSpecial = "ODIN" Then
                            sprMatched_Melt()
                            gridMatched.Rows.Insert(gridMatched.RowCount - 2, 1)
                            gridMatched.Rows(gridMatched.RowCount - 3).Cells(0).Value = "DIFF"
                            sprMatched_Freeze()
                            ' The difference goes on the opposite side so that the totals balance.
                            ' Example: debit 100 and credit 150 give -50, which is written as
                            ' 50.00 debit. A difference of 0 is written as credit 0.00.
                            nDifference = Math.Round(TotalDebit() - TotalCredit(), 2)
                            If nDifference < 0 Then
                                gridMatched.Rows(gridMatched.RowCount - 3).Cells(lColMatchedAmountDebit).Value = VB6.Format(nDifference * -1, "##,##0.00")
                            Else
                                gridMatched.Rows(gridMatched.RowCount - 3).Cells(lColMatchedAmountCredit).Value = VB6.Format(nDifference, "##,##0.00")
                            End If
                            If bUseOriginalAmount Then
                                gridMatched.Rows(gridMatched.RowCount - 3).Cells(lColMatchedCurrency).Value = oPayment.MON_OriginallyPaidCurrency
                            Else
                                gridMatched.Rows(gridMatched.RowCount - 3).Cells(lColMatchedCurrency).Value = oPayment.MON_InvoiceCurrency
                            End If
                            ' The balancing row gets ledger account 99999 and a fixed free text.
                            ' The totals are refreshed before MatchItem(False) is called, and the
                            ' result of that call is not used.
                            gridMatched.Rows(gridMatched.RowCount - 3).Cells(lColMatchedLedgerAccount).Value = "99999"
                            gridMatched.Rows(gridMatched.RowCount - 3).Cells(lColMatchedFreetext).Value = "Ikke postert i PelnoVik"
                            sprMatchedUpdateTotalLine()
                            If MatchItem(False) Then
                            End If
                        Else
                            ' Outside ODIN, the payment is marked omitted by status "-1", by being
                            ' sent to the special report and by a "(*) " prefix on its name. The
                            ' prefix is removed again when the omission is undone.
                            oPayment.StatusCode = "-1"
                            oPayment.ToSpecialReport = True
                            oPayment.E_Name = "(*) " & oPayment.E_Name
                            ' After a successful save, the caption and the progress are refreshed.
                            ' On failure, the error text from oBabelFiles is shown and the omitted
                            ' values stay set on oPayment.
                            If oBabelFiles.MATCH_SavePayment() Then
                                ShowProgressInHeading()
                                UpdateProgress()
                            Else
                                lblError.Text = oBabelFiles.MATCH_ErrorText
                            End If
                        End If
                    Else
                        MsgBox("The function 'Print omitted payments' are started by another user." & vbCrLf & "You can't change the status on the payment. Please wait, and try again.", MsgBoxStyle.Information)
                        ' The toggle above is reversed, so the flag again matches the saved state
                        ' of the payment.
                        bOmitPayment = False
                    End If
                Else
                    ' Without a button press, an omitted payment only gets its overlay shown,
                    ' positioned exactly as above.
                    imgOmitCoveringPayment.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Frame2.Top) + 2000)
                    imgOmitCoveringPayment.Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Frame2.Left) + 5300)
                    imgOmitCoveringPayment.Width = VB6.TwipsToPixelsX(2000)
                    imgOmitCoveringPayment.Height = VB6.TwipsToPixelsY(2000)
                    imgOmitCoveringPayment.BringToFront()
                    imgOmitCoveringPayment.Visible = True
                End If
            End If
        Else
            If bOmitButtonPressed Then
                If Not bb_utils.IsFunctionPrintOmittedInProgress(oBabelFile.VB_Profile.Company_ID) Then
                    ' Un-omitting undoes the match and sets status "02", takes the payment off the
                    ' special report and removes the name prefix before saving.
                    oPayment.MATCH_Undo()
                    oPayment.StatusCode = "02"
                    oPayment.ToSpecialReport = False
                    oPayment.E_Name = oPayment.E_Name.Replace("(*) ", "")
                    If oBabelFiles.MATCH_SavePayment() Then
                        ShowProgressInHeading()
                        UpdateProgress()
                    Else
                        lblError.Text = oBabelFiles.MATCH_ErrorText
                    End If
                    imgOmitCoveringPayment.Visible = False
                Else
                    MsgBox("The function 'Print omitted payments' are started by another user." & vbCrLf & "You can't change the status on the payment. Please wait, and try again.", MsgBoxStyle.Information)
                    ' Restores the omitted flag that the toggle cleared, because the change was
                    ' refused.
                    bOmitPayment = True
                End If
            Else
                imgOmitCoveringPayment.Visible = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads the current position and the number of open items from oBabelFiles and writes them
    ''' into the form caption after the upper-cased client name. Str adds a leading space to
    ''' positive numbers, so 3 of 10 shows as " 3/ 10". Reaching the last position sets
    ''' bLastPaymentReachedAndMatched. It is not cleared here.
    ''' </summary>
    Private Sub ShowProgressInHeading()

        lNoAmongPayments = oBabelFiles.MATCH_NoAmongItems(True)
        lTotalNumberOfPayments = oBabelFiles.MATCH_NoOfOpenItems
        If lNoAmongPayments = lTotalNumberOfPayments Then
            bLastPaymentReachedAndMatched = True
        End If
        Me.Text = UCase(oClient.Name) & "  -  " & lrs_BBExe.LRS(60307, Nothing, Nothing, Nothing) & " " & Str(lNoAmongPayments) & "/" & Str(lTotalNumberOfPayments)

    End Sub

    ''' <summary>
    ''' Enables first/previous and next/last according to the position of the current payment.
    ''' Toolbar items 0 to 3 follow the same rules as mnuFirst, mnuPrevious, mnuNext and mnuLast.
    ''' When there is a single payment, the first branch applies and all four stay disabled.
    ''' </summary>
    Private Function EnableDisableMovementButtons() As Boolean

        If lNoAmongPayments = 1 Then
            ToolbarMatchManual.Items(0).Enabled = False
            ToolbarMatchManual.Items(1).Enabled = False
            ToolbarMatchManual.Items(2).Enabled = (lTotalNumberOfPayments > 1)
            ToolbarMatchManual.Items(3).Enabled = (lTotalNumberOfPayments > 1)
            mnuFirst.Enabled = False
            mnuPrevious.Enabled = False
            mnuNext.Enabled = (lTotalNumberOfPayments > 1)
            mnuLast.Enabled = (lTotalNumberOfPayments > 1)
        ElseIf lNoAmongPayments = lTotalNumberOfPayments Then
            ToolbarMatchManual.Items(0).Enabled = True
            ToolbarMatchManual.Items(1).Enabled = True
            ToolbarMatchManual.Items(2).Enabled = False
            ToolbarMatchManual.Items(3).Enabled = False
            mnuFirst.Enabled = True
            mnuPrevious.Enabled = True
            mnuNext.Enabled = False
            mnuLast.Enabled = False
        Else
            ToolbarMatchManual.Items(0).Enabled = True
            ToolbarMatchManual.Items(1).Enabled = True
            ToolbarMatchManual.Items(2).Enabled = True
            ToolbarMatchManual.Items(3).Enabled = True
            mnuFirst.Enabled = True
            mnuPrevious.Enabled = True
            mnuNext.Enabled = True
            mnuLast.Enabled = True
        End If

        ' The matched image is shown on top only when the current payment's status is Matched.
        If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched Then
            ImgMatched.Visible = True
            ImgMatched.BringToFront()
        Else
            ImgMatched.Visible = False
        End If

        ' Focus goes to the invoice search box after every call, so the user can type a search at
        ' once.
        txtInvoiceSeek.Focus()

    End Function
End Class
