' Dialog for two test settings on the shared oProfile object: whether temporary code runs, and a
' numeric debug code. OK hides the form and copies both inputs into oProfile, while Cancel only
' hides it and leaves oProfile unchanged.
Option Strict Off
Option Explicit On
Friend Class frmTestCompany
    Inherits System.Windows.Forms.Form
    '--------------------------------------------------------------------------------
    '    Component : frmTestCompany
    '    Project   : BabelSetup
    '
    '    Description: Handle enter of Debugcode fields in TestCompany
    '--------------------------------------------------------------------------------

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
        Me.Hide()
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        Me.Hide()
        oProfile.RunTempCode = chkRunTempCode.CheckState
        ' Val reads the leading number, so an empty box stores 0.
        oProfile.DebugCode = Val(txtDebugCode.Text)

    End Sub

    Private Sub frmTestCompany_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Call FormvbStyle(Me, "dollar.jpg", 0, 60)
        Call FormLRSCaptions(Me)
        Call FormSelectAllTextboxs(Me)

    End Sub

    Private Sub txtDebugCode_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDebugCode.TextChanged

        ' Any non-numeric entry clears the whole box, so OK only ever reads an empty or numeric
        ' value.
        If Not IsNumeric(Me.txtDebugCode.Text) Then
            Me.txtDebugCode.Text = ""
        End If

    End Sub
End Class
