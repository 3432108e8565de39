''' <summary>
''' Settings dialog that records whether the user pressed Save or Cancel; both buttons only hide the
''' form, so the caller can read the choice through Save afterwards.
''' </summary>
Friend Class frmSEBISO20022_SetupStructured
    Inherits System.Windows.Forms.Form
    Private sCompany_ID As String
    ''' <summary>
    ''' Stays False until Save is clicked, and keeps the last button's value if the hidden form is
    ''' shown again.
    ''' </summary>
    Private bSave As Boolean

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
        bSave = False
        Me.Hide()
    End Sub

    Private Sub cmdSave_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdSave.Click
        bSave = True
        Me.Hide()
    End Sub

    Public Function Save() As Boolean
        Save = bSave
    End Function
    Private Sub frmSEBISO20022_SetupStructured_Load(eventSender As Object, eventArgs As EventArgs) Handles MyBase.Load

        sCompany_ID = "1"

        FormLRSCaptions(Me)
        FormvbStyle(Me, "dollar.jpg", 700, 110)

    End Sub

End Class
