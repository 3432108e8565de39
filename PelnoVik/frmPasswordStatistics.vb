' Runs a password change dialog. The caller must first pass the encrypted current password to
' PWOld, which decrypts it and keeps it for checking. OK hides the form only when the trimmed old
' entry matches and the new and confirmation entries agree. Cancel keeps the old password.
' Afterwards the caller reads bCancelled, and PWNew returns the kept password encrypted again.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class frmPasswordStatistics
	Inherits System.Windows.Forms.Form
	
	' Form used by the PelnoVik user to change his password
	
	' Outputvariables
	Public bCancelled As Boolean
	
	Private sPWOld As String
	Private sPWNew As String
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        bCancelled = True
        ' Copying the old value makes PWNew return the unchanged password after a cancel.
        sPWNew = sPWOld
        Me.Hide()

    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' Check old password
        If Trim(Me.txtPWOld.Text) <> sPWOld Then
            MsgBox(LRS(27005, Nothing, Nothing, Nothing), MsgBoxStyle.Critical, LRS(62054, Nothing, Nothing, Nothing)) ' Old password incorrect. Re-enter
        ElseIf Trim(Me.txtPWNew.Text) <> Trim(Me.txtPWConfirm.Text) Then
            MsgBox(LRS(27006, Nothing, Nothing, Nothing), MsgBoxStyle.Critical, LRS(62055, Nothing, Nothing, Nothing)) ' New password and Confirmation of new password differs
        Else
            bCancelled = False
            ' The value is trimmed, so surrounding spaces never become part of the stored
            ' password.
            sPWNew = Trim(Me.txtPWNew.Text)
            Me.Hide()
        End If

    End Sub
    Private Sub frmPasswordStatistics_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Call FormvbStyle(Me, "dollar.jpg", 0, 60)
        Call FormLRSCaptions(Me)
        bCancelled = False

    End Sub

    Public Function PWOld(ByRef sPW As String)
        ' Old password encrypted sent in
        sPWOld = pwDeCrypt(sPW)

    End Function


    Public Function PWNew() As String

        ' If neither button was pressed, sPWNew is still unset when it is encrypted.
        Return pwCrypt(sPWNew)

    End Function

End Class
