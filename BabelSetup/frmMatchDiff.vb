Option Strict Off
Option Explicit On
''' <summary>
''' Allowed deviations of a difference account, one grid row per currency. frmClientSettings fills
''' gridDiffs with a blank row last and stores the rows when AnythingChanged; a deleted row is only
''' hidden, and the store deletes hidden rows.
''' </summary>
Friend Class frmMatchDiff
	Inherits System.Windows.Forms.Form
	Private bAnythingChanged As Boolean

	Public Function AnythingChanged() As Boolean
		AnythingChanged = bAnythingChanged
	End Function
	Private Sub frmMatchDiff_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		FormvbStyle(Me, "", 0, 110)
		cmdRemove.Text = LRS(55015)
		cmdCancel.Text = LRS(55002)
	End Sub
	Private Sub frmMatchDiff_VisibleChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.VisibleChanged
		If Me.Visible Then
			bAnythingChanged = False
		End If
	End Sub
	Private Sub gridDiffs_CellValueChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridDiffs.CellValueChanged
		If Me.Visible And eventArgs.RowIndex > -1 Then
			bAnythingChanged = True
			' The last row is the blank row for a new deviation; once it is used a new blank row
			' follows it.
			If eventArgs.RowIndex = gridDiffs.Rows.Count - 1 Then
				gridDiffs.Rows.Add()
			End If
		End If
	End Sub
	Private Sub gridDiffs_CurrentCellDirtyStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles gridDiffs.CurrentCellDirtyStateChanged
		' A check box cell reports its new value at once, not when the cell is left.
		If TypeOf gridDiffs.CurrentCell Is System.Windows.Forms.DataGridViewCheckBoxCell Then
			gridDiffs.CommitEdit(System.Windows.Forms.DataGridViewDataErrorContexts.Commit)
		End If
	End Sub
	Private Sub cmdRemove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemove.Click
		Dim iRow As Integer

		If Not gridDiffs.CurrentRow Is Nothing Then
			iRow = gridDiffs.CurrentRow.Index
			' The blank row for a new deviation stays.
			If iRow < gridDiffs.Rows.Count - 1 Then
				' The row holding the current cell can't be hidden.
				gridDiffs.CurrentCell = Nothing
				gridDiffs.Rows(iRow).Visible = False
				bAnythingChanged = True
			End If
		End If
	End Sub
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		gridDiffs.EndEdit()
		Me.Hide()
	End Sub
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		bAnythingChanged = False
		Me.Hide()
	End Sub
End Class
