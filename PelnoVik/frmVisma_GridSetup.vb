' Maintains the import or export profiles of one profile group in a grid. Each row holds a profile
' name, a file path, a browse image, a format picked from a combo and a hidden profile ID. The
' caller sets type, group, user and database name through the Pass methods before the form loads,
' because Load builds the columns and then fills them with a query built from those values. Edits
' only mark the form as changed, and deletes only hide rows. SaveProfile later turns hidden rows
' into deletes and visible rows into inserts or updates inside one transaction, and the edit
' button opens the parameter form for the selected row.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility.VB6
Public Class frmVisma_GridSetup
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Set by adds, deletes, browsing and cell edits; cleared after a save pass or when the user
    ''' agrees to leave. Cancel and Edit check it to prompt about unsaved work.
    ''' </summary>
    Dim bChanged As Boolean = False
    ''' <summary>
    ''' "E" selects export profiles (Export = 1); any other value is handled as import (Export = 0).
    ''' </summary>
    Dim sType As String = ""
    ''' <summary>
    ''' -1 means no group was passed; Add refuses to create rows while it is negative.
    ''' </summary>
    Dim iProfileGroupID As Integer = -1
    ''' <summary>
    ''' Profile whose parameters Edit opens; 0 belongs to a row that has never been saved.
    ''' </summary>
    Dim iProfileID As Short
    ''' <summary>
    ''' Computed in SaveProfile as the highest stored ProfileID plus one, then raised by one after
    ''' each insert.
    ''' </summary>
    Dim iNextProfileID As Short
    ''' <summary>
    ''' Prefixed to every table as database.dbo.table in all SQL built here.
    ''' </summary>
    Dim sBBDatabase As String
    ''' <summary>
    ''' Two-row table indexed (row, format): row 0 holds the names shown in the combos, row 1 the
    ''' matching format IDs. Save, Edit and CellClick translate between name and ID by scanning
    ''' column by column.
    ''' </summary>
    Dim aFormats(,) As String
    Dim sUser As String = ""
    ''' <summary>
    ''' True until Load has filled the grid, so value changes raised while filling do not set
    ''' bChanged.
    ''' </summary>
    Dim bInit As Boolean = True
    ''' <summary>
    ''' Format ID of the row last clicked, found by name in aFormats; Edit passes it on as the old
    ''' format.
    ''' </summary>
    Dim sOldFormatID As valdeNia.BabelFiles.FileType

    ''' <summary>
    ''' Columns must exist before Fill writes into cells 0 to 4. bInit is cleared only after
    ''' filling, so events raised by the fill are ignored.
    ''' </summary>
    Private Sub frmVisma_Setup_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim oVismaCommandLine As New VismaCommandLine

        FormLRSCaptions(Me)
        FormVismaStyle(Me, "", 650)

        bChanged = False

        sprExportImportCreate()
        sprExportImportFill()

        bInit = False

    End Sub
    ''' <summary>
    ''' Must be called before the form loads, since Fill picks its query and column headers from
    ''' sType.
    ''' </summary>
    Public Sub PassType(ByVal sT As String)
        sType = sT
        If sType = "E" Then
            lblImpExp.Text = LRS(60008)
        Else
            lblImpExp.Text = LRS(60009)
        End If

    End Sub
    ''' <summary>
    ''' Must be set before loading; the fill query filters on it and Add checks it.
    ''' </summary>
    Public Sub PassProfileGroupID(ByVal iID As Integer)
        iProfileGroupID = iID
    End Sub
    Public Sub PassUser(ByVal sU As String)
        sUser = sU
    End Sub
    Public Sub PassbbDatabase(ByVal sdb As String)
        sBBDatabase = sdb
    End Sub
    ''' <summary>
    ''' Builds five columns in fixed positions that every other method addresses by index: 0 name, 1
    ''' path, 2 browse image, 3 format combo, 4 hidden profile ID.
    ''' </summary>
    Private Sub sprExportImportCreate()
        Dim sMyString As String

        On Error GoTo errorSprExportImportCreate

        With gridImpExp
            '22.05.2018 - started to use gridview for exports, used spread before...
            .Rows.Clear()
            .Columns.Clear()

            ' Columns were just cleared, so the count is zero here and the styling block runs on
            ' every call.
            If .ColumnCount = 0 Then
                .ScrollBars = ScrollBars.Both '10.10.2018 - changed from false to true
                .SelectionMode = DataGridViewSelectionMode.CellSelect
                .EditMode = Windows.Forms.DataGridViewEditMode.EditOnEnter
                .AllowUserToAddRows = False
                .RowHeadersVisible = False
                .BorderStyle = BorderStyle.FixedSingle
                .RowTemplate.Height = 18
                .BackgroundColor = Color.White
                .RowsDefaultCellStyle.SelectionBackColor = Color.LightBlue
                .RowsDefaultCellStyle.SelectionForeColor = Color.Black
                .CellBorderStyle = DataGridViewCellBorderStyle.Single
                .ReadOnly = False
            End If
            Dim newCol As DataGridViewTextBoxColumn = New DataGridViewTextBoxColumn()
            newCol.Width = WidthFromSpreadToGrid(12)
            .Columns.Add(newCol)

            ' Create new column.
            newCol = New DataGridViewTextBoxColumn()
            newCol.HeaderText = Replace(LRS(60382), ":", "")
            newCol.Width = WidthFromSpreadToGrid(22)
            .Columns.Add(newCol)

            Dim NewImgCol As DataGridViewImageColumn = New DataGridViewImageColumn()
            NewImgCol.HeaderText = " "
            NewImgCol.Width = WidthFromSpreadToGrid(1)
            NewImgCol.Resizable = DataGridViewTriState.NotSet
            ' A Nothing null value makes rows without an image show an empty cell instead of the
            ' default missing-image placeholder.
            NewImgCol.DefaultCellStyle.NullValue = Nothing
            .Columns.Add(NewImgCol)

            Dim cmb As DataGridViewComboBoxColumn = New DataGridViewComboBoxColumn()
            cmb.Width = WidthFromSpreadToGrid(12)
            .Columns.Add(cmb)

            'Hidden last column for profileID
            newCol = New DataGridViewTextBoxColumn()
            newCol.Visible = False
            .Columns.Add(newCol)


        End With    'With gridImpExp

        Exit Sub

' Re-raises with code 30011 and this method's name, appending the original number and description
' when an error object exists.
errorSprExportImportCreate:


        If Not Err() Is Nothing Then
            Err().Raise(30011, "sprExportImportCreate", sMyString & vbCrLf & Trim$(Str(Err().Number)) & ": " & Err().Description)
        Else
            Err().Raise(30011, "sprExportImportCreate", sMyString)
        End If


    End Sub
    ''' <summary>
    ''' Reads the group's profiles joined with their format names and adds one row per profile, each
    ''' with its own combo listing every format. The header texts for columns 0 and 3 depend on
    ''' sType.
    ''' </summary>
    Private Sub sprExportImportFill()
        Dim dbProfile As valdeNia.DAL = Nothing
        Dim sSelectCriteria As String

        On Error GoTo errorSprExportImportfill

        Dim sMyString As String = "ConnectToVismaBusinessDB"

        dbProfile = Start.ConnectToVismaBusinessDB(False, sMyString, True, "")

        sMyString = "Visma_Formats"
        ' Loaded here and kept for the whole session; later lookups in Save, Edit and CellClick
        ' rely on it.
        aFormats = Start.Visma_Formats(sType, dbProfile, sBBDatabase)

        '08.04.2019 - Changed from using Start.Profiles... Instead use specific SQLs because of the join between bbProfile and bbFormat.
        ' Then the call to Start.MatchGetFormattName_NoPaymntII, so not necessary to fill for each row
        If sType = "E" Then
            ' The join on FormatID lists only profiles whose FormatID exists in bbFormat.
            sSelectCriteria = "SELECT ProfileName,Path_File, FormatName, ProfileID, P.FormatID  FROM " & sBBDatabase & ".dbo.bbProfile P, " & _
                sBBDatabase & ".dbo.bbFormat F WHERE Export=1 AND P.FormatID = F.FormatID AND P.ProfileGroupID =" & iProfileGroupID.ToString
            ' Only export profiles enable the edit button here; for imports, Add enables it.
            cmdEdit.Enabled = True
        Else
            sSelectCriteria = "SELECT ProfileName, Path_File, FormatName, ProfileID, P.FormatID FROM " & sBBDatabase & ".dbo.bbProfile P, " & _
                sBBDatabase & ".dbo.bbFormat F WHERE Export=0 AND P.FormatID = F.FormatID AND P.ProfileGroupID =" & iProfileGroupID.ToString
        End If
        sMyString = "sprExportImportFill"

        Dim i As Short
        Dim sSpecial As String

        With gridImpExp
            ' Empty the grid
            .Rows.Clear()
            If sType = "E" Then
                .Columns(0).HeaderText = Replace(LRS(60355), ":", "")
            Else
                .Columns(0).HeaderText = Replace(LRS(60356), ":", "")
            End If
            If sType = "E" Then    '21.06.2019
                .Columns(3).HeaderText = Replace(LRS(60369), ":", "")
            Else
                .Columns(3).HeaderText = Replace(LRS(60358), ":", "")
            End If
            dbProfile.SQL = sSelectCriteria
            If dbProfile.Reader_Execute(-1) Then
                If dbProfile.Reader_HasRows = True Then
                    Do While dbProfile.Reader_ReadRecord()
                        Dim gridRow As New DataGridViewRow()
                        gridRow.CreateCells(gridImpExp)
                        gridRow.Cells(0).Value = dbProfile.Reader_GetString("ProfileName", True).Trim
                        gridRow.Cells(1).Value = dbProfile.Reader_GetString("Path_File", True).Trim

                        gridRow.Cells(2).Value = frmMATCH_Manual.imgPlus.Image
                        '22.11.2021
                        sSpecial = ""
                        ' A fresh combo cell per row carries its own item list. The stored
                        ' FormatName becomes the selected text after the items are added.
                        Dim combo_cell As New DataGridViewComboBoxCell
                        combo_cell.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox

                        For i = 0 To UBound(aFormats, 2)
                            combo_cell.Items.Add(aFormats(0, i).Trim)
                        Next i

                        combo_cell.Value = dbProfile.Reader_GetString("FormatName", True).Trim
                        gridRow.Cells(3) = combo_cell

                        ' The ID is stored as text; Save and Edit read it back as a number, where
                        ' 0 means not yet saved.
                        gridRow.Cells(4).Value = dbProfile.Reader_GetString("ProfileID", True) '21.06.2019

                        .Rows.Add(gridRow)

                    Loop
                    ' Reached only when at least one record was read, so Rows(0) exists.
                    .Rows(0).Cells(0).Selected = True
                End If
            End If

        End With

        dbProfile.Close()
        dbProfile = Nothing
        gridImpExp.Visible = True
        gridImpExp.Focus()
        Exit Sub

errorSprExportImportfill:

        ' The connection is closed before the error is re-raised with code 30005.
        If Not dbProfile Is Nothing Then
            dbProfile.Close()
            dbProfile = Nothing
        End If

        If Not Err() Is Nothing Then
            Err().Raise(30005, "sprExportImportfill", sMyString & vbCrLf & Trim$(Str(Err().Number)) & ": " & Err().Description)
        Else
            Err().Raise(30005, "sprExportImportfill", sMyString)
        End If


    End Sub

    'UPGRADE_WARNING: Event cmdAdd.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click

        ' Appends an empty row for a new profile. The format list is reloaded first so the new
        ' combo shows the current formats.
        Dim combo_cell As DataGridViewComboBoxCell
        Dim rGritRow As DataGridViewRow
        Dim i As Short
        Dim dbProfile As valdeNia.DAL = Nothing
        Dim sMyString As String
        ' Without a group there is nothing for the ProfileGroupID column, so the user is warned
        ' and no row is added.
        If iProfileGroupID < 0 Then
            MsgBox(LRS(35256), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, LRS(35017))
            Exit Sub
        End If

        sMyString = "Opens Visma Business database"
        dbProfile = Start.ConnectToVismaBusinessDB(False, sMyString, True, "")
        aFormats = Start.Visma_Formats(sType, dbProfile, sBBDatabase)
        dbProfile.Close()
        dbProfile = Nothing

        With gridImpExp
            rGritRow = New DataGridViewRow()
            rGritRow.CreateCells(gridImpExp)
            rGritRow.Cells(2).Value = frmMATCH_Manual.imgPlus.Image

            ' The row was created from the grid's templates, so cell 3 is already a combo cell
            ' from the combo column.
            combo_cell = rGritRow.Cells(3)
            combo_cell.Items.Clear()
            For i = 0 To UBound(aFormats, 2)
                combo_cell.Items.Add(aFormats(0, i).Trim)
            Next i
            .Rows.Add(rGritRow)

            ' ID 0 makes SaveProfile insert this row instead of updating it.
            .Rows(.RowCount - 1).Cells(4).Value = 0
            iProfileID = 0

            cmdEdit.Enabled = True

            ' Puts the cursor on the name cell of the new last row so typing can start at once.
            .CurrentCell = .Rows(.RowCount - 1).Cells(0)
            .Focus()
        End With    'With gridImpExp
        bChanged = True

    End Sub

    ''' <summary>
    ''' Hides the current row instead of removing it, so SaveProfile can still read its ID and
    ''' delete it from the database.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        Dim sMyString As String
        Dim sConnector As String
        Dim iRowToSelect As Integer = 0

        On Error GoTo errorgridImpExpDelRow_Click

        With gridImpExp
            If .CurrentRow IsNot Nothing Then
                If .CurrentRow.Visible Then
                    ' The prompt shows the value of whichever cell is current, not necessarily the
                    ' profile name.
                    sConnector = .CurrentCell.Value
                    If MsgBox(LRS(35107) & " " & sConnector, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Visma Payment (PelnoVik)") = MsgBoxResult.Yes Then
                        ' Picks a neighbour to select. With 5 rows, index 1 gives 1 < 3, so row 2;
                        ' index 3 or 4 fails 3 < 3 and 4 < 3, so rows 2 or 3. A single row at
                        ' index 0 leaves 0.
                        If .CurrentRow.Index < .RowCount - 2 Then
                            iRowToSelect = .CurrentRow.Index + 1
                        Else
                            If .CurrentRow.Index > 0 Then
                                iRowToSelect = .CurrentRow.Index - 1
                            End If
                        End If
                        'Make the row invisible...
                        .CurrentRow.Visible = False
                        ' The chosen neighbour may be hidden from an earlier delete or be the row
                        ' just hidden; then the current cell is not moved.
                        If .Rows(iRowToSelect).Visible Then
                            .CurrentCell = .Rows(iRowToSelect).Cells(0)
                        End If
                        bChanged = True
                    End If

                End If

            End If

        End With

        Exit Sub

errorgridImpExpDelRow_Click:

        If Not Err() Is Nothing Then
            Err().Raise(30003, "cmdDelete_Click", sMyString & vbCrLf & Trim$(Str(Err().Number)) & ": " & Err().Description)
        Else
            Err().Raise(30003, "cmdDelete_Click", sMyString)
        End If


    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        SaveProfile()

    End Sub

    ''' <summary>
    ''' Works in two passes: a check pass over visible rows that stops at the first bad row, then a
    ''' write pass that runs only if every row passed. The next free ID is read on a separate
    ''' connection before the transaction starts.
    ''' </summary>
    Private Sub SaveProfile()
        Dim sSQL As String
        Dim sProfileName As String
        Dim iRowCounter As Short
        Dim iRowProfileID As Short
        Dim iFormatCounter As Short
        Dim sFileName As String
        Dim sFormatName As String
        Dim sFormatID As String
        Dim bKeepArray As Boolean

        Dim dbProfile As valdeNia.DAL = Nothing

        Dim sMyString As String = ""
        On Error GoTo errorSaveProfile

        sMyString = "Opening Visma Business database for reading"
        dbProfile = Start.ConnectToVismaBusinessDB(False, sMyString, True, "")

        sMyString = "Selecting from bbProfile"
        bKeepArray = True
        sSQL = "SELECT MAX(ProfileId) AS MaxID FROM " & sBBDatabase & ".dbo.bbProfile"
        dbProfile.SQL = sSQL
        sMyString = "Find  highest ProfileID"
        If dbProfile.Reader_Execute(-1) Then
            If dbProfile.Reader_HasRows = True Then
                dbProfile.Reader_ReadRecord()
                ' If the highest stored ID is 41, the first new row gets 42 and the next 43.
                iNextProfileID = Val(dbProfile.Reader_GetString("MaxID", True)) + 1
            End If
        End If
        dbProfile.Close()
        dbProfile = Nothing

        sMyString = "Opening Visma Business database for updating"
        dbProfile = Start.ConnectToVismaBusinessDB(False, sMyString, True, "")

        ' All deletes, inserts and updates share this transaction; the error handler rolls it
        ' back, so a failure part way leaves no partial writes.
        dbProfile.TEST_UseCommitFromOutside = True
        dbProfile.TEST_BeginTrans()

        'Loop through all rows, and see if all information is OK
        With gridImpExp
            For iRowCounter = 0 To .RowCount - 1
                If .Rows(iRowCounter).Visible Then
                    sProfileName = .Rows(iRowCounter).Cells(0).Value
                    sFileName = .Rows(iRowCounter).Cells(1).Value
                    ' Reset for each visible row so one row's result does not carry over to the
                    ' next.
                    bKeepArray = True
                    'Check that all lines contains information
                    If sFileName = "" And sProfileName = "" Then
                        'Both profilename and fileoath is empty, this line should not be saved
                        .Rows(iRowCounter).Visible = False
                    Else
                        'Check that there is no * in the export name if we have an export profile
                        ' 04.05.17 - added the lines below
                        If sType = "E" And InStr(sFileName, "*") > 0 Then
                            bKeepArray = False
                        End If
                        ' Paths must be absolute: starting with // or \\, or with ":\" at
                        ' positions 2 and 3. "C:\out\pay.txt" passes; "out\pay.txt" does not.
                        If Not (VB.Left(sFileName, 2) = "//" Or VB.Left(sFileName, 2) = "\\" Or Mid(sFileName, 2, 2) = ":\") Then
                            bKeepArray = False
                        End If
                        If Not bKeepArray Then
                            MsgBox(LRS(35099, sFileName), MsgBoxStyle.Information, "Visma Payment (PelnoVik)")
                            bKeepArray = False
                        End If
                        ' A row also fails when no format is chosen in its combo.
                        Dim combo_cell As DataGridViewComboBoxCell = .Rows(iRowCounter).Cells(3)
                        sFormatName = combo_cell.Value
                        If EmptyString(sFormatName) Then
                            MsgBox(LRS(35223, sFileName), MsgBoxStyle.Information, "Visma Payment (PelnoVik)")
                            bKeepArray = False
                        End If

                    End If
                End If
                ' Stops at the first failing row; its message has been shown and nothing has been
                ' written yet.
                If Not bKeepArray Then
                    Exit For
                End If
            Next iRowCounter
        End With

        ' When the check fails, the write pass is skipped, bChanged stays True, and the commit
        ' below has no statements to commit.
        If bKeepArray = True Then
            With gridImpExp
                For iRowCounter = 0 To .RowCount - 1
                    If .Rows(iRowCounter).Visible = False Then
                        ' Hidden rows become deletes, parameters first and then the profile. For a
                        ' never-saved row the ID is 0, so the statements target ProfileID 0.
                        iRowProfileID = .Rows(iRowCounter).Cells(4).Value
                        sMyString = "DELETE FROM bbParameter"
                        sSQL = "DELETE FROM " & sBBDatabase & ".dbo.bbParameter WHERE ProfileID = " & Str(iRowProfileID)
                        dbProfile.SQL = sSQL
                        dbProfile.ExecuteNonQuery()
                        sMyString = "DELETE FROM bbProfile"
                        sSQL = "DELETE FROM " & sBBDatabase & ".dbo.bbProfile WHERE ProfileID = " & Str(iRowProfileID)
                        dbProfile.SQL = sSQL
                        dbProfile.ExecuteNonQuery()
                    Else
                        sProfileName = .Rows(iRowCounter).Cells(0).Value
                        sFileName = .Rows(iRowCounter).Cells(1).Value
                        Dim combo_cell As DataGridViewComboBoxCell = .Rows(iRowCounter).Cells(3)
                        sFormatName = combo_cell.Value
                        'Find the FormatID, we need to save formatID in the db
                        For iFormatCounter = 0 To UBound(aFormats, 2)
                            If aFormats(0, iFormatCounter) = sFormatName Then
                                sFormatID = aFormats(1, iFormatCounter)
                                Exit For
                            End If
                        Next iFormatCounter

                        iRowProfileID = .Rows(iRowCounter).Cells(4).Value
                        ' Rows created by Add carry 0; loaded rows carry their stored ID and are
                        ' updated.
                        If iRowProfileID = 0 Then
                            ' Insert new profile
                            sMyString = "INSERT INTO bbProfile"
                            sSQL = "INSERT INTO " & sBBDatabase & ".dbo.bbProfile "
                            sSQL = sSQL & "(ProfileID, ProfileName, ProfileGroupID, Export, FormatID, Path_file, ChDt, ChTm, ChUsr) VALUES ("
                            sSQL = sSQL & iNextProfileID.ToString & ", '"
                            ' Single quotes are doubled so names with apostrophes still form valid
                            ' SQL string literals.
                            sSQL = sSQL & Replace(sProfileName, "'", "''") & "',"
                            sSQL = sSQL & Str(iProfileGroupID) & ","
                            If sType = "E" Then
                                sSQL = sSQL & "1,"
                            Else
                                sSQL = sSQL & "0,"
                            End If
                            sSQL = sSQL & sFormatID & ", '"   '12.04.2019 - change to retrieving format from dictionary
                            sSQL = sSQL & Replace(sFileName, "'", "''")
                            ' ChDt uses style 112, giving yyyymmdd. ChTm keeps the first five
                            ' characters of style 114, hh:mi, and drops the colon, so 14:05 is
                            ' stored as 1405.
                            sSQL = sSQL & "', CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & Replace(sUser, "'", "''") & "')"

                            dbProfile.SQL = sSQL
                            dbProfile.ExecuteNonQuery()

                            ' Writing the new ID back means a second save in the same session
                            ' updates the row instead of inserting it again. Edit also reads this
                            ' value right after saving.
                            .Rows(iRowCounter).Cells(4).Value = iNextProfileID.ToString  '21.06.2019 '07.07.2020
                            iNextProfileID = iNextProfileID + 1

                        Else
                            'Update
                            sMyString = "UPDATE bbProfile"
                            sSQL = "UPDATE " & sBBDatabase & ".dbo.bbProfile SET "
                            sSQL = sSQL & "ProfileName = '" & Replace(sProfileName, "'", "''") & "',"
                            sSQL = sSQL & "ProfileGroupID =" & Str(iProfileGroupID) & ", "
                            If sType = "E" Then
                                sSQL = sSQL & "Export = 1,"
                            Else
                                sSQL = sSQL & "Export = 0,"
                            End If
                            sSQL = sSQL & "FormatID = " & sFormatID & ", " '12.04.2019 - change to retrieving format from dictionary
                            sSQL = sSQL & "Path_file = '" & Replace(sFileName, "'", "''")
                            sSQL = sSQL & "', ChUsr = '" & Replace(sUser, "'", "''") & "', ChDt = CONVERT(VARCHAR(8), SYSDATETIME(), 112), ChTm = REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', '') "
                            sSQL = sSQL & "WHERE ProfileID =" & Str(iRowProfileID)

                            dbProfile.SQL = sSQL
                            dbProfile.ExecuteNonQuery()

                        End If
                    End If
                Next iRowCounter
                ' Cleared after the loop, which also overrides the change flag raised by the ID
                ' write-back above.
                bChanged = False
            End With
        End If

        ' Runs whether or not the check pass succeeded; after a failed check no statement has been
        ' issued.
        dbProfile.TEST_CommitTrans()
        dbProfile.Close()
        dbProfile = Nothing

        Exit Sub

errorSaveProfile:

        ' Rolls back everything issued in the write pass, then re-raises with code 30010 and the
        ' step text.
        If Not dbProfile Is Nothing Then
            dbProfile.TEST_Rollback()
            dbProfile.Close()
            dbProfile = Nothing
        End If

        If Not Err() Is Nothing Then
            Err().Raise(30010, "SaveProfile", sMyString & vbCrLf & Trim$(Str(Err().Number)) & ": " & Err().Description)
        Else
            Err().Raise(30010, "SaveProfile", sMyString)
        End If

    End Sub

    'UPGRADE_WARNING: Event cmdCancel.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' Only hides the form. With unsaved changes the user must confirm; answering No keeps the
        ' form open with the edits intact.
        Dim Response As MsgBoxResult
        Dim bQuitForm As Boolean

        'Hide the form
        If bChanged Then
            Response = MsgBox(LRS(48020), MsgBoxStyle.YesNo)
            If Response = MsgBoxResult.Yes Then
                bQuitForm = True
                bChanged = False
            Else
                bQuitForm = False
                ' My return form mainform
                bChanged = True
                Exit Sub
            End If

        Else
            ' No change, return
            bQuitForm = True

        End If

        If bQuitForm = True Then
            Me.Hide()
        End If

    End Sub


    'UPGRADE_WARNING: Event cmdEdit.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click

        ' The connection is opened and closed before anything else, so a connection failure
        ' surfaces before the grid is touched.
        Dim dbProfile As valdeNia.DAL
        Dim sMyString As String
        Dim bMatch As Boolean
        Dim i As Short
        Dim sTxt As String
        Dim iLastRow As Integer

        sMyString = "ConnectToVismaBusinessDB"
        dbProfile = Start.ConnectToVismaBusinessDB(False, sMyString, True, "")
        dbProfile.Close()
        dbProfile = Nothing

        bMatch = True

        If gridImpExp.CurrentRow Is Nothing Then
            Exit Sub
        End If
        iLastRow = gridImpExp.CurrentRow.Index

        ' Saving first matters for new rows: SaveProfile writes the new ID into cell 4, and that
        ' ID is read just below. Declining the save skips opening the parameter form.
        If bChanged = True Then
            If MsgBox(LRS(35184), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                ' Save
                SaveProfile()
                bMatch = True

            Else
                bMatch = False
            End If

        Else
            ' No change, return
            bMatch = True

        End If

        ' Val turns empty or non-numeric text into 0 instead of failing.
        iProfileID = CShort(Val(gridImpExp.Rows(gridImpExp.CurrentRow.Index).Cells(4).Value))
        Dim eImportformat As valdeNia.BabelFiles.FileType

        ' For imports eImportformat is never assigned here and keeps its default value.
        If sType = "E" Then
            'Get the formatID of the given format
            Dim combo_cell As DataGridViewComboBoxCell = gridImpExp.Rows(gridImpExp.CurrentRow.Index).Cells(3)
            sTxt = combo_cell.Value
            For i = 0 To UBound(aFormats, 2)
                If aFormats(0, i) = sTxt Then
                    eImportformat = aFormats(1, i)
                    Exit For
                End If
            Next i
        End If

        If bMatch Then
            'Open matrix
            frmVisma_Parameters.SetProfileID(iProfileID)
            frmVisma_Parameters.SetOldFormatID(sOldFormatID)
            frmVisma_Parameters.SetFormatID(eImportformat)

            Support.ShowForm(frmVisma_Parameters, 1, Me)
            frmVisma_Parameters = Nothing
        End If

    End Sub


    Private Sub gridImpExpImp_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        bChanged = True
    End Sub

    Private Sub gridImpExpImp_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

        iProfileID = CShort(gridImpExp.Rows(gridImpExp.CurrentRow.Index).Cells(4).Value)
        sOldFormatID = gridImpExp.Rows(gridImpExp.CurrentRow.Index).Cells(3).Value

    End Sub

    ''' <summary>
    ''' Keeps the file-name part of the current value, lets the user browse for a folder or file,
    ''' and joins the two. Because sFF is ByRef, the caller's variable changes too, and an empty
    ''' browse result sets it to "".
    ''' </summary>
    Private Function FindFiles(ByRef sFF As String) As String
        ' check if sFF contains either path or filename.ext
        ' if path it may be with path only or ending with \*.* or \*
        ' if filename.ext  then use assume path = \
        ' if not then path = "", filename = ""
        Dim sPath As String
        Dim sFilename As String

        ' "C:\in\pay.txt" keeps "\pay.txt"; "pay.txt" becomes "\pay.txt"; "C:\in" has no dot, so
        ' nothing is kept.
        If (InStr(sFF, "\") > 0 And InStr(sFF, ".") > 0) Then
            ' path and filename
            sFilename = Mid(sFF, InStrRev(sFF, "\"))
        ElseIf InStr(sFF, ".") > 0 Then
            ' filename only
            sFilename = "\" & sFF
        Else
            'No path and filename
            sFilename = ""
        End If

        sPath = BrowseForFilesOrFolders(sFF, Me, "PelnoVik", True)
        If (Len(sPath) > 0) Then
            ' If user specified BOTH folder and file, do NOT add any file
            ' Else concateane sPath with sFilename
            sFF = FolderPickToFilename(sPath, sFilename)
        Else
            sFF = ""
        End If

        FindFiles = sFF

    End Function

    ''' <summary>
    ''' A click on the image column browses for a path, and a click on the combo column marks the
    ''' form changed. A click on any row looks up that row's format name in aFormats to record its
    ''' ID in sOldFormatID before the user picks a different format.
    ''' </summary>
    Private Sub gridImpExpImp_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridImpExp.CellClick
        Dim sFilename As String
        Dim iSpecial As Integer = 0

        With gridImpExp

            'set sFileName
            If e.RowIndex > -1 And e.ColumnIndex = 2 Then
                sFilename = gridImpExp.Rows(e.RowIndex).Cells(1).Value
                sFilename = FindFiles(sFilename)
                ' An empty result, such as a cancelled browse, leaves the old path and bChanged
                ' untouched.
                If Not EmptyString(sFilename) Then
                    gridImpExp.Rows(e.RowIndex).Cells(1).Value = sFilename
                    bChanged = True
                End If
            End If

            If e.RowIndex > -1 And e.ColumnIndex = 3 Then
                If Not bInit Then
                    bChanged = True
                End If
            End If
            If e.RowIndex > -1 Then
                Dim sInput As String = ""
                Dim cell As System.Windows.Forms.DataGridViewCell = gridImpExp.Rows(e.RowIndex).Cells(3)
                Dim eValue As String = cell.Value
                Dim bEmpty As Boolean = EmptyOrNullString(eValue)
                cell.Value = eValue


                ' A name with no match in aFormats leaves sOldFormatID at its previous value.
                If Not bEmpty Then
                    sInput = gridImpExp.Rows(e.RowIndex).Cells(3).Value.ToString()
                    For iSpecial = 0 To UBound(aFormats, 2)
                        If aFormats(0, iSpecial) = sInput Then
                            sOldFormatID = aFormats(1, iSpecial)
                            Exit For
                        End If
                    Next iSpecial
                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' Fires for every cell change, including values set by code after loading, such as the new ID
    ''' written back by SaveProfile. Only the load phase is excluded through bInit.
    ''' </summary>
    Private Sub gridImpExpImp_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridImpExp.CellValueChanged

        If Not bInit Then
            bChanged = True
        End If

    End Sub

End Class
