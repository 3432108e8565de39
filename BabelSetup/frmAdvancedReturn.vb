' Advanced return settings dialog: OK hides the form and then calls SaveFormatAdvancedReturn,
' Cancel only hides it, and the browse button fills the backup path box.
Option Strict Off
Option Explicit On

Friend Class frmAdvancedReturn
	Inherits System.Windows.Forms.Form
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
		Me.Hide()
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		' The form is hidden, not closed, so its controls keep their values after it disappears.
		Me.Hide()
		SaveFormatAdvancedReturn()
	End Sub
	
	Private Sub frmAdvancedReturn_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		FormvbStyle(Me, "dollar.jpg", 0, 110)
	End Sub
	
	Private Sub txtDelDays_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDelDays.TextChanged
		
		' Non-numeric input such as "5a" clears the whole box rather than dropping only the bad
		' character.
		If Not IsNumeric(txtDelDays.Text) Then
			txtDelDays.Text = ""
		End If
		
	End Sub
	
	Private Sub cmdFileOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpen.Click
		Dim sFile As String
		
		sFile = BrowseForFilesOrFolders(txtBackupPath.Text, Me, LRS(60010, Nothing, Nothing, Nothing), False)
        ' An empty result leaves the existing backup path unchanged.
        If Len(sFile) > 0 Then
            txtBackupPath.Text = sFile
        End If
		
	End Sub
End Class
