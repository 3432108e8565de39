' Lets the user pick a text for the receiver: one of two fixed phrases or trimmed free text. OK or
' Cancel stores the choice and closes the form, and the caller then reads it through
' DialogResultInForm, which gives an empty string after Cancel.
Option Strict Off
Option Explicit On

Public Class frmTextToReeiver
	Inherits System.Windows.Forms.Form
	
	Dim sReturnText As String							' Returnvariabel
	
	Private Sub thisForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
		' Redraws an orange separator line across the form at y 130 on every paint.
		e.Graphics.DrawLine(Pens.Orange, 9, 130, 450, 130)
	End Sub
	
	Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
		sReturnText = ""
		' Closing a form shown modally keeps it, so the caller can still read DialogResultInForm
		' afterwards.
		Me.Close()
	End Sub
	
	Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
		If optSalary.Checked Then
			sReturnText = "Salary Payment"
		ElseIf optTravel.Checked Then
			sReturnText = "Travel Expenses"
		Else
			' Reached when neither fixed option is checked, whether or not the free-text option
			' is.
			sReturnText = Trim(txtFreetext.Text)
		End If
		Me.Close()
	End Sub
	
	Public Function DialogResultInForm() As String
		DialogResultInForm = sReturnText
	End Function
	
	Private Sub optSalary_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optSalary.CheckedChanged
		txtFreetext.Enabled = False
	End Sub
	
	Private Sub optTravel_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optTravel.CheckedChanged
		txtFreetext.Enabled = False
	End Sub
	
	Private Sub optFreetext_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optFreetext.CheckedChanged
		txtFreetext.Enabled = True
		txtFreetext.Select()
	End Sub
End Class
