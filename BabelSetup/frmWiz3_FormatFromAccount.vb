' Wizard step form that lists formats for the user to choose from and moves the wizard by hiding
' itself and calling WizardMove. FillListbox loads the format table from LoadFormatsAndProfiles,
' fills lstFormats and preselects the row matching oFilesetup.Enum_ID. The toggle button's caption
' records which set is shown, and its click handler reads that caption to pick the other set.
Option Strict Off
Option Explicit On
Friend Class frmWiz3_FormatFromAccount
	Inherits System.Windows.Forms.Form
	
	Private Sub frmWiz3_FormatFromAccount_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
        ' Benyttes hvis ikke alle formene er dimensjonert likt.
        ' Dette kan gjøres til under utvikling
        FormvbStyle(Me, "dollar.jpg", 0, 110)
		
		'UPGRADE_WARNING: Control Image1 was upgraded to System.Windows.Forms.PictureBox and has a new behavior.
		Dim oCtl As System.Windows.Forms.Control
        ' A label's transparent background shows its parent, so the heading is moved onto the
        ' picture box at the form's origin, and its location becomes relative to that box.
        For Each oCtl In Me.Controls
            If TypeName(oCtl) = "PictureBox" Then
                If oCtl.Left = 0 And oCtl.Top = 0 Then
                    lblHeading.Location = New System.Drawing.Point(180, 18)
                    lblHeading.BackColor = Color.Transparent
                    lblHeading.Parent = oCtl
                End If
            End If
        Next oCtl
	End Sub
	
	Private Sub CmdBack_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdBack.Click
		
		
		' The form hides itself before WizardMove runs, so only the next step stays visible.
		Me.Hide()
        ' Move back one step
		WizardMove(-1)
		
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
		
		Me.Hide()
        WizardMove(-99)
		
	End Sub
	
	Private Sub CmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdHelp.Click
		Dim bOK As Boolean
		
	End Sub
	
	Private Sub CmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdNext.Click
		
		
		Me.Hide()
        WizardMove(1)
		
	End Sub
	
	Private Sub cmdSpecialFormats_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSpecialFormats.Click
		Dim bSpecialFormats As Boolean
		
		' Caption 60124 means special formats are showing, so this click switches back to the
		' standard list.
		If cmdSpecialFormats.Text = LRS(60124, Nothing, Nothing, Nothing) Then
			bSpecialFormats = False
			Call FillListbox(bSpecialFormats)
		Else
			bSpecialFormats = True
			Call FillListbox(bSpecialFormats)
		End If
		
		lstFormats.Focus()
		
	End Sub
	Public Sub FillListbox(ByRef bSpecialFormats As Boolean)
		Dim aFormats(,) As Object
		Dim iCounter As Short
		
		aFormats = LoadFormatsAndProfiles(True, bSpecialFormats, False)
		
		lstFormats.Items.Clear()
		For iCounter = 0 To UBound(aFormats, 2)
			' The text has the column-0 name, 100 spaces, then Str of column 1, which adds a
			' leading space for non-negative numbers.
			lstFormats.Items.Add(aFormats(0, iCounter) + Space(100) + Str(aFormats(1, iCounter)))
			' If several rows match, the last one stays selected.
			If aFormats(11, iCounter) = oFilesetup.Enum_ID Then
				lstFormats.SelectedIndex = lstFormats.Items.Count - 1
			End If
		Next iCounter
		
		If bSpecialFormats = True Then
			cmdSpecialFormats.Text = LRS(60124, Nothing, Nothing, Nothing)
		Else
			cmdSpecialFormats.Text = LRS(60123, Nothing, Nothing, Nothing)
		End If
		
	End Sub
	Private Sub frmWiz3_FormatFromAccount_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Dim Cancel As Boolean = eventArgs.Cancel
		Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
		' Only a user close while visible runs the cancel path; hiding or closing from code skips
		' it.
		If UnloadMode = System.Windows.Forms.CloseReason.UserClosing And Me.Visible Then
			Call cmdCancel_Click(CmdCancel, New System.EventArgs())
		End If
		eventArgs.Cancel = Cancel
	End Sub


End Class
