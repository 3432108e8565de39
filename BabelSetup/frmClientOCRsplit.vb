' Lets the user edit client rows in a grid, with the shared flag ClientOCRsplit.bOCRSplitStatus
' recording whether anything changed. A cell edit made while the form is visible sets the flag.
' Save hides the form only when the flag is set. Cancel and a user close ask for confirmation
' first, and clear the flag when confirmed.
Option Strict Off
Option Explicit On
Friend Class frmClientOCRsplit

    Private iCurrentRow As Integer
    Private Sub frmClientOCRsplit_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        vb_Utils.FormvbStyle(Me, "", 0, 110)

    End Sub
    Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click

    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        ' No is the default button, so pressing Enter keeps the form open. The prompt texts come
        ' from LRS message ids.
        If MsgBox(lrs_Setup.LRS(60011, Nothing, Nothing, Nothing), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, lrs_Setup.LRS(60016, Nothing, Nothing, Nothing)) = MsgBoxResult.Yes Then
            ' With the flag cleared, Save does nothing until another cell edit sets it again.
            ClientOCRsplit.bOCRSplitStatus = False
            Me.Hide()
        Else

        End If
    End Sub
    Private Sub frmClientOCRsplit_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A hidden form maps to None, so only a user closing a visible form is asked to confirm.
        ' Other close reasons pass without a prompt.
        Select Case If(Me.Visible, eventArgs.CloseReason, System.Windows.Forms.CloseReason.None)
            Case System.Windows.Forms.CloseReason.UserClosing
                If MsgBox(lrs_Setup.LRS(60011, Nothing, Nothing, Nothing), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, lrs_Setup.LRS(60016, Nothing, Nothing, Nothing)) = MsgBoxResult.Yes Then
                    ClientOCRsplit.bOCRSplitStatus = False
                    eventArgs.Cancel = False
                Else
                    ' Keeps the form open and leaves the flag unchanged.
                    eventArgs.Cancel = True
                End If
        End Select
    End Sub
    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        ' If nothing was edited since the flag was last cleared, this click does nothing.
        If ClientOCRsplit.bOCRSplitStatus Then
            Me.Hide()
        End If


    End Sub
    Private Sub gridClients_CellValueChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridClients.CellValueChanged
        ' A changed value is what Save stores.
        If Me.Visible Then
            ClientOCRsplit.bOCRSplitStatus = True
        End If
    End Sub
End Class
