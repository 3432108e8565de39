''' <summary>
''' A dialog for one account that tracks whether the user has edited any of its fields, and asks for
''' confirmation before hiding with unsaved edits. Every text box, the two check boxes and the type
''' combo set one shared dirty flag. The combo only sets it when its index differs from the one
''' captured at load. The buttons hide the form rather than close it, so the caller can read
''' AnythingChanged afterwards and clear the flag with ResetAnythingChanged. The two ids given to
''' the setters are passed on to a dimensions dialog.
''' </summary>
Friend Class frmDiffAccountDetail
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Dirty flag shared by all change handlers, the cancel path and the public accessors.
    ''' </summary>
    Dim bAnythingChanged As Boolean
    ''' <summary>
    ''' Combo index captured at load, used as the baseline for detecting a type change.
    ''' </summary>
    Dim iOriginalDiffTypeValue As Short
    Dim iDiffAccount_ID As Integer
    Dim iClient_ID As Integer

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
        If bAnythingChanged Then
            ' If the user answers No, the form stays visible and the flag stays set.
            If MsgBox(LRS(60011) & " " & Trim(txtDiffAccountName.Text) & " ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "PelnoVik") = MsgBoxResult.Yes Then
                bAnythingChanged = False
                Me.Hide()
            End If
        Else
            bAnythingChanged = False
            Me.Hide()
        End If
    End Sub
    Public Sub SetDiffAccount_ID(ByVal iA_Id As Integer)
        iDiffAccount_ID = iA_Id
    End Sub
    Public Sub SetClient_ID(ByVal iC_Id As Integer)
        iClient_ID = iC_Id
    End Sub

    Private Sub CmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdHelp.Click
        Dim ua As Boolean

    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOK.Click

        Me.Hide()
    End Sub
    Public Sub frmDiffAccountDetail_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim oControl As System.Windows.Forms.Control
        vb_Utils.FormvbStyle(Me, "dollar.jpg", 0, 110)
        FormLRSCaptions(Me)
        For Each oControl In Me.Controls
            ' A picture box at the form's top-left corner becomes the parent of the heading label,
            ' so the transparent label shows the picture behind it.
            If TypeName(oControl) = "PictureBox" Then
                If oControl.Left = 0 And oControl.Top = 0 Then
                    lblHeading.Location = New System.Drawing.Point(180, 18)
                    lblHeading.BackColor = System.Drawing.Color.Transparent
                    lblHeading.Parent = oControl
                End If
            End If
        Next oControl

        vb_Utils.FormSelectAllTextboxs(Me)

        ' Cleared after setup so change events raised while the form was being prepared do not
        ' make a freshly opened form look edited.
        bAnythingChanged = False
        ' With a baseline of 2, picking index 3 sets the flag, and picking 2 again does not clear
        ' it.
        iOriginalDiffTypeValue = cmbDiffType.SelectedIndex
    End Sub
    Private Sub frmDiffAccountDetail_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        ' A user close of a visible form is always cancelled and sent through the cancel logic,
        ' which hides the form instead. Other close reasons, or a hidden form, proceed normally.
        If UnloadMode = System.Windows.Forms.CloseReason.UserClosing And Me.Visible Then
            Cancel = True
            cmdCancel_Click(CmdCancel, New System.EventArgs())
        End If
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub txtCurrencyCode_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCurrencyCode.TextChanged
        bAnythingChanged = True
    End Sub
    Private Sub txtDiffAccountName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDiffAccountName.TextChanged
        bAnythingChanged = True
    End Sub
    Private Sub txtDiffPattern_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDiffPattern.TextChanged
        bAnythingChanged = True
    End Sub
    Private Sub txtDiffText_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDiffText.TextChanged
        bAnythingChanged = True
    End Sub
    Private Sub txtVATCode_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtVATCode.TextChanged
        bAnythingChanged = True
    End Sub
    Private Sub cmbDiffType_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbDiffType.SelectedIndexChanged
        If iOriginalDiffTypeValue <> cmbDiffType.SelectedIndex Then
            bAnythingChanged = True
        End If
    End Sub
    Private Sub chkUnmatchedAccount_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkUnmatchedAccount.CheckStateChanged
        bAnythingChanged = True

        ' The two account check boxes exclude each other. Unchecking the other box raises its
        ' handler, which sets the flag again and stops there because its box is now unchecked.
        If chkUnmatchedAccount.CheckState = System.Windows.Forms.CheckState.Checked Then
            chkCashDiscountAccount.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If
    End Sub
    Private Sub chkCashdiscountAccount_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkCashDiscountAccount.CheckStateChanged
        bAnythingChanged = True

        If chkCashDiscountAccount.CheckState = System.Windows.Forms.CheckState.Checked Then
            chkUnmatchedAccount.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

    End Sub
    Public Function AnythingChanged() As Boolean
        AnythingChanged = bAnythingChanged
    End Function
    Public Function ResetAnythingChanged()
        bAnythingChanged = False
    End Function

    Private Sub cmdDimensions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDimensions.Click
        ' The dialog is modal and receives both ids before it is shown.
        Dim frmD As New frmDimensions
        frmD.SetDiffAccount_ID(iDiffAccount_ID)
        frmD.SetClient_ID(iClient_ID)
        frmD.ShowDialog()
        frmD.Close()
        frmD = Nothing
    End Sub
End Class
