Friend Class frmWiz13_FilenameToAccount
	Inherits System.Windows.Forms.Form
	
	Private Sub frmWiz13_FilenameToAccount_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim oControl As System.Windows.Forms.Control

        FormvbStyle(Me, "dollar.jpg", 550, 110)
        ' Alle settes til Transparent for at ikke hvit ramme skal dekkes av jpg
        For Each oControl In Me.Controls
            If TypeName(oControl) = "PictureBox" Then
                ' Only the picture box at 0,0 gets the heading. After reparenting, 180,18 is
                ' relative to that box, and the transparent background shows its image.
                If oControl.Left = 0 And oControl.Top = 0 Then
                    Me.lblHeading.Location = New System.Drawing.Point(180, 18)
                    Me.lblHeading.BackColor = Color.Transparent

                    Me.lblHeading.Parent = oControl
                End If
            End If
        Next oControl

    End Sub
	
	Private Sub CmdBack_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdBack.Click
		
		Me.Hide()
		WizardMove(-1)
		
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
		
		' Exit
        Me.Hide()
        WizardMove(-99)
		
	End Sub
	
	Private Sub cmdFileOpen1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpen1.Click
		
		Dim sPath As String
		Dim sDefFilename As String
		
		' Mid from the last backslash keeps that backslash, so "C:\exp\ret.txt" gives "\ret.txt"
		' to reattach after browsing.
		If InStr(txtFilename1.Text, "\") > 0 And InStr(txtFilename1.Text, ".") > 0 Then
			sDefFilename = Mid(txtFilename1.Text, InStrRev(txtFilename1.Text, "\"))
		ElseIf InStr(txtFilename1.Text, ".") > 0 Then 
			' A bare name like "ret.txt" gets a leading backslash so it can join onto a folder.
			sDefFilename = "\" & txtFilename1.Text
		Else
			sDefFilename = ""
		End If
        sPath = BrowseForFilesOrFolders(txtFilename1.Text, Me, LRS(60010), True)

		If Len(sPath) > 0 Then 
			' A result with no ".", or an existing folder, is taken as a folder, and the old name
			' is appended to it.
			' Replace folds the doubled backslash that appears when the folder ends in "\".
			txtFilename1.Text = FolderPickToFilename(sPath, sDefFilename)
		End If
		
	End Sub
	
	Private Sub cmdFileOpen2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpen2.Click
		
		Dim sPath As String
		Dim sDefFilename As String
		
		If InStr(txtFilename2.Text, "\") > 0 And InStr(txtFilename2.Text, ".") > 0 Then
			sDefFilename = Mid(txtFilename2.Text, InStrRev(txtFilename2.Text, "\"))
		ElseIf InStr(txtFilename2.Text, ".") > 0 Then 
			sDefFilename = "\" & txtFilename2.Text
		Else
			sDefFilename = ""
		End If
        sPath = BrowseForFilesOrFolders(txtFilename2.Text, Me, LRS(60010), True)

		If Len(sPath) > 0 Then 
			txtFilename2.Text = FolderPickToFilename(sPath, sDefFilename)
		End If
		
	End Sub
	
	Private Sub cmdFileOpen3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpen3.Click
		
		Dim sPath As String
		Dim sDefFilename As String
		
		If InStr(txtFilename3.Text, "\") > 0 And InStr(txtFilename3.Text, ".") > 0 Then
			sDefFilename = Mid(txtFilename3.Text, InStrRev(txtFilename3.Text, "\"))
		ElseIf InStr(txtFilename3.Text, ".") > 0 Then 
			sDefFilename = "\" & txtFilename3.Text
		Else
			sDefFilename = ""
		End If
        sPath = BrowseForFilesOrFolders(txtFilename3.Text, Me, LRS(60010), True)

		If Len(sPath) > 0 Then 
			txtFilename3.Text = FolderPickToFilename(sPath, sDefFilename)
		End If
		
	End Sub
	
	Private Sub CmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdHelp.Click
		
	End Sub
	
	Private Sub CmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdNext.Click
		
		Dim [Continue] As Boolean
		
		[Continue] = True
		
		' All three pattern checks run, so one click can show several messages before any path is
		' checked.
		If InStr(txtFilename1.Text, "*") > 0 Or InStr(txtFilename2.Text, "*") > 0 Or InStr(txtFilename3.Text, "*") > 0 Then
			' "Ulovlfig bruk av '*'. " & vbLf & vbLf & "Bruk '§'for å erstatte denne delen av filnavnet bankens filnavn. "
			MsgBox(LRS(60139), MsgBoxStyle.Exclamation)
			[Continue] = False
		End If
		' And binds tighter than Or, so a field is rejected only when it holds both § and £.
		' Either sign alone passes this check.
		If InStr(txtFilename1.Text, "§") > 0 And InStr(txtFilename1.Text, "£") > 0 Or InStr(txtFilename2.Text, "§") > 0 And InStr(txtFilename2.Text, "£") > 0 Or InStr(txtFilename3.Text, "§") > 0 And InStr(txtFilename3.Text, "£") > 0 Then
			' "Februar XP har ikke støtte for å slå sammen returfiler enda. Kun ett type filer kan hentes inn for hver importpakke. ", vbExclamation
			MsgBox(LRS(60140), MsgBoxStyle.Exclamation)
			[Continue] = False
		End If
		' New Format - GL.
		If (Len(txtFilename1.Text) - Len(Replace(txtFilename1.Text, "£", "")) > 1) Or (Len(txtFilename2.Text) - Len(Replace(txtFilename2.Text, "£", "")) > 1) Or (Len(txtFilename3.Text) - Len(Replace(txtFilename3.Text, "£", "")) > 1) Then
			' "Det kan maksimalt være en aksjekode i filnavnene."
			' "Bruk £ to ganger for å erstatte aksjekode i filnavnet. "
			MsgBox(LRS(60141), MsgBoxStyle.Exclamation)
			' The drop in length after removing £ counts the £ signs: "x££y" gives 4 - 2 = 2, so
			' more than one £ in any field fails.
			[Continue] = False
		End If
		
		' Testing [Continue] first means only the first failing field shows its message and gets
		' focus. Empty or blank fields are skipped.
		If [Continue] And Len(Trim(txtFilename1.Text)) > 0 Then
			' A drive path, a "\\" share or "//" counts as a path. Otherwise only a connection
			' string is allowed. Field 1 also accepts "DB=", but fields 2 and 3 do not.
			If InStr(txtFilename1.Text, ":\") = 0 And InStr(txtFilename1.Text, "\\") = 0 And InStr(txtFilename1.Text, "//") = 0 Then 'Must contain path!
				If InStr(txtFilename1.Text, "Provider") = 0 And InStr(txtFilename1.Text, "DSN=") = 0 And InStr(txtFilename1.Text, "DB=") = 0 Then
					' "Ulovlig bruk av '" & LRS(60020) & ":'. " & Kan bare benyttes for DB."
					MsgBox(LRS(60193) & " " & txtFilename1.Text, MsgBoxStyle.Exclamation)
					[Continue] = False
					txtFilename1.Focus()
				End If
			End If
		End If
		If [Continue] And Len(Trim(txtFilename2.Text)) > 0 Then
			If InStr(txtFilename2.Text, ":\") = 0 And InStr(txtFilename2.Text, "\\") = 0 And InStr(txtFilename2.Text, "//") = 0 Then
				'Must contain path!
				If InStr(txtFilename2.Text, "Provider") = 0 And InStr(txtFilename2.Text, "DSN=") = 0 Then
					' "Ulovlig bruk av '" & LRS(60020) & ":'. " & Kan bare benyttes for DB."
					MsgBox(LRS(60193) & " " & txtFilename2.Text, MsgBoxStyle.Exclamation)
					[Continue] = False
					txtFilename2.Focus()
				End If
			End If
		End If
		If [Continue] And Len(Trim(txtFilename3.Text)) > 0 Then
			If InStr(txtFilename3.Text, ":\") = 0 And InStr(txtFilename3.Text, "\\") = 0 And InStr(txtFilename3.Text, "//") = 0 Then
				'Must contain path!
				If InStr(txtFilename3.Text, "Provider") = 0 And InStr(txtFilename3.Text, "DSN=") = 0 Then
					' "Ulovlig bruk av '" & LRS(60020) & ":'. " & Kan bare benyttes for DB."
					MsgBox(LRS(60193) & " " & txtFilename3.Text, MsgBoxStyle.Exclamation)
					[Continue] = False
					txtFilename3.Focus()
				End If
			End If
		End If
		
		If [Continue] Then
			Me.Hide()
            WizardMove(1)
		End If
		
	End Sub
	
	Private Sub cmdAdvanced_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdvanced.Click
        LoadFormatAdvancedReturn()
	End Sub
	
    Private Sub frmWiz13_FilenameToAccount_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        ' Only a user close goes through the cancel path. Cancel is written back unchanged, so the
        ' close is not vetoed here.
        If UnloadMode = System.Windows.Forms.CloseReason.UserClosing And Me.Visible Then
            cmdCancel_Click(CmdCancel, New System.EventArgs())
        End If
        eventArgs.Cancel = Cancel
    End Sub
End Class
