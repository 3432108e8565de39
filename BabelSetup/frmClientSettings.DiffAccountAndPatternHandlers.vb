' Event handlers for the client settings form that maintain difference accounts, pattern groups
' and the matching-difference grid, and that handle Return-key navigation and closing the form.
' New difference accounts and pattern groups are built from the entry fields and added to their
' list boxes. Account removals are queued in arrays, while pattern-group removals go to the
' database at once through the shared data access object oMyDal. The difference grid on
' frmMatchDiff is filled from the reader that dbGetMatch_Diff leaves on oMyDal, shown modally, and
' then written back row by row as DELETE, INSERT or UPDATE statements. The shared flags
' bAnythingChanged and bPatternChanged record edits, and OK and Cancel close oMyDal and the detail
' forms before this form closes.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Friend Class frmClientSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds one tab-separated list line from the entry fields: name padded to width 100, trimmed
    ''' pattern, trimmed text, type number, an optional flag word and two trailing tabs. The removal
    ''' handlers cut the name back out with Left(..., 100).
    ''' </summary>
    Private Sub cmdAddEasyDiffAccount_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddEasyDiffAccount.Click
        Dim sTmp As String

        ' Nothing is added unless a client is selected.
        If Not ClientSelected() Then
            Exit Sub
        End If

        ' The name must be non-blank after trimming, but the pattern is only checked for length,
        ' so a pattern of spaces passes here and is stored as empty by the Trim below.
        If VB.Len(VB.Trim(txtDiffAccountName.Text)) > 0 And VB.Len(txtDiffPattern.Text) > 0 Then

            sTmp = ""
            sTmp = sTmp & PadRight(txtDiffAccountName.Text, 100, " ") & vbTab
            sTmp = sTmp & VB.Trim(txtDiffPattern.Text) & vbTab
            sTmp = sTmp & VB.Trim(txtDiffText.Text) & vbTab
            ' Type is the 1-based combo position, and Str puts a leading space before non-negative
            ' numbers. The first entry, index 0, is written as " 1".
            sTmp = sTmp & Str(cmbDiffType.SelectedIndex + 1) & vbTab
            ' Unmatched wins when both boxes are checked. NOMATCH is followed by its own tab, so
            ' the line ends "NOMATCH" plus three tabs, while CASHDISCOUNT or no flag ends with two
            ' tabs.
            If chkUnmatchedAccount.CheckState = System.Windows.Forms.CheckState.Checked Then
                sTmp = sTmp & "NOMATCH" & vbTab
            ElseIf chkCashDiscountAccount.CheckState = System.Windows.Forms.CheckState.Checked Then
                sTmp = sTmp & "CASHDISCOUNT"
            Else
                sTmp = sTmp & ""
            End If
            sTmp = sTmp & vbTab & vbTab

            ' The item data is 0 for an account added here. cmdShowMatchDiff_Click later uses the
            ' item data as the account ID.
            lstDiffAccounts.Items.Add(New _MyListBoxItem(sTmp, 0))

            ' Resets the entry fields so the next account can be typed straight in.
            txtDiffAccountName.Text = ""
            txtDiffPattern.Text = ""
            ' Setting SelectedIndex to 0 on an empty combo box would throw, hence the count check.
            If cmbDiffType.Items.Count > 0 Then
                cmbDiffType.SelectedIndex = 0
            End If
            txtDiffText.Text = ""
            chkUnmatchedAccount.CheckState = System.Windows.Forms.CheckState.Unchecked
            chkCashDiscountAccount.CheckState = System.Windows.Forms.CheckState.Unchecked

            ' Set focus to the account field.
            txtDiffAccountName.Focus()

            cmdRemoveDiffAccount.Enabled = True

            ' Selects index 0, the first entry in the list, which is not necessarily the account
            ' just added.
            lstDiffAccounts.SelectedIndex = 0

            cmdShowMatchDiff.Enabled = False

            bAnythingChanged = True

        End If

        ' Runs whether or not an account was added, so the button is enabled after every click
        ' that passes the client check.
        cmdShowMatchDiff.Enabled = True

    End Sub
    ''' <summary>
    ''' Adds a new pattern group named by txtPatternGroup at the top of the list and stores it with
    ''' SavePattern. It then empties the pattern dialog for the new group.
    ''' </summary>
    Private Sub cmdAddEasyPatternGroup_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddEasyPatternGroup.Click
        Dim bReturnValue As Boolean

        If Not ClientSelected() Then
            Exit Sub
        End If

        If VB.Len(VB.Trim(txtPatternGroup.Text)) > 0 Then

            ' Cleared before the list is touched, because selecting the new item below raises
            ' lstPatternGroup_SelectedIndexChanged, which calls SavePattern(True) and possibly
            ' FindPatternInfo.
            bPatternChanged = False

            ' A group cannot be created without a database profile; the user is warned and the
            ' typed name is discarded.
            If cmbdbProfiles.Items.Count = 0 Then
                MsgBox(LRS(60602, Nothing, Nothing, Nothing), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)
                txtPatternGroup.Text = ""
                Exit Sub
            End If

            ' Inserting at 0 shifts the previously selected group down, so the SelectedIndex
            ' assignment that follows changes the selection and fires the handler.
            lstPatternGroup.Items.Insert(0, New _MyListBoxItem(txtPatternGroup.Text, 0))
            lstPatternGroup.SelectedIndex = 0
            ' Set after the selection handler has run, so the explicit SavePattern(False) call
            ' sees the group as changed and with ID 0.
            bPatternChanged = True
            iPatternGroup_ID = 0
            bReturnValue = SavePattern((False))

            ' Clear out old list and old info
            txtPatternGroup.Text = ""
            ' Position cursor at beginning of pattern to make it visible;
            txtPatternGroup.SelectionStart = 0

            ' A group now exists, so removal is possible.
            cmdRemovePatternGroup.Enabled = True
            ' Empties the pattern dialog so that the new group does not show the previous group's
            ' patterns, and gives it the ID the new group was stored under.
            frmPatterns.txtPattern.Text = ""
            frmPatterns.lstPatterns.Items.Clear()
            frmPatterns.SetPatternGroup_ID((iPatternGroup_ID))

            ' Marks the form as edited.
            bAnythingChanged = True

        End If


    End Sub
    ''' <summary>
    ''' Shows and edits the amount differences of the selected difference account in frmMatchDiff,
    ''' then writes the edited rows back to MATCH_Diff. Grid rows hide their database keys in three
    ''' invisible columns, and those keys decide between delete, update and insert.
    ''' </summary>
    Private Sub cmdShowMatchDiff_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShowMatchDiff.Click
        Dim sCompany_ID As String
        Dim iMATCHDiff_ID As Short
        Dim iMATCHDiffAccount_ID As Short
        Dim iTmpMATCH_Diff_ID As Short
        Dim bStoreDifference As Boolean
        Dim iIndex As Short
        Dim sSQL As String
        Dim iNewRow As Long
        Dim oCol As System.Windows.Forms.DataGridViewTextBoxColumn
        Dim oCheckCol As System.Windows.Forms.DataGridViewCheckBoxColumn
        Dim grid As System.Windows.Forms.DataGridView

        ' initialize variables
        sCompany_ID = "1"

        bStoreDifference = False


        ' Does nothing unless a difference account is selected.
        If lstDiffAccounts.SelectedIndex > -1 Then

            ' The list item data is the difference account ID. It is also the account ID given to
            ' newly inserted rows, unless a loaded row overwrites it in the save loop.
            iMATCHDiffAccount_ID = lstDiffAccounts.Items(lstDiffAccounts.SelectedIndex).itemdata

            ' The loop below reads oMyDal's reader after this call. iTmpMATCH_Diff_ID supplies the
            ' MatchDiff_ID of each inserted row and is raised by one per insert.
            DatabaseUtils.dbGetMatch_Diff(oMyDal, iMATCHDiffAccount_ID, iTmpMATCH_Diff_ID)

            ' grid refers to the dialog's own grid, so everything set here shows up in
            ' frmMatchDiff.
            grid = frmMatchDiff.gridDiffs

            grid.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
            ' Adding rows is switched off, so the code appends the blank entry row itself after
            ' loading.
            grid.AllowUserToAddRows = False
            grid.RowHeadersVisible = False
            grid.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            ' Set height of gridrows
            grid.RowTemplate.Height = 18
            grid.BackgroundColor = System.Drawing.Color.White
            grid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Single
            grid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
            grid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells

            frmMatchDiff.lblExplaination.Text = LRS(60507, Nothing, Nothing, Nothing)

            ' Columns and rows are rebuilt on every call; without clearing, each opening would add
            ' another set of seven columns.
            grid.Columns.Clear()
            grid.Rows.Clear()
            ' Column layout used by index below: 0 currency, 1 amount, 2 exact flag, 3 Company_ID,
            ' 4 MATCHDiff_ID, 5 MATCH_DiffAccountID, all hidden from 3 to 5, and 6
            ' adjust-per-invoice flag.
            oCol = New System.Windows.Forms.DataGridViewTextBoxColumn
            ' remove : from text in HeaderText
            oCol.HeaderText = Replace(LRS(60212, Nothing, Nothing, Nothing), ":", "") 'Valuta
            oCol.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
            oCol.Width = WidthFromSpreadToGrid(8)
            grid.Columns.Add(oCol)

            oCol = New System.Windows.Forms.DataGridViewTextBoxColumn
            oCol.HeaderText = Replace(LRS(60211, Nothing, Nothing, Nothing), ":", "") 'Beløp
            oCol.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
            oCol.Width = WidthFromSpreadToGrid(10)
            grid.Columns.Add(oCol)

            oCheckCol = New System.Windows.Forms.DataGridViewCheckBoxColumn
            oCheckCol.HeaderText = LRS(60412, Nothing, Nothing, Nothing) 'Defines if the diff item is exact
            oCheckCol.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
            oCheckCol.Width = WidthFromSpreadToGrid(6)
            oCheckCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
            oCheckCol.FlatStyle = System.Windows.Forms.FlatStyle.Standard
            oCheckCol.CellTemplate = New System.Windows.Forms.DataGridViewCheckBoxCell()
            oCheckCol.TrueValue = True
            oCheckCol.FalseValue = False
            grid.Columns.Add(oCheckCol)

            ' Column 3 holds Company_ID. A non-zero value marks a row loaded from the database;
            ' rows the user adds leave it empty, which compares equal to 0.
            oCol = New System.Windows.Forms.DataGridViewTextBoxColumn
            oCol.Visible = False
            grid.Columns.Add(oCol)

            oCol = New System.Windows.Forms.DataGridViewTextBoxColumn
            oCol.Visible = False
            grid.Columns.Add(oCol)

            oCol = New System.Windows.Forms.DataGridViewTextBoxColumn
            oCol.Visible = False
            grid.Columns.Add(oCol)

            oCheckCol = New System.Windows.Forms.DataGridViewCheckBoxColumn
            oCheckCol.HeaderText = LRS(60506, Nothing, Nothing, Nothing) 'Avstemmes fortløpende
            oCheckCol.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
            oCheckCol.Width = WidthFromSpreadToGrid(10)
            oCheckCol.FlatStyle = System.Windows.Forms.FlatStyle.Standard
            oCheckCol.CellTemplate = New System.Windows.Forms.DataGridViewCheckBoxCell()
            oCheckCol.TrueValue = True
            oCheckCol.FalseValue = False
            grid.Columns.Add(oCheckCol)


            ' Each record becomes one grid row. With or without records, one blank row is appended
            ' for typing a new difference.
            If oMyDal.Reader_HasRows Then
                Do While oMyDal.Reader_ReadRecord
                    grid.Rows.Add()
                    iNewRow = grid.RowCount - 1
                    grid.Rows(iNewRow).Cells(0).Value = oMyDal.Reader_GetString("Currency", True)
                    ' Amounts are stored in hundredths and shown in whole units. For example, a
                    ' stored 12550 becomes 125.5, with the decimal sign of the current culture.
                    grid.Rows(iNewRow).Cells(1).Value = (CDbl(oMyDal.Reader_GetString("Amount", True)) / 100).ToString
                    ' Converts the stored flag text to a real Boolean so the check box column gets
                    ' True or False, matching its TrueValue and FalseValue.
                    If CBool(oMyDal.Reader_GetString("Exact", True)) Then
                        grid.Rows(iNewRow).Cells(2).Value = True
                    Else
                        grid.Rows(iNewRow).Cells(2).Value = False
                    End If
                    grid.Rows(iNewRow).Cells(3).Value = oMyDal.Reader_GetString("Company_ID", True)
                    grid.Rows(iNewRow).Cells(4).Value = oMyDal.Reader_GetString("MATCHDiff_ID", True)
                    grid.Rows(iNewRow).Cells(5).Value = oMyDal.Reader_GetString("MATCH_DiffAccountID", True)
                    If CBool(oMyDal.Reader_GetString("AdjustPerInvoice", True)) Then
                        grid.Rows(iNewRow).Cells(6).Value = True
                    Else
                        grid.Rows(iNewRow).Cells(6).Value = False
                    End If

                Loop
                ' We must add a new row for diffrences if adding after itialisation
                grid.Rows.Add()

            Else
                ' We must add a new row for diffrences if adding after itialisation
                grid.Rows.Add()
            End If

            ' Set focus to first row in grid;
            grid.Rows(0).Cells(0).Selected = True

            ' Visa matchdiff-skjermen
            frmMatchDiff.ShowDialog()

            ' Save diffs if change has been done;
            If frmMatchDiff.AnythingChanged Then

                ' Stops before the last row, leaving out the blank entry row appended before the
                ' dialog. With only that row, the range 0 to -1 runs no iterations.
                For iIndex = 0 To CShort(grid.Rows.Count - 2)
                    ' Rows hidden by the dialog are deletions. Only rows loaded from the database
                    ' need a DELETE; a hidden new row gets an empty statement and is skipped.
                    If Not grid.Rows(iIndex).Visible Then
                        If grid.Rows(iIndex).Cells(3).Value <> 0 Then
                            sSQL = "DELETE FROM MATCH_Diff WHERE Company_ID = " & sCompany_ID & " AND MatchDiff_ID = " & CShort(grid.Rows(iIndex).Cells(4).Value).ToString & " AND MATCH_DiffAccountID = " & CShort(grid.Rows(iIndex).Cells(5).Value).ToString
                        Else
                            sSQL = ""
                        End If
                    Else
                        ' Visible loaded rows keep their keys and are updated. A visible row with
                        ' no Company_ID is forced to ID 0 and inserted.
                        If grid.Rows(iIndex).Cells(3).Value <> 0 Then
                            iMATCHDiff_ID = grid.Rows(iIndex).Cells(4).Value
                            iMATCHDiffAccount_ID = grid.Rows(iIndex).Cells(5).Value
                        Else
                            iMATCHDiff_ID = 0
                        End If

                        If iMATCHDiff_ID = 0 Then
                            ' New Diff for database;
                            sSQL = "INSERT INTO Match_Diff(Company_ID, MatchDiff_ID, Amount, [Currency], Exact, MATCH_DiffAccountID, AdjustPerInvoice) VALUES("
                            ' Each insert takes the current iTmpMATCH_Diff_ID and the current
                            ' iMATCHDiffAccount_ID.
                            sSQL = sSQL & sCompany_ID & ", " & iTmpMATCH_Diff_ID.ToString & ", "
                            ' ConvertToAmount turns the displayed amount back into the stored
                            ' number.
                            sSQL = sSQL & ConvertToAmount(grid.Rows(iIndex).Cells(1).Value, "", ",.", True, False).ToString & ", '"
                            ' Currency is cut to three characters and single quotes are doubled so
                            ' the text stays inside its SQL literal.
                            sSQL = sSQL & Replace(VB.Left(grid.Rows(iIndex).Cells(0).Value, 3), "'", "''") & "', "
                            If grid.Rows(iIndex).Cells(2).Value = True Then
                                sSQL = sSQL & "True, "
                            Else
                                sSQL = sSQL & "False, "
                            End If
                            sSQL = sSQL & iMATCHDiffAccount_ID.ToString & ", "
                            If grid.Rows(iIndex).Cells(6).Value = True Then
                                sSQL = sSQL & "True)"
                            Else
                                sSQL = sSQL & "False)"
                            End If
                            ' Raised after each insert so two new rows never share a MatchDiff_ID.
                            iTmpMATCH_Diff_ID = iTmpMATCH_Diff_ID + 1
                        Else
                            ' update from diff-screen
                            sSQL = "UPDATE Match_Diff SET "
                            ' Only amount, currency and the two flags change; the key columns in
                            ' the WHERE clause stay as loaded.
                            sSQL = sSQL & "Amount = " & ConvertToAmount(grid.Rows(iIndex).Cells(1).Value, "", ",.", True, False).ToString
                            sSQL = sSQL & ", [Currency] = '" & Replace(VB.Left(grid.Rows(iIndex).Cells(0).Value, 3), "'", "''")
                            If grid.Rows(iIndex).Cells(2).Value = True Then
                                sSQL = sSQL & "', Exact = True"
                            Else
                                sSQL = sSQL & "', Exact = False"
                            End If

                            If grid.Rows(iIndex).Cells(6).Value = True Then
                                sSQL = sSQL & ", AdjustPerInvoice = True "
                            Else
                                sSQL = sSQL & ", AdjustPerInvoice = False "
                            End If

                            sSQL = sSQL & "WHERE Company_ID = " & sCompany_ID & " AND MatchDiff_ID = " & iMATCHDiff_ID.ToString & " AND MATCH_DiffAccountID = " & iMATCHDiffAccount_ID.ToString

                        End If
                    End If

                    ' Each statement must touch exactly one record. Otherwise an exception leaves
                    ' the handler, skipping the remaining rows while keeping statements already
                    ' run.
                    If sSQL <> "" Then
                        oMyDal.SQL = sSQL
                        If oMyDal.ExecuteNonQuery Then
                            If oMyDal.RecordsAffected = 1 Then
                                ' OK, one record inserted, updated or deleted
                            Else
                                Throw New Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
                            End If
                        Else
                            Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                        End If
                    End If

                Next iIndex

            End If

            ' Releases the local reference only; the grid stays on frmMatchDiff.
            grid = Nothing


        End If


    End Sub
    ''' <summary>
    ''' Opens the pattern dialog for the selected group and saves the group if the dialog or earlier
    ''' code marked it changed.
    ''' </summary>
    Private Sub cmdShowPatterns_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShowPatterns.Click
        ' Display Patterns for the given patterngroup/client combination
        ' Must also check that pattern group has been selected
        Dim bReturnValue As Boolean

        If lstPatternGroup.SelectedIndex > -1 Then
            frmPatterns.ShowDialog()
            ' The dialog's own change flag is merged into bPatternChanged so that edits made there
            ' trigger the save.
            If frmPatterns.AnythingChanged Then
                bPatternChanged = True
            End If
            If bPatternChanged Then
                bReturnValue = SavePattern((False))
            End If
        End If

    End Sub
    ''' <summary>
    ''' Saves the client with SaveClient(False) and keeps the form open; cmdOK calls the same
    ''' routine with True and closes only on success.
    ''' </summary>
    Private Sub cmdUse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUse.Click
        Dim bReturnValue As Boolean

        ' Update the client with all "new" fields in the Client Details page
        bReturnValue = SaveClient(False)

    End Sub
    ''' <summary>
    ''' A double-click does the same as the Show Accounts button.
    ''' </summary>
    Private Sub lstAccounts_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstAccounts.DoubleClick
        cmdShowAccounts_Click(cmdShowAccounts, New System.EventArgs())
    End Sub
    ''' <summary>
    ''' Opens the difference account details as the Show button does, then enables cmdShowMatchDiff.
    ''' </summary>
    Private Sub lstDiffAccounts_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstDiffAccounts.DoubleClick
        cmdShowDiffAccounts_Click(cmdShowDiffAccounts, New System.EventArgs())

        cmdShowMatchDiff.Enabled = True

    End Sub
    ''' <summary>
    ''' Any selection change allows the match-difference grid to be opened.
    ''' </summary>
    Private Sub lstDiffAccounts_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstDiffAccounts.SelectedIndexChanged
        cmdShowMatchDiff.Enabled = True
    End Sub
    ''' <summary>
    ''' A double-click on a group opens its patterns, just as the Show Patterns button does.
    ''' </summary>
    Private Sub lstPatternGroup_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstPatternGroup.MouseDoubleClick
        cmdShowPatterns_Click(cmdShowPatterns, New System.EventArgs())
    End Sub
    ''' <summary>
    ''' Return moves focus to the client name. When bDontBotherHandlingKeypress is set, that one
    ''' Return is swallowed and the flag is cleared instead.
    ''' </summary>
    Private Sub txtClientNo_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtClientNo.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        ' The modifier bits of KeyData start at &H10000, so integer division by it gives 1 for
        ' Shift, 2 for Control and 4 for Alt, added together when combined.
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Return Then
            If Not bDontBotherHandlingKeypress Then
                txtClientName.Focus()
            Else
                bDontBotherHandlingKeypress = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Return in the name field adds the client, subject to the same one-shot suppression flag as
    ''' the client number field.
    ''' </summary>
    Private Sub txtClientName_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtClientName.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Return Then
            If Not bDontBotherHandlingKeypress Then
                cmdAddEasyClient_Click(cmdAddEasyClient, New System.EventArgs())
            Else
                bDontBotherHandlingKeypress = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Return in the account number field adds the account unless the suppression flag is set, in
    ''' which case the flag is cleared.
    ''' </summary>
    Private Sub txtAccountNo_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtAccountNo.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Return Then
            If Not bDontBotherHandlingKeypress Then
                cmdAddEasyAccount_Click(cmdAddEasyAccount, New System.EventArgs())
            Else
                bDontBotherHandlingKeypress = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Last field of the difference-account chain: Return adds the account and does not check the
    ''' suppression flag.
    ''' </summary>
    Private Sub txtDiffText_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtDiffText.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Return Then
            ' AddDiffAccount
            cmdAddEasyDiffAccount_Click(cmdAddEasyDiffAccount, New System.EventArgs())
        End If
    End Sub
    ''' <summary>
    ''' Return walks the difference-account fields in order: name, pattern, type, text, then add.
    ''' </summary>
    Private Sub txtDiffAccountName_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtDiffAccountName.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Return Then
            txtDiffPattern.Focus()
        End If
    End Sub
    ''' <summary>
    ''' From the pattern, Return moves on to the difference type.
    ''' </summary>
    Private Sub txtDiffPattern_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtDiffPattern.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Return Then
            cmbDiffType.Focus()
        End If
    End Sub
    ''' <summary>
    ''' From the type, Return moves on to the text field, whose Return adds the account.
    ''' </summary>
    Private Sub cmbDiffType_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles cmbDiffType.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Return Then
            txtDiffText.Focus()
        End If

    End Sub
    ''' <summary>
    ''' Saves the previous group before loading the newly selected one. If SavePattern(True) returns
    ''' False, the new group's patterns are not loaded. The handler also runs when code sets
    ''' SelectedIndex.
    ''' </summary>
    Private Sub lstPatternGroup_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstPatternGroup.SelectedIndexChanged
        Dim bReturnValue As Boolean

        bReturnValue = SavePattern((True))

        If bReturnValue Then
            If lstPatternGroup.SelectedIndex > -1 Then

                FindPatternInfo()

                ' Button(s) that depend on pattern_ID
                cmdRemovePatternGroup.Enabled = True

            End If

        End If

    End Sub
    ''' <summary>
    ''' Loads the patterns of the selected group into frmPatterns' checked list, one item per
    ''' pattern with Pattern_ID as item data, and resets bPatternChanged. Callers must make sure a
    ''' group is selected, because SelectedIndex is used unchecked.
    ''' </summary>
    Private Sub FindPatternInfo()
        ' Clear out old list
        frmPatterns.lstPatterns.Items.Clear()

        ' Used when displaying the patterns and checking the KID checkbox;
        iPatternGroup_ID = lstPatternGroup.Items(lstPatternGroup.SelectedIndex).itemdata
        ' Must have db_profile id and client_id for inserting of new patterns;
        ' One patterngroup per client & dbprofile

        DatabaseUtils.dbGetPatterns(oMyDal, iDBProfile_ID, iPatternGroup_ID, iClient_ID)

        ' The profile, client and group IDs given to the dialog are also needed for inserting new
        ' patterns into this group.
        With frmPatterns
            ' The dialog gets the profile, client and group IDs also when the group has no
            ' patterns yet.
            .SetDBProfileID((iDBProfile_ID))
            .SetClient_ID((iClient_ID))
            .SetPatternGroup_ID((iPatternGroup_ID))
            ' With no records, removal is disabled and the list stays empty.
            If oMyDal.Reader_HasRows Then


                ' A pattern is shown checked when its KID field is true.
                Do While oMyDal.Reader_ReadRecord
                    listitem = New _MyListBoxItem("", 0)
                    listitem.ItemString = oMyDal.Reader_GetString("Description", True)
                    listitem.ItemData = CInt(oMyDal.Reader_GetString("Pattern_ID", True))
                    .lstPatterns.Items.Add(listitem)
                    If CBool(oMyDal.Reader_GetString("KID", True)) Then
                        .lstPatterns.SetItemChecked(.lstPatterns.Items.Count - 1, True)
                    End If

                Loop
                ' Selects the first pattern if any record was added.
                If .lstPatterns.Items.Count > 0 Then
                    .lstPatterns.SelectedIndex = 0
                End If
                .cmdRemovePattern.Enabled = True

            Else
                .cmdRemovePattern.Enabled = False
                .lstPatterns.Items.Clear()
            End If
        End With

        ' Freshly loaded data counts as unchanged.
        bPatternChanged = False

    End Sub
    ''' <summary>
    ''' Return in the group name field adds the group.
    ''' </summary>
    Private Sub txtPatternGroup_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtPatternGroup.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Return Then
            ' Adding new group
            cmdAddEasyPatternGroup_Click(cmdAddEasyPatternGroup, New System.EventArgs())

        End If
    End Sub
    ''' <summary>
    ''' ReturnCode is set to True just before the test, so Cancel always closes. Unlike cmdOK, it
    ''' also closes frmClientDetail and leaves DialogResult unset.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
        Dim ReturnCode As Boolean

        ReturnCode = True

        If ReturnCode Then

            ' Closes and drops the shared data access object only if it still exists.
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            ' Close forms;
            frmDiffAccountDetail.Close()
            frmAccountDetail.Close()
            frmClientDetailISO20022.Close()
            frmClientDetail.Close()
            Me.Close()

        End If

    End Sub
    ''' <summary>
    ''' Saves with SaveClient(True). Only when that returns True are the data access object and
    ''' detail forms closed and the form closed with DialogResult.OK; on failure everything stays
    ''' open.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim bReturnValue As Boolean

        ' Save the changes in the Client setup
        bReturnValue = SaveClient(True)

        If bReturnValue Then

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            ' Close forms;
            frmDiffAccountDetail.Close()
            frmAccountDetail.Close()
            frmClientDetailISO20022.Close()

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()

        End If

    End Sub
    ''' <summary>
    ''' After confirmation, queues the selected account's item data in aAccountsDeleted and removes
    ''' it from the list. The first 100 characters of the item, trimmed, give the padded account
    ''' name for the prompt.
    ''' </summary>
    Private Sub cmdRemoveAccount_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemoveAccount.Click
        Dim sMessage As String
        Dim lCounter As Short

        If lstAccounts.SelectedIndex > -1 Then
            sMessage = LRS(60015) & " " & VB.Trim(VB.Left(lstAccounts.Items(lstAccounts.SelectedIndex).itemstring, 100))

            If MsgBox(sMessage, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "PelnoVik") = MsgBoxResult.Yes Then
                ' The array grows by one per removal. Array_IsEmpty decides between creating it
                ' with a single slot and extending it while keeping earlier IDs.
                If Array_IsEmpty(aAccountsDeleted) Then
                    ReDim aAccountsDeleted(0)
                Else
                    ReDim Preserve aAccountsDeleted(UBound(aAccountsDeleted) + 1)
                End If

                aAccountsDeleted(UBound(aAccountsDeleted)) = lstAccounts.Items(lstAccounts.SelectedIndex).itemdata
                lstAccounts.Items.RemoveAt(lstAccounts.SelectedIndex)
            End If

            ' Reselects the first account so a selection remains after removal.
            If lstAccounts.Items.Count > 0 Then
                lstAccounts.SelectedIndex = 0
            End If

            ' Set even when the user answers No.
            bAnythingChanged = True

        End If

    End Sub
    ''' <summary>
    ''' Same as account removal, using aDiffAccountsDeleted. The list is not reselected afterwards,
    ''' so no difference account is selected after a removal.
    ''' </summary>
    Private Sub cmdRemoveDiffAccount_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemoveDiffAccount.Click
        Dim sMessage As String
        Dim lCounter As Short

        If lstDiffAccounts.SelectedIndex > -1 Then
            sMessage = LRS(60381) & " " & VB.Trim(VB.Left(lstDiffAccounts.Items(lstDiffAccounts.SelectedIndex).itemstring, 100)) & "?"

            If MsgBox(sMessage, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "PelnoVik") = MsgBoxResult.Yes Then
                If Array_IsEmpty(aDiffAccountsDeleted) Then
                    ReDim aDiffAccountsDeleted(0)
                Else
                    ReDim Preserve aDiffAccountsDeleted(UBound(aDiffAccountsDeleted) + 1)
                End If

                aDiffAccountsDeleted(UBound(aDiffAccountsDeleted)) = lstDiffAccounts.Items(lstDiffAccounts.SelectedIndex).itemdata
                lstDiffAccounts.Items.RemoveAt(lstDiffAccounts.SelectedIndex)
            End If

            bAnythingChanged = True

        End If

    End Sub
    ''' <summary>
    ''' Deletes the selected pattern group from PatternGroup at once, unlike accounts, which are
    ''' only queued. The list item is removed only after exactly one record was deleted; otherwise
    ''' an exception leaves the handler.
    ''' </summary>
    Private Sub cmdRemovePatternGroup_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemovePatternGroup.Click
        Dim lCompanyNo As Integer
        Dim sSQL As String
        Dim iDeletePatternGroup_ID As Integer
        ' initialize variables
        Dim i As Short
        Dim sCompany_ID As String
        sCompany_ID = "1"

        If lstPatternGroup.SelectedIndex > -1 Then
            If MsgBox(LRS(60381, Nothing, Nothing, Nothing) & " " & lstPatternGroup.Items(lstPatternGroup.SelectedIndex).itemstring & "?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "PelnoVik") = MsgBoxResult.Yes Then

                iDeletePatternGroup_ID = lstPatternGroup.Items(lstPatternGroup.SelectedIndex).itemdata

                sSQL = "DELETE FROM PatternGroup "
                sSQL = sSQL & "WHERE Company_ID = " & sCompany_ID & " AND "
                ' The delete is limited to company 1 and the current database profile as well as
                ' the group ID.
                sSQL = sSQL & "DBProfile_ID = " & iDBProfile_ID.ToString & " AND "
                sSQL = sSQL & "PatternGroup_ID = " & iDeletePatternGroup_ID.ToString
                oMyDal.SQL = sSQL
                If oMyDal.ExecuteNonQuery Then
                    If oMyDal.RecordsAffected = 1 Then
                        ' OK, one record inserted, updated or deleted
                    Else
                        Throw New Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
                    End If
                Else
                    Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                End If
                ' Selecting index 0 afterwards raises lstPatternGroup_SelectedIndexChanged, which
                ' loads the remaining first group's patterns.
                lstPatternGroup.Items.RemoveAt(lstPatternGroup.SelectedIndex)
                If lstPatternGroup.Items.Count > 0 Then
                    lstPatternGroup.SelectedIndex = 0
                End If
            End If
            ' Set whether or not the deletion was confirmed.
            bAnythingChanged = True

        End If


    End Sub

End Class
