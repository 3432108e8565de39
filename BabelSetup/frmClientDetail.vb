' Form for editing one client's settings, where almost every text box, check box, option button
' and list handler sets one shared flag, bAnythingChanged, to mark unsaved edits. Loading styles
' the form and then clears the flag, so only edits made after loading count. Cancel and the
' window's close box ask for confirmation only when the flag is set, and OK just hides the form,
' leaving the reading of values to whoever shows it. An advanced ISO 20022 dialog, handed in
' through PassfrmISO20022, is opened from here; its check boxes are copied before it opens and put
' back if it returns with no dialog result.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms 'Added to Support ContolCollection

Friend Class frmClientDetail
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared flag for unsaved edits: set by the change handlers, cleared by Load,
    ''' ResetAnythingChanged and a Yes on the cancel prompt, and read by cmdCancel_Click and
    ''' AnythingChanged.
    ''' </summary>
    Dim bAnythingChanged As Boolean
    ' To open another form from this one
    Private frmClientDetailISO20022 As frmClientDetailISO20022
    ''' <summary>
    ''' These flags hold a copy of the advanced dialog's check boxes taken just before it opens, and
    ''' they are written back if it returns with DialogResult.None; their starting values are
    ''' replaced before they are read.
    ''' </summary>
    Dim bAdjustForSchemaValidation As Boolean
    Dim bAdjustToBBANNorway As Boolean = False
    Dim bAdjustToBBANSweden As Boolean = False
    Dim bAdjustToBBANDenmark As Boolean = False
    Dim bUseDifferentInvoiceAndPaymentCurrency As Boolean = False
    Dim bISOSplitOCR As Boolean = False
    Dim bISOSplitOCRWithCredits As Boolean = False
    Dim bISOSRedoFreetextToStruct As Boolean = False
    Dim bISODoNotGroup As Boolean = False
    Dim bISORemoveBICInSEPA As Boolean = False
    Dim bISOUseTransferCurrency As Boolean = False
    Dim bISOAdjustOverdueDates As Boolean = False

    Public Sub PassfrmISO20022(ByVal frm As frmClientDetailISO20022)
        frmClientDetailISO20022 = frm
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click

        Dim iAnswer As Integer

        ' With edits pending the user is asked first: Yes drops the edits, clears the flag so the
        ' next showing starts clean, and hides the form; No leaves the form open with the flag
        ' still set, so a later cancel asks again.
        If bAnythingChanged = True Then
            ' The prompt is the LRS text 60011 followed by the trimmed client number and the
            ' client name.
            iAnswer = MsgBox(LRS(60011) & " " & Trim(txtClientNo.Text) & " " & txtClientName.Text, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "PelnoVik")
            If iAnswer = MsgBoxResult.Yes Then
                bAnythingChanged = False
                Me.Hide()
            Else
                bAnythingChanged = True
            End If
        Else
            bAnythingChanged = False
            Me.Hide()
        End If


    End Sub
    ''' <summary>
    ''' OK hides the form without touching the flag, so the caller can read AnythingChanged
    ''' afterwards to decide what to do with the edits.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOK.Click

        Me.Hide()

    End Sub
    Public Sub frmClientDetail_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim oControl As System.Windows.Forms.Control

        FormvbStyle(Me, "dollar.jpg", 0, 110)
        FormLRSCaptions(Me)

        '16.10.2006 Added the following because the client logo overwrites
        'the transparent mode of lblHeading
        For Each oControl In Me.Controls

            ' A picture box at the form's top-left corner would cover the heading, so the heading
            ' is made a child of it; WinForms draws a transparent background from the parent, and
            ' the location (300, 18) then counts from the picture box's corner.
            If TypeName(oControl) = "PictureBox" Then

                If oControl.Left = 0 And oControl.Top = 0 Then
                    lblHeading.Location = New System.Drawing.Point(300, 18)
                    lblHeading.BackColor = System.Drawing.Color.Transparent
                    lblHeading.Parent = oControl
                End If

            End If

        Next

        FormSelectAllTextboxs(Me)

        ' Turn off anythinghanged;
        bAnythingChanged = False

    End Sub
    Private Sub frmClientDetail_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        ' A user close while the form is visible is cancelled and routed through cmdCancel_Click,
        ' which hides the form instead, so the instance stays alive for reuse; other close
        ' reasons, or closing while hidden, go ahead.
        If UnloadMode = System.Windows.Forms.CloseReason.UserClosing And Me.Visible Then
            Cancel = True
            cmdCancel_Click(CmdCancel, New System.EventArgs())
        End If
        eventArgs.Cancel = Cancel

    End Sub
    Private Sub chkAddOnOCR_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkAddOnOcr.CheckStateChanged
        bAnythingChanged = True
    End Sub
    Private Sub chkAddVoucherCounter_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkAddVoucherCounter.CheckStateChanged
        bAnythingChanged = True
    End Sub
    ''' <summary>
    ''' CheckedChanged fires for the option button being cleared as well as for the one being
    ''' chosen, so only the newly checked one sets the flag; eventSender is late-bound, which Option
    ''' Strict Off allows.
    ''' </summary>
    Private Sub OptDontUse_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptDontUse.CheckedChanged
        If eventSender.Checked Then
            bAnythingChanged = True
        End If
    End Sub
    Private Sub optGetVNoBB_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optGetVNoBB.CheckedChanged
        If eventSender.Checked Then
            bAnythingChanged = True
        End If
    End Sub
    Private Sub optGetVNoERP_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optGetVNoERP.CheckedChanged
        If eventSender.Checked Then
            bAnythingChanged = True
        End If
    End Sub
    Private Sub txtClientNo_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtClientNo.TextChanged
        bAnythingChanged = True
    End Sub
    Private Sub txtClientName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtClientName.TextChanged
        bAnythingChanged = True
    End Sub
    Private Sub txtCompanyNo_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCompanyNo.TextChanged
        bAnythingChanged = True
    End Sub
    Private Sub txtDivision_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDivision.TextChanged
        bAnythingChanged = True
    End Sub
    Private Sub txtVoucherNo_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtVoucherNo.TextChanged
        bAnythingChanged = True
    End Sub
    Private Sub txtVoucherType_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        bAnythingChanged = True
    End Sub
    Private Sub txtVoucherNo2_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtVoucherNo2.TextChanged
        bAnythingChanged = True
    End Sub
    Private Sub txtVoucherType2_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtVoucherType2.TextChanged
        bAnythingChanged = True
    End Sub
    Private Sub txtBB_Year_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtBB_Year.TextChanged
        bAnythingChanged = True
    End Sub
    Private Sub txtBB_Period_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtBB_Period.TextChanged
        bAnythingChanged = True
    End Sub
    ''' <summary>
    ''' Lets the form's owner read the flag, e.g. after the form is hidden by OK or by Cancel.
    ''' </summary>
    Public Function AnythingChanged() As Boolean
        AnythingChanged = bAnythingChanged
    End Function
    Public Sub ResetAnythingChanged()
        bAnythingChanged = False
    End Sub
    Private Sub txtMsgId_Variable_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMsgId_Variable.TextChanged
        bAnythingChanged = True
    End Sub
    Private Sub txtMsgId_Variable_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMsgId_Variable.KeyPress
        Dim Periods As String
        Periods = "."
        ' Only digits, control keys such as Backspace, and the period are let through, and other
        ' keys are swallowed by setting Handled; typing "12.a" leaves "12.". Text pasted in does
        ' not raise KeyPress and is not filtered here.
        If Not Char.IsDigit(e.KeyChar) And Not Char.IsControl(e.KeyChar) And Periods.IndexOf(e.KeyChar) = -1 Then
            e.Handled = True
        End If
    End Sub
    Private Sub txtHistoryDeleteDays_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtHistoryDeleteDays.TextChanged
        bAnythingChanged = True
    End Sub
    Private Sub txtSocialSecurityNo_TextChanged(sender As Object, e As EventArgs) Handles txtSocialSecurityNo.TextChanged
        bAnythingChanged = True
    End Sub
    Private Sub chkStateBankText_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseStateBankText.CheckedChanged
        bAnythingChanged = True
    End Sub
    Private Sub chkSEPASingle_CheckedChanged(sender As Object, e As EventArgs) Handles chkSEPASingle.CheckedChanged
        bAnythingChanged = True
    End Sub
    Private Sub chkSavePaymentData_CheckedChanged(sender As Object, e As EventArgs) Handles chkSavePaymentData.CheckedChanged
        bAnythingChanged = True
    End Sub
    Private Sub chkEndToEndRefFromPelnoVik_CheckedChanged(sender As Object, e As EventArgs) Handles chkEndToEndRefFromPelnoVik.CheckedChanged
        bAnythingChanged = True
    End Sub
    Private Sub lstValidationLevel_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstValidationLevel.SelectedIndexChanged
        bAnythingChanged = True
    End Sub
    ''' <summary>
    ''' Both TextChanged and SelectedIndexChanged set the flag, so a group typed into the combo box
    ''' counts as an edit as well as one picked from its list.
    ''' </summary>
    Private Sub cmbClientGroup_TextChanged(sender As Object, e As EventArgs) Handles cmbClientGroup.TextChanged
        bAnythingChanged = True
    End Sub
    Private Sub cmbClientGroup_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbClientGroup.SelectedIndexChanged
        bAnythingChanged = True
    End Sub
    Private Sub cmdAdvanced_Click(sender As Object, e As EventArgs) Handles cmdAdvanced.Click
        ' Copy the advanced dialog's current settings so they can be put back if it is left
        ' without a result.
        bAdjustForSchemaValidation = Me.frmClientDetailISO20022.chkAdjustToSchema.Checked
        bAdjustToBBANNorway = Me.frmClientDetailISO20022.chkIBANToBBANNorway.Checked
        bAdjustToBBANSweden = Me.frmClientDetailISO20022.chkIBANTOBBANSweden.Checked
        bAdjustToBBANDenmark = Me.frmClientDetailISO20022.chkIBANToBBANDenmark.Checked
        bUseDifferentInvoiceAndPaymentCurrency = Me.frmClientDetailISO20022.chkAllowDifferenceInCurrency.Checked
        bISOSplitOCR = Me.frmClientDetailISO20022.chkISOSplitOCR.Checked
        bISOSplitOCRWithCredits = Me.frmClientDetailISO20022.chkISOSplitOCRWithCredits.Checked
        bISOSRedoFreetextToStruct = Me.frmClientDetailISO20022.chkISOSRedoFreetextToStruct.Checked
        bISODoNotGroup = Me.frmClientDetailISO20022.chkISODoNotGroup.Checked
        bISORemoveBICInSEPA = Me.frmClientDetailISO20022.chkISORemoveBICInSEPA.Checked
        bISOUseTransferCurrency = Me.frmClientDetailISO20022.chkUseTransferCurrency.Checked
        bISOAdjustOverdueDates = Me.frmClientDetailISO20022.chkAdjustOverdueDates.Checked

        ' ShowDialog blocks until the advanced dialog is dismissed, so the result test below sees
        ' the final state of its check boxes.
        frmClientDetailISO20022.ShowDialog()
        ' DialogResult.None means the dialog closed without setting a result, and then each of the
        ' twelve check boxes is reset to the copy taken before it opened.
        If frmClientDetailISO20022.DialogResult = Windows.Forms.DialogResult.None Then
            Me.frmClientDetailISO20022.chkAdjustToSchema.Checked = bAdjustForSchemaValidation
            Me.frmClientDetailISO20022.chkIBANToBBANNorway.Checked = bAdjustToBBANNorway
            Me.frmClientDetailISO20022.chkIBANTOBBANSweden.Checked = bAdjustToBBANSweden
            Me.frmClientDetailISO20022.chkIBANToBBANDenmark.Checked = bAdjustToBBANDenmark
            Me.frmClientDetailISO20022.chkAllowDifferenceInCurrency.Checked = bUseDifferentInvoiceAndPaymentCurrency
            Me.frmClientDetailISO20022.chkISOSplitOCR.Checked = bISOSplitOCR
            Me.frmClientDetailISO20022.chkISOSplitOCRWithCredits.Checked = bISOSplitOCRWithCredits
            Me.frmClientDetailISO20022.chkISOSRedoFreetextToStruct.Checked = bISOSRedoFreetextToStruct
            Me.frmClientDetailISO20022.chkISODoNotGroup.Checked = bISODoNotGroup
            Me.frmClientDetailISO20022.chkISORemoveBICInSEPA.Checked = bISORemoveBICInSEPA
            Me.frmClientDetailISO20022.chkUseTransferCurrency.Checked = bISOUseTransferCurrency
            Me.frmClientDetailISO20022.chkAdjustOverdueDates.Checked = bISOAdjustOverdueDates

        End If
        ' The advanced dialog's own flag is combined with this form's flag, so the cancel prompt
        ' covers edits made in either form.
        bAnythingChanged = bAnythingChanged Or frmClientDetailISO20022.AnythingChanged

    End Sub
    Private Sub lblCompanyNo_Click(sender As Object, e As EventArgs) Handles lblCompanyNo.Click
        ' The tooltip is placed inside this form at x equal to the form's Top plus 50 and y equal
        ' to 100; with Top at 200 it appears at (250, 100).
        ToolTip1.Show("Text to display", Me, Me.Top + 50, 100)
    End Sub
End Class
