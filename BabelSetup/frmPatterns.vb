Option Strict Off
Option Explicit On
''' <summary>
''' The patterns of one pattern group of a client. frmClientSettings fills lstPatterns (item data
''' is Pattern_ID, 0 for a pattern not yet stored, a check marks a KID pattern) and SavePattern
''' stores the list; a stored pattern that is deleted here is deleted in the database at once.
''' </summary>
Friend Class frmPatterns
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' These three IDs are set by the setters below and are read only by the DELETE in
	''' cmdRemovePattern_Click, as the key of the stored pattern. Set them before the form is shown,
	''' or a removal matches on the default value 0.
	''' </summary>
	Private iDBProfile_ID As Short
	Private iClient_ID As Short
	Private iPatternGroup_ID As Short
	''' <summary>
	''' Reset to False each time the form becomes visible, and set by add, remove and check changes
	''' made while it is visible.
	''' </summary>
	Private bAnythingChanged As Boolean

	Public Sub SetDBProfileID(ByVal iID As Short)
		iDBProfile_ID = iID
	End Sub
	Public Sub SetClient_ID(ByVal iID As Short)
		iClient_ID = iID
	End Sub
	Public Sub SetPatternGroup_ID(ByVal iID As Short)
		iPatternGroup_ID = iID
	End Sub
	Public Function AnythingChanged() As Boolean
		AnythingChanged = bAnythingChanged
	End Function
	Private Sub frmPatterns_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		FormvbStyle(Me, "", 0, 110)
		Me.Text = LRS(60362)
		lblExplaination.Text = LRS(60514)
		lblPattern.Text = LRS(60319)
		cmdRemovePattern.Text = LRS(55015)
		cmdAddPattern.Text = LRS(55018)
	End Sub
	Private Sub frmPatterns_VisibleChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.VisibleChanged
		If Me.Visible Then
			bAnythingChanged = False
		End If
	End Sub
	Private Sub lstPatterns_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstPatterns.SelectedIndexChanged
		If lstPatterns.SelectedIndex > -1 Then
			' Selecting copies the pattern text into the box for editing; Add then makes a new
			' item and leaves the selected one unchanged.
			txtPattern.Text = lstPatterns.Items(lstPatterns.SelectedIndex).itemstring
			cmdRemovePattern.Enabled = True
		End If
	End Sub
	Private Sub lstPatterns_ItemCheck(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ItemCheckEventArgs) Handles lstPatterns.ItemCheck
		' Checks set while the caller fills the list before showing the form do not count as
		' changes.
		If Me.Visible Then
			bAnythingChanged = True
		End If
	End Sub
	Private Sub cmdAddPattern_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddPattern.Click
		' Blank or whitespace-only text adds nothing. Duplicates are not checked. A new item has
		' ID 0 and is unchecked.
		If Len(Trim(txtPattern.Text)) > 0 Then
			lstPatterns.Items.Add(New _MyListBoxItem(Trim(txtPattern.Text), 0))
			' Selecting the new item copies its text back into txtPattern through
			' SelectedIndexChanged, so the box is cleared only after this line.
			lstPatterns.SelectedIndex = lstPatterns.Items.Count - 1
			txtPattern.Text = ""
			bAnythingChanged = True
		End If
		txtPattern.Focus()
	End Sub
	Private Sub txtPattern_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtPattern.KeyUp
		' Return in the text box acts as the Add button.
		If eventArgs.KeyCode = System.Windows.Forms.Keys.Return Then
			cmdAddPattern_Click(cmdAddPattern, New System.EventArgs())
		End If
	End Sub
	Private Sub cmdRemovePattern_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemovePattern.Click
		Dim iPattern_ID As Integer

		If lstPatterns.SelectedIndex > -1 Then
			If MsgBox(LRS(60381) & " " & lstPatterns.Items(lstPatterns.SelectedIndex).itemstring & "?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "PelnoVik") = MsgBoxResult.Yes Then
				iPattern_ID = lstPatterns.Items(lstPatterns.SelectedIndex).itemdata
				' An ID of 0 was never stored, so only the list item is removed.
				If iPattern_ID <> 0 Then
					' The delete runs at once on its own connection, before OK is pressed. OleDb
					' binds the ? markers by position, so the parameters must be added in the
					' order of the markers.
					Using oConnection As New System.Data.OleDb.OleDbConnection(FindBBConnectionString())
						oConnection.Open()
						Using oCommand As New System.Data.OleDb.OleDbCommand("DELETE FROM Pattern WHERE Company_ID = 1 AND DBProfile_ID = ? AND Client_ID = ? AND PatternGroup_ID = ? AND Pattern_ID = ?", oConnection)
							oCommand.Parameters.AddWithValue("DBProfile_ID", iDBProfile_ID)
							oCommand.Parameters.AddWithValue("Client_ID", iClient_ID)
							oCommand.Parameters.AddWithValue("PatternGroup_ID", iPatternGroup_ID)
							oCommand.Parameters.AddWithValue("Pattern_ID", iPattern_ID)
							oCommand.ExecuteNonQuery()
						End Using
					End Using
				End If
				lstPatterns.Items.RemoveAt(lstPatterns.SelectedIndex)
				txtPattern.Text = ""
				' With no item selected after removal, a click on Remove does nothing because of
				' the test at the top.
				cmdRemovePattern.Enabled = lstPatterns.Items.Count > 0
				bAnythingChanged = True
			End If
		End If
	End Sub
	''' <summary>
	''' OK only hides the form; the caller stores the list through AnythingChanged and SavePattern.
	''' </summary>
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Me.Hide()
	End Sub
End Class
