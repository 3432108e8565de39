' Dialog that stores the trimmed text box entry into oFilesetup.TreatSpecial only when OK is
' clicked; Cancel discards nothing, just hides.
Option Strict Off
Option Explicit On

Friend Class frmSpecial
    Inherits System.Windows.Forms.Form
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		
		
        ' Hiding rather than closing keeps the form instance and its typed text for the next
        ' showing.
        Me.Hide()
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		
		SaveSpecial()
		
		Me.Hide()
	End Sub
	
    Private Sub frmSpecial_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        FormvbStyle(Me, "", 0, 110)
    End Sub

    Public Sub SaveSpecial()
        oFilesetup.TreatSpecial = Trim(txtSpecial.Text)
    End Sub
End Class
