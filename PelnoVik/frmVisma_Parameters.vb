' Shows the bbParameter rows of one profile in a four-column grid and lets the user edit them. The
' columns hold the shown name, the value, the ParameterID and the LRS_ID. Callers set the profile
' and format ids through SetProfileID, SetFormatID and SetOldFormatID before the form loads,
' because Load builds the grid and fills it from a join of bbParameter and bbProfile using them.
' Add and Delete only change the grid: added rows have an empty ParameterID, and deleted rows are
' hidden, not removed. Save then walks every row in one transaction, updating rows that have an
' id, inserting rows without one and deleting hidden rows that have an id.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports valdeNia

Friend Class frmVisma_Parameters
    Inherits System.Windows.Forms.Form

    Dim sUID As String
    Dim sPWD As String
    ''' <summary>
    ''' Database name copied from VismaCommandLine at Load and put in front of every table name in
    ''' the SQL below, as in "&lt;name&gt;.dbo.bbParameter".
    ''' </summary>
    Dim sBBDatabase As String
    ''' <summary>
    ''' Written into ChUsr on every update and insert, with quotes doubled.
    ''' </summary>
    Dim sUser As String
    Dim sInstance As String
    ''' <summary>
    ''' Set through SetProfileID; it picks the rows read by the fill and is written into ProfileID
    ''' on insert. It must be set before Load, or the query runs with 0.
    ''' </summary>
    Dim iProfileID As Short
    ''' <summary>
    ''' True while the grid holds edits not yet saved; it drives the prompt in cmdClose_Click and is
    ''' cleared only by a successful save.
    ''' </summary>
    Dim bChanged As Boolean
    ''' <summary>
    ''' Chooses which rows cmdAdd_Click creates, which key prefix CellEndEdit expects, and whether
    ''' the fill turns the LRS_ID 35018 value into a combo box.
    ''' </summary>
    Dim sFormatID As BabelFiles.FileType
    ''' <summary>
    ''' When nonzero and different from any row's stored bbProfile.FormatID, the fill hides every
    ''' row. Because Save deletes hidden rows that have an id, saving afterwards removes them from
    ''' the table.
    ''' </summary>
    Dim sOldFormatID As BabelFiles.FileType

    ''' <summary>
    ''' Stays True until the first fill has finished, so CellBeginEdit does not treat cells entered
    ''' during loading as user edits.
    ''' </summary>
    Dim bInit As Boolean = True

    Private Sub frmVisma_Parameters_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Connection settings are read once here; only sBBDatabase and sUser are used later in
        ' this form.
        Dim oVismaCmdLn As PelnoVik.VismaCommandLine
        oVismaCmdLn = New PelnoVik.VismaCommandLine
        sBBDatabase = oVismaCmdLn.BBDatabase
        sUID = oVismaCmdLn.UID
        sPWD = oVismaCmdLn.PWD
        sUser = oVismaCmdLn.User
        sInstance = oVismaCmdLn.Instance
        oVismaCmdLn = Nothing

        FormLRSCaptions(Me)

        FormVismaStyle(Me, "", 650)

        ' The form always opens with nothing to save; the Save button is enabled again by an add,
        ' a delete or an edit.
        bChanged = False
        cmdSave.Enabled = False

        ' The columns must exist first, because the fill writes cells by index 0 to 3.
        sprParametersCreate()
        sprParametersFill()
        bInit = False

    End Sub
    Private Sub sprParametersCreate()
        With gridParameters

            ' Clears any old rows first. The appearance settings below apply only while the grid
            ' still has no columns.
            .Rows.Clear()

            If .ColumnCount = 0 Then
                .ScrollBars = System.Windows.Forms.ScrollBars.Both
                .SelectionMode = DataGridViewSelectionMode.CellSelect
                .EditMode = DataGridViewEditMode.EditOnEnter
                .AllowUserToAddRows = False
                .RowHeadersVisible = False
                .BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
                .RowTemplate.Height = 18
                .BackgroundColor = System.Drawing.Color.White

                .RowsDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
                .RowsDefaultCellStyle.SelectionForeColor = Color.Black

                .CellBorderStyle = DataGridViewCellBorderStyle.Single
                .ReadOnly = False
            End If

            'DataGridViewTextBox
            Dim c1 As New DataGridViewTextBoxColumn
            ' Column 0 holds the shown name (the LRS lookup, or the raw BB_ID for user-defined
            ' keys), and column 1 holds the editable value.
            c1.Width = WidthFromSpreadToGrid(15)
            c1.HeaderText = Replace(LRS(35015, Nothing, Nothing, Nothing), ":", "")
            .Columns.Add(c1)

            'DataGridViewTextBox
            Dim c2 As New DataGridViewTextBoxColumn
            c2.Width = WidthFromSpreadToGrid(14)
            c2.HeaderText = Replace(LRS(35016, Nothing, Nothing, Nothing), ":", "")
            .Columns.Add(c2)

            'DataGridViewTextBox
            Dim c3 As New DataGridViewTextBoxColumn
            ' Columns 2 and 3 are hidden and carry ParameterID and LRS_ID. Save reads them by
            ' index, and an empty ParameterID there is what makes it insert rather than update.
            c3.Visible = False
            .Columns.Add(c3)

            'DataGridViewTextBox
            Dim c4 As New DataGridViewTextBoxColumn
            c4.Visible = False
            .Columns.Add(c4)

        End With
    End Sub
    Private Sub sprParametersFill()
        Dim oDal As valdeNia.DAL = Nothing
        Dim sErrString As String = ""
        Dim sSQL As String
        Dim i As Short
        Dim oCombo As System.Windows.Forms.DataGridViewComboBoxCell
        Dim bAlertMessage As Boolean = False

        ' On any failure the connection is closed and error 30008 is raised with sErrString. Each
        ' step updates sErrString first, so the raised error names the step that failed.
        On Error GoTo sprParametersFill_Error

        sErrString = "ConnectToVismaBusinessDB"
        oDal = ConnectToVismaBusinessDB(False, sErrString, True, "")

        With gridParameters
            'Ensure that we will read the latest values from bbParam:
            oDal.SQL = "set transaction isolation level read uncommitted"
            If oDal.ExecuteNonQuery Then
                If oDal.RecordsAffected <> -1 Then
                    sErrString = "Error at SQL set transaction isolation level read uncommitted - Recordsaffected <> -1"
                    Throw New Exception(vbCrLf & LRS(35307, " 'uncomitted'", Nothing, Nothing) & vbCrLf & "sprParametersFill")
                End If
            Else
                sErrString = "Error at SQL set transaction isolation level read uncommitted, ExecuteNonQuery = False"
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oDal.ErrorMessage)
            End If

            .Rows.Clear()

            ' SELECT * brings back both tables' columns; the extra P.FormatId is read below as
            ' "FormatID" to compare against sOldFormatID.
            sSQL = "SELECT *, P.FormatId FROM " & sBBDatabase & ".dbo.bbParameter PM, " & sBBDatabase & ".dbo.bbProfile P WHERE PM.ProfileID = " & iProfileID & " AND P.ProfileId=PM.ProfileId"

            oDal.SQL = sSQL
            sErrString = "SQL SELECT *, P.FormatId FROM " & sBBDatabase & ".dbo.bbParameter PM, " & sBBDatabase & ".dbo.bbProfile P WHERE PM.ProfileID = " & iProfileID & " AND P.ProfileId=PM.ProfileId"

            If oDal.Reader_Execute(-1) Then
                If oDal.Reader_HasRows Then
                    sErrString = "Fill content into grid"
                    Do While oDal.Reader_ReadRecord
                        .Rows.Add()
                        With .Rows(.RowCount - 1)
                            ' Keys starting with SEQ# or PROD# are user-defined. They show their
                            ' own BB_ID and stay editable, so Save can rewrite BB_Id. Every other
                            ' row shows the LRS text of its LRS_ID and is read-only. For example,
                            ' BB_ID "SEQ#12#3#" appears as typed.
                            If Not (VB.Left(oDal.Reader_GetString("BB_ID", True).Trim, 4) = "SEQ#" Or VB.Left(oDal.Reader_GetString("BB_ID", True).Trim, 5) = "PROD#") Then
                                .Cells(0).Value = LRS(CLng(oDal.Reader_GetString("LRS_ID", True)), Nothing, Nothing, Nothing)
                                .Cells(0).ReadOnly = True
                            Else
                                .Cells(0).Value = oDal.Reader_GetString("BB_ID", True)
                                .Cells(0).ReadOnly = False
                            End If
                            ' For the BBS format only, the row whose LRS_ID is 35018 swaps its
                            ' value cell for a combo box with seven fixed choices. The stored
                            ' Value is preselected.
                            If sFormatID = BabelFiles.FileType.BBS Then
                                If oDal.Reader_GetString("LRS_ID", True) = "35018" Then
                                    oCombo = New System.Windows.Forms.DataGridViewComboBoxCell

                                    oCombo.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox

                                    oCombo.Items.Add("Danske Bank")
                                    oCombo.Items.Add("BITS Standard")
                                    oCombo.Items.Add("ZENMETRO")
                                    oCombo.Items.Add("Valvoro")
                                    oCombo.Items.Add("Miderel")
                                    oCombo.Items.Add("S|E|B")
                                    oCombo.Items.Add("SwedBank")

                                    oCombo.Value = oDal.Reader_GetString("Value", True)

                                    ' Assign our shiny new combo to the cell that we want edited
                                    gridParameters.Rows(gridParameters.Rows.Count - 1).Cells(1) = oCombo
                                Else
                                    .Cells(1).Value = oDal.Reader_GetString("Value", True)

                                End If
                            Else
                                .Cells(1).Value = oDal.Reader_GetString("Value", True)
                            End If
                            ' The hidden id columns are filled for every row, so each loaded row
                            ' is later saved with an UPDATE or a DELETE and never with an INSERT.
                            .Cells(2).Value = oDal.Reader_GetString("ParameterID", True)
                            .Cells(3).Value = oDal.Reader_GetString("LRS_ID", True)

                            ' A single row whose profile format differs from a nonzero old format
                            ' is enough to set the flag. With sOldFormatID = 0 the check never
                            ' fires.
                            If oDal.Reader_GetString("FormatID", True).Trim <> sOldFormatID And sOldFormatID <> 0 Then
                                bAlertMessage = True
                            End If

                        End With
                    Loop

                    ' Hiding works row by row over the whole grid. Save sees these rows as
                    ' invisible, so it would delete them.
                    If bAlertMessage = True Then

                        For i = 0 To .Rows.Count - 1
                            .Rows(i).Visible = False

                        Next i

                    End If
                Else
                    ' Nothing else happens for an empty result: the grid stays empty and the user
                    ' can start with Add.
                    bAlertMessage = True 'No records at all

                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oDal.ErrorMessage)
            End If
            ' The current cell is set only on a visible row, because the flag path above may have
            ' hidden them all.
            If .RowCount > 0 Then
                If .Rows(0).Cells(0).Visible Then
                    .CurrentCell = .Rows(0).Cells(0)
                End If
            End If

        End With
        ' The connection is closed on success here and on failure in the handler, so it is
        ' released in both cases.
        oDal.Close()
        oDal = Nothing
        Exit Sub

sprParametersFill_Error:
        If Not oDal Is Nothing Then
            oDal.Close()
            oDal = Nothing
        End If
        Err.Raise(30008, "sprParametersFill", sErrString)

    End Sub
    ''' <summary>
    ''' After the name column is edited, the user is warned with LRS 35181 when a Visma_Global key
    ''' lacks the SEQ# prefix or a VismaPayment key lacks PROD#. The typed value is kept as it is,
    ''' and at save a key without the prefix is no longer treated as user-defined.
    ''' </summary>
    Private Sub gridParameters_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridParameters.CellEndEdit

        With gridParameters
            If e.RowIndex > 0 And e.ColumnIndex = 0 Then
                If Me.sFormatID = valdeNia.BabelFiles.FileType.Visma_Global Then
                    If VB.Left(CStr(.Rows(e.RowIndex).Cells(0).Value), 4) <> "SEQ#" Then
                        MsgBox(LRS(35181, Nothing, Nothing, Nothing))
                    End If
                ElseIf Me.sFormatID = valdeNia.BabelFiles.FileType.VismaPayment Then
                    If VB.Left(CStr(.Rows(e.RowIndex).Cells(0).Value), 5) <> "PROD#" Then
                        MsgBox(LRS(35181, Nothing, Nothing, Nothing))
                    End If
                End If
            End If

        End With

    End Sub
    ''' <summary>
    ''' The id is only read here. Load, Add and CellEndEdit all use it, so it must be set before the
    ''' form is shown.
    ''' </summary>
    Public Sub SetFormatID(ByRef sId As BabelFiles.FileType)
        sFormatID = sId
    End Sub
    ''' <summary>
    ''' Compared against the stored profile format during the fill; 0 turns the check off.
    ''' </summary>
    Public Sub SetOldFormatID(ByRef sId As BabelFiles.FileType)
        sOldFormatID = sId
    End Sub
    Public Sub SetProfileID(ByRef iPI As Short)
        iProfileID = iPI
    End Sub
    ''' <summary>
    ''' Every added row leaves column 2 empty, so Save inserts it with a fresh ParameterID. The
    ''' added rows and defaults depend on sFormatID; other formats add nothing.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Dim oCombo As System.Windows.Forms.DataGridViewComboBoxCell
        With gridParameters
            If Me.sFormatID = valdeNia.BabelFiles.FileType.Visma_Global Then
                .Rows.Add()
                ' Template key the user is expected to edit into a real SEQ# key; the value starts
                ' at "0".
                .Rows(.Rows.Count - 1).Cells(0).Value = "SEQ#foretaksnr#divisjon#"
                .Rows(.Rows.Count - 1).Cells(1).Value = "0"
                .Rows(.Rows.Count - 1).Cells(3).Value = "35179"
            ElseIf Me.sFormatID = valdeNia.BabelFiles.FileType.VismaPayment Then
                .Rows.Add()
                .Rows(.Rows.Count - 1).Cells(0).Value = "PROD#"
                .Rows(.Rows.Count - 1).Cells(1).Value = "0"
                .Rows(.Rows.Count - 1).Cells(3).Value = "35179"
            ElseIf Me.sFormatID = valdeNia.BabelFiles.FileType.BBS And .Rows.Count < 3 Then
                .Rows.Add()
                .Rows(.Rows.Count - 1).Cells(0).Value = LRS(60160, Nothing, Nothing, Nothing)
                .Rows(.Rows.Count - 1).Cells(0).ReadOnly = True
                .Rows(.Rows.Count - 1).Cells(1).Value = ""
                .Rows(.Rows.Count - 1).Cells(3).Value = "60160"

                .Rows.Add()
                .Rows(.Rows.Count - 1).Cells(0).Value = LRS(35019, Nothing, Nothing, Nothing)
                .Rows(.Rows.Count - 1).Cells(0).ReadOnly = True
                .Rows(.Rows.Count - 1).Cells(1).Value = ""
                .Rows(.Rows.Count - 1).Cells(3).Value = "35019"

                .Rows.Add()
                .Rows(.Rows.Count - 1).Cells(0).Value = LRS(35020, Nothing, Nothing, Nothing)
                .Rows(.Rows.Count - 1).Cells(0).ReadOnly = True
                .Rows(.Rows.Count - 1).Cells(1).Value = ""
                .Rows(.Rows.Count - 1).Cells(3).Value = "35020"

                .Rows.Add()
                .Rows(.Rows.Count - 1).Cells(0).Value = LRS(35319, Nothing, Nothing, Nothing)
                .Rows(.Rows.Count - 1).Cells(0).ReadOnly = True
                .Rows(.Rows.Count - 1).Cells(1).Value = ""
                .Rows(.Rows.Count - 1).Cells(3).Value = "35319"

                ' add combo box for Import formatting
                .Rows.Add()
                .Rows(.Rows.Count - 1).Cells(0).Value = LRS(35018, Nothing, Nothing, Nothing)
                .Rows(.Rows.Count - 1).Cells(0).ReadOnly = True
                oCombo = New System.Windows.Forms.DataGridViewComboBoxCell

                oCombo.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox

                oCombo.Items.Add("Danske Bank")
                oCombo.Items.Add("BITS Standard")
                oCombo.Items.Add("ZENMETRO")
                oCombo.Items.Add("Valvoro")
                oCombo.Items.Add("Miderel")
                oCombo.Items.Add("S|E|B")
                oCombo.Items.Add("SwedBank")

                ' New import-format rows start on the first choice, unlike loaded rows, which take
                ' their stored Value.
                oCombo.Value = "Danske Bank"

                ' Assign our shiny new combo to the cell that we want edited
                .Rows(.Rows.Count - 1).Cells(1) = oCombo
                .Rows(.Rows.Count - 1).Cells(3).Value = "35018"

            ElseIf Me.sFormatID = valdeNia.BabelFiles.FileType.BBS And .Rows.Count < 5 Then
                .Rows.Add()
                .Rows(.Rows.Count - 1).Cells(0).Value = LRS(35319, Nothing, Nothing, Nothing)
                .Rows(.Rows.Count - 1).Cells(1).Value = ""
                .Rows(.Rows.Count - 1).Cells(3).Value = "35319"

            ElseIf Me.sFormatID = valdeNia.BabelFiles.FileType.Miderel_PlusGiro_Avstemming Or Me.sFormatID = valdeNia.BabelFiles.FileType.MiderelCorporate Or Me.sFormatID = valdeNia.BabelFiles.FileType.Miderel_Paymentfile Or Me.sFormatID = valdeNia.BabelFiles.FileType.Miderel_SEPA Then
                ' add combo box for Import formatting
                .Rows.Add()
                .Rows(.Rows.Count - 1).Cells(0).Value = LRS(35018, Nothing, Nothing, Nothing)
                .Rows(.Rows.Count - 1).Cells(0).ReadOnly = True
                oCombo = New System.Windows.Forms.DataGridViewComboBoxCell

                oCombo.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox

                oCombo.Items.Add("Danske Bank")
                oCombo.Items.Add("BITS Standard")
                oCombo.Items.Add("ZENMETRO")
                oCombo.Items.Add("Valvoro")
                oCombo.Items.Add("Miderel")
                oCombo.Items.Add("S|E|B")
                oCombo.Items.Add("SwedBank")

                oCombo.Value = "Danske Bank"

                ' Assign our shiny new combo to the cell that we want edited
                .Rows(.Rows.Count - 1).Cells(1) = oCombo
                .Rows(.Rows.Count - 1).Cells(3).Value = "35018"
            ElseIf Me.sFormatID = valdeNia.BabelFiles.FileType.OCR_SaveAsHugin Or Me.sFormatID = valdeNia.BabelFiles.FileType.CREMUL Or Me.sFormatID = valdeNia.BabelFiles.FileType.CREMUL_TBIO Then
                .Rows.Add()
                .Rows(.Rows.Count - 1).Cells(0).Value = "UseRefOwn"
                .Rows(.Rows.Count - 1).Cells(0).ReadOnly = True
                .Rows(.Rows.Count - 1).Cells(1).Value = "Ja"
                .Rows(.Rows.Count - 1).Cells(3).Value = "62095"

            End If

            ' Highlights the last row's name cell without making it the current cell.
            If .RowCount > 0 Then
                If .Rows(.Rows.Count - 1).Cells(0).Visible Then
                    .Rows(.Rows.Count - 1).Cells(0).Selected = True
                End If
            End If

            ' This runs even when no branch above added a row, so Save becomes enabled anyway.
            bChanged = True
            cmdSave.Enabled = True

        End With

    End Sub
    ''' <summary>
    ''' Hides the current row instead of removing it, so Save can still read its ParameterID and
    ''' issue a DELETE. A hidden row added in this session has no id and is skipped.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim sDescrip As String
        Dim iRow As Integer

        On Error GoTo ERR_Renamed

        If gridParameters.RowCount > 0 Then
            If Not gridParameters.CurrentCell Is Nothing Then
                ' The current cell's value is shown in the confirmation text. The same variable is
                ' reused below as a marker.
                sDescrip = gridParameters.CurrentCell.Value
                If MsgBox(LRS(35180, sDescrip, Nothing, Nothing), MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Visma Payment (PelnoVik)") = MsgBoxResult.Yes Then
                    bChanged = True
                    cmdSave.Enabled = True
                    With gridParameters
                        iRow = .CurrentRow.Index
                        .Rows(iRow).Visible = False
                        ' Moves the current cell to the next visible row below; the marker "set"
                        ' records that one was found.
                        While iRow < .RowCount - 1
                            If .Rows(iRow + 1).Visible Then
                                .CurrentCell = .Rows(iRow + 1).Cells(0)
                                sDescrip = "set"
                                Exit While
                            End If
                            iRow = iRow + 1
                        End While

                        If sDescrip <> "set" Then
                            'All after are hidden, then set current cell to the first cell in the first row
                            If .Rows(0).Visible Then
                                ' With no visible row after the deleted one, focus falls back to
                                ' row 0's value cell, but only if that row is visible.
                                .CurrentCell = .Rows(0).Cells(1)
                            End If
                        End If

                    End With
                    bChanged = True
                End If
            End If
        End If
        Exit Sub

ERR_Renamed:
        ' Any failure is raised again as error 30003 with no description.
        Err.Raise(30003, "frmVisma_Parameters.cmdDelete_Click", "", Nothing, Nothing)

    End Sub
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click

        ' With unsaved edits, the user confirms via LRS 48020. The form is only hidden, so the
        ' instance and its grid edits survive for the caller.
        If bChanged Then
            If MsgBox(LRS(48020, Nothing, Nothing, Nothing), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                'Hide me
                Me.Hide()
            End If
        Else
            'Hide me
            Me.Hide()
        End If

    End Sub
    ''' <summary>
    ''' Save works in two phases: it first reads the highest ParameterID on its own connection, then
    ''' writes every row on a second connection inside one transaction. The transaction commits only
    ''' if every statement succeeds.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim iParameterID As Short
        Dim oDal As valdeNia.DAL = Nothing
        Dim sErrString As String
        Dim sSQL As String
        Dim i As Short
        Dim sValue As String
        Dim sParameterID As String
        Dim sLRS_ID As String
        Dim sBBID As String

        On Error GoTo saveError

        sErrString = "ConnectToVismaBusinessDB"
        oDal = ConnectToVismaBusinessDB(False, sErrString, True, "")

        'Find next ParameterID
        sSQL = "SELECT MAX(ParameterId) AS MaxID FROM " & sBBDatabase & ".dbo.bbParameter"
        oDal.SQL = sSQL
        If oDal.Reader_Execute(-1) Then
            If oDal.Reader_HasRows Then
                Do While oDal.Reader_ReadRecord
                    ' MAX over an empty table yields NULL, so the first id would be 1. Only the
                    ' first record is read.
                    If Not IsDBNull(oDal.Reader_GetString("MaxID", True)) Then
                        iParameterID = Val(oDal.Reader_GetString("MaxID", True)) + 1
                    Else
                        iParameterID = 1
                    End If
                    Exit Do
                Loop
            End If
        Else
            Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oDal.ErrorMessage)
        End If

        ' The lookup connection is closed before the transactional one is opened.
        oDal.Close()

        'We will now be working with a separate transaction
        sErrString = "ConnectToVismaBusinessDB_2"
        oDal = ConnectToVismaBusinessDB(False, sErrString, True, "")
        ' The transaction is committed or rolled back by this form through the TEST_ calls, not
        ' per statement.
        oDal.TEST_UseCommitFromOutside = True
        oDal.TEST_BeginTrans()

        With gridParameters

            For i = 0 To .RowCount - 1
                sBBID = .Rows(i).Cells(0).Value
                ' A cell is visible only when its row is visible, so this separates kept rows from
                ' rows hidden by Delete or by the format check.
                If .Rows(i).Cells(1).Visible Then
                    sValue = .Rows(i).Cells(1).Value
                    sParameterID = .Rows(i).Cells(2).Value
                    sLRS_ID = .Rows(i).Cells(3).Value

                    ' An existing id means update. SEQ#/PROD# rows also rewrite BB_Id because
                    ' their name is editable, while other rows change only Value. ChDt is yyyymmdd
                    ' from style 112, and ChTm keeps "hh:mi" from style 114 without the colon,
                    ' e.g. 14:05 becomes "1405".
                    If Len(sParameterID) > 0 Then
                        'Update
                        If VB.Left(CStr(.Rows(i).Cells(0).Value), 4) = "SEQ#" Then
                            sSQL = "UPDATE " & sBBDatabase & ".dbo.bbParameter SET BB_Id = '" & Replace(sBBID, "'", "''") & "', Value = '" & Replace(sValue, "'", "''") & "', ChUsr = '" & Replace(sUser, "'", "''") & _
                                "', ChDt = CONVERT(VARCHAR(8), SYSDATETIME(), 112), ChTm = REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', '') WHERE ParameterID = " & sParameterID
                        Else
                            If VB.Left(CStr(.Rows(i).Cells(0).Value), 5) = "PROD#" Then
                                sSQL = "UPDATE " & sBBDatabase & ".dbo.bbParameter SET BB_Id = '" & Replace(sBBID, "'", "''") & "', Value = '" & Replace(sValue, "'", "''") & "', ChUsr = '" & Replace(sUser, "'", "''") & _
                                    "', ChDt = CONVERT(VARCHAR(8), SYSDATETIME(), 112), ChTm = REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', '') WHERE ParameterID = " & sParameterID
                            Else
                                sSQL = "UPDATE " & sBBDatabase & ".dbo.bbParameter SET Value = '" & Replace(sValue, "'", "''") & "', ChUsr = '" & Replace(sUser, "'", "''") & _
                                    "', ChDt = CONVERT(VARCHAR(8), SYSDATETIME(), 112), ChTm = REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', '') WHERE ParameterID = " & sParameterID
                            End If
                        End If
                    Else
                        ' Both insert paths write the shown name as BB_ID with AllowedValues
                        ' empty, ParameterType 3 and DataType 1. The type meanings are listed just
                        ' below.
                        If VB.Left(sBBID, 4) = "SEQ#" Or VB.Left(sBBID, 5) = "PROD#" Then
                            'Insert
                            sSQL = "INSERT INTO " & sBBDatabase & ".dbo.bbParameter (ParameterID, BB_ID, LRS_ID, ProfileID, Value, AllowedValues, ParameterType, DataType, ChDt, ChTm, ChUsr) VALUES ("
                            'ParameterType : 1 PelnoVik assign values , parameter is readonly
                            '                2 User/Setup must assign values (BB can never be sure what's relevant), parameter is editable
                            '                3 User/Setup must assign values only from AllowedValues datafield. Parameter is editable, with combobox
                            sSQL = sSQL & iParameterID & ", '" & Replace(CStr(.Rows(i).Cells(0).Value), "'", "''") & "', " & sLRS_ID & "," & Str(iProfileID) & ", '" & Replace(sValue, "'", "''") & "', '', 3, 1"
                            sSQL = sSQL & ", CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & Replace(sUser, "'", "''") & "')"
                        Else
                            sSQL = "INSERT INTO " & sBBDatabase & ".dbo.bbParameter (ParameterID, BB_ID, LRS_ID, ProfileID, Value, AllowedValues, ParameterType, DataType, ChDt, ChTm, ChUsr) VALUES ("
                            sSQL = sSQL & iParameterID & ", '" & Replace(CStr(.Rows(i).Cells(0).Value), "'", "''") & "', " & sLRS_ID & "," & Str(iProfileID) & ", '" & Replace(sValue, "'", "''") & "', '', 3, 1"
                            sSQL = sSQL & ", CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & Replace(sUser, "'", "''") & "')"
                        End If
                    End If

                    oDal.SQL = sSQL
                    If oDal.ExecuteNonQuery Then
                        ' Each statement must touch exactly one row. Any other count throws, and
                        ' the handler rolls back the whole save.
                        If oDal.RecordsAffected <> 1 Then
                            Throw New Exception("frmVisma_Parameters.cmdSave" & vbCrLf & LRS("Error updating database", sSQL, oDal.RecordsAffected.ToString, Nothing))
                        End If
                    Else
                        Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oDal.ErrorMessage)
                    End If
                Else
                    ' Hidden rows with an id are deleted by id. A row that was added and then
                    ' deleted before saving has no id and is skipped.
                    sParameterID = .Rows(i).Cells(2).Value
                    If Len(sParameterID) > 0 Then
                        sSQL = "DELETE FROM " & sBBDatabase & ".dbo.bbParameter WHERE ParameterID = " & sParameterID
                        oDal.SQL = sSQL
                        If oDal.ExecuteNonQuery Then
                            If oDal.RecordsAffected <> 1 Then
                                Throw New Exception("frmVisma_Parameters.cmdSave" & vbCrLf & LRS("Error updating database", sSQL, oDal.RecordsAffected.ToString, Nothing))
                            End If
                        Else
                            Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oDal.ErrorMessage)
                        End If
                    End If
                End If

                ' The counter advances for every row, including updates and deletes, so inserted
                ' ids can skip numbers. Example: with 42 as the start, an updated row 0 and a new
                ' row 1 give the new row id 43.
                iParameterID = iParameterID + 1

            Next i

        End With

        ' The commit happens only after every row succeeded. Then the flags are reset so the form
        ' reports nothing to save.
        oDal.TEST_CommitTrans()
        oDal.TEST_UseCommitFromOutside = False

        oDal.Close()
        oDal = Nothing
        bChanged = False
        cmdSave.Enabled = False

        Exit Sub

' Rolls back every statement of this save, closes the connection and raises 30007 with the last
' step name.
saveError:
        If Not oDal Is Nothing Then
            oDal.TEST_Rollback()
            oDal.Close()
            oDal = Nothing
        End If
        Err.Raise(30007, "cmdSave_Click", sErrString)

    End Sub
    ''' <summary>
    ''' Any edit the user starts after loading marks the grid as changed and enables Save.
    ''' </summary>
    Private Sub gridParameters_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles gridParameters.CellBeginEdit
        If Not bInit Then
            bChanged = True
            cmdSave.Enabled = True
        End If
    End Sub
End Class
