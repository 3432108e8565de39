' Recolors the SQL text box on each edit with window redraw suspended, saving the caret first and
' restoring it last because the coloring moves the selection.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class frmSQLStatements
    Inherits System.Windows.Forms.Form
#Region "Variable decleration"
	Private Const WM_SETREDRAW As Integer = 11
#End Region

    Private Sub txtWriSQL_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtWriSQL.TextChanged
        Dim lCursorPos As Integer
        lCursorPos = txtWriSQL.SelectionStart
		
        'Prevent repainting
        SendMessage(txtWriSQL.Handle.ToInt32, WM_SETREDRAW, 0, 0)
		
        ' A pending ReColor request resets the whole text to the box's default colors once, then
        ' clears the flag.
        If ReColor Then
            ReColor = False
			
            txtWriSQL.SelectionStart = 0
            txtWriSQL.SelectionLength = txtWriSQL.TextLength
            txtWriSQL.SelectionColor = txtWriSQL.ForeColor
            txtWriSQL.SelectionBackColor = txtWriSQL.BackColor
        End If
        If bInitMode = False Then
            oQuery.RTB_Color(txtWriSQL, True)
        End If
		
        ' Collapsing the selection at the saved caret with default colors keeps newly typed text
        ' uncolored.
        txtWriSQL.SelectionLength = 0
        txtWriSQL.SelectionStart = lCursorPos
        txtWriSQL.SelectionColor = txtWriSQL.ForeColor
        txtWriSQL.SelectionBackColor = txtWriSQL.BackColor
		
        'Allow redraw
        SendMessage(txtWriSQL.Handle.ToInt32, WM_SETREDRAW, 1, 0)
        txtWriSQL.Invalidate()
    End Sub
End Class
