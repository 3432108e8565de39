''' <summary>
''' Collects a client number and client name, hiding itself when OK passes validation or when Cancel
''' is confirmed. The caller must pass a client collection to ExistingClients before the number box
''' loses focus, because leaving that box searches the collection to fill in the name. bCancel,
''' reset on Load, lets the caller tell a confirmed cancel from OK once the form is hidden.
''' </summary>
Friend Class frmFoundNewAccount
    Inherits System.Windows.Forms.Form

    Public bCancel As Boolean
    Private oClients As valdeNia.Clients

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Dim oResponse As Object

        ' DefaultButton2 makes No the default answer, so pressing Enter keeps the form open.
        oResponse = MsgBox(LRS(60050) & vbCrLf & LRS(60051), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Avbryt PelnoVik")
        If oResponse = MsgBoxResult.Yes Then
            bCancel = True
            Me.Hide()
        Else
            ' If the user declines to cancel, focus goes back to the number box when it is
            ' editable, otherwise to Cancel.
            If Me.txtClientNo.Enabled = True Then
                Me.txtClientNo.Focus()
            Else
                Me.cmdCancel.Focus()
            End If
        End If

    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim lDummy As Boolean

        ' A hidden field is never checked. A visible empty field shows the error, takes focus and
        ' leaves lDummy False, so later checks are skipped and the form stays open.
        If Me.txtClientNo.Visible Then
            If Me.txtClientNo.Text = "" Then
                MsgBox(LRS(60052), MsgBoxStyle.Critical, LRS(60053))
                Me.txtClientNo.Focus()
                lDummy = False
            Else
                lDummy = True
            End If
        Else
            lDummy = True
        End If

        If lDummy Then
            If Me.txtClientName.Visible Then
                If Me.txtClientName.Text = "" Then
                    MsgBox(LRS(60052), MsgBoxStyle.Critical, LRS(60053))
                    Me.txtClientName.Focus()
                    lDummy = False
                Else
                    lDummy = True
                End If
            Else
                lDummy = True
            End If
        End If

        If lDummy Then
            Me.Hide()
        End If

    End Sub


    Private Sub frmFoundNewAccount_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        bCancel = False

        FormvbStyle(Me, "", 0, 110)

    End Sub
    Public Function ExistingClients(ByRef oC As Object) As Boolean

        oClients = oC

        ExistingClients = True

    End Function
    Private Sub txtClientNo_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtClientNo.Leave
        Dim oClient As Object
        ' The first client whose ClientNo equals the typed text supplies the name. With no match,
        ' the name box keeps its current text.
        For Each oClient In oClients
            If Me.txtClientNo.Text = oClient.ClientNo Then
                Me.txtClientName.Text = oClient.Name
                Exit For
            End If
        Next

    End Sub
End Class
