' Dialog for entering a received amount and currency. OK sets bStoreInfo to True and Cancel sets
' it to False. Both buttons hide the form instead of closing it, so the instance and its text
' boxes can still be read afterwards.
Option Strict Off
Option Explicit On

Friend Class frmChangeReceivedAmount
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' True only after OK is pressed. It is reset to False on every Load.
    ''' </summary>
    Public bStoreInfo As Boolean

    '------------------------------------------------
    ' Begin - Avbrytknapp
    '------------------------------------------------
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        bStoreInfo = False
        Me.Hide()
    End Sub
    '------------------------------------------------
    ' Avslutter endringsmodus
    '------------------------------------------------
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        bStoreInfo = True
        Me.Hide()
    End Sub

    Private Sub frmChangeReceivedAmount_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        FormvbStyle(Me, "dollar.jpg", 1, 110)
        FormLRSCaptions(Me)
        ' Starting False means that dismissing the form without OK counts as not storing.
        bStoreInfo = False

    End Sub
    '------------------------------------------------
    ' Velger teksten i tekstboxen når feltet aktiveres
    '------------------------------------------------
    Private Sub txtAmount_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtAmount.Enter
        txtAmount.SelectionStart = 0
        ' The selection length is the trimmed text length counted from position 0, so leading
        ' spaces shift it. For example, " 12 " gives length 2, which selects " 1".
        txtAmount.SelectionLength = Len(Trim(txtAmount.Text))
    End Sub
    '------------------------------------------------
    ' Velger teksten i tekstboxen når feltet aktiveres
    '------------------------------------------------
    Private Sub txtCurrency_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCurrency.Enter
        txtCurrency.SelectionStart = 0
        ' Uses the same trimmed-length selection as the amount box.
        txtCurrency.SelectionLength = Len(Trim(txtCurrency.Text))
    End Sub

End Class
