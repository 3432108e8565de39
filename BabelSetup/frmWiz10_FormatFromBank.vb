''' <summary>
''' Shows a wizard page where the user picks a file format from a list that switches between normal
''' and special formats. Back, Next, Cancel and closing the window all hide the page and pass a step
''' value to WizardMove. On load, the heading is moved onto the top-left picture box.
''' </summary>
Friend Class frmWiz10_FormatFromBank
	Inherits System.Windows.Forms.Form
	
	
	Private Sub CmdBack_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdBack.Click
		' Back
		Me.Hide()
		' Back passes -1, Next passes 1 and Cancel passes -99.
		WizardMove(-1)
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
		' Cancel
		Me.Hide()
		WizardMove(-99)
	End Sub
	
	Private Sub frmWiz10_FormatFromBank_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim oControl As Control

        FormvbStyle(Me, "dollar.jpg", 0, 110)

        ' plasserer overskriften i wizard-panelet:
        For Each oControl In Me.Controls
            If TypeName(oControl) = "PictureBox" Then
                ' The heading goes only onto a PictureBox sitting at the form's top-left corner.
                If oControl.Left = 0 And oControl.Top = 0 Then
                    lblHeading.Location = New System.Drawing.Point(180, 18)
                    lblHeading.BackColor = System.Drawing.Color.Transparent
                    ' A transparent label shows its parent's background, so making the picture box
                    ' the parent draws the heading over the image, at a position relative to that
                    ' picture box.
                    lblHeading.Parent = oControl
                End If
            End If
        Next

    End Sub
	
	Private Sub CmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdHelp.Click
		Dim ret As Boolean
		
	End Sub
	
	Private Sub CmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdNext.Click
		Me.Hide()
		WizardMove(1)
	End Sub
	
    Private Sub cmdSpecialFormats_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSpecialFormats.Click
        ' The caption records which list is showing: FillListbox sets text 60124 after loading
        ' special formats, so a match switches back to normal formats.
        If cmdSpecialFormats.Text = LRS(60124, Nothing, Nothing, Nothing) Then
            FillListbox(False)
        Else
            FillListbox(True)
        End If

        lstFormats.Focus()

    End Sub
	Public Sub FillListbox(ByRef bSpecialFormats As Boolean)
        Dim FormatInfo(,) As Object
        Dim i As Short

        ' The result is indexed (column, row): column 0 is shown, column 1 is appended, and column
        ' 11 is compared with the current setup's Enum_ID.
        FormatInfo = LoadFormatsAndProfiles(False, bSpecialFormats, False)

        lstFormats.Items.Clear()

        For i = 0 To UBound(FormatInfo, 2)
            lstFormats.Items.Add(FormatInfo(0, i) + Space(100) + Str(FormatInfo(1, i)))
            ' If several rows match, the last one stays selected; if none match, nothing is
            ' selected after Clear.
            If FormatInfo(11, i) = oFilesetup.Enum_ID Then
                lstFormats.SelectedIndex = lstFormats.Items.Count - 1
            End If
        Next i

        If bSpecialFormats Then
            cmdSpecialFormats.Text = LRS(60124, Nothing, Nothing, Nothing)
        Else
            cmdSpecialFormats.Text = LRS(60123, Nothing, Nothing, Nothing)
        End If

    End Sub
	Private Sub frmWiz10_FormatFromBank_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Dim Cancel As Boolean = eventArgs.Cancel
		Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
		' A user close while the page is visible is handled like Cancel, and the Cancel flag is
		' written back unchanged.
		If UnloadMode = System.Windows.Forms.CloseReason.UserClosing And Me.Visible Then
			cmdCancel_Click(CmdCancel, New System.EventArgs())
		End If
		eventArgs.Cancel = Cancel
	End Sub
End Class
