' Dialog that records whether the user left through Save or Cancel; both buttons only hide the
' form, so the caller can still read the choice through Save afterwards.
Option Strict Off
Option Explicit On
Friend Class frmSEBISO20022_SetupMisc
    Inherits System.Windows.Forms.Form

    Private sCompany_ID As String
    ''' <summary>
    ''' Reset only by Cancel, so closing the window another way keeps the previous value.
    ''' </summary>
    Dim bSave As Boolean

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
        bSave = False
        Me.Hide()
    End Sub

    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        bSave = True
        Me.Hide()
    End Sub

    Public Function Save() As Boolean
        Save = bSave
    End Function

    Private Sub frmSEBISO20022_SetupMisc_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        sCompany_ID = "1"
        '15.10.2019 - Translate form frmSEBISO20022_SetupMisc
        FormLRSCaptions(Me)
        Call FormvbStyle(Me, "dollar.jpg", 700, 110)

    End Sub
End Class
