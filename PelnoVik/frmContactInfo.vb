' Displays a form whose only button, OK, closes it, and which passes itself to FormvbStyle when it
' loads.
Option Strict Off
Option Explicit On
Friend Class frmContactInfo
	Inherits System.Windows.Forms.Form
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Me.Close()
	End Sub
	
	
    Private Sub frmContactInfo_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        FormvbStyle(Me, "", 0, 110)
    End Sub
End Class
