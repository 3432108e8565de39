' Makes Enter act as Tab in this grid: both key-handling overrides call ProcessTabKey and report
' Enter as handled, so Enter moves to the next cell, while other keys go to the base grid.
Imports System.Windows.Forms

Public Class MyDataGridView
    Inherits DataGridView

    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        If keyData = Keys.Enter Then
            Me.ProcessTabKey(Keys.Tab)
            Return True
        End If

        Return MyBase.ProcessDialogKey(keyData)
    End Function

    Protected Overrides Function ProcessDataGridViewKey(ByVal e As KeyEventArgs) As Boolean
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(Keys.Tab)
            Return True
        End If
        Return MyBase.ProcessDataGridViewKey(e)
    End Function
End Class
