' A form for viewing and editing a company's label texts stored in the Labels table. On load it
' styles the form, opens a DAL connection, builds a three-column grid and fills it with one row
' per label of the company passed to SetCompany_ID, so that call must come before the form loads.
' Column 0 shows the standard text, column 1 holds the editable special text, and hidden column 2
' keeps Label_LRSId, the key used when saving. Saving sends one UPDATE per row, reset rebuilds the
' company's labels and refills the grid, and bChangesDone records unsaved edits for the cancel
' prompt until FormClosed closes the connection.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class frmLabels
	Inherits System.Windows.Forms.Form
	Private bSave As Boolean
	Private oDal As valdeNia.DAL
	Private sErrorString As String
	
	''' <summary>
	''' Set by any cell value change and cleared after loading, saving and resetting;
	''' cmdCancel_Click reads it to decide whether to ask before closing.
	''' </summary>
	Private bChangesDone As Boolean
	
	''' <summary>
	''' Concatenated directly into the SELECT and DELETE statements, so it has to be set through
	''' SetCompany_ID before Load runs.
	''' </summary>
	Private sCompany_ID As String
	
	
    Private Sub frmLabels_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim myRowHeight As Single
        Dim myFontHeight As Single
        Dim iNoOfLines As Short

        Try
            FormvbStyle(Me, "dollar.jpg", 0, 110)
            FormLRSCaptions(Me)

            'Connect to the database
            oDal = New valdeNia.DAL
            oDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            ' A failed connection is turned into an exception carrying the DAL's own error text,
            ' which the Catch below handles.
            If Not oDal.ConnectToDB() Then
                Throw New Exception(oDal.ErrorMessage)
            End If

        Catch ex As Exception

            'Close the database
            If Not oDal Is Nothing Then
                oDal.Close()
                oDal = Nothing
            End If

            ' Rethrowing after closing the connection means the grid construction and fill below
            ' never run without a database.
            Throw New Exception("Function: frmLabels.Load" & vbNewLine & ex.Message)

        End Try

        ' All formatting of grids:
        gridLables_Construct()

        ' Fill the grid with entries
        ' -------------------------------------------------
        gridLables_Fill()

        ' Only set when the fill added at least one row, because Rows(0) throws on an empty grid.
        If gridLabel.RowCount > 0 Then
            ' Column 1 is chosen because it is the only editable column.
            gridLabel.CurrentCell = gridLabel.Rows(0).Cells(1)
        End If

        ' Filling cells raises CellValueChanged, which sets the flag, so it is cleared only after
        ' the fill has finished.
        bChangesDone = False

    End Sub
    ''' <summary>
    ''' Rebuilds the grid from scratch; gridLables_Fill and gridLables_Save address cells by index,
    ''' so the order of the columns added here (standard text, special text, hidden id) must be
    ''' kept.
    ''' </summary>
    Private Sub gridLables_Construct()
        Dim iCounter As Integer

        Try

            ' Some additional settings
            ' ------------------------------------------
            With gridLabel
                .ReadOnly = True
                .Rows.Clear()
                .Columns.Clear()

                .ScrollBars = System.Windows.Forms.ScrollBars.Vertical
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .RowHeadersVisible = True
                .BorderStyle = BorderStyle.None
                .BackgroundColor = Color.White
                .RowsDefaultCellStyle.SelectionBackColor = Color.LightBlue
                .RowsDefaultCellStyle.SelectionForeColor = Color.Black
                .RowTemplate.Height = 18
                '-- WIN 1078
                .CellBorderStyle = DataGridViewCellBorderStyle.None
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
                .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCells
                '-- WIN 1078
                .ReadOnly = False

                .RowHeadersVisible = False

                ' Columnheaders
                '-----------------------------------
                'linje 1
                ' 1. Standardtekster
                Dim dataGridViewColumn As New DataGridViewTextBoxColumn()
                dataGridViewColumn.HeaderText = "Standardtekst"
                dataGridViewColumn.Width = WidthFromSpreadToGrid(12)
                dataGridViewColumn.ReadOnly = True
                dataGridViewColumn.DisplayIndex = 0
                dataGridViewColumn.DefaultCellStyle.BackColor = Color.LightGray
                .Columns.Add(dataGridViewColumn)

                ' 2. Spesialtekster
                dataGridViewColumn = New DataGridViewTextBoxColumn()
                dataGridViewColumn.HeaderText = "Spesialtekst"
                dataGridViewColumn.Width = WidthFromSpreadToGrid(12)
                dataGridViewColumn.ReadOnly = False
                dataGridViewColumn.DisplayIndex = 1
                .Columns.Add(dataGridViewColumn)

                ' 3. LRS-Id
                dataGridViewColumn = New DataGridViewTextBoxColumn()
                dataGridViewColumn.Width = WidthFromSpreadToGrid(12)
                dataGridViewColumn.ReadOnly = True
                dataGridViewColumn.DisplayIndex = 2
                dataGridViewColumn.Visible = False
                .Columns.Add(dataGridViewColumn)

                .RowHeadersDefaultCellStyle.Font = VB6.FontChangeItalic(.Font, False)
                .RowHeadersDefaultCellStyle.Font = VB6.FontChangeBold(.Font, False)

            End With

        Catch ex As Exception

            ' Any error during construction asks the user, and answering Yes ends the whole
            ' application through End.
            If MsgBox("Error in gridLabels_Construct " & Err.Description, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                End
            End If

        End Try

    End Sub
    Private Sub gridLables_Fill()
        Dim sSQL As String
        Dim oCustomer As valdeNia.Customer
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim i As Integer
        Dim oTreeNode As Windows.Forms.TreeNode

        Dim rowToFill As DataGridViewRow
        Dim oRow As Windows.Forms.DataGridViewRow
        Dim oCol As Windows.Forms.DataGridViewColumn
        Dim cellValue As String

        sSQL = "SELECT Label_LRSId, Label FROM Labels WHERE Company_ID = " & sCompany_ID

        oDal.SQL = sSQL

        oDal.Reader_Execute(-1)

        ' With no rows the grid stays empty, which is why Load checks RowCount before selecting a
        ' cell.
        If oDal.Reader_HasRows = True Then

            With gridLabel

                Do While oDal.Reader_ReadRecord()

                    .Rows.Add()
                    ' The row just added is always the last one, so it is fetched by RowCount - 1.
                    rowToFill = .Rows.Item(.RowCount - 1)

                    For i = 0 To oDal.Reader_FieldCount
                        If i = 0 Then
                            ' Field 0 is Label_LRSId. Ids below 10000 get a fixed name from the
                            ' Select Case, for example 18 gives "Dim1" and 12 gives "Unknown"; ids
                            ' of 10000 or more are looked up through LRSCommon, for example 20001
                            ' becomes LRSCommon(20001, ...).
                            If oDal.Reader_GetField(i) < 10000 Then
                                ' egne tekster
                                Select Case oDal.Reader_GetField(i)
                                    Case "15"
                                        cellValue = "MyField"
                                    Case "16"
                                        cellValue = "MyField2"
                                    Case "17"
                                        cellValue = "MyField3"
                                    Case "18"
                                        cellValue = "Dim1"
                                    Case "19"
                                        cellValue = "Dim2"
                                    Case "20"
                                        cellValue = "Dim3"
                                    Case "21"
                                        cellValue = "Dim4"
                                    Case "22"
                                        cellValue = "Dim5"
                                    Case "23"
                                        cellValue = "Dim6"
                                    Case "24"
                                        cellValue = "Dim7"
                                    Case "25"
                                        cellValue = "Dim8"
                                    Case "26"
                                        cellValue = "Dim9"
                                    Case "27"
                                        cellValue = "Dim10"
                                    Case Else
                                        cellValue = "Unknown"
                                End Select
                                rowToFill.Cells(i).Value = cellValue
                            Else
                                rowToFill.Cells(i).Value = LRSCommon(oDal.Reader_GetField(i), Nothing, Nothing, Nothing)
                            End If
                            ' The raw id also goes into hidden column 2 (0 + 2), where
                            ' gridLables_Save reads it as the UPDATE key.
                            rowToFill.Cells(i + 2).Value = oDal.Reader_GetField(i)
                        Else
                            ' Field 1, the stored Label, goes straight into the editable column 1.
                            rowToFill.Cells(i).Value = oDal.Reader_GetField(i)
                        End If
                    Next i

                Loop

            End With
        End If

    End Sub
    ''' <summary>
    ''' Writes every row back, edited or not, with one UPDATE per row that uses the hidden id in
    ''' column 2 as the key.
    ''' </summary>
    Private Sub gridLables_Save()
        Dim sSQL As String
        Dim lRow As Long
        Dim bModified As Boolean

        With gridLabel
            For lRow = 0 To .RowCount - 1

                ' An empty cell holds Nothing; replacing it with an empty string lets ToString
                ' below work and stores an empty label.
                If .Rows(lRow).Cells(1).Value Is Nothing Then
                    .Rows(lRow).Cells(1).Value = ""
                End If

                ' Single quotes are doubled to fit inside the SQL string literal, so O'Neil is
                ' sent as O''Neil.
                sSQL = "UPDATE Labels SET Label = '" & .Rows(lRow).Cells(1).Value.ToString.Replace("'", "''") & "' " & _
                  "WHERE Label_LRSId = " & .Rows(lRow).Cells(2).Value.ToString
                oDal.SQL = sSQL
                oDal.ExecuteNonQuery()
                ' Exactly one affected row counts as success; any other count shows an error
                ' naming the id, and the loop then goes on with the next row.
                If oDal.RecordsAffected = 1 Then
                    ' OK
                Else
                    MsgBox("Lagringen av ledetekster feilet på LRSDId " & .Rows(lRow).Cells(2).Value.ToString & vbCrLf & "Lagringen avbrytes.", MsgBoxStyle.Critical, "Feil under lagring.")
                End If

            Next lRow
        End With

        ' Cleared once all rows have been processed, including rows whose update reported an
        ' error.
        bChangesDone = False

    End Sub
	 Friend Sub SetCompany_ID(ByVal s As String)
       sCompany_ID = s
	End Sub
    ''' <summary>
    ''' After confirmation, the grid is emptied first so the refill does not add to the old rows,
    ''' then the company's labels are deleted and UpdateLabels is given the same connection and
    ''' company before the grid is read again from the table.
    ''' </summary>
    Private Sub CmdReset_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdReset.Click
        ' Restes settings
        If MsgBox(LRS(60424, Nothing, Nothing, Nothing), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            gridLabel.Rows.Clear()
            oDal.SQL = "DELETE FROM Labels WHERE Company_ID = " & sCompany_ID
            oDal.ExecuteNonQuery()
            UpdateLabels(oDal, sCompany_ID)
            gridLables_Fill()
            ' The refill raised CellValueChanged, so the flag is cleared afterwards.
            bChangesDone = False
        End If

    End Sub
    Private Sub gridLabel_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridLabel.CellValueChanged
        bChangesDone = True
    End Sub
    Private Sub cmdUse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUse.Click
        gridLables_Save()

    End Sub
    ''' <summary>
    ''' Saves every row without asking and closes the form whatever the save reported.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        gridLables_Save()
        Me.Close()

    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        ' A prompt is shown only when there are unsaved edits; answering No keeps the form open.
        If bChangesDone Then
            If MsgBox("Ønsker du å avbryte uten å lagre endringer?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                Me.Close()
            End If
        Else
            Me.Close()
        End If

    End Sub
    ''' <summary>
    ''' This handler closes the connection on every way the form can close, whether through OK or
    ''' Cancel.
    ''' </summary>
    Private Sub frmLabels_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        'Close the database
        If Not oDal Is Nothing Then
            oDal.Close()
            oDal = Nothing
        End If
    End Sub

End Class
