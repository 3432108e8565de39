' Wizard step that lists formats and profiles, preselects the ones matching the profile's file
' setups, and passes navigation to WizardMove: 1 for next, -1 for back, -99 for cancel.
' FillListbox fills the list from LoadFormatsAndProfiles and switches between normal and special
' formats using the button caption. Text in txtFlere is kept as a suffix after an asterisk on the
' selected list text.
Option Strict Off
Option Explicit On
Friend Class frmWiz5_FormatToBank
	Inherits System.Windows.Forms.Form
	
	Dim listitem As _MyListBoxItem
	
	Private Sub cmdFlere_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFlere.Click
		txtFlere.Visible = True
		If InStr(lstFormats.Text, "*") > 0 Then
			' Toggles the suffix: "ABC *x" becomes "ABC". Without an asterisk, " *" and the
			' trimmed txtFlere text are appended.
			lstFormats.Text = RTrim(Microsoft.VisualBasic.Left(lstFormats.Text, InStr(lstFormats.Text, "*") - 1))
		Else
			lstFormats.Text = lstFormats.Text & " *" & Trim(txtFlere.Text)
			lstFormats.Refresh()
		End If
	End Sub
	
	Private Sub frmWiz5_FormatToBank_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		Dim aControl As System.Windows.Forms.Control
		
		FormvbStyle(Me, "dollar.jpg", 0, 110)
		
		For Each aControl In Me.Controls
			If TypeName(aControl) = "PictureBox" Then
				' The picture box at 0,0 becomes the heading's parent, so the transparent
				' background shows the picture rather than the form.
				If aControl.Left = 0 And aControl.Top = 0 Then
					lblHeading.Location = New System.Drawing.Point(180, 18)
					lblHeading.BackColor = System.Drawing.Color.Transparent
					lblHeading.Parent = aControl
				End If
			End If
		Next aControl
	End Sub
	
	Private Sub CmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdHelp.Click
		
	End Sub
	
	Private Sub frmWiz5_FormatToBank_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Dim Cancel As Boolean = eventArgs.Cancel
		Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
		
		' Only a user close of a visible form runs the cancel path. Cancel is written back
		' unchanged, so the close still goes ahead.
		If UnloadMode = System.Windows.Forms.CloseReason.UserClosing And Me.Visible Then
			cmdCancel_Click(CmdCancel, New System.EventArgs())
		End If
		eventArgs.Cancel = Cancel
	End Sub
	
	Private Sub txtFlere_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFlere.TextChanged
		If InStr(lstFormats.Text, "*") > 0 Then
			' Replaces an existing suffix rather than adding a second asterisk.
			lstFormats.Text = RTrim(Microsoft.VisualBasic.Left(lstFormats.Text, InStr(lstFormats.Text, "*") - 1)) & " *" & Trim(txtFlere.Text)
		Else
			lstFormats.Text = lstFormats.Text & " *" & Trim(txtFlere.Text)
		End If
	End Sub
	
	Private Sub CmdBack_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdBack.Click
		Dim bytReturn As Short
		Me.Hide()
		bytReturn = -1
		WizardMove(bytReturn)
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
		Dim bytReturn As Short
		Me.Hide()
		bytReturn = -99
		WizardMove(bytReturn)
	End Sub
	
	Private Sub CmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdNext.Click
		Dim bytReturn As Short
		Me.Hide()
		bytReturn = 1
		WizardMove(bytReturn)
	End Sub
	
	Private Sub cmdSpecialFormats_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSpecialFormats.Click
		' The caption holds text 60124 only while special formats are shown, so this click goes
		' back to normal formats. FillListbox then sets the new caption.
		If cmdSpecialFormats.Text = LRS(60124, Nothing, Nothing, Nothing) Then
			' Special formats : vis alle formater i lista og endre teksten på knappen til Normale formater
			FillListbox(False)
		Else
			FillListbox(True)
		End If
		lstFormats.Focus()
	End Sub
	
	Public Sub FillListbox(ByRef bSpecialFormats As Boolean)
		Dim aTestArray(,) As Object
		Dim i, itemp As Short
		aTestArray = LoadFormatsAndProfiles(False, bSpecialFormats, False)
		
		lstFormats.Items.Clear()
		
		For i = 0 To UBound(aTestArray, 2)
			
			listitem = New _MyListBoxItem("", 0)
			
			' Pads the name with 100 spaces before Str of column 1, pushing the number past the
			' visible width.
			listitem.ItemString = aTestArray(0, i) + Space(100) + Str(aTestArray(1, i))
			
			lstFormats.Items.Add(listitem)
			
			oFilesetup = oProfile.FileSetups.Item(oProfile.FileSetups.Setup_GotoInitReturn)
			' Walks every file setup until Setup_GoToNextReturn returns -1. When column 11 equals
			' a setup's Enum_ID, the item just added is selected and gets that FileSetup_ID.
			' Items(i) is that item because one item is added per row.
			While True
				'Test if this is the last client visited.
				If aTestArray(11, i) = oFilesetup.Enum_ID Then
					lstFormats.SetSelected(lstFormats.Items.Count - 1, True)
					lstFormats.Items(i).itemdata = oFilesetup.FileSetup_ID
				End If
				
				itemp = oProfile.FileSetups.Setup_GoToNextReturn(Nothing)
				
				If itemp = -1 Then Exit While
				oFilesetup = oProfile.FileSetups.Item(itemp)
			End While
			' Resets the setup cursor for the next row.
			oFilesetup = oProfile.FileSetups.Item(oProfile.FileSetups.Setup_GotoInitReturn)
		Next i
		If bSpecialFormats Then
			cmdSpecialFormats.Text = LRS(60124, Nothing, Nothing, Nothing) '"Normale formater"
		Else
			cmdSpecialFormats.Text = LRS(60123, Nothing, Nothing, Nothing) '"Spesialformater"
		End If
		
	End Sub
End Class
