' Edits the pre- and post-JCL text, where OK stores both trimmed boxes into Setup.oFilesetup and
' then hides the form, while Cancel only hides it.
Option Strict Off
Option Explicit On
Partial Friend Class frmJCL
    Inherits System.Windows.Forms.Form

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' Hiding keeps the form instance and its typed text alive.
        Me.Hide()
    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        SaveJCL()
        Me.Hide()
    End Sub
    Public Sub SaveJCL()
        Setup.oFilesetup.PreJCL = Trim(txtPreJCL.Text)
        Setup.oFilesetup.PostJCL = Trim(txtPostJCL.Text)
    End Sub
End Class
