' Collects further contract correction details in a dialog. On load it applies shared styling and
' captions, and every paint draws two orange separator lines. As focus enters each field, that
' field's Tag is copied into the message label and formatted. The Tag's first character picks an
' error or a warning icon and is then stripped. OK just closes the form.
Option Compare Text
Option Strict Off
Option Explicit On
#If Not GERMAN Then
#End If
Friend Class frmCorrectOther
#If Not GERMAN Then
    Inherits System.Windows.Forms.Form
#End If
	
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' Closing a form shown modally keeps it, and its entered values.
        Me.Close()
	End Sub
	
	
	Private Sub thisForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
		' Drawn in Paint rather than once, so the lines reappear after every repaint. Each spans x
		' 9 to 702, at y 132 and y 207.
		e.Graphics.DrawLine(Pens.Orange, 9, 132, 702, 132)
		e.Graphics.DrawLine(Pens.Orange, 9, 207, 702, 207)
	End Sub
	
	
	Private Sub frmCorrectOther_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Shared styling and captions are applied once, before the form first shows.
        FormvbStyle(Me, "", 400, 110)
        FormLRSCaptions(Me)

    End Sub
	
	Private Sub txtDate_Contract_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDate_Contract.Enter
		
		' Every Enter handler follows this order: the Tag goes into the label first, because
		' PrepareErrorMessage reads its prefix from the label and then removes it.
		lblErrMessage.Text = Me.txtDate_Contract.Tag
		PrepareErrorMessage()
		Call SelectAllText()
	End Sub
	
	Private Sub txtERA_DealMadeWith_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtERA_DealMadeWith.Enter
		
		lblErrMessage.Text = Me.txtERA_DealMadeWith.Tag
		PrepareErrorMessage()
		Call SelectAllText()
	End Sub
	
	Private Sub txtERA_ExchangeRateAgreed_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtERA_ExchangeRateAgreed.Enter
		
		lblErrMessage.Text = Me.txtERA_ExchangeRateAgreed.Tag
		PrepareErrorMessage()
		Call SelectAllText()
	End Sub
	
	Private Sub txtERA_ContractRef_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtERA_ContractRef.Enter
		
		lblErrMessage.Text = Me.txtERA_ContractRef.Tag
		PrepareErrorMessage()
		Call SelectAllText()
	End Sub
	
	Private Sub cmbStatebank_Code_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbStateBank_Code.Enter
		
		lblErrMessage.Text = Me.cmbStateBank_Code.Tag
		PrepareErrorMessage()
	End Sub
	
	Private Sub txtStateBank_Text_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtStateBank_Text.Enter
		
		lblErrMessage.Text = Me.txtStateBank_Text.Tag
		PrepareErrorMessage()
		Call SelectAllText()
	End Sub
	
	Private Sub chkUrgent_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkUrgent.Enter
		
		lblErrMessage.Text = Me.chkUrgent.Tag
		PrepareErrorMessage()
	End Sub
	
	Private Sub txtE_CountryCode_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtE_Countrycode.Enter
		
		lblErrMessage.Text = Me.txtE_Countrycode.Tag
		PrepareErrorMessage()
		Call SelectAllText()
	End Sub
	
	''' <summary>
	''' Given the Tag text "WCheck the date", the exclamation image shows, the error image hides,
	''' and the label reads "Check the date" in red.
	''' </summary>
	Private Function PrepareErrorMessage()
		' Option Compare Text makes this test case-insensitive, so "e" also counts as an error.
		If Microsoft.VisualBasic.Left(lblErrMessage.Text, 1) = "E" Then
			
			Me.Image2.Item(9).Visible = True
			Me.imgExclamation.Item(9).Visible = False
			Me.lblErrMessage.ForeColor = System.Drawing.Color.Red
			
		ElseIf Microsoft.VisualBasic.Left(lblErrMessage.Text, 1) = "W" Then 
			
			Me.Image2.Item(9).Visible = False
			Me.imgExclamation.Item(9).Visible = True
			Me.lblErrMessage.ForeColor = System.Drawing.Color.Red
			
		End If
		
		' The first character is dropped even when it is neither "E" nor "W". In that case the
		' images and colour keep their previous state, and an empty Tag leaves an empty label.
		lblErrMessage.Text = Mid(lblErrMessage.Text, 2)
		
	End Function

End Class
#If Not GERMAN Then
#End If
