' Handlers and helpers for the manual matching form. They step back to the previous payment or
' invoice, toggle and place the gridERP filter icons, stamp and show the payment note, copy payer
' labels into the free-search toolbar box, paste into and report errors from gridMatched, mark or
' unmark gridERP rows in bulk, and pull numbers out of the current payment with description
' patterns. Several handlers share form flags. bFilterIsOn picks the visible filter icon and the
' hidden rows. bInitialPresentation suppresses TextChanged and CellEnter work while values are set
' by code. bAllGridERPRecordsAreMarked remembers which way chkERPAll last toggled. myPreviousItem
' only moves after CheckIfChangesAreDoneInSPRMatched reports no pending changes.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class frmMATCH_Manual
    Inherits System.Windows.Forms.Form

    '*********************************************************************************
    '* Name:       myPreviousItem                                                    *
    '* Descripton: Used from the 'MoveTo'-function and the 'hotkey'-function         *
    '********************************************************************************* 
    Private Function myPreviousItem(Optional ByRef bUnLock As Boolean = True) As Boolean
        Dim bGoOn As Boolean, bOK As Boolean, bReturnValue As Boolean
        Dim i As Integer, e As Integer, l As Integer

        ' i, e and l keep the indexes of the payment shown when the method starts. They are used
        ' to unlock that payment once an earlier one is accepted, and to retrieve it again when
        ' there is no earlier payment.
        i = oBabelFiles.Item(1).Index
        e = oBabelFiles.Item(1).Batches.Item(1).Index
        l = oBabelFiles.Item(1).Batches.Item(1).Payments.Item(1).Index

        ' Check for changes done in the gridMatched before moving away, 10.07.2012
        ' Can goof up shifting between batches
        If Me.CheckIfChangesAreDoneInSPRMatched Then
            'THe function has already asked the user if he wants to save, will retain or save, 20.09.2016
            ' We can't re-enter the CheckIfChanges... event from another call to the CheckIf... function
            ' hence we retain changes;
            bGoOn = False
            bOK = False
        Else
            bGoOn = True
        End If

        ' MnuMatch is re-enabled on every path. The return value starts as bGoOn, so a move
        ' cancelled because of pending gridMatched changes returns False and leaves the current
        ' payment in place.
        MnuMatch.Enabled = True
        bReturnValue = bGoOn
        If bGoOn Then
            ' Mode 1 steps payment by payment through oBabelFiles. Any other mode steps within the
            ' current payment's invoices through PreviousInvoice.
            If Mode = 1 Then
                ' Each pass moves back one payment and tests it. Locked payments, and payments the
                ' ERP open-check rejects, leave bOK False so the loop goes back again. The loop
                ' ends on an accepted payment (Exit Do) or when the start is reached, where bOK is
                ' forced True.
                Do While Not bOK
                    If oBabelFiles.MATCH_PreviousPayment(True, False) Then
                        'Added 11.11.2013
                        lRealInvoiceCounter = 1

                        'What to do when we have skipped branches in 'MoveTo',09.10.2012
                        If bActivePaymentIsMatched Then
                            ' Stepping back clears whichever of the two position flags is set.
                            ' bActivePaymentIsMatched is checked first, so only one flag is
                            ' cleared per step.
                            bActivePaymentIsMatched = False
                        Else
                            If bLastPaymentReachedAndMatched = False Then
                                'Do nothing, proceed to Filter
                            Else
                                bLastPaymentReachedAndMatched = False
                                'Do nothing, results already filtered.
                            End If
                        End If

                        ' IsPaymentLocked is given the indexes of the payment
                        ' MATCH_PreviousPayment just made current. It also sets bManMatchFromERP,
                        ' which later matching code reads.
                        If IsPaymentLocked(oBabelFiles.Item(1).Index, oBabelFiles.Item(1).Batches.Item(1).Index, oBabelFiles.Item(1).Batches.Item(1).Payments.Item(1).Index, bManMatchFromERP) Then
                            bOK = False
                        Else
                            ' Check if we can allow change of the payment according to the
                            '   possibility that the payment may be open in ERP
                            ' NB! bManMatchFromERP was set in IsPaymentLocked()
                            bOK = True
                        End If

                        If bOK Then
                            'Test if ERP-SQL is filled and mark in main screen if exists.
                            If bERPSQLExist Then
                                ' If LoadSQLs fails, ExitManual(True, False) is called, but this
                                ' method does not return and goes on to the ERP check.
                                If Not LoadSQLs(oBabelFiles.Item(1).Batches.Item(1).Payments.Item(1).I_Account) Then
                                    ' do not save changes since this is an error-exit
                                    ExitManual(True, False)
                                End If
                                ' When the ERP check accepts the payment, the payment left behind
                                ' (i, e, l) is unlocked and the loop exits. Otherwise the newly
                                ' reached payment is unlocked again, and the loop moves on to the
                                ' one before it.
                                If bb_utils.CheckIfPaymentIsOpenInERP(oBabelFiles.Item(1).Batches.Item(1).Payments.Item(1), oClient, sCheckERPSQL, bCheckIfPaymentIsOpenInERP, True, Nothing, 0) Then
                                    bOK = True
                                    UnlockPayment(i, e, l, False)
                                Else
                                    'Unless removed in Readfrom...modules:
                                    UnlockPayment(oBabelFiles.Item(1).Index, oBabelFiles.Item(1).Batches.Item(1).Index, oBabelFiles.Item(1).Batches.Item(1).Payments.Item(1).Index, False)
                                    bOK = False
                                End If
                            Else
                                ' Without ERP SQL there is no open check. Any payment that is not
                                ' locked is accepted, and the starting payment is released.
                                If Not LoadSQLs(oBabelFiles.Item(1).Batches.Item(1).Payments.Item(1).I_Account) Then
                                    ' do not save changes since this is an error-exit
                                    ExitManual(True, False)
                                End If
                                UnlockPayment(i, e, l, False)
                            End If

                            If bOK Then
                                Exit Do
                            End If
                        End If
                    Else
                        'No more previous items
                        lblError.Text = oBabelFiles.MATCH_ErrorText
                        ' Reaching the first payment ends the loop with a message and a False
                        ' return. MATCH_RetrieveData is then called with the saved i, e, l so the
                        ' starting payment is current again; if that fails, error 1 is raised.
                        bOK = True
                        Beep()
                        MsgBox(oBabelFiles.MATCH_ErrorText, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)
                        bReturnValue = False

                        'Finds again, in case the original open file has been closed
                        If Not oBabelFiles.MATCH_RetrieveData(False, oBabelFiles.VB_Profile.Company_ID, False, False, True, i, e, l) Then
                            Err.Raise(1, "PreviousItem", "An unexpected error has occured, Contact Your dealer!")
                        End If

                    End If
                Loop
            Else
                ' In invoice mode a failed PreviousInvoice only shows the LRS(60103) text and
                ' beeps. bReturnValue stays True here, unlike the payment-mode end case.
                If PreviousInvoice() Then
                    'Do nothing
                Else
                    'No more previous items
                    lblError.Text = LRS(60103, Nothing, Nothing, Nothing)
                    Beep()
                End If
            End If
        End If

        ' Focus handling runs after every outcome, including a cancelled move. It only selects the
        ' invoice-seek box when the form is loaded and that toolbar item is both enabled and
        ' visible.
        If bLoaded And ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Enabled And ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Visible Then
            If bNoERPConnection Then
                'Do not setfocus in the toolbar because it will goof up spr_match
                SetFocusInsprMatched() 'This will happen also when we are using F5 (change payment) while being in spr_match
            Else
                ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Select()
            End If
        Else
            ' 30.01.2018 - acknowledges focus between FreeSearch and SeekResult
            ToolbarMatchManual.Items(BtntxtInvoiceSeek).Text = ToolbarMatchManual.Items(BtntxtInvoiceSeek).Text
        End If
        Return bReturnValue
    End Function

    ''' <summary>
    ''' Closing the demo text hides the text and its close picture, and shows the cmdDemo button
    ''' again.
    ''' </summary>
    Private Sub PictureDemoExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureDemoExit.Click
        txtDemoText.Visible = False
        PictureDemoExit.Visible = False
        cmdDemo.Visible = True
    End Sub
    ''' <summary>
    ''' Both filter pictures are stacked at gridERP's top-left corner, 1 pixel down and 16 left. For
    ''' example, frameSeekResult.Top 100 and gridERP.Top 20 give Top 121. Only one picture is shown,
    ''' chosen by bFilterIsOn. Hiding also hides chkERPAll, but showing does not make chkERPAll
    ''' visible.
    ''' </summary>
    Private Sub FilterVisible(ByVal bVisible As Boolean)

        PictureFilterOn.Top = Me.frameSeekResult.Top + gridERP.Top + 1
        PictureFilterOn.Left = Me.frameSeekResult.Left + gridERP.Left - 16
        PictureFilterOff.Top = Me.frameSeekResult.Top + gridERP.Top + 1
        PictureFilterOff.Left = Me.frameSeekResult.Left + gridERP.Left - 16

        PictureFilterOn.BringToFront()
        PictureFilterOff.BringToFront()

        If Not bVisible Then
            PictureFilterOn.Visible = False
            PictureFilterOff.Visible = False
            chkERPAll.Visible = False
        Else
            If bFilterIsOn Then
                PictureFilterOn.Visible = True
                PictureFilterOff.Visible = False
            Else
                PictureFilterOn.Visible = False
                PictureFilterOff.Visible = True
            End If
        End If

    End Sub
    ''' <summary>
    ''' Both pictures call FilterSet, so clicking whichever picture is showing toggles the filter.
    ''' </summary>
    Private Sub PictureFilterOn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PictureFilterOn.Click
        FilterSet()
    End Sub
    Private Sub PictureFilterOff_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PictureFilterOff.Click
        FilterSet()
    End Sub
    ''' <summary>
    ''' Flips bFilterIsOn, swaps the pictures, then walks every gridERP row. With the filter on,
    ''' rows where Hiderow of the lCol_Filter cell is True are hidden, and other rows keep their
    ''' current visibility. With the filter off, every row is shown.
    ''' </summary>
    Private Sub FilterSet()
        ' ----- Filter toggle button
        If bFilterIsOn Then
            bFilterIsOn = False
            PictureFilterOn.Visible = False
            PictureFilterOff.Visible = True
        Else
            bFilterIsOn = True
            PictureFilterOn.Visible = True
            PictureFilterOff.Visible = False
        End If

        Dim i As Integer

        With gridERP
            For i = 0 To .RowCount - 1
                If bFilterIsOn Then
                    If Hiderow(.Rows(i).Cells(lCol_Filter).Value) Then
                        .Rows(i).Visible = False
                    End If
                Else
                    .Rows(i).Visible = True
                End If
            Next i
        End With
    End Sub

    Private Sub mnuGuleSider_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuGuleSider.Click

        ' Opens the payer name from lblPayerName through ShellExecute with the "open" verb and
        ' show command 5, appended to the search address.
        Call ShellExecute(Me.Handle.ToInt32, "open", "http://www.gulesider.no/finn:" & Me.lblPayerName.Text, "", "", 5)
    End Sub

    Private Sub mnuPrintOmitted_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPrintOmitted.Click
        ' The omitted-items print reuses PrintUnMatched with the "Deleted" selector.
        PrintUnMatched("Deleted")
    End Sub

    Private Sub txtNote_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtNote.TextChanged

        Dim lStartline As Long

        lStartline = 0

        ' A stamp line is prefixed only when the caret is in the first two characters and the text
        ' is not being set by code. Setting Text raises TextChanged again, so bInitialPresentation
        ' is held True around the assignment to stop the handler re-entering itself.
        If txtNote.SelectionStart < 2 And Not bInitialPresentation Then
            ' 19.03.2019 - Observed that when we used F-function to go to previous or next payment we looped here
            ' when copying the name of the user and the dates into the new note.
            bInitialPresentation = True
            txtNote.Text = Environ("Username") & " " & VB6.Format(Date.Now, "yyyy.mm.dd") & "-" & VB6.Format(Date.Now, "hh:mm:ss") & vbCrLf & txtNote.Text
            bInitialPresentation = False
            ' The caret is placed just after the stamp. The stamp is the user name plus 22 fixed
            ' characters (space, 10-character date, dash, 8-character time, CrLf), so a 3-letter
            ' user name puts the caret at 25.
            lStartline = Len(Environ("Username") & " " & VB6.Format(Date.Now, "yyyy.mm.dd") & "-" & VB6.Format(Date.Now, "hh:mm:ss") & vbCrLf)
            txtNote.SelectionStart = lStartline
        End If

    End Sub

    Public Sub mnuNote_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuNote.Click
        ' Showing the note sets bInitialPresentation first, so loading oPayment.Match_Note does
        ' not trigger the stamp in txtNote_TextChanged. The flag is cleared after either branch.
        If Not txtNote.Visible Then
            bInitialPresentation = True ' 14.03.2019 - Avoiding a loop that happens when we use F-functions and txtNote may have changed
            imgYellowPin.Visible = True
            txtNote.Visible = True
            txtNote.Text = oPayment.Match_Note
            txtNote.Focus()
        Else
            txtNote.Visible = False
            imgYellowPin.Visible = False
        End If
        bInitialPresentation = False 'Enable events that may change the txtNote.
    End Sub

    Private Sub lblPayersAdr1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblPayersAdr1.Click

        'Make it possible to click the own bank's name
        Dim sString As String = ""
        Dim iCounter As Integer = 0
        Dim sSplitArr() As String

        If sSpecial = "LHL" Then
            'Starts here with resetting the string in the toolbar + adding a wildcard at the end when clicking the name
            sSplitArr = Split(lblPayersAdr1.Text, " ")

            For iCounter = 0 To sSplitArr.GetUpperBound(0) - 1
                sString = sString & IIf(iCounter > 0, " ", "") & sSplitArr(iCounter)
            Next iCounter

            If Not EmptyString(sString) Then
                ToolbarMatchManual.Items(BtntxtFreeSeek).Text = sString & "%"
            End If

        Else
            ' Otherwise the whole address line is copied unchanged into the free-search box.
            ToolbarMatchManual.Items(BtntxtFreeSeek).Text = Me.lblPayersAdr1.Text

        End If

    End Sub

    Private Sub lblPayersAdr2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblPayersAdr2.Click
        ToolbarMatchManual.Items(BtntxtFreeSeek).Text = Me.lblPayersAdr2.Text
    End Sub

    Private Sub lblRef1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblRef1.Click
        ' lblRef1 copies its trimmed text to the clipboard only when it is not blank, but always
        ' puts its untrimmed text into the free-search box. lblRef2 does both only when
        ' EmptyString is False.
        If Trim(lblRef1.Text) <> "" Then
            My.Computer.Clipboard.SetText(Trim(lblRef1.Text))
        End If
        ToolbarMatchManual.Items(BtntxtFreeSeek).Text = Me.lblRef1.Text
    End Sub
    Private Sub lblRef2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblRef2.Click
        If EmptyString(Me.lblRef2.Text) Then
            'Do nothing
        Else
            My.Computer.Clipboard.SetText(Trim(lblRef2.Text))
            ToolbarMatchManual.Items(BtntxtFreeSeek).Text = Me.lblRef2.Text
        End If
    End Sub

    Private Sub gridMatched_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles gridMatched.DataError
        ' Each Context check is an exact equality test, so a combined context flag shows none of
        ' these messages.
        If (e.Context = DataGridViewDataErrorContexts.Commit) Then
            MessageBox.Show("Commit error")
        End If
        If (e.Context = DataGridViewDataErrorContexts.CurrentCellChange) Then
            MessageBox.Show("Cell change")
        End If
        If (e.Context = DataGridViewDataErrorContexts.Parsing) Then
            MessageBox.Show("parsing error")
        End If
        If (e.Context = DataGridViewDataErrorContexts.LeaveControl) Then
            MessageBox.Show("leave control error")
        End If
        ' Only a ConstraintException is handled quietly: the row and cell are marked with error
        ' text and the throw is suppressed. Other exceptions keep the grid's ThrowException
        ' setting.
        If (TypeOf (e.Exception) Is ConstraintException) Then
            Dim view As DataGridView = CType(sender, DataGridView)
            view.Rows(e.RowIndex).ErrorText = "an error"
            view.Rows(e.RowIndex).Cells(e.ColumnIndex).ErrorText = "an error"
            e.ThrowException = False
        End If
    End Sub

    Private Sub gridMatched_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridMatched.CellEnter
        If Not bInitialPresentation Then
            ' On the first row, entering a read-only cell left of iLastEditableColumn sends a Tab
            ' to move on to the next cell. This is skipped while bInitialPresentation is set, so
            ' filling the grid from code generates no keystrokes.
            If gridMatched.CurrentRow.Index = 0 And e.ColumnIndex < iLastEditableColumn Then
                If gridMatched.CurrentRow.Cells(e.ColumnIndex).ReadOnly Then
                    System.Windows.Forms.SendKeys.Send("{tab}")
                End If
            End If
        End If
    End Sub

    Private Sub gridMatched_CellMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles gridMatched.CellMouseDown
        ' Allows us to paste data into the cells when rightclicking on the cell

        Dim sTmp As String = ""

        ' Right-clicking a real cell (header clicks give index -1) pastes the clipboard text as
        ' the cell value. CR and LF are stripped first, so "12 34" followed by CrLf becomes "12
        ' 34".
        If e.Button = System.Windows.Forms.MouseButtons.Right AndAlso e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then
            If Not EmptyString(My.Computer.Clipboard.GetText()) Then
                With gridMatched
                    sTmp = My.Computer.Clipboard.GetText
                    'In case there are any CR or LF in the string to be pasted, remove CrLf
                    sTmp = sTmp.Replace(vbCr, "").Replace(vbLf, "")
                    .Rows(e.RowIndex).Cells(e.ColumnIndex).Value = sTmp
                End With
            End If
        End If
    End Sub

    Private Sub chkERPAll_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkERPAll.CheckedChanged
        ' Tag-property used to tell if we can fire the _click-event of the grid
        Dim lCounter As Integer = 0
        Dim lCounter2 As Integer = 0
        Dim aInvoices() As Integer

        With gridERP
            ' Added 09.10.2008 If all rows are selected unselect before running through code
            ' Added tag to avoid the _Click event, 27.10.2008
            If .SelectedRows.Count > 1 Then
                chkERPAll.Tag = "DoNotFireEvent"
                ' Indexes of rows that are both selected and visible are collected first. They are
                ' then clicked through gridERP_CellClick on column 0, so the clicks do not disturb
                ' the selection scan.
                For lCounter2 = 0 To gridERP.RowCount - 1
                    If gridERP.Rows(lCounter2).Selected Then
                        If gridERP.Rows(lCounter2).Visible Then
                            If aInvoices Is Nothing Then
                                ReDim aInvoices(0)
                            Else
                                ReDim Preserve aInvoices(aInvoices.GetUpperBound(0) + 1)
                            End If
                            aInvoices(aInvoices.GetUpperBound(0)) = lCounter2
                        End If
                    End If
                Next lCounter2

                If Not aInvoices Is Nothing Then
                    For lCounter2 = 0 To aInvoices.GetUpperBound(0)
                        gridERP_CellClick(gridERP, New System.Windows.Forms.DataGridViewCellEventArgs(0, aInvoices(lCounter2)))
                    Next lCounter2
                End If

                ReDim aInvoices(0)

                chkERPAll.Tag = ""

            Else
                ' No rows selected. Either all rows are to be marked or opposite
                If chkERPAll.Tag <> "DoNotFireEvent" Then

                    ' We only want to process visible rows in the grid
                    If Not bAllGridERPRecordsAreMarked Then

                        ' Need to mark all visible rows if not already done
                        For lCounter = 0 To .RowCount - 1
                            If .Rows(lCounter).Visible Then
                                If .Rows(lCounter).Cells(0).Value = False Then
                                    gridERP_CellClick(gridERP, New System.Windows.Forms.DataGridViewCellEventArgs(0, lCounter))
                                End If
                            End If
                        Next lCounter
                        bAllGridERPRecordsAreMarked = True
                    Else
                        For lCounter = 0 To .RowCount - 1
                            If .Rows(lCounter).Visible Then
                                If .Rows(lCounter).Cells(0).Value = True Then
                                    gridERP_CellClick(gridERP, New System.Windows.Forms.DataGridViewCellEventArgs(0, lCounter))
                                End If
                            End If
                        Next lCounter
                        bAllGridERPRecordsAreMarked = False
                    End If
                End If
            End If
        End With

    End Sub

    Private Sub mnuCoordinateORandBBDB_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuCoordinateORandBBDB.Click
        CoordinateOpenItems()
    End Sub
    Private Sub mnuPrintSpecial_Click1(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPrintSpecial.Click
        PrintSpecial()
    End Sub

    Private Sub mnuFilterProposed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFilterProposed.Click
        ' sFilter and oBabelFiles.FilterType are set to the same value, and the filter menu check
        ' marks are kept exclusive.
        sFilter = "PROPOSED"
        oBabelFiles.FilterType = "PROPOSED"

        Me.mnuFilterAll.Checked = False
        Me.mnuFilterAnonymous.Checked = False
        Me.mnuFilterMine.Checked = False
        mnuFilterSpecial.Checked = False
        Me.mnuFilterProposed.Checked = True

    End Sub

    ''' <summary>
    ''' Adds the three role codes to the combo cell. The "NOVALUE" default means the cell's value is
    ''' left as it is.
    ''' </summary>
    Private Sub Evdarel_PopulateWithRole(ByRef cbCell As DataGridViewComboBoxCell, Optional ByVal sValue As String = "NOVALUE")
        cbCell.Items.Add("BL")
        cbCell.Items.Add("B1")
        cbCell.Items.Add("BC")
        If sValue <> "NOVALUE" Then
            cbCell.Value = sValue
        End If
    End Sub

    Private Function QUARONIA_RetrieveKontraktsnumber() As String
        Dim sContractNumber As String
        Dim bFoundInvoiceNumber As Boolean

        sContractNumber = ""
        bFoundInvoiceNumber = False

        Try
            bFoundInvoiceNumber = False
            If Not oPayment Is Nothing Then
                oPayment.MATCH_Undo()

                'Try to find match with format 1#######
                oPayment.MATCH_NoOfLeadingZeros = 0
                oPayment.MATCH_InvoiceDescription = "@1#######@"
                oPayment.MATCH_ExtractInvoiceNo("")
                If oPayment.MATCH_PossibleNumberOfInvoices = 0 Then
                    'Try to find match with format 1#####
                    oPayment.MATCH_NoOfLeadingZeros = 0
                    oPayment.MATCH_InvoiceDescription = "@1#####@"
                    oPayment.MATCH_ExtractInvoiceNo("")
                    If oPayment.MATCH_PossibleNumberOfInvoices = 1 Then
                        sContractNumber = oPayment.MATCH_InvoiceNumber
                        bFoundInvoiceNumber = True
                    Else
                        sContractNumber = "Kontr.nr."
                    End If
                ElseIf oPayment.MATCH_PossibleNumberOfInvoices = 1 Then
                    sContractNumber = oPayment.MATCH_InvoiceNumber
                    bFoundInvoiceNumber = True
                Else
                    sContractNumber = "Kontr.nr."
                End If

                If Not bFoundInvoiceNumber Then
                    'Try to find match with format 5#######
                    oPayment.MATCH_NoOfLeadingZeros = 0
                    oPayment.MATCH_InvoiceDescription = "@5#######@"
                    oPayment.MATCH_ExtractInvoiceNo("")
                    If oPayment.MATCH_PossibleNumberOfInvoices = 0 Then
                        sContractNumber = "Kontr.nr."
                    ElseIf oPayment.MATCH_PossibleNumberOfInvoices = 1 Then
                        sContractNumber = oPayment.MATCH_InvoiceNumber
                        bFoundInvoiceNumber = True
                    Else
                        sContractNumber = "Kontr.nr."
                    End If
                End If
            End If
            If Not oPayment Is Nothing AndAlso oPayment.MATCH_Reset() Then
            End If
        Catch ex As Exception
            ' On an exception the message is shown and whatever sContractNumber held at that point
            ' is returned.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)

        End Try

        Return sContractNumber

    End Function
    ''********* END FUNCTION QUARONIA_RetrieveKontraktsnumber ******************************
    Private Function QUARONIA_RetrieveLaanNumber() As String
        ' Both "@31#####@" and "@31######@" are extracted before the candidate count is read. A
        ' single candidate becomes the result; otherwise "Låne.nr." is returned. MATCH_Undo runs
        ' before and MATCH_Reset after.
        Dim sLaanNumber As String

        sLaanNumber = ""

        Try
            oPayment.MATCH_Undo()
            If Not oPayment Is Nothing Then

                'Try to find match with format 31##### or 31######
                oPayment.MATCH_NoOfLeadingZeros = 0
                oPayment.MATCH_InvoiceDescription = "@31#####@"
                oPayment.MATCH_ExtractInvoiceNo("")

                oPayment.MATCH_InvoiceDescription = "@31######@"
                oPayment.MATCH_ExtractInvoiceNo("")

                If oPayment.MATCH_PossibleNumberOfInvoices = 1 Then
                    sLaanNumber = oPayment.MATCH_InvoiceNumber
                Else
                    sLaanNumber = "Låne.nr."
                End If
            End If
            If oPayment.MATCH_Reset() Then
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)

        End Try

        Return sLaanNumber

    End Function
    ''********* END FUNCTION QUARONIA_RetrieveLaanNumber ******************************

    ''********* START FUNCTION ZENRITEC_WarnAboutInvoiceDate *************
    Private Function ZENRITEC_WarnAboutInvoiceDate(ByVal sInvoiceDate As String, ByVal sPaymentDate As String, ByVal oPayment As valdeNia.Payment) As Boolean
        ' The dates are compared as strings, so they follow date order only when both have the
        ' same fixed-width year-first layout, for example "20190102" > "20181231". A later invoice
        ' date asks the user; True means the match may stand.
        If sInvoiceDate > sPaymentDate Then
            ' MON_InvoiceAmount is shown divided by 100, so 12345 displays as 123.45.
            If MsgBox("The chosen invoice is posted later than the payment has been made." & vbCrLf & "Name: " & oPayment.E_Name & vbCrLf & "Amount: " & (oPayment.MON_InvoiceAmount / 100).ToString() & vbCrLf & "Payment date: " & StringToDate(sPaymentDate) & vbCrLf & "Invoice posting date: " & StringToDate(sInvoiceDate) & vbCrLf & vbCrLf & "Are you sure you want to continue?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function
    ''********* END FUNCTION ZENRITEC_WarnAboutInvoiceDate *************

    ''********* START FUNCTION ZENRITEC_CheckAutoMatchedForDate *************
    Private Function ZENRITEC_CheckAutoMatchedForDate() As Boolean
        Dim bCheckAutoMatchedForDate As Boolean
        Dim sPaymentDate As String = ""
        Dim oInvoice As valdeNia.Invoice

        ' Retrieves data for company 1, then checks every invoice of every payment against that
        ' payment's DATE_Payment, with dashes stripped from MyField. When the user refuses an
        ' invoice, the payment's match is undone and the data is saved straight away.
        If oBabelFiles.MATCH_RetrieveData(False, 1, True, False, True, 0, 0, 0) Then
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        sPaymentDate = oPayment.DATE_Payment
                        For Each oInvoice In oPayment.Invoices
                            If Not ZENRITEC_WarnAboutInvoiceDate(Replace(oInvoice.MyField, "-", ""), sPaymentDate, oPayment) Then
                                oPayment.MATCH_Undo()
                                oBabelFiles.MATCH_SaveData(False, True, False, False, "", False, False)
                            End If
                        Next oInvoice
                    Next oPayment
                Next oBatch
            Next oBabelFile
        End If

        Return bCheckAutoMatchedForDate
    End Function
    ''********* END FUNCTION ZENRITEC_CheckAutoMatchedForDate ******************************
End Class
