' Orders DataGridView rows for a grid sort while keeping the first row at the top and the last two
' rows at the bottom. SetmyGrid must be set before SetSortOrder. SetSortOrder writes rank strings
' into column 37 of every row and sets the direction sign. Compare then ranks rows by that column
' first and, among tied middle rows, by up to three columns chosen by the caller. Compare reads
' column 37 with ToString, so SetSortOrder has to run before the grid is sorted with this
' comparer.
Imports System.Collections


Public Class gridMatchedSort
    Implements System.Collections.IComparer
    ''' <summary>
    ''' Sign applied to every Compare result: 1 for ascending, -1 for descending.
    ''' </summary>
    Private sortOrderModifier As Integer = 1
    Private myGrid As DataGridView
    Private lSortCol37 As Integer
    Private lSortCol1 As Integer
    Private lSortCol2 As Integer
    Private lSortCol3 As Integer
    Private lMaxRow As Long = 0
    Private sInitialSort1ValueRow0 As String = ""
    Private sInitialSort1ValueRowMax2 As String = ""
    Private sInitialSort1ValueRowMax1 As String = ""

    Public WriteOnly Property SetSortOrder() As System.Windows.Forms.SortOrder
        Set(ByVal Value As System.Windows.Forms.SortOrder)
            Dim lRowCounter As Long = 0
            ' Example with 5 rows, ascending: rows 0 to 4 get ranks 0, 2, 2, 8, 9. Descending,
            ' they get 9, 2, 2, 1, 0, and the -1 sign reverses the order, so row 0 still sorts
            ' first and rows 3 and 4 still come last in their own order.
            If Value = SortOrder.Descending Then
                sortOrderModifier = -1
                myGrid.Rows(0).Cells(lSortCol37).Value = "9"
                myGrid.Rows(myGrid.RowCount - 2).Cells(lSortCol37).Value = "1"
                myGrid.Rows(myGrid.RowCount - 1).Cells(lSortCol37).Value = "0"

            ElseIf Value = SortOrder.Ascending Then
                sortOrderModifier = 1
                myGrid.Rows(0).Cells(lSortCol37).Value = "0"
                myGrid.Rows(myGrid.RowCount - 2).Cells(lSortCol37).Value = "8"
                myGrid.Rows(myGrid.RowCount - 1).Cells(lSortCol37).Value = "9"

            End If

            ' Every middle row gets the same rank, so their order is left to the sort columns.
            For lRowCounter = 1 To myGrid.RowCount - 3
                myGrid.Rows(lRowCounter).Cells(lSortCol37).Value = "2"
            Next lRowCounter

        End Set
    End Property
    Public WriteOnly Property SetmyGrid() As DataGridView
        Set(ByVal Value As DataGridView)
            myGrid = Value
            lMaxRow = myGrid.RowCount
        End Set
    End Property
    Public Property SortCol1() As Integer
        Get
            SortCol1 = lSortCol1
        End Get
        Set(ByVal value As Integer)
            lSortCol1 = value
        End Set
    End Property
    Public Property SortCol2() As Integer
        Get
            SortCol2 = lSortCol2
        End Get
        Set(ByVal value As Integer)
            lSortCol2 = value
        End Set
    End Property
    Public Property SortCol3() As Integer
        Get
            SortCol3 = lSortCol3
        End Get
        Set(ByVal value As Integer)
            lSortCol3 = value
        End Set
    End Property
    Public Sub New()
        ' Column index 37 is fixed as the rank column written by SetSortOrder.
        lSortCol37 = 37
        lSortCol1 = -1 'No Sort,
        lSortCol2 = -1 'No Sort,
        lSortCol3 = -1 'No Sort,
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
        Implements IComparer.Compare
        Dim nReturnValue As Integer = 0
        Dim drX As DataGridViewRow = x
        Dim drY As DataGridViewRow = y

        'First, let the InitialSort values do the sort and leave the last 3 records at the bottom
        nReturnValue = String.Compare(drX.Cells(lSortCol37).Value.ToString, drY.Cells(lSortCol37).Value.ToString)
        ' The sort columns are used only when the ranks tie, which happens only between middle
        ' rows. SortCol2 and SortCol3 are checked inside this block, so they have no effect while
        ' SortCol1 is -1.
        If nReturnValue = 0 And lSortCol1 > -1 Then
            'Now, insert the manual sort
            If drX.Cells(lSortCol1).Value Is Nothing And drY.Cells(lSortCol1).Value Is Nothing Then
                nReturnValue = String.Compare("", "")
            ElseIf drX.Cells(lSortCol1).Value Is Nothing Then
                ' A Nothing cell compares as an empty string, so it sorts before any non-empty
                ' value, or after it once the descending sign is applied.
                nReturnValue = String.Compare("", drY.Cells(lSortCol1).Value.ToString)
            ElseIf drY.Cells(lSortCol1).Value Is Nothing Then
                nReturnValue = String.Compare(drX.Cells(lSortCol1).Value.ToString, "")
            Else
                ' Both values pass through the same vb_Utils.PadLeft call, with width 30 and fill
                ' "0", before the string comparison.
                nReturnValue = String.Compare(vb_Utils.PadLeft(drX.Cells(lSortCol1).Value.ToString, 30, "0"), vb_Utils.PadLeft(drY.Cells(lSortCol1).Value.ToString, 30, "0"))
            End If
            ' Each later column only breaks ties left by the column before it.
            If nReturnValue = 0 And lSortCol2 > -1 Then
                If drX.Cells(lSortCol2).Value Is Nothing And drY.Cells(lSortCol2).Value Is Nothing Then
                    nReturnValue = String.Compare("", "")
                ElseIf drX.Cells(lSortCol2).Value Is Nothing Then
                    nReturnValue = String.Compare("", drY.Cells(lSortCol2).Value.ToString)
                ElseIf drY.Cells(lSortCol2).Value Is Nothing Then
                    nReturnValue = String.Compare(drX.Cells(lSortCol2).Value.ToString, "")
                Else
                    nReturnValue = String.Compare(vb_Utils.PadLeft(drX.Cells(lSortCol2).Value.ToString, 30, "0"), vb_Utils.PadLeft(drY.Cells(lSortCol2).Value.ToString, 30, "0"))
                End If
            End If
            If nReturnValue = 0 And lSortCol3 > -1 Then
                If drX.Cells(lSortCol3).Value Is Nothing And drY.Cells(lSortCol3).Value Is Nothing Then
                    nReturnValue = String.Compare("", "")
                ElseIf drX.Cells(lSortCol3).Value Is Nothing Then
                    nReturnValue = String.Compare("", drY.Cells(lSortCol3).Value.ToString)
                ElseIf drY.Cells(lSortCol3).Value Is Nothing Then
                    nReturnValue = String.Compare(drX.Cells(lSortCol3).Value.ToString, "")
                Else
                    nReturnValue = String.Compare(vb_Utils.PadLeft(drX.Cells(lSortCol3).Value.ToString, 30, "0"), vb_Utils.PadLeft(drY.Cells(lSortCol3).Value.ToString, 30, "0"))
                End If
            End If

        End If
        'If the structure or underlying data is changed, this return value will
        'tell DataGridView how to sort the two rows.
        Compare = nReturnValue * sortOrderModifier
    End Function
End Class
