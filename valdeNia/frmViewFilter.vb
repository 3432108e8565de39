' Searches a DataGridView handed in through passGrid, ignoring case, marks matching cells in bold
' and moves the grid's current cell onto them, and can then hide every row that holds no bold
' cell. The next and all buttons, and Enter in the search box, run DoTheSearch. The filter check
' box first runs a full search if the text changed since the last button press, then calls
' SetFilter, which reads the bold fonts DoTheSearch left behind. Static locals in DoTheSearch keep
' the last hit position and hit count between calls, so a next search resumes after the previous
' hit. passGrid must be called before the form loads, because Load selects the grid.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Windows.Forms

Public Class frmViewFilter
    Inherits System.Windows.Forms.Form

    Private grid As DataGridView
    Private oBabelFiles As BabelFiles

    ''' <summary>
    ''' True once a search button has run since the search text last changed.
    ''' chkFilter_CheckedChanged uses it to decide whether the bold marks still match the text.
    ''' </summary>
    Private bSearchButtonPressed As Boolean = False
    ''' <summary>
    ''' Modes for DoTheSearch: ShowAll bolds every match from the first row, while ShowNextOnly
    ''' stops at the first match after the previous hit.
    ''' </summary>
    Private Const ShowAll As Integer = 1
    Private Const ShowNextOnly As Integer = 0

    Private Sub frmViewSearch_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim myArea As Rectangle
        Dim xPos, yPos As Integer

        myArea = SystemInformation.WorkingArea
        ' Puts the form at the bottom-right corner of the screen's working area, raised 50 pixels
        ' above its bottom edge.
        xPos = myArea.Left + myArea.Width - Me.Width
        yPos = myArea.Top + myArea.Height - Me.Height - 50
        Me.Location = New System.Drawing.Point(xPos, yPos)

        Call FormLRSCaptions(Me)

        lblPassedEnd.Text = ""

        ' Fails if passGrid has not been called yet. Keyboard focus ends in the search box.
        grid.Select()
        txtSearchFor.Focus()

    End Sub

    Public Sub passGrid(ByVal g As DataGridView)
        grid = g
    End Sub

    Public Sub SetBabelFilesInViewSearch(ByVal obj As BabelFiles)
        oBabelFiles = obj
    End Sub

    ''' <summary>
    ''' Scans cells row by row from a start point chosen by iMode, selecting and bolding matches,
    ''' and falls back to the original current cell when nothing matches.
    ''' </summary>
    Private Sub DoTheSearch(ByVal iMode As Integer)
        Dim i, j As Integer 'counters
        Dim dg As Integer 'Current row in grid where search hits
        Dim di As Integer 'Current column - grid
        Dim intCurrentColumnIndex As Integer
        Dim intCurrentRowIndex As Integer
        Dim cell As DataGridViewCell

        ' Static, so these keep their values between calls on this form and let the next search
        ' continue from the last hit.
        Static olddg As Integer = 0 'Save row where previous hit appeared
        Static olddi As Integer = 0 'Save column where previous hit appeared
        Static lngHitCount As Long 'Number of hits in the last search

        Dim bOK As Boolean = False

        Dim strSearchFor As String
        Dim strCellContents As String = ""

        Dim lngHitRow As Long

        ' With no current cell there is no position to restore, so nothing is searched.
        If grid.CurrentCell Is Nothing Then
            Exit Sub
        End If
        intCurrentColumnIndex = grid.CurrentCell.ColumnIndex
        intCurrentRowIndex = grid.CurrentRow.Index
        lngHitRow = grid.CurrentRow.Index
        ' Both this text and each cell are upper-cased, so case is ignored. An empty search text
        ' matches every non-null visible cell, since InStr and a zero-length Left both succeed
        ' then.
        strSearchFor = UCase(Trim(Me.txtSearchFor.Text))

        lblPassedEnd.Text = ""

        ' After a search with hits, every cell is set back to a regular font, which clears all
        ' bold marks. Otherwise only the last remembered hit is reset.
        If lngHitCount > 0 Then
            i = 0
            Do While i < grid.Rows.Count
                j = 0
                Do While j < grid.Rows.Item(i).Cells.Count
                    grid.Rows(i).Cells(j).Style.Font = New Font(Me.Font, FontStyle.Regular)
                    j = j + 1
                Loop
                i = i + 1
            Loop
        Else

            If olddg > 0 Then
                grid.Rows(olddg).Cells(olddi).Style.Font = New Font(Me.Font, FontStyle.Regular)
                olddg = 0
                olddi = 0
            End If

        End If 'If lngHitCount > 0 Then

        If iMode = ShowAll Then
            dg = 0
            di = 0
        Else
            dg = olddg
            di = olddi
            ' Wraps to the first row when the remembered row no longer exists.
            If dg >= grid.Rows.Count Then
                dg = 0
                di = 0
            End If
            ' Example: after a hit at row 3, column 2, the scan resumes at row 3, column 3, so the
            ' same cell is not found again.
            If di >= grid.Rows.Item(dg).Cells.Count Then
                dg = Math.Min(grid.Rows.Count, grid.CurrentRow.Index + 1)
            ElseIf lngHitCount > 0 Then
                di = di + 1
            End If
        End If
        ' Counts only the hits of this search. Both the font reset and the next resume point
        ' depend on it.
        lngHitCount = 0

        Do While dg < grid.Rows.Count

            Do While di < grid.Rows.Item(dg).Cells.Count
                '-- Use "cell" instead of the large amount of characters.
                bOK = False
                cell = grid.Rows.Item(dg).Cells.Item(di)
                ' Cells in rows hidden by SetFilter are not visible, so a filtered grid is
                ' searched only in its shown rows.
                If cell.Visible Then
                    If Not cell.Value Is DBNull.Value Then
                        strCellContents = UCase(CStr(cell.Value))
                        If chkFromStartOfCell.Checked Then
                            If Strings.Left(strCellContents, Len(strSearchFor)) = strSearchFor Then
                                bOK = True
                                lngHitCount = lngHitCount + 1
                            End If
                        Else
                            If InStr(strCellContents, strSearchFor) > 0 Then
                                bOK = True
                                lngHitCount = lngHitCount + 1
                            End If
                        End If
                        ' Every match adds to lngHitCount. With chkCurrenctColumn checked, only a
                        ' match in the column that was current when the search began is selected
                        ' and bolded, and bOK is cleared for the rest so the row loop keeps going.
                        If bOK And (Not chkCurrenctColumn.Checked Or di = intCurrentColumnIndex) Then
                            grid.CurrentCell = grid.Item(di, dg)
                            grid.Rows.Item(dg).Cells.Item(di).Selected = True
                            olddg = dg
                            olddi = di
                            grid.Rows(dg).Cells(di).Style.Font = New Font(Me.Font, FontStyle.Bold)
                            grid.Focus()
                            If iMode = ShowNextOnly Then
                                Exit Do
                            End If
                        Else
                            bOK = False
                        End If
                    End If
                End If
                di = di + 1
            Loop
            '-- Until no more rows OR until a hit, if in iMode ShowNextOnly - then exit loop
            If bOK Then
                If iMode = ShowNextOnly Then
                    Exit Do
                End If
            End If
            dg = dg + 1
            di = 0
            ' If a next search started below the first row and reached the end, it wraps once to
            ' the top and shows the passed-end message. Clearing lngHitRow stops a second wrap.
            If dg = grid.Rows.Count And lngHitRow > 0 And iMode = ShowNextOnly Then
                lblPassedEnd.Text = "00000-Vi har passert siste linje."
                dg = 0
                lngHitRow = 0
            End If
        Loop

        '-- If no "hits" are found - set current cell again 
        If lngHitCount = 0 Then
            ' With no hits, the resume point goes back to the top and the cell that was current
            ' before the search is selected again.
            olddg = 0
            olddi = 0
            grid.CurrentCell = grid.Item(intCurrentColumnIndex, intCurrentRowIndex)
            grid.Rows.Item(intCurrentRowIndex).Cells.Item(intCurrentColumnIndex).Selected = True
        End If

        grid.Focus()

    End Sub

    Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNext.Click
        bSearchButtonPressed = True
        Call DoTheSearch(ShowNextOnly)

    End Sub

    Private Sub cmdAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAll.Click
        bSearchButtonPressed = True
        Call DoTheSearch(ShowAll)

    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Me.Close()
        Me.Dispose()

    End Sub

    ''' <summary>
    ''' Any key clears bSearchButtonPressed before Enter runs a next search, which sets it again.
    ''' Escape closes the form.
    ''' </summary>
    Private Sub txtSearch_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtSearchFor.KeyUp
        Try

            bSearchButtonPressed = False
            If e.KeyCode = Keys.Enter Then
                Call cmdNext_Click(sender, e)
            End If
            If e.KeyCode = Keys.Escape Then
                Me.Close()
                Me.Dispose()
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Running a full search first makes sure the bold marks match the current text before
    ''' SetFilter hides rows by them. Unchecking shows all rows again.
    ''' </summary>
    Private Sub chkFilter_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilter.CheckedChanged
        If chkFilter.Checked Then
            If Not bSearchButtonPressed Then
                Call cmdAll_Click(sender, e)
            End If
            If Len(txtSearchFor.Text) > 0 Then
                Call SetFilter()
            End If
        Else
            Call RemoveFilter()
        End If

    End Sub

    ''' <summary>
    ''' Makes every row visible, then selects the cell that was current again. A negative index is
    ''' replaced by 0.
    ''' </summary>
    Private Sub RemoveFilter()
        Dim i As Integer
        Dim intX, intY As Integer

        lblFilter.Text = ""

        '-- Since a filter is removed, all hits in the grid are visible again.

        If grid.CurrentCell.ColumnIndex < 0 Then
            intY = 0
        Else
            intY = grid.CurrentCell.ColumnIndex
        End If

        If grid.CurrentRow.Index < 0 Then
            intX = 0
        Else
            intX = grid.CurrentRow.Index
        End If

        ' i starts at zero by default.
        While i < grid.Rows.Count

            grid.Rows.Item(i).Visible = True
            i = i + 1
        End While

        grid.CurrentCell = grid.Item(intY, intX)
        grid.Rows.Item(intX).Cells.Item(intY).Selected = True
        grid.Focus()

    End Sub

    ''' <summary>
    ''' Shows only rows with at least one bold cell, which are the cells DoTheSearch marked, and
    ''' hides all others.
    ''' </summary>
    Private Sub SetFilter()
        Dim i, j As Integer
        Dim intFirstVisibleRow As Integer
        Dim intFirstVisibleColumn As Integer
        Dim bRowHasBoldHit As Boolean = False

        intFirstVisibleColumn = grid.CurrentCell.ColumnIndex
        intFirstVisibleRow = grid.CurrentRow.Index

        If grid.CurrentCell.ColumnIndex < 0 Then
            intFirstVisibleColumn = 0
        Else
            intFirstVisibleColumn = grid.CurrentCell.ColumnIndex
        End If

        If grid.CurrentRow.Index < 0 Then
            intFirstVisibleRow = 0
        Else
            intFirstVisibleRow = grid.CurrentRow.Index
        End If

        i = 0
        Do While i < grid.Rows.Count
            j = 0
            bRowHasBoldHit = False
            ' A cell counts as a hit only when its font style is exactly Bold. A cell with no font
            ' of its own, or with a regular font, does not.
            While j < grid.Rows.Item(i).Cells.Count
                If grid.Rows.Item(i).Cells(j).Style.Font Is Nothing Then
                    bRowHasBoldHit = False
                ElseIf grid.Rows.Item(i).Cells(j).Style.Font.Style = FontStyle.Regular Then
                    bRowHasBoldHit = False
                ElseIf grid.Rows.Item(i).Cells(j).Style.Font.Style = FontStyle.Bold Then
                    bRowHasBoldHit = True
                    Exit While
                End If
                j = j + 1
            End While
            If bRowHasBoldHit Then
                grid.Rows.Item(i).Visible = True
            Else
                grid.Rows.Item(i).Visible = False
            End If
            i = i + 1
        Loop

        ' The earlier current cell is selected again only if its row stayed visible. Otherwise the
        ' grid keeps whatever current cell it has.
        If grid.Item(intFirstVisibleColumn, intFirstVisibleRow).Visible Then
            grid.CurrentCell = grid.Item(intFirstVisibleColumn, intFirstVisibleRow)
            grid.Rows.Item(intFirstVisibleRow).Cells.Item(intFirstVisibleColumn).Selected = True
        End If

        grid.Focus()
    End Sub

    Private Sub txtSearchFor_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSearchFor.TextChanged
        ' Editing the text makes the bold marks out of date until a search button runs again.
        bSearchButtonPressed = False

    End Sub
End Class
