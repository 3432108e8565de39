' Lets the user view, add and remove the profile groups stored in the bbProfileGroup table of the
' database named on the command line. On load it reads the connection settings, styles the form,
' builds a visible name column and a hidden ID column, and adds one grid row per stored group,
' sorted by name. Add and Delete change only the grid: new rows have an empty ID, and deleted rows
' are hidden rather than removed. Save then walks every row inside one transaction, deleting
' hidden rows that have an ID and inserting visible unnamed-ID rows under fresh IDs.
Option Explicit On


Friend Class frmVisma_ShowProfileGroups
    Inherits System.Windows.Forms.Form

    Private iClientID As Short
    Private sUID As String = ""
	Private sPWD As String = ""
	Private sInstance As String = ""
	Private sBBDatabase As String = ""
	Private sUser As String = ""
    ''' <summary>
    ''' Set only when Delete hides a row and cleared after a successful save; Close uses it to
    ''' decide whether to ask before hiding.
    ''' </summary>
    Private bChanged As Boolean = False
    Private lActiveRow As Integer = 0
    Private Declare Function DestroyCaret Lib "user32" () As Integer

    Private Sub frmVisma_ShowProfileGroups_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim oVismaCommandLine As New VismaCommandLine

        ' These settings must be copied before SpreadFill runs, because it and the Save and Delete
        ' queries build their table names from sBBDatabase.
        sBBDatabase = oVismaCommandLine.BBDatabase
        sUser = oVismaCommandLine.User
        sUID = oVismaCommandLine.UID
        sPWD = oVismaCommandLine.PWD
        sInstance = oVismaCommandLine.Instance

        oVismaCommandLine = Nothing

        FormLRSCaptions(Me)
        FormVismaStyle(Me, "", 650)
        bChanged = False
        ' The columns must exist before SpreadFill, since CreateCells builds each new row's cells
        ' from the grid's columns.
        SpreadHeaders()
        SpreadFill()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' With pending changes, answering No keeps the form open; Yes hides it without saving
        ' anything.
        If bChanged Then
            If MsgBox(LRS(48020, Nothing, Nothing, Nothing), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                Hide()
            End If
        Else
            Hide()
        End If

    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim sProfileGroupName As String
        Dim sProfileGroupID As String
        Dim iMovetoRow As Integer = 0
        Dim oDb As valdeNia.DAL = New valdeNia.DAL

        On Error GoTo ERR_Renamed

        Dim sStatus As String
        Dim sMySQL As String

        With gridProfileGroups
            ' Cell 0 holds the group name and the hidden cell 1 its ID; an empty ID means the row
            ' was added in this session and is not yet in the database.
            sProfileGroupName = CStr(.Rows(.CurrentRow.Index).Cells(0).Value)
            If EmptyString(.Rows(.CurrentRow.Index).Cells(1).Value) Then
                sProfileGroupID = CStr(-1)
            Else
                sProfileGroupID = .Rows(.CurrentRow.Index).Cells(1).Value.ToString
            End If
            ' Picks the row to select afterwards: the next row, or the previous one when the
            ' current row is last. With 5 rows and index 4 this gives 3; with a single row it
            ' gives -1, so the fallback below runs.
            If .CurrentRow.Index < (.RowCount - 1) Then
                iMovetoRow = (.CurrentRow.Index) + 1
            Else
                iMovetoRow = (.CurrentRow.Index) - 1
            End If
            If sProfileGroupID <> -1 Then
                sStatus = "ConnectToVismaBusinessDB"
                oDb = ConnectToVismaBusinessDB(False, sStatus, True, "")
                ' A group is only marked for deletion when no bbProfile row references it; the row
                ' is merely hidden here and Save performs the actual delete.
                sMySQL = "SELECT * FROM " & sBBDatabase & ".dbo.bbProfile WHERE ProfileGroupID = " & sProfileGroupID
                oDb.SQL = sMySQL
                sStatus = "Check if profiles are connected to this profilegroup"
                If oDb.Reader_Execute(-1) Then

                    If oDb.Reader_HasRows() Then
                        'There are connected profiles to this Profilegroup - don't delete
                        MsgBox(LRS(35122, Nothing, Nothing, Nothing), MsgBoxStyle.Information, "Visma Payment (PelnoVik)")

                    Else
                        If MsgBox(LRS(35123, Nothing, Nothing, Nothing) & " " & sProfileGroupName, MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Visma Payment (PelnoVik)") = MsgBoxResult.Yes Then
                            .Rows(.CurrentRow.Index).Visible = False
                            bChanged = True

                            ' The target row may already be hidden from an earlier delete, in
                            ' which case selection falls back to the first row.
                            If iMovetoRow > -1 AndAlso .Rows(iMovetoRow).Visible Then
                                .CurrentCell = .Rows(iMovetoRow).Cells(0)
                                .Rows(iMovetoRow).Selected = True
                            Else
                                If .RowCount > 0 Then
                                    .CurrentCell = .Rows(0).Cells(0)
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                ' A row never saved has nothing in the database to check, so it is hidden at once.
                .Rows(.CurrentRow.Index).Visible = False
                bChanged = True

                If iMovetoRow > -1 AndAlso .Rows(iMovetoRow).Visible Then
                    .CurrentCell = .Rows(iMovetoRow).Cells(0)
                    .Rows(iMovetoRow).Selected = True
                Else
                    If .RowCount > 0 Then
                        .CurrentCell = .Rows(0).Cells(0)
                    End If
                End If

            End If
        End With
        oDb.Close()
        oDb = Nothing
        Exit Sub

ERR_Renamed:
        ' The status text names the step that was running, so the re-raised error 30001 tells the
        ' caller where it failed.
        sStatus = sStatus & vbCrLf & Err.Description
        oDb.Close()
        oDb = Nothing
        Err.Raise(30001, "frmVismaShowProfielGroups.cmdDelete_Click", sStatus)

    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click

        Dim oDB As valdeNia.DAL = New valdeNia.DAL
        Dim sStatus As String
        Dim sMySQL As String
        Dim iProfileGroupID As Short = 0, i As Short
        Dim iNewProfileGroupID As Short = 1

        On Error GoTo ERR_Renamed

        sStatus = "ConnectToVismaBusinessDB"
        oDB = ConnectToVismaBusinessDB(False, sStatus, True, "")

        ' New IDs continue from the current maximum. If MAX returns 7 and two groups are added,
        ' they get 8 and 9.
        sMySQL = "SELECT MAX(ProfileGroupId) AS MaxID FROM " & sBBDatabase & ".dbo.bbProfileGroup"
        oDB.SQL = sMySQL

        sStatus = "Find  highest ProfileGroupID"

        If oDB.Reader_Execute(-1) Then
            If oDB.Reader_HasRows() Then
                oDB.Reader_ReadRecord()
                iNewProfileGroupID = CShort(Val(oDB.Reader_GetString("MaxID", True)) + 1)
            End If
        End If

        oDB.Close()
        oDB = Nothing

        oDB = ConnectToVismaBusinessDB(False, sStatus, True, "")
        ' All deletes and inserts run in one transaction, so the error handler can roll the whole
        ' save back.
        oDB.TEST_UseCommitFromOutside = True
        oDB.TEST_BeginTrans()

        With gridProfileGroups
            For i = 0 To .RowCount - 1
                If .Rows(i).Visible = False Then
                    ' Rows added and removed again before saving have no ProfileGroupID and nothing to delete
                    If Not EmptyString(CStr(.Rows(i).Cells(1).Value)) Then
                        ' Clients linked to the group are deleted first, because their foreign key
                        ' points to it.
                        iProfileGroupID = CShort(.Rows(i).Cells(1).Value)
                        ' Delete the clients linked to this profilegroup, whose foreign key points to it.
                        sMySQL = "DELETE FROM " & sBBDatabase & ".dbo.bbClient WHERE ProfileGroupID = " & iProfileGroupID.ToString
                        oDB.SQL = sMySQL
                        oDB.ExecuteNonQuery()
                        ' delete the profilegroup
                        sMySQL = "DELETE FROM " & sBBDatabase & ".dbo.bbProfileGroup WHERE ProfileGroupID = " & iProfileGroupID.ToString
                        oDB.SQL = sMySQL
                        oDB.ExecuteNonQuery()
                    End If
                Else
                    ' Visible rows that already have an ID are stored groups and are not written
                    ' again. A visible new row with an empty name is skipped and does not use up
                    ' an ID.
                    If EmptyString(.Rows(i).Cells(1).Value) Then
                        If Not EmptyString(.Rows(i).Cells(0).Value) Then
                            ' Create a new Profilegroup when the ProfileGroupID is empty
                            sMySQL = "INSERT INTO " & sBBDatabase & ".dbo.bbProfileGroup (ProfileGroupID, Name, ChDt, ChTm, ChUsr) VALUES (" & CStr(iNewProfileGroupID) & ", '"
                            ' Single quotes in the name are doubled so they stay inside the SQL
                            ' string literal.
                            sMySQL = sMySQL & Replace(CStr(.Rows(i).Cells(0).Value), "'", "''")
                            ' Style 112 gives the date as yyyymmdd, and style 114 with the colons
                            ' removed gives the time as hhmm, so 14:05 is stored as 1405.
                            sMySQL = sMySQL & "', CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & Replace(sUser, "'", "''") & "')"

                            oDB.SQL = sMySQL
                            oDB.ExecuteNonQuery()
                            iNewProfileGroupID = CShort(iNewProfileGroupID + 1)
                        End If
                    End If
                End If
            Next i
        End With

        oDB.TEST_CommitTrans()
        oDB.Close()
        oDB = Nothing
        ' Cleared only after the commit, so a failed save leaves the form reporting unsaved
        ' changes.
        bChanged = False
        Me.Hide()

        Exit Sub

ERR_Renamed:
        ' Rolls back only when a connection exists, then re-raises with the step held in sStatus.
        If Not oDB Is Nothing Then
            oDB.TEST_Rollback()
            oDB.Close()
        End If

        Err.Raise(30001, "frmVismaShowProfileGroups.cmdOK_Click", sStatus)


    End Sub
    Private Sub SpreadHeaders() 'Formats the Column names and the Column width
        Dim oColumn As DataGridViewTextBoxColumn

        With gridProfileGroups
            ' Existing rows are cleared on every call, but the grid layout is only set when there
            ' are no columns yet.
            .Rows.Clear()
            If .ColumnCount = 0 Then
                .ScrollBars = System.Windows.Forms.ScrollBars.Vertical
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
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
            oColumn = New DataGridViewTextBoxColumn
            ' Column 0 shows the group name. The hidden column 1 carries the ID that Delete and
            ' Save rely on.
            oColumn.Width = WidthFromSpreadToGrid(28)
            oColumn.HeaderText = Replace(LRS(35017, Nothing, Nothing, Nothing), ":", "") '- Profile group
            .Columns.Add(oColumn)

            oColumn = New DataGridViewTextBoxColumn
            oColumn.Visible = False
            .Columns.Add(oColumn)
        End With

    End Sub
    Private Sub SpreadFill()

        Dim oDb As valdeNia.DAL = Nothing
        Dim sMySQL As String
        Dim oDBRow As DataGridViewRow

        On Error GoTo ERR_Renamed

        ' sMySQL first holds a status label for the connect call, then the query itself.
        sMySQL = "ConnectToVismaBusinessDB"
        oDb = ConnectToVismaBusinessDB(False, sMySQL, True, "")

        sMySQL = "SELECT * FROM " & sBBDatabase & ".dbo.bbProfileGroup ORDER BY Name"
        oDb.SQL = sMySQL
        If oDb.Reader_Execute(-1) Then
            If oDb.Reader_HasRows Then

                With gridProfileGroups

                    Do While oDb.Reader_ReadRecord

                        oDBRow = New DataGridViewRow

                        oDBRow.CreateCells(gridProfileGroups)
                        oDBRow.Cells(0).Value = oDb.Reader_GetString("Name", True)
                        ' Loaded names are read-only, so stored groups cannot be renamed here;
                        ' only rows added with Add are editable.
                        oDBRow.Cells(0).ReadOnly = True
                        oDBRow.Cells(1).Value = oDb.Reader_GetString("ProfileGroupId", True)
                        oDBRow.Cells(1).ReadOnly = True

                        .Rows.Add(oDBRow)
                    Loop

                End With
                gridProfileGroups.Focus()
            End If
        End If

        oDb.Close()
        oDb = Nothing

        Exit Sub

' Errors while filling are not raised, so the grid may stay empty or partly filled with no
' message.
ERR_Renamed:
        oDb.Close()
        oDb = Nothing

    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        ' The new row has an empty ID cell, which Save treats as a group to insert. Adding does
        ' not set bChanged.
        gridProfileGroups.Rows.Add()
        gridProfileGroups.CurrentCell = gridProfileGroups.Rows(gridProfileGroups.Rows.Count - 1).Cells(0)
        gridProfileGroups.Focus()
        ' Opens the new name cell for typing straight away.
        gridProfileGroups.BeginEdit(True)
    End Sub
End Class
