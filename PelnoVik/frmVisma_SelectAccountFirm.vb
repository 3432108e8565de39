' Lets the user pick one firm from the Frm table of the system database and records that firm as a
' new bbClient row in a database named from the "PelnoVik_" prefix plus the system database name.
' Load reads the command-line settings, builds two grid columns and then fills them. The caller
' sets the account number and profile group through SetAccountNo and SetProfileGroupID before the
' user presses OK, because the insert reads those fields. After the dialog closes, the caller
' reads the outcome through DialogResult_Renamed, where "-1" means cancelled or not saved.
Option Strict Off
Option Explicit On
Friend Class frmVisma_SelectAccountFirm
    Inherits System.Windows.Forms.Form

    ' ************************************************************************************
    ' *  CONSTANTS - Lightgray, vbGray
    ' ************************************************************************************
    Const vbLightGray As Integer = &H808080
    Const vbGray As Integer = &HC0C0C0

    Private Declare Function DestroyCaret Lib "user32" () As Integer

    ''' <summary>
    ''' Selected firm number, written by CellClick and by OK; "-1" marks a cancelled or failed
    ''' selection.
    ''' </summary>
    Dim sFirmNo As String
    Dim sFirmName As String
    ''' <summary>
    ''' Filled from the command line in Load; sVBSys names the system database that both queries
    ''' build their names from.
    ''' </summary>
    Dim sUID As String
    Dim sPWD As String
    Dim sVBSys As String
    Dim sUser As String
    Dim sInstance As String
    ''' <summary>
    ''' Set only from outside through SetAccountNo and SetProfileGroupID; if they are never called,
    ''' the insert writes these columns from unset strings.
    ''' </summary>
    Dim sAccountNo As String
    Dim sProfileGroupID As String

    ''' <summary>
    ''' The command line is read first because SpreadFill needs sVBSys. SpreadHeaders must run
    ''' before SpreadFill, since CreateCells shapes each row from the grid's columns.
    ''' </summary>
    Private Sub frmVisma_SelectAccountFirm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim oVismaCommandLine As New VismaCommandLine
        sUID = oVismaCommandLine.UID
        sPWD = oVismaCommandLine.PWD
        sVBSys = oVismaCommandLine.SystemDatabase
        sUser = oVismaCommandLine.User
        sInstance = oVismaCommandLine.Instance
        oVismaCommandLine = Nothing

        Call FormLRSCaptions(Me)
        Call FormVismaStyle(Me)

        ' Spreadheader(s):
        SpreadHeaders()

        ' Fill Spread(s):
        SpreadFill()

    End Sub

    ''' <summary>
    ''' The form is hidden before any check. With no current row, the result is Cancel and "-1".
    ''' DialogResult is set to OK before saving and turned back to Cancel when SaveClient returns
    ''' False.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        Dim i As Short

        Me.Hide()

        With gridFirms
            If .CurrentRow Is Nothing Then
                sFirmNo = "-1"
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Exit Sub
            End If
            ' Column 0 holds the name and column 1 the number, in the order SpreadHeaders adds
            ' them.
            sFirmName = .Rows(.CurrentRow.Index).Cells(0).Value
            sFirmNo = .Rows(.CurrentRow.Index).Cells(1).Value
        End With


        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        If Not SaveClient() Then
            sFirmNo = "-1"
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If

    End Sub
    ''' <summary>
    ''' Inserts one bbClient row into the PelnoVik_&lt;system database&gt; database and returns
    ''' True once it is committed.
    ''' </summary>
    Private Function SaveClient() As Boolean
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sSQL As String
        Dim sMySQL As String
        Dim sErrorString As String
        Dim sConnectionString As String
        Dim sDb As String
        Dim iClientID As Short
        Dim i As Integer

        oMyDal = New valdeNia.DAL
        On Error GoTo ERR_Renamed
        ' Brackets guard the built name, e.g. system database "ab" gives "[PelnoVik_ab]".
        sDb = QuoteName("PelnoVik_" & sVBSys)

        oMyDal = Start.ConnectToVismaBusinessDB(False, sConnectionString, True, "")

        If gridFirms.RowCount > -1 Then
            ' First, find new ClientID
            sSQL = "SELECT *  FROM " & sDb & ".dbo.bbClient"
            oMyDal.SQL = sSQL
            If oMyDal.Reader_Execute Then
                If Not oMyDal.Reader_HasRows Then
                    iClientID = 1
                Else
                    ' The next ClientID is the current maximum plus one, e.g. 7 gives 8; a maximum
                    ' of 32767 overflows the Short and jumps to the error handler.
                    sSQL = "SELECT Max(ClientID) AS MaxID FROM " & sDb & ".dbo.bbClient"

                    oMyDal.SQL = sSQL
                    If oMyDal.Reader_Execute Then
                        If oMyDal.Reader_HasRows Then
                            ' Only the first record is read, since the aggregate returns a single
                            ' row.
                            Do While oMyDal.Reader_ReadRecord
                                iClientID = CShort(oMyDal.Reader_GetString("MaxID", True)) + 1
                                Exit Do
                            Loop
                        Else
                            iClientID = 1
                        End If
                    End If
                End If
            End If

            sSQL = "INSERT INTO " & sDb & ".dbo.bbClient (ClientId, FrmNo, BPartNo, ClientName, AccountNo, ProfileGroupID, ChDt, ChTm, ChUsr) "
            sSQL = sSQL & " VALUES (" & Trim$(Str(iClientID)) & ", " 'ClientId
            ' Doubling single quotes lets each value sit inside a SQL string literal.
            sSQL = sSQL & "'" & Replace(sFirmNo, "'", "''") & "', " 'FrmNo
            sSQL = sSQL & "0,"   'BPartNo
            sSQL = sSQL & "'" & Replace(sFirmName, "'", "''") & "', " 'Clientname
            ' Spaces, dots and hyphens are stripped before quoting, e.g. "1234.56-789 0" is stored
            ' as "1234567890".
            sSQL = sSQL & "'" & Replace(Replace(Replace(Replace(sAccountNo, " ", ""), ".", ""), "-", ""), "'", "''") & "', "   'AccountNo
            sSQL = sSQL & "'" & Replace(sProfileGroupID, "'", "''") & "'"
            ' ChDt is the server date in style 112 (yyyymmdd). ChTm keeps the first five
            ' characters of style 114 with colons removed, e.g. 14:05 becomes "1405".
            sSQL = sSQL & ", CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & Replace(sUser, "'", "''") & "')"

            ' The transaction wraps only the insert and is committed only when exactly one row is
            ' affected. Otherwise error 35006 carries the SQL text to the handler, and the commit
            ' is never reached.
            oMyDal.TEST_UseCommitFromOutside = True
            oMyDal.TEST_BeginTrans()
            oMyDal.SQL = sSQL
            oMyDal.ExecuteNonQuery()
            i = oMyDal.RecordsAffected
            If i <> 1 Then
                Err.Raise(35006, "Visma_SetAccountFirm, SaveClient", "There should be exactly one record affected when running this SQL: " & vbCrLf & sSQL & vbCrLf & vbCrLf & "Visma Payment (PelnoVik) found " & Trim$(Str(i)) & " records.")
            End If
            oMyDal.TEST_CommitTrans()
            SaveClient = True
        Else
            SaveClient = False
        End If

        frmVisma_SelectProfile = Nothing

        oMyDal.Close()
        oMyDal = Nothing

        Exit Function

' Closes the connection if one exists, then re-raises the same error number, appending the SQL
' when one was built.
ERR_Renamed:

        frmVisma_SelectProfile = Nothing

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If
        If Not EmptyString(sSQL) Then
            Err.Raise(Err.Number, "Visma_SetAccountFirm, SaveClient", Err.Description & vbCrLf & "SQL: " & sSQL)
        Else
            Err.Raise(Err.Number, "Visma_SetAccountFirm, SaveClient", Err.Description)
        End If
        Exit Function

    End Function

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        ' The question text comes from LRS. Answering No leaves the form open and its state
        ' unchanged.
        If MsgBox(LRS(35135), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            Me.Hide()
            sFirmNo = "-1"
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Else
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Grid styling is applied only while the grid has no columns. The two text columns are
    ''' appended on every call.
    ''' </summary>
    Private Sub SpreadHeaders()
        ' Firms to use???
        Dim column As DataGridViewTextBoxColumn
        With gridFirms
            If .ColumnCount = 0 Then
                .ScrollBars = ScrollBars.Both
                .SelectionMode = DataGridViewSelectionMode.CellSelect
                .AllowUserToAddRows = False
                .RowHeadersVisible = False
                .BorderStyle = BorderStyle.FixedSingle
                .RowTemplate.Height = 18
                .BackgroundColor = Color.White
                .RowsDefaultCellStyle.SelectionBackColor = Color.LightBlue
                .CellBorderStyle = DataGridViewCellBorderStyle.Single
                .ReadOnly = False

            End If
            column = New DataGridViewTextBoxColumn()
            column.Width = WidthFromSpreadToGrid(12)
            column.HeaderText = LRS(60346) '"Name"
            .Columns.Add(column)

            column = New DataGridViewTextBoxColumn()
            column.Width = WidthFromSpreadToGrid(10)
            column.HeaderText = LRS(35183) ' "Number"
            .Columns.Add(column)

        End With

    End Sub
    ''' <summary>
    ''' Loads every firm in FrmNo order, with Nm in column 0 and FrmNo in column 1, both read-only.
    ''' Existing rows are cleared only when the query returns rows.
    ''' </summary>
    Private Sub SpreadFill()

        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sSQL As String
        Dim sMySQL As String
        Dim sErrorString As String
        Dim row As DataGridViewRow

        ' sErrorString tracks the current stage, and the handler raises error 30008 with that
        ' stage text as its only description.
        On Error GoTo ERR_Renamed

        oMyDal = Nothing

        sErrorString = "ConnectToVismaBusinessDB"
        oMyDal = Start.ConnectToVismaBusinessDB(False, sErrorString, True, "")
        sErrorString = "Before SELECT"

        sSQL = "SELECT * FROM " & QuoteName(sVBSys) & ".dbo.Frm ORDER BY FrmNo"

        oMyDal.SQL = sSQL
        If oMyDal.Reader_Execute Then
            If oMyDal.Reader_HasRows Then
                sErrorString = "Fill spread"

                With gridFirms
                    .Rows.Clear()
                    Do While oMyDal.Reader_ReadRecord
                        row = New DataGridViewRow()
                        row.CreateCells(gridFirms)
                        row.Cells(0).Value = oMyDal.Reader_GetString("Nm", True)
                        row.Cells(0).ReadOnly = True
                        row.Cells(1).Value = oMyDal.Reader_GetString("FrmNo", True)
                        row.Cells(1).ReadOnly = True
                        .Rows.Add(row)
                    Loop

                End With
            End If
        End If

        oMyDal.Close()
        oMyDal = Nothing

        Exit Sub

ERR_Renamed:

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If
        Err.Raise(30008, "frmVisma_SelectAccountFirmSpreadFill", sErrorString)

    End Sub

    ''' <summary>
    ''' Wraps a name in brackets and doubles any closing bracket, e.g. "a]b" becomes "[a]]b]".
    ''' </summary>
    Private Function QuoteName(ByVal sName As String) As String
        QuoteName = "[" & Replace(sName, "]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Returns sFirmNo as it stands, so it is "-1" after Cancel, a failed save or an OK with no
    ''' current row.
    ''' </summary>
    Public Function DialogResult_Renamed() As String
        ' Used to return a value with the DialogResult. Returns the firm number

        DialogResult_Renamed = sFirmNo

    End Function
    ''' <summary>
    ''' The raw value is shown in the text box; separators are stripped only when SaveClient builds
    ''' the insert.
    ''' </summary>
    Public Sub SetAccountNo(ByRef sAC As String)

        sAccountNo = sAC
        Me.txtAccountNumber.Text = sAccountNo

    End Sub
    Public Sub SetProfileGroupID(ByRef sPGID As String)

        sProfileGroupID = sPGID

    End Sub
    Private Sub gridFirms_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridFirms.CellClick

        With gridFirms

            ' Header clicks arrive with RowIndex -1 and are ignored; OK later overwrites sFirmNo
            ' from the current row.
            If e.RowIndex > -1 Then
                sFirmNo = .Rows(e.RowIndex).Cells(1).Value
            End If

        End With

    End Sub

End Class
