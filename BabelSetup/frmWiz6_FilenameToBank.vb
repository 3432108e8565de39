''' <summary>
''' Collects, in txtToBank, the path of the file sent to the bank as one step of a wizard. Back,
''' Cancel, Next and a user close of the visible form each hide the form and pass a code to
''' WizardMove: -1, -99 or 0. Next first runs several checks on the text and moves on only when all
''' pass; otherwise focus returns to the box. The browse button merges a chosen folder with the file
''' name already typed. Other buttons open further dialogs through LoadFormatAdvanced,
''' SetupSequence, LoadfrmSecurity and LoadfrmSecureEnvelope.
''' </summary>
Friend Class frmWiz6_FilenameToBank
	Inherits System.Windows.Forms.Form
	Private Sub cmdAdvanced_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdvanced.Click
		LoadFormatAdvanced()
	End Sub
	
    Private Sub frmWiz6_FilenameToBank_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim oControl As System.Windows.Forms.Control


        FormvbStyle(Me, "dollar.jpg", 550, 110)
        FormLRSCaptions(Me)

        ' Any picture box at the form's top-left corner becomes the heading label's parent, so the
        ' transparent label shows that picture behind it. Its location (180, 18) is then relative
        ' to the picture box. With no such box, the label keeps its place.
        For Each oControl In Me.Controls
            If TypeName(oControl) = "PictureBox" Then
                If oControl.Left = 0 And oControl.Top = 0 Then
                    Me.lblHeading.Location = New System.Drawing.Point(180, 18)
                    Me.lblHeading.BackColor = System.Drawing.Color.Transparent
                    Me.lblHeading.Parent = oControl
                End If
            End If
        Next oControl

    End Sub

    Private Sub CmdBack_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdBack.Click
        Dim iAnswer As Short

		Me.Hide()

        ' Back passes -1, Cancel passes -99 and Next passes 0, so the code is all WizardMove gets
        ' to tell the buttons apart.
        iAnswer = -1
        WizardMove(iAnswer)

    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click

        Dim iAnswer As Short
		Me.Hide()

        iAnswer = -99
        WizardMove(iAnswer)
    End Sub
	
    Private Sub cmdFileOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpen.Click
        Dim sFilename As String
        Dim sPath As String
        ' sPath keeps the typed file name with a leading backslash. For example, "C:\out\pay.txt"
        ' gives "\pay.txt" and "pay.txt" gives "\pay.txt", while text without a "." gives "".
        If InStr(txtToBank.Text, "\") > 0 And InStr(txtToBank.Text, ".") > 0 Then
            sPath = Mid(txtToBank.Text, InStrRev(txtToBank.Text, "\"))
        ElseIf InStr(txtToBank.Text, ".") > 0 Then
            sPath = "\" & txtToBank.Text
        Else
            sPath = ""
        End If

        ' 04.01.06
        sFilename = BrowseForFilesOrFolders(txtToBank.Text, Me, LRS(60010), True)
        If Len(sFilename) > 0 Then
            ' A result without ".", or an existing folder, is taken as a folder only. "D:\" plus
            ' "\pay.txt" gives "D:\pay.txt", as the doubled backslash at the join is dropped.
            If InStr(sFilename, ".") = 0 OrElse System.IO.Directory.Exists(sFilename) Then
                ' only a path, no file
                If Microsoft.VisualBasic.Right(sFilename, 1) = "\" Then
                    txtToBank.Text = sFilename & Mid(sPath, 2)
                Else
                    txtToBank.Text = sFilename & sPath
                End If
            Else
                ' A chosen file replaces the whole text, so any name typed before is lost.
                txtToBank.Text = sFilename
            End If
        End If

    End Sub

    Private Sub CmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdHelp.Click
	End Sub
	
    Private Sub CmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdNext.Click
        ' Test for validity:
        Dim bNoErrors As Boolean

        ' Every check runs even after one fails, so the user may see several messages in a row
        ' before focus returns.
        bNoErrors = True

        ' dont accept asterisk (*):

        If InStr(txtToBank.Text, "*") > 0 Then
            MsgBox(LRS(60139), MsgBoxStyle.Exclamation)
            bNoErrors = False
        End If
        ' dont accept both £ and §
        If InStr(txtToBank.Text, "§") > 0 And InStr(txtToBank.Text, "£") > 0 Then
            MsgBox(LRS(60140), MsgBoxStyle.Exclamation)
            bNoErrors = False
        End If
        ' dont accept more than one £
        If (Len(txtToBank.Text) - Len(Replace(txtToBank.Text, "£", ""))) > 1 Then
            MsgBox(LRS(60141), MsgBoxStyle.Exclamation)
            bNoErrors = False
        End If

        ' hvis har ":\" ("C:\") eller "\\" (nettverkssti) eller ute mot webserver
        If Len(Trim(txtToBank.Text)) > 0 Then
            ' Non-empty text must hold ":\", "\\" or "//" to count as absolute. Text holding
            ' "Provider" or "DSN=" passes without them, and blank text skips this check.
            If InStr(txtToBank.Text, ":\") = 0 _
            And InStr(txtToBank.Text, "\\") = 0 _
            And InStr(txtToBank.Text, "//") = 0 Then
                ' if not alien file, make sure the filename is absolute
                If Not (InStr(txtToBank.Text, "Provider") > 0 Or InStr(txtToBank.Text, "DSN=") > 0) Then
                    MsgBox(LRS(60193) & " " & txtToBank.Text, MsgBoxStyle.Exclamation)
                    bNoErrors = False
                End If
            End If
        End If

        If bNoErrors Then
            Me.Hide()

            WizardMove(0)
        Else
            ' Let them try again.
            txtToBank.Focus()

        End If

    End Sub

    Private Sub cmdSequence_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSequence.Click
        SetupSequence()
    End Sub

    Private Sub frmWiz6_FilenameToBank_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        ' Only a user close of a visible form counts as Cancel. A hidden form maps to None, so
        ' closing it calls nothing.
        Select Case If(Me.Visible, UnloadMode, System.Windows.Forms.CloseReason.None)
            Case System.Windows.Forms.CloseReason.UserClosing
                cmdCancel_Click(CmdCancel, New System.EventArgs())
        End Select
        ' Cancel is written back unchanged, so this handler never blocks the close.
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub cmdSecurity_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSecurity.Click
        LoadfrmSecurity()
    End Sub

    Private Sub frmSecureEnvelope_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles frmSecureEnvelope.Click
        LoadfrmSecureEnvelope()
    End Sub

End Class
