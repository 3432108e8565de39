''' <summary>
''' A small dialog form that hides itself when OK or Cancel is clicked and stores which button was
''' pressed in a public flag for the caller to read.
''' </summary>
Friend Class frmLicenseCode
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Starts out False, so closing the form any other way reads as a cancel; a reused instance
    ''' keeps whatever value it had last.
    ''' </summary>
    Public bRetValue As Boolean
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' The form is hidden rather than closed, so the instance and its flag stay available to
        ' the caller afterwards.
        Me.Hide()
        bRetValue = True
    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Hide()
        bRetValue = False
    End Sub

    Private Sub frmLicenseCode_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        '100408
        FormvbStyle(Me, "", 0, 110)
    End Sub
End Class
