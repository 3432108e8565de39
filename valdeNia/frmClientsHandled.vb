' Yes/no dialog: OK and Cancel set bClientsStatus to True or False and hide the form, so the
' caller reads the answer after showing it.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Friend Class frmClientsHandled
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Closing the window by other means leaves whatever value this already held.
    ''' </summary>
    Public bClientsStatus As Boolean

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        bClientsStatus = True
        Me.Hide()
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        bClientsStatus = False
        Me.Hide()
    End Sub

    Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
    End Sub

    Private Sub frmClientsHandled_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
        Call FormvbStyle(Me, "", 0, 110)
    End Sub
End Class
