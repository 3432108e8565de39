' Edits the structured-invoice search texts and position counts, tracking whether any of the four
' text boxes changed. Cancel checks that flag before discarding edits, while OK hides the form and
' copies the values into oFilesetup.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class frmStructuredInvoice
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Set by each TextChanged handler below, and cleared on load and on a confirmed cancel.
    ''' </summary>
    Dim bAnythingChanged As Boolean
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
        If bAnythingChanged Then
            ' Answering No leaves the form open with the edits and the flag intact.
            If MsgBox(LRS(60011), MsgBoxStyle.YesNo + MsgBoxStyle.Question, "PelnoVik") = MsgBoxResult.Yes Then
                bAnythingChanged = False
                Me.Hide()
            Else
                'Do nothing
            End If
        Else
            bAnythingChanged = False
            Me.Hide()
        End If
    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOK.Click
        Me.Hide()
        SaveStructuredInvoice()
    End Sub
    Public Sub frmStructuredInvoice_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim oControl As System.Windows.Forms.Control

        FormvbStyle(Me, "dollar.jpg", 0, 110)
        FormLRSCaptions(Me)
        For Each oControl In Me.Controls
            If TypeName(oControl) = "PictureBox" Then
                ' A picture box at the form's top-left corner becomes the heading's parent, and
                ' the transparent background lets its image show behind the heading at (180, 18).
                If oControl.Left = 0 And oControl.Top = 0 Then
                    ' Heading with background companylogo
                    Me.lblHeading.Location = New System.Drawing.Point(180, 18)
                    lblHeading.BackColor = System.Drawing.Color.Transparent
                    Me.lblHeading.Parent = oControl
                End If
            End If
        Next
        FormSelectAllTextboxs(Me)
        ' Reset last so TextChanged events raised while the form is set up do not count as user
        ' edits.
        bAnythingChanged = False
    End Sub
    Private Sub txtSearchtext_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSearchText.TextChanged
        bAnythingChanged = True
    End Sub
    Private Sub txtNoOfPos_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtNoOfPos.TextChanged
        bAnythingChanged = True
    End Sub
    Private Sub txtSearchtextNegative_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSearchTextNegative.TextChanged
        bAnythingChanged = True
    End Sub
    Private Sub txtNoOfPosNegative_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtNoOfPosNegative.TextChanged
        bAnythingChanged = True
    End Sub

    Public Sub SaveStructuredInvoice()

        oFilesetup.StructText = Me.txtSearchText.Text
        ' Val reads only the leading number, so "12ab" gives 12 and empty or non-numeric text
        ' gives 0; CShort then rounds fractions and throws outside -32768 to 32767.
        oFilesetup.StructInvoicePos = CShort(Val(Me.txtNoOfPos.Text))
        oFilesetup.StructTextNegative = Me.txtSearchTextNegative.Text
        oFilesetup.StructInvoicePosNegative = CShort(Val(Me.txtNoOfPosNegative.Text))

    End Sub
End Class
