' Dialog for six custom text values: OK copies each text box into its matching property on the
' shared oProfile object and hides the form, while Cancel hides it without copying anything.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Friend Class frmCustomized
	Inherits System.Windows.Forms.Form
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		' Hide keeps the form instance alive, so any edits typed into the boxes stay there even
		' though none reach oProfile.
		Me.Hide()
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		oProfile.Custom1Text = txtCustom1.Text
		oProfile.Custom2Text = txtCustom2.Text
		oProfile.Custom3Text = txtCustom3.Text
		oProfile.Custom4Text = txtCustom4.Text
		oProfile.InvoiceDescText = txtInvoiceDescription.Text
		oProfile.GeneralNoteText = txtGeneralNote.Text
		
		Me.Hide()
		
	End Sub
	
	Private Sub frmCustomized_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		' Style and captions are applied once, when the form first loads.
		FormvbStyle(Me, "", 0, 110)
		
		FormLRSCaptions(Me)
		
	End Sub
End Class
