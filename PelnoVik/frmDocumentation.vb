''' <summary>
''' Gathers a header and a body text for five sections (start, profiles, clients, matching, end) and
''' reports whether the user confirmed them. Continue blanks placeholder texts, sets bContinue to
''' True and hides the form, while Cancel sets it to False and hides it. The caller reads bContinue
''' and the text boxes after the form is hidden.
''' </summary>
Friend Class frmDocumentation
	Inherits System.Windows.Forms.Form
	
	' This dialogform is used to allow the user to write custom documentation texts
	
	Public bContinue As Boolean
	
	Private Sub cmdContinue_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdContinue.Click
		' A text counts as a placeholder only when its first character is "<" and its last is ">",
		' so "<Header>" is cleared while "<a> b", "" and a lone "<" are kept.
		If Microsoft.VisualBasic.Left(txtStartHeader.Text, 1) = "<" And Microsoft.VisualBasic.Right(txtStartHeader.Text, 1) = ">" Then
			txtStartHeader.Text = ""
		End If
		If Microsoft.VisualBasic.Left(txtStartBody.Text, 1) = "<" And Microsoft.VisualBasic.Right(txtStartBody.Text, 1) = ">" Then
			txtStartBody.Text = ""
		End If

		If Microsoft.VisualBasic.Left(txtProfilesHeader.Text, 1) = "<" And Microsoft.VisualBasic.Right(txtProfilesHeader.Text, 1) = ">" Then
			txtProfilesHeader.Text = ""
		End If
		If Microsoft.VisualBasic.Left(txtProfilesBody.Text, 1) = "<" And Microsoft.VisualBasic.Right(txtProfilesBody.Text, 1) = ">" Then
			txtProfilesBody.Text = ""
		End If

		If Microsoft.VisualBasic.Left(txtClientsHeader.Text, 1) = "<" And Microsoft.VisualBasic.Right(txtClientsHeader.Text, 1) = ">" Then
			txtClientsHeader.Text = ""
		End If
		If Microsoft.VisualBasic.Left(txtClientsBody.Text, 1) = "<" And Microsoft.VisualBasic.Right(txtClientsBody.Text, 1) = ">" Then
			txtClientsBody.Text = ""
		End If

		If Microsoft.VisualBasic.Left(txtMatchingHeader.Text, 1) = "<" And Microsoft.VisualBasic.Right(txtMatchingHeader.Text, 1) = ">" Then
			txtMatchingHeader.Text = ""
		End If
		If Microsoft.VisualBasic.Left(txtMatchingBody.Text, 1) = "<" And Microsoft.VisualBasic.Right(txtMatchingBody.Text, 1) = ">" Then
			txtMatchingBody.Text = ""
		End If

		If Microsoft.VisualBasic.Left(txtEndHeader.Text, 1) = "<" And Microsoft.VisualBasic.Right(txtEndHeader.Text, 1) = ">" Then
			txtEndHeader.Text = ""
		End If
		If Microsoft.VisualBasic.Left(txtEndBody.Text, 1) = "<" And Microsoft.VisualBasic.Right(txtEndBody.Text, 1) = ">" Then
			txtEndBody.Text = ""
		End If

		' The caller reads this flag to decide whether to use the texts.
		bContinue = True

		' Hiding rather than closing keeps the text box values readable.
		Me.Hide()
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		' Cancel leaves every text as it is, placeholders included.
		bContinue = False
		Me.Hide()
	End Sub
	
    Public Sub frmDocumentation_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        vb_Utils.FormSelectAllTextboxs(Me)
    End Sub
End Class
