''' <summary>
''' Import-settings dialog that fills its fields with preset defaults and uses bCancelled to tell
''' the caller whether the user confirmed or cancelled.
''' </summary>
Friend Class frmClientImport
    Inherits System.Windows.Forms.Form
    Public bCancelled As Boolean

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        bCancelled = True
        Me.Close()

    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        bCancelled = False

        ' Hides rather than closes, so the caller can still read the entered values after the
        ' dialog returns.
        Me.Hide()

    End Sub
    Private Sub frmClientImport_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Call FormvbStyle(Me, "dollar.jpg", 1, 110)
        Call FormLRSCaptions(Me)

        ' Reset on every load so a stale True from an earlier Cancel does not carry over.
        bCancelled = False
        txtFormatIn.Text = "2"
        txtFormatOut.Text = "1"
        txtObservationAccount.Text = "99999"
        txtPattern.Text = "@2####@"

    End Sub

End Class
