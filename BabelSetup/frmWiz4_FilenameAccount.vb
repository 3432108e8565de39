' Collects the input file path for one step of a wizard. It lets the user browse for the file and
' open the special-settings and filter dialogs, and moves the wizard through WizardMove with 1 for
' Next, -1 for Back and -99 for Cancel. The caller must supply the two dialog forms through
' SetfrmSpecial and SetfrmFilter before their buttons are used. SetFormatID must be called before
' Next is pressed, since Next uses that value to decide whether a relative file name is accepted.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.Windows.Forms

Friend Class frmWiz4_FilenameAccount
	Inherits System.Windows.Forms.Form
	Private frmSpecial As frmSpecial
	Private frmFilter As frmFilter
    ''' <summary>
    ''' Format number stored by SetFormatID and read only in CmdNext_Click, where 998 and 1155 skip
    ''' the full-path check.
    ''' </summary>
    Private iFormatID As Short

    Public Sub SetfrmSpecial(ByVal frm As frmSpecial)
		Me.frmSpecial = frm
	End Sub
	Public Sub SetfrmFilter(ByVal frm As frmFilter)
		Me.frmFilter = frm
	End Sub
	Private Sub frmWiz4_FilenameAccount_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim oControl As Control

		vb_Utils.FormvbStyle(Me, "dollar.jpg", 500, 110)

        ' The heading label is moved onto the picture box at the form's top-left corner, so its
        ' transparent background shows that picture instead of the form.
        For Each oControl In Me.Controls
            If TypeName(oControl) = "PictureBox" Then
                If oControl.Left = 0 And oControl.Top = 0 Then
                    lblHeading.Location = New System.Drawing.Point(180, 18)
                    lblHeading.BackColor = System.Drawing.Color.Transparent
                    lblHeading.Parent = oControl
                End If
            End If
        Next oControl

    End Sub

	Private Sub CmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdHelp.Click

    End Sub

	Private Sub cmdSpecial_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSpecial.Click
        ' The dialog is modal, so this handler waits until the user closes it.
        VB6.ShowForm(frmSpecial, VB6.FormShowConstants.Modal, Me)
    End Sub

	Private Sub cmdFilter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFilter.Click
        VB6.ShowForm(frmFilter, VB6.FormShowConstants.Modal, Me)
    End Sub

	Private Sub CmdBack_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdBack.Click
		Me.Hide()
		Call WizardMove(-1)
		
	End Sub

	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
		Me.Hide()
		Call WizardMove(-99)

	End Sub

	Private Sub cmdFileOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpen.Click
		Dim sPath As String
		Dim sOldString As String
		
		' Keeps the current file name with a leading backslash so it can be reused if a folder is
		' picked, e.g. "C:\data\in.txt" gives "\in.txt", "in.txt" also gives "\in.txt", and text
		' without a dot gives "".
		If InStr(Me.txtFromInternal.Text, "\") > 0 And InStr(Me.txtFromInternal.Text, ".") > 0 Then
			sOldString = VB.Mid(Me.txtFromInternal.Text, InStrRev(Me.txtFromInternal.Text, "\"))
		ElseIf InStr(Me.txtFromInternal.Text, ".") > 0 Then 
			sOldString = "\" & Me.txtFromInternal.Text
		Else
			sOldString = ""
		End If
		
		sPath = vb_Utils.BrowseForFilesOrFolders(Me.txtFromInternal.Text, Me, LRS(60054), True)
		If Len(sPath) > 0 Then
			' A path without a dot, or an existing folder, counts as a folder and is given the old
			' file name.
			Me.txtFromInternal.Text = vb_Utils.FolderPickToFilename(sPath, sOldString)
		End If
		
	End Sub

	Private Sub CmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdNext.Click
		Dim bChanged As Boolean
		
		bChanged = True

        If Len(Trim(Me.txtFromInternal.Text)) > 0 Then
            ' A path counts as full if it contains a drive ":\" or starts a "\\" or "//" network
            ' path; e.g. "C:\in.txt" passes while "in.txt" is rejected. Empty text is accepted.
            If InStr(Me.txtFromInternal.Text, ":\") = 0 And InStr(Me.txtFromInternal.Text, "\\") = 0 And InStr(Me.txtFromInternal.Text, "//") = 0 Then
                If iFormatID <> 998 And iFormatID <> 1155 Then 'Sponsormandat and ISO20022
                    MsgBox(LRS(60193) & " " & Me.txtFromInternal.Text, MsgBoxStyle.Exclamation)
                    bChanged = False
                End If

            End If
        End If
		
		' On rejection the wizard stays on this step and focus returns to the path box.
		If bChanged Then
			Me.Hide()
			Call WizardMove(1)
		Else
			Me.txtFromInternal.Focus()
		End If
		
	End Sub
	
	Private Sub frmWiz4_FilenameAccount_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        ' Closing the visible form by the user is treated like Cancel, and the Cancel flag is
        ' written back unchanged so the close still goes ahead.
        If UnloadMode = System.Windows.Forms.CloseReason.UserClosing And Me.Visible Then
            Call cmdCancel_Click(CmdCancel, New System.EventArgs())
        End If
        eventArgs.Cancel = Cancel
	End Sub
	
    Friend Function SetFormatID(ByRef iID As Short) As Boolean
        iFormatID = iID
    End Function

    Private Sub txtFromInternal_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFromInternal.TextChanged

    End Sub
End Class
