' Shows a client list and an account number label, then reports the user's choice. Callers fill it
' with LoadClients and LoadAccount, show it, and read iDialogResult after it hides. Hiding instead
' of closing keeps the field readable.
Imports System.Windows.Forms
Public Class frmDNBTBI_NewAccount
#Region "Local variables used in the form"
    ''' <summary>
    ''' OK stores the list index, which is -1 when nothing is selected. Cancel also stores -1.
    ''' </summary>
    Public iDialogResult As Integer
#End Region

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Hide()
        Me.iDialogResult = -1
    End Sub


    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        FormvbStyle(Me, "", 600, 110)
        FormLRSCaptions(Me)

    End Sub

    Private Sub OKButton_Click()
        Me.Hide()
        Me.iDialogResult = Me.lstClients.SelectedIndex
    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Hide()
        Me.iDialogResult = Me.lstClients.SelectedIndex
    End Sub

    Public Sub LoadClients(ByVal aClients(,) As String)
        Dim iCounter As Integer

        Me.lstClients.Items.Clear()
        ' The array is indexed (field, row). Each row's fields 1 and 2 are joined with a space, so
        ' list index n matches array column n.
        For iCounter = 0 To UBound(aClients, 2)
            Me.lstClients.Items.Add(aClients(1, iCounter) & " " & aClients(2, iCounter))
        Next
    End Sub
    Public Sub LoadAccount(ByVal sAccountNo As String)
        Me.lblAccountNo.Text = "AccountNo:" & sAccountNo
    End Sub

End Class
