' Shows client records joined with their profile group names, lets the user mark clients for
' deletion, and deletes the marked clients from the bbClient table on save. On load, the database
' name is taken from VismaCommandLine, the grid columns are built, and then the rows are filled.
' Delete only hides a row and sets bChanged. Save deletes every hidden row by the ID kept in the
' hidden sixth column, inside one transaction. The column order set in SpreadHeaders is the order
' of cell indexes used by SpreadFill, cmdDelete_Click and cmdSave_Click.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility

Friend Class frmVisma_ShowClients
	Dim iClientID As Short
	Dim sUID As String
	Dim sPWD As String
	Dim sInstance As String
	Dim sBBDatabase As String
	''' <summary>
	''' Set when delete hides a row, and cleared on load and after a successful save; cmdClose_Click
	''' asks before hiding the form while it is set.
	''' </summary>
	Dim bChanged As Boolean
	Dim lActiveRow As Integer

	Private Declare Function DestroyCaret Lib "user32" () As Integer

	Private Sub frmVisma_ShowClients_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim oVismaCommandLine As VismaCommandLine = New VismaCommandLine

		' sBBDatabase is used as the database prefix in every SQL statement built below.
		sBBDatabase = oVismaCommandLine.BBDatabase
		sUID = oVismaCommandLine.UID
		sPWD = oVismaCommandLine.PWD
		sInstance = oVismaCommandLine.Instance

		oVismaCommandLine = Nothing

		FormLRSCaptions(Me)

		' LOADS the stylefile for the form.
		FormVismaStyle(Me, "", 650)

		bChanged = False
		' Headers must come first, because SpreadFill shapes each new row from the grid's columns
		' with CreateCells.
		SpreadHeaders()
		SpreadFill()

	End Sub

	Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
		If bChanged Then
			' Answering No keeps the form open with the hidden rows still pending; Yes hides it
			' without deleting them.
			If MsgBox(LRS(48020), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
				Me.Hide()
			End If
		Else
			Me.Hide()
		End If
	End Sub

	Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
		Dim sReference, sAccountNo, sName As String
		Dim lCounter As Integer
		Dim lCurrentrow As Integer
		On Error GoTo errCmdDelete_Click

		With gridClients
			If Not .CurrentRow Is Nothing Then
				sReference = .Rows(.CurrentRow.Index).Cells(0).Value 'TEXT - Reference 
				' Cell 2 (profile group) and cell 3 (account) go under the question's labels 35017
				' and 35215, in that order.
				sAccountNo = .Rows(.CurrentRow.Index).Cells(2).Value
				sName = .Rows(.CurrentRow.Index).Cells(3).Value

				' Finds a neighbour row to select once the current row is hidden. For example,
				' with current row 2 of 5 and row 3 hidden, the scan passes 3 and stops with
				' lCounter at 4. If no visible row is found, the loop leaves lCounter at the last
				' index, or at 0 when scanning upward.
				lCurrentrow = .CurrentRow.Index

				'Find the first visible row.
				If lCurrentrow < .RowCount - 1 Then
					For lCounter = lCurrentrow To .RowCount - 2
						If .Rows(lCounter + 1).Visible Then
							lCounter = lCounter + 1
							Exit For
						End If
					Next
				Else
					For lCounter = lCurrentrow To 1 Step -1
						If .Rows(lCounter - 1).Visible Then
							lCounter = lCounter - 1
							Exit For
						End If
					Next
				End If

				' The neighbour search runs before this question, so answering No changes nothing.
				If MsgBox(LRS(35183) & " " & sReference & vbNewLine & LRS(35017) & " " & sAccountNo & vbNewLine & LRS(35215) & " " & sName & vbNewLine & LRS(35128), MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Visma Payment (PelnoVik)") = MsgBoxResult.Yes Then
					.Rows(.CurrentRow.Index).Visible = False

					bChanged = True

					If lCounter > -1 Then
						' Guards the fallback cases where lCounter is a hidden row, such as the
						' row just hidden when it was the only one left.
						If .Rows(lCounter).Visible Then
							.CurrentCell = .Rows(lCounter).Cells(2)
							.Rows(lCounter).Selected = True
						End If
					End If

				End If
			End If
		End With
		Exit Sub

errCmdDelete_Click:
		' Rethrows with code 30001 and the original description.
		Err.Raise(30001, "frmVismaShowClients.cmdDelete_Click", Err.Description)
	End Sub

	Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSave.Click
		'Delete rows in bbClient that are set to invisible
		Dim oBB_DB As valdeNia.DAL = New valdeNia.DAL
		Dim sMySQL As String
		Dim Counter As Short
		Dim iClientID As Short
		Dim sErrorString As String

		On Error GoTo errCmdSave_Click

		sErrorString = "ConnectToVismaBusinessDB"
		oBB_DB = ConnectToVismaBusinessDB(False, sErrorString, True)

		' All deletes run in one transaction committed at the end, so either every marked client
		' is removed or, through the handler, none are.
		oBB_DB.TEST_UseCommitFromOutside = True

		oBB_DB.TEST_BeginTrans()

		With gridClients
			For Counter = 0 To .RowCount - 1
				If Not .Rows(Counter).Visible Then
					' Reads the client ID from the hidden sixth column; under Option Strict Off
					' the cell value is converted to Short implicitly.
					iClientID = .Rows(Counter).Cells(5).Value

					'Delete the client
					sMySQL = "DELETE FROM " & sBBDatabase & ".dbo.bbClient WHERE ClientID = " & iClientID
					oBB_DB.SQL = sMySQL
					oBB_DB.ExecuteNonQuery()

				End If
			Next Counter
		End With

		oBB_DB.TEST_CommitTrans()

		'Close the connection after use.
		oBB_DB.Close()
		oBB_DB = Nothing

		' Cleared so that closing no longer asks. The deleted rows stay in the grid, hidden.
		bChanged = False

		Me.Hide()

		Exit Sub

errCmdSave_Click:

		' Rolls back any deletes already run. The form stays open with its rows still hidden and
		' bChanged still set.
		oBB_DB.TEST_Rollback()
		oBB_DB.Close()
		oBB_DB = Nothing

		Err.Raise(30001, "frmVismaShowClients.cmdOK_Click", sErrorString)

	End Sub

	Private Sub SpreadHeaders()
		'Set up the headers in gridClients
		Dim oGrid As System.Windows.Forms.DataGridView = gridClients
		Dim myTextBoxColumn As DataGridViewTextBoxColumn

		' Styling is applied only while the grid has no columns yet.
		With oGrid
			.Rows.Clear()
			If .ColumnCount = 0 Then
				.ScrollBars = ScrollBars.Vertical
				.SelectionMode = DataGridViewSelectionMode.FullRowSelect
				.AllowUserToAddRows = False
				.RowHeadersVisible = False
				.BorderStyle = BorderStyle.FixedSingle
				.RowTemplate.Height = 18
				.BackgroundColor = Color.White
				.RowsDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
				.RowsDefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
				.CellBorderStyle = DataGridViewCellBorderStyle.Single
				.ReadOnly = False

			End If

			' Columns are, in order: form number, BPartNo, profile group name, account number,
			' client name and client ID. Each header is a localized label with colons removed.
			myTextBoxColumn = New DataGridViewTextBoxColumn
			myTextBoxColumn.Width = WidthFromSpreadToGrid(4)
			myTextBoxColumn.HeaderText = Replace(LRS(60149), ":", "")
			.Columns.Add(myTextBoxColumn)

			myTextBoxColumn = New DataGridViewTextBoxColumn
			myTextBoxColumn.Width = WidthFromSpreadToGrid(6)
			myTextBoxColumn.HeaderText = Replace(LRS(35001), ":", "")
			.Columns.Add(myTextBoxColumn)

			myTextBoxColumn = New DataGridViewTextBoxColumn
			myTextBoxColumn.Width = WidthFromSpreadToGrid(12)
			myTextBoxColumn.HeaderText = Replace(LRS(35017), ":", "")
			.Columns.Add(myTextBoxColumn)

			myTextBoxColumn = New DataGridViewTextBoxColumn
			myTextBoxColumn.Width = WidthFromSpreadToGrid(12)
			myTextBoxColumn.HeaderText = Replace(LRS(60022), ":", "")
			.Columns.Add(myTextBoxColumn)

			myTextBoxColumn = New DataGridViewTextBoxColumn
			myTextBoxColumn.Width = WidthFromSpreadToGrid(18)
			myTextBoxColumn.HeaderText = Replace(LRS(17505), ":", "")
			.Columns.Add(myTextBoxColumn)

			'Hide the last column (don't want the user to see the clientID)
			myTextBoxColumn = New DataGridViewTextBoxColumn
			' Column 5 holds the ClientId that cmdSave_Click uses in its DELETE.
			myTextBoxColumn.Visible = False
			.Columns.Add(myTextBoxColumn)


		End With

	End Sub
	Private Sub SpreadFill()
		Dim oBabelDB As valdeNia.DAL = Nothing
		Dim sMySQL As String
		Dim sErrorString As String
		Dim oRow As DataGridViewRow

		On Error GoTo errSpreadFill

		sErrorString = "ConnectToVismaBusinessDB"
		oBabelDB = ConnectToVismaBusinessDB(False, sErrorString, True)


		' An inner join, so a client whose ProfileGroupID has no match in bbProfileGroup is not
		' listed. Rows are sorted by FrmNo, then BPartNo.
		sMySQL = "SELECT C.*, P.Name AS ProfileName FROM " & sBBDatabase & ".dbo.bbClient C, " & sBBDatabase & ".dbo.bbProfileGroup P WHERE C.ProfileGroupID = P.ProfileGroupID ORDER BY C.FrmNo, C.BPartNo"

		oBabelDB.SQL = sMySQL

		With oBabelDB
			If .Reader_Execute Then
				If oBabelDB.Reader_HasRows Then
					With gridClients
						While oBabelDB.Reader_ReadRecord


							oRow = New DataGridViewRow

							' CreateCells gives the row one cell per grid column, so indexes 0 to
							' 5 exist only after SpreadHeaders has run.
							oRow.CreateCells(gridClients)
							oRow.Cells(0).Value = VB6.Format(oBabelDB.Reader_GetString("FrmNo"), "####")
							oRow.Cells(0).ReadOnly = True
							oRow.Cells(1).Value = oBabelDB.Reader_GetString("BPartNo")
							oRow.Cells(1).ReadOnly = True
							oRow.Cells(2).Value = oBabelDB.Reader_GetString("ProfileName")
							oRow.Cells(2).ReadOnly = True
							oRow.Cells(3).Value = oBabelDB.Reader_GetString("AccountNo")
							oRow.Cells(3).ReadOnly = True
							oRow.Cells(4).Value = oBabelDB.Reader_GetString("ClientName")
							oRow.Cells(4).ReadOnly = True

							oRow.Cells(5).Value = oBabelDB.Reader_GetString("ClientId")
							oRow.Cells(5).ReadOnly = True

							.Rows.Add(oRow)

						End While

					End With

					' Focus moves to the grid only when at least one row was read.
					gridClients.Focus()
				End If
			End If
		End With

		oBabelDB.Close()
		oBabelDB = Nothing

		Exit Sub
' Errors while loading are passed on to the caller. The grid keeps any rows added before the failure.
errSpreadFill:

		' The description is saved before Close runs and is then passed to Err.Raise.
		sErrorString = Err.Description
		If Not oBabelDB Is Nothing Then
			oBabelDB.Close()
		End If
		oBabelDB = Nothing

		Err.Raise(30001, "frmVismaShowClients.SpreadFill", sErrorString)

	End Sub
End Class
