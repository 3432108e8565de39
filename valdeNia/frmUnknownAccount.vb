' Builds an output filename by putting the entered client number into a template held in a hidden
' text box, where a run of § characters marks the slot. CreateFilename runs on Enter in the client
' number box, or on OK while no filename exists; a later OK hides the form.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class frmUnknownAccount
	Inherits System.Windows.Forms.Form

    Dim oProfile As Profile

	Private Sub cmdOK_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdOK.Click
		' An empty output filename means none has been built yet, so OK builds it instead of
		' closing the form.
		If txtFileNameOut1.Text = "" Then
			Dim bResult As Boolean = CreateFilename()
		Else
			Me.Hide()
		End If
	End Sub
	Public Function SendProfile(ByRef op As Profile) As Boolean
		oProfile = op
		SendProfile = True
	End Function


	Private Sub frmUnknownAccount_Load(eventSender As System.Object, eventArgs As System.EventArgs) Handles MyBase.Load
		lblClientNo.Text = LRS(20004, Nothing, Nothing, Nothing) '"ClientNo:"
		lblAccountNo.Text = LRS(20005, Nothing, Nothing, Nothing) '"AccountNo:"
		lblFormatOut.Text = LRS(20006, Nothing, Nothing, Nothing) '"FormatOut:"
		lblFilenameOut1.Text = LRS(20007, Nothing, Nothing, Nothing) '"Filename:"
		Me.Text = LRS(20008, Nothing, Nothing, Nothing) '"New Account"
		cmdCancel.Text = LRS(55001, Nothing, Nothing, Nothing)
		cmdOK.Text = LRS(55002, Nothing, Nothing, Nothing)
	End Sub

	Private Sub txtClientNo_KeyDown(eventSender As System.Object, eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtClientNo.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		Dim l As Boolean
		If KeyCode = System.Windows.Forms.Keys.Enter Then
			l = CreateFilename()

		End If
	End Sub
	Function CreateFilename()

		Dim sTmp As String
		Dim lStartPos As Short
		Dim sNewFilename As String
		Dim lCounter As Short
		Dim i As Short

		sTmp = txtFilename1Hidden.Text

		lStartPos = InStr(sTmp, "§")

		lCounter = 1
		' lCounter starts at 1 for the § that InStr found and grows for each § directly after it.
		Do While True
			If Mid(sTmp, lStartPos + lCounter, 1) = "§" Then
				lCounter = lCounter + 1
			Else
				Exit Do
			End If
		Loop

		'Test that correct no of § exists
		If Len(txtClientNo.Text) = lCounter Then
			' Example: template "AB§§§.txt" and client "123" give lStartPos 3 and lCounter 3, so
			' "AB" plus "123" plus the last 4 characters ".txt" make "AB123.txt".
			sNewFilename = VB.Left(sTmp, lStartPos - 1)
			sNewFilename = sNewFilename & txtClientNo.Text
			sNewFilename = sNewFilename & VB.Right(sTmp, Len(sTmp) - lStartPos - lCounter + 1)
			txtFileNameOut1.Text = sNewFilename
			txtFileNameOut1.Visible = True
			txtFormatOut.Visible = True
		Else
			' A client number whose length differs from the § run is rejected, and the output
			' boxes are hidden.
			i = MsgBox(LRS(20002, Nothing, Nothing, Nothing), MsgBoxStyle.OkOnly, LRS(20003, Nothing, Nothing, Nothing))
			txtFileNameOut1.Visible = False
			txtFormatOut.Visible = False
		End If
	End Function
End Class
