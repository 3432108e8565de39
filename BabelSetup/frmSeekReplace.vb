' Dialog form that passes itself to FormLRSCaptions when it loads, and closes with an OK or Cancel
' result depending on which button is pressed.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Public Class frmSeekReplace
    Inherits System.Windows.Forms.Form

    Private Sub frmSeekReplace_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        '-FORMLRS-
        FormLRSCaptions(Me)

    End Sub
  Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
    ' DialogResult is set before Close so a caller using ShowDialog can read which button
    ' dismissed the form.
    Me.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.Close()
  End Sub

  Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub

End Class
