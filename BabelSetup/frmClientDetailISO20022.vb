' A dialog of ISO 20022 client options that records whether the user touched any of its
' checkboxes. Each CheckedChanged handler sets one shared flag. Load clears that flag last, and
' the caller reads it through AnythingChanged after the dialog hides. OK hides the dialog with an
' OK result. Cancel hides at once if nothing changed; otherwise it asks the user first and can
' keep the dialog open.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Public Class frmClientDetailISO20022
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' True once any option checkbox has changed since the form loaded. The Yes answer in Cancel
    ''' also resets it.
    ''' </summary>
    Private bAnythingChanged As Boolean
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub
    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel

        ' With unsaved changes, Yes discards them and hides the dialog. No sets DialogResult to
        ' None, so a modal dialog stays open for further editing.
        If bAnythingChanged Then
            If MsgBox(LRS(60011), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "PelnoVik") = MsgBoxResult.Yes Then
                bAnythingChanged = False
                Me.Hide()
            Else
                bAnythingChanged = True
                DialogResult = System.Windows.Forms.DialogResult.None
            End If
        Else
            bAnythingChanged = False
            Me.Hide()
        End If
    End Sub
    Public Sub frmClientDetailISO20022_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim ctl As System.Windows.Forms.Control

        FormvbStyle(Me, "dollar.jpg", 0, 110)
        FormLRSCaptions(Me)
        ' The picture box at the form's origin serves as the header image. The heading label is
        ' moved onto it so its transparent background shows the image. The location (160,18) then
        ' counts from the picture box's corner.
        For Each ctl In Me.Controls
            If VB.TypeName(ctl) = "PictureBox" Then
                If ctl.Left = 0 And ctl.Top = 0 Then
                    lblHeading.Location = New System.Drawing.Point(160, 18)
                    lblHeading.BackColor = System.Drawing.Color.Transparent
                    lblHeading.Parent = ctl
                End If
            End If
        Next ctl

        ' SelectAll in all textboxes:
        FormSelectAllTextboxs(Me)
        ' Cleared after the form is set up, so CheckedChanged events raised before or during
        ' loading do not count as user changes.
        bAnythingChanged = False
    End Sub

    ''' <summary>
    ''' This handler and every other CheckedChanged handler below only mark the form as changed;
    ''' none of them reads the checkbox value.
    ''' </summary>
    Private Sub chkAdjustToSchema_CheckedChanged(sender As Object, e As EventArgs) Handles chkAdjustToSchema.CheckedChanged
        bAnythingChanged = True
    End Sub

    Private Sub chkIBANToBBANNorway_CheckedChanged(sender As Object, e As EventArgs) Handles chkIBANToBBANNorway.CheckedChanged
        bAnythingChanged = True
    End Sub

    Private Sub chkIBANToBBANNSweden_CheckedChanged(sender As Object, e As EventArgs) Handles chkIBANTOBBANSweden.CheckedChanged
        bAnythingChanged = True
    End Sub

    Private Sub chkIBANToBBANDenmark_CheckedChanged(sender As Object, e As EventArgs) Handles chkIBANToBBANDenmark.CheckedChanged
        bAnythingChanged = True
    End Sub

    Private Sub chkAllowDifferenceInCurrency_CheckedChanged(sender As Object, e As EventArgs) Handles chkAllowDifferenceInCurrency.CheckedChanged
        bAnythingChanged = True
    End Sub
    ''' <summary>
    ''' Lets the caller decide, after the dialog hides, whether the options need saving.
    ''' </summary>
    Public Function AnythingChanged() As Boolean
        AnythingChanged = bAnythingChanged
    End Function

    Private Sub chkISOSplitOCR_CheckedChanged(sender As Object, e As EventArgs) Handles chkISOSplitOCR.CheckedChanged
        bAnythingChanged = True
    End Sub

    Private Sub chkISOSplitOCRWithCredits_CheckedChanged(sender As Object, e As EventArgs) Handles chkISOSplitOCRWithCredits.CheckedChanged
        bAnythingChanged = True
    End Sub

    Private Sub chkISOSRedoFreetextToStruct_CheckedChanged(sender As Object, e As EventArgs) Handles chkISOSRedoFreetextToStruct.CheckedChanged
        bAnythingChanged = True
    End Sub

    Private Sub chkISODoNotGroup_CheckedChanged(sender As Object, e As EventArgs) Handles chkISODoNotGroup.CheckedChanged
        bAnythingChanged = True
    End Sub

    Private Sub chkRemoveBICInSEPA_CheckedChanged(sender As Object, e As EventArgs) Handles chkISORemoveBICInSEPA.CheckedChanged
        bAnythingChanged = True
    End Sub

    Private Sub chkUseTransferCurrency_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseTransferCurrency.CheckedChanged
        bAnythingChanged = True
    End Sub

    Private Sub chkAdjustOverduDates_CheckedChanged(sender As Object, e As EventArgs) Handles chkAdjustOverdueDates.CheckedChanged
        bAnythingChanged = True
    End Sub
End Class
