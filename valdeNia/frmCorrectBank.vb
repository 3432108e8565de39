' Dialog for entering a bank's ID, ID type, four address lines and extra info, the same details
' for a correspondent bank, and two charge check boxes. Each input's Enter handler copies that
' control's Tag into lblErrMessage and calls PrepareErrorMessage. That method treats the Tag's
' first character as a severity flag, sets the matching icon and colour, and then removes the
' flag. Text inputs also call SelectAllText. Option Compare Text makes the flag tests
' case-insensitive, so "e" and "w" match as well.
Option Compare Text
Friend Class frmCorrectBank
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Runs on every repaint, so the line is drawn again whenever the form is invalidated instead
    ''' of being lost.
    ''' </summary>
    Private Sub thisForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' draw orange horizontal line
        e.Graphics.DrawLine(System.Drawing.Pens.Orange, 9, 207, 702, 207)
    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' Closing a form shown modally keeps it and its field values alive after OK; the form has no
        ' control box, so this is the only way to dismiss it.
        Me.Close()
    End Sub
    Private Sub frmCorrectBank_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        FormvbStyle(Me, "", 400, 110)
        FormLRSCaptions(Me)
    End Sub
    ''' <summary>
    ''' Every text and combo handler below follows this pattern: the Tag text goes into the label
    ''' first, because PrepareErrorMessage reads and rewrites lblErrMessage.Text rather than taking
    ''' a parameter.
    ''' </summary>
    Private Sub txtBank_ID_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtBank_ID.Enter
        lblErrMessage.Text = txtBank_ID.Tag
        PrepareErrorMessage()
        SelectAllText()
    End Sub
    Private Sub cmbBank_IDType_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbBank_IDType.Enter
        lblErrMessage.Text = cmbBank_IDType.Tag
        PrepareErrorMessage()
        SelectAllText()
    End Sub
    Private Sub txtBank_Adr1_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtBank_Adr1.Enter
        lblErrMessage.Text = txtBank_Adr1.Tag
        PrepareErrorMessage()
        SelectAllText()
    End Sub
    Private Sub txtBank_Adr2_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtBank_Adr2.Enter
        lblErrMessage.Text = txtBank_Adr2.Tag
        PrepareErrorMessage()
        SelectAllText()
    End Sub
    Private Sub txtBank_Adr3_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtBank_Adr3.Enter
        lblErrMessage.Text = txtBank_Adr3.Tag
        PrepareErrorMessage()
        SelectAllText()
    End Sub
    Private Sub txtBank_Adr4_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtBank_Adr4.Enter
        lblErrMessage.Text = txtBank_Adr4.Tag
        PrepareErrorMessage()
        SelectAllText()
    End Sub
    Private Sub txtBank_Info_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtBank_Info.Enter
        lblErrMessage.Text = txtBank_Info.Tag
        PrepareErrorMessage()
        SelectAllText()
    End Sub
    Private Sub txtCorrBank_ID_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCorrBank_ID.Enter
        lblErrMessage.Text = txtCorrBank_ID.Tag
        PrepareErrorMessage()
        SelectAllText()
    End Sub
    Private Sub cmbCorrBank_IDType_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbCorrBank_IDType.Enter
        lblErrMessage.Text = cmbCorrBank_IDType.Tag
        PrepareErrorMessage()
        SelectAllText()
    End Sub
    Private Sub txtCorrBank_Adr1_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCorrBank_Adr1.Enter
        lblErrMessage.Text = txtCorrBank_Adr1.Tag
        PrepareErrorMessage()
        SelectAllText()
    End Sub
    Private Sub txtCorrBank_Adr2_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCorrBank_Adr2.Enter
        lblErrMessage.Text = txtCorrBank_Adr2.Tag
        PrepareErrorMessage()
        SelectAllText()
    End Sub
    Private Sub txtCorrBank_Adr3_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCorrBank_Adr3.Enter
        lblErrMessage.Text = txtCorrBank_Adr3.Tag
        PrepareErrorMessage()
        SelectAllText()
    End Sub
    Private Sub txtCorrBank_Adr4_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCorrBank_Adr4.Enter
        lblErrMessage.Text = txtCorrBank_Adr4.Tag
        PrepareErrorMessage()
        SelectAllText()
    End Sub
    ''' <summary>
    ''' The check-box handlers skip SelectAllText; they only show the hint.
    ''' </summary>
    Private Sub chkChargeMeDomestic_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkChargeMeDomestic.Enter
        lblErrMessage.Text = chkChargeMeDomestic.Tag
        PrepareErrorMessage()
    End Sub
    Private Sub chkChargeMeAbroad_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkChargeMeAbroad.Enter
        lblErrMessage.Text = chkChargeMeAbroad.Tag
        PrepareErrorMessage()
    End Sub
    ''' <summary>
    ''' Declared without a return type, so it returns Nothing, and every caller ignores the result.
    ''' Example: a Tag of "WCheck the address" hides Image2(15), shows imgExclamation(15), turns the
    ''' label red, and leaves "Check the address".
    ''' </summary>
    Private Function PrepareErrorMessage()
        ' Only the first character is tested, so any Tag text that begins with E, in either case,
        ' is handled as an error.
        If Strings.Left(lblErrMessage.Text, 1) = "E" Then
            Image2(15).Visible = True
            imgExclamation(15).Visible = False
            lblErrMessage.ForeColor = System.Drawing.Color.Red
        ElseIf Strings.Left(lblErrMessage.Text, 1) = "W" Then
            Image2(15).Visible = False
            imgExclamation(15).Visible = True
            lblErrMessage.ForeColor = System.Drawing.Color.Red
        End If
        ' Runs for every Tag, so the first character is always dropped even when it was no flag.
        ' An empty or one-character text becomes empty.
        lblErrMessage.Text = Mid(lblErrMessage.Text, 2)
    End Function
End Class
