' Lets the user run SQL typed into txtQuery against the BBDB database through valdeNia.DAL. A
' reader query shows its rows in gridResult, and a non-query reports how many rows it affected.
' Each button handler opens its own DAL connection, sets the SQL, runs it and closes the
' connection, so nothing is kept between clicks. The reader path first buffers every value and the
' column names, then rebuilds the grid columns from those names and fills one grid row per
' buffered record.
Option Strict Off
Option Explicit On

Public Class frmSQL

    ''' <summary>
    ''' Handles cmdSELECT.Click. The whole result is read into sRead before the grid is touched, so
    ''' the grid is rebuilt only when rows exist. With no rows, a message box appears and the
    ''' previous grid contents stay.
    ''' </summary>
    Private Sub cmdSaveCallstack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSELECT.Click

        Dim oDAL As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim iFieldCount As Integer = 0
        Dim nCounter As Long = 0

        oDAL = New valdeNia.DAL
        oDAL.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
        If oDAL.ConnectToDB() = False Then
            Throw New Exception(oDAL.ErrorMessage)
        End If
        oDAL.ShowErrorMessage = True

        oDAL.SQL = txtQuery.Text

        oDAL.ShowErrorMessage = True

        Dim nField As Long
        Dim sRead(,) As String
        Dim sFieldNames As String
        Dim txtColumn As DataGridViewTextBoxColumn
        Dim iCol As Integer
        Dim iPos As Integer
        Dim sHeader As String
        Dim iField As Integer
        Dim iRow As Integer

        If oDAL.Reader_Execute() Then
            If oDAL.Reader_HasRows Then
                iFieldCount = oDAL.Reader_FieldCount
                ' Starts at -1 so the first record lands at index 0 of the second dimension of
                ' sRead.
                nCounter = -1
                Do While oDAL.Reader_ReadRecord
                    nCounter = nCounter + 1
                    ' ReDim Preserve can only grow the last dimension, so records are indexed by
                    ' the second dimension and fields by the first.
                    ReDim Preserve sRead(iFieldCount, nCounter)
                    For nField = 0 To iFieldCount
                        sRead(nField, nCounter) = oDAL.Reader_GetField(nField)
                        ' The name list is rebuilt on every record and ends as a comma-joined
                        ' string such as "ID,Name". The trailing comma added after the loop lets
                        ' the header loop treat every name the same way.
                        If nField = 0 Then
                            sFieldNames = oDAL.Reader_GetFieldName(nField)
                        Else
                            sFieldNames = sFieldNames & "," & oDAL.Reader_GetFieldName(nField)
                        End If
                    Next nField
                Loop
                sFieldNames = sFieldNames & ","

                With gridResult
                    .SuspendLayout()
                    .Columns.Clear()
                    .ScrollBars = ScrollBars.Both
                    .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                    .AllowUserToAddRows = False
                    .RowHeadersVisible = False
                    .BorderStyle = BorderStyle.None
                    .RowTemplate.Height = 16
                    .BackgroundColor = Color.White
                    .CellBorderStyle = DataGridViewCellBorderStyle.None
                    .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
                    .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None

                    Dim oRow As DataGridViewRow

                    For iCol = 1 To iFieldCount + 1
                        ' Each pass peels off one name. With "ID,Name," InStr gives 3, the header
                        ' becomes "ID" and the remainder becomes "Name,". When no comma is left,
                        ' the loop exits early.
                        iPos = InStr(sFieldNames, ",")
                        If iPos > 0 Then
                            sHeader = sFieldNames.Substring(0, iPos - 1).Trim
                            sFieldNames = sFieldNames.Substring(iPos)
                            txtColumn = New DataGridViewTextBoxColumn
                            txtColumn.HeaderText = sHeader
                            txtColumn.DisplayIndex = iCol - 1
                            .Columns.Add(txtColumn)
                        Else
                            Exit For
                        End If
                    Next iCol

                    ' Adds one grid row per buffered record and copies fields by position, so each
                    ' cell index matches the column built from the same field index.
                    For iRow = 0 To sRead.GetUpperBound(1)
                        .Rows.Add()
                        oRow = .Rows(.RowCount - 1)
                        For iField = 0 To sRead.GetUpperBound(0)
                            oRow.Cells(iField).Value = sRead(iField, iRow)
                        Next iField
                    Next iRow

                    .ResumeLayout()
                    .Refresh()
                    ' Turned on only after all rows are loaded, so the column widths fit the
                    ' loaded data.
                    .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
                End With
                gridResult.Visible = True

            Else
                MsgBox("No records found", MsgBoxStyle.Information)
            End If
        End If
        oDAL.Close()
        oDAL = Nothing


    End Sub


    ''' <summary>
    ''' Runs the text as a statement that returns no rows, and empty text does nothing. Any
    ''' exception, including a failed connection, is shown as a warning instead of being raised.
    ''' </summary>
    Private Sub cmdOthers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOthers.Click

        Dim oDAL As valdeNia.DAL = Nothing
        Dim sSQL As String = ""

        Try

            oDAL = New valdeNia.DAL
            oDAL.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If oDAL.ConnectToDB() = False Then
                Throw New Exception(oDAL.ErrorMessage)
            End If
            oDAL.ShowErrorMessage = True

            sSQL = txtQuery.Text
            If Not vb_Utils.EmptyString(sSQL) Then
                oDAL.SQL = sSQL
                oDAL.ExecuteNonQuery()
                ' A positive count is passed into the LRS message, while zero affected rows shows
                ' a different message.
                If oDAL.RecordsAffected > 0 Then
                    MsgBox(LRS(15039, CStr(oDAL.RecordsAffected)))
                Else
                    MsgBox(LRS(15040))
                End If

            End If

            oDAL.Close()
            oDAL = Nothing

        Catch ex As Exception

            MsgBox(ex.Message, MsgBoxStyle.Exclamation)

        End Try
    End Sub

    Private Sub frmSQL_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        vb_Utils.FormLRSCaptions(Me)
        vb_Utils.FormvbStyle(Me, "dollar.jpg", 500, 110)
    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        ' Hides the form instead of closing it, so the same instance keeps its query text and grid
        ' for the next time it is shown.
        Me.Hide()
    End Sub
End Class
