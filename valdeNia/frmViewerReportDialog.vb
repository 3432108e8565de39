Option Compare Text
Friend Class frmViewerReportDialog
	Inherits System.Windows.Forms.Form
	Private nLastItem As Integer

	Private Sub thisForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
		
		' The line is redrawn on every Paint, so it comes back after the form is covered or
		' resized; it runs from x 172 to 700 at y 271.
		e.Graphics.DrawLine(System.Drawing.Pens.Orange, 172, 271, 700, 271)
		
	End Sub
	
	Private Sub frmViewerReportDialog_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
                vb_Utils.FormvbStyle(Me, "dollar.jpg", 400, 110)
                vb_Utils.FormLRSCaptions(Me)
	End Sub

	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		' Closing gives the result Cancel, so callers must test for OK.
		Me.DialogResult = Windows.Forms.DialogResult.None
		Me.Close()
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		
		' Hiding rather than closing keeps the form and its control values for the caller to read
		' after the OK result.
		Me.DialogResult = Windows.Forms.DialogResult.OK
		Me.Hide()
		
	End Sub
	
	Private Sub cmdFileOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpen.Click
		
		Dim sString As String
		Dim sExt As String
		
		' The current name is kept so it can go back onto a chosen folder: "C:\Reports\out.pdf"
		' gives "\out.pdf" (Mid starts at the last backslash), a bare "out.pdf" becomes
		' "\out.pdf", and text without a dot keeps nothing.
		If InStr(txtFilename.Text, "\") > 0 And InStr(txtFilename.Text, ".") > 0 Then
			sExt = Mid(txtFilename.Text, InStrRev(txtFilename.Text, "\"))
		ElseIf InStr(txtFilename.Text, ".") > 0 Then 
			sExt = "\" & txtFilename.Text
		Else
			sExt = ""
		End If
		sString = BrowseForFilesOrFolders(txtFilename.Text, Me, LRS(60010), True)
		' An empty result from the browser leaves the text box unchanged.
		If Len(sString) > 0 Then
			If InStr(sString, ".") = 0 OrElse System.IO.Directory.Exists(sString) Then
				' The first character is kept apart, so the leading "\\" of a network path
				' survives while doubled separators after it collapse: "C:\Reports\" plus
				' "\out.pdf" becomes "C:\Reports\out.pdf".
				txtFilename.Text = Microsoft.VisualBasic.Left(sString, 1) & Replace(Mid(sString & sExt, 2), "\\", "\")
			Else
				txtFilename.Text = sString
			End If
		End If
		
		
	End Sub
	
	Private Sub chkExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkExport.Click
		
		ShowExportControls(chkExport.Checked)
		
	End Sub
	''' <summary>
	''' Public, so a caller can set the export layout before showing the dialog.
	''' </summary>
	Public Sub ShowExportControls(ByVal bOn As Boolean)
		
		If bOn Then
			optHTML.Visible = True
			optPDF.Visible = True
			optRTF.Visible = True
			optTIFF.Visible = True
			optTXT.Visible = True
			optXLS.Visible = True
			lblFilename.Visible = True
			txtFilename.Visible = True
			cmdFileOpen.Visible = True
			
			' When no format is chosen, PDF is picked so that exactly one format is set.
			If Not optHTML.Checked And Not optPDF.Checked And Not optRTF.Checked And Not optTIFF.Checked And Not optTXT.Checked And Not optXLS.Checked Then
				optPDF.Checked = True
			End If
			
		Else
			optHTML.Visible = False
			optPDF.Visible = False
			optRTF.Visible = False
			optTIFF.Visible = False
			optTXT.Visible = False
			optXLS.Visible = False
			lblFilename.Visible = False
			txtFilename.Visible = False
			cmdFileOpen.Visible = False
			
		End If
		
	End Sub
	
	Private Sub chkeMail_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkeMail.CheckedChanged
		
		If chkeMail.Checked Then
			lbleMail.Visible = True
			txteMail.Visible = True
		Else
			lbleMail.Visible = False
			txteMail.Visible = False
		End If
		
	End Sub
	
	Private Sub chkExport_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkExport.CheckedChanged
		
		' Only ShowExportControls changes the file name label and the browse button, so this
		' handler leaves them as they are.
		If chkExport.Checked Then
			optHTML.Visible = True
			optPDF.Visible = True
			optRTF.Visible = True
			optTIFF.Visible = True
			optTXT.Visible = True
			optXLS.Visible = True
			txtFilename.Visible = True
			
		Else
			optHTML.Visible = False
			optPDF.Visible = False
			optRTF.Visible = False
			optTIFF.Visible = False
			optTXT.Visible = False
			optXLS.Visible = False
			txtFilename.Visible = False
		End If
		
	End Sub
End Class
