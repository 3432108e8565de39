' Dialog for editing a description that tracks whether the user has typed in it. Typing sets a
' shared flag. Cancel, or the window's close box, asks for a Yes/No confirmation before hiding
' when the flag is set, while OK hides without asking. Load resets the flag after styling, so
' callers read AnythingChanged once the form hides.
Option Strict On
Option Explicit On

Friend Class frmSQLDescription
	Inherits System.Windows.Forms.Form
	'---------------------------------------------------------------------------------------
	'       FORM    : frmSQLDescription
	'---------------------------------------------------------------------------------------
	Dim bAnythingChanged As Boolean
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
		If bAnythingChanged = True Then
			' Answering No leaves the form shown and the flag still set.
			If MsgBox(LRS(60011), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "PelnoVik") = MsgBoxResult.Yes Then
				bAnythingChanged = False
				Me.Hide()
			End If
		Else
			Me.Hide()
		End If
		
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOK.Click
		Me.Hide()
	End Sub
	
	Public Sub frmSQLDescription_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
        Dim oControl As System.Windows.Forms.Control

		FormvbStyle(Me, "dollar.jpg", 0, 110)
		FormLRSCaptions(Me)

		'We have to adjust the position of the heading

		For Each oControl In Me.Controls
			' Only a picture box at the top-left corner becomes the heading's parent, so the point
			' (180, 18) is relative to that picture and the transparent label shows it behind.
			If TypeName(oControl) = "PictureBox" Then
				If oControl.Left = 0 And oControl.Top = 0 Then
					lblHeading.Location = New System.Drawing.Point(180, 18)
					lblHeading.BackColor = System.Drawing.Color.Transparent
					lblHeading.Parent = oControl
				End If
			End If
		Next oControl

		FormSelectAllTextboxs(Me)

		' Cleared after setup so that any text change raised while preparing the form does not
		' count as an edit.
		bAnythingChanged = False

	End Sub

	Private Sub frmSQLDescription_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Dim Cancel As Boolean = eventArgs.Cancel
		Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason

		' A user close of a visible form is always cancelled and sent through the Cancel logic,
		' which hides rather than closes it. Other close reasons pass through unchanged.
		If UnloadMode = System.Windows.Forms.CloseReason.UserClosing And Me.Visible Then
			Cancel = True
			cmdCancel_Click(CmdCancel, New System.EventArgs())
		End If

		eventArgs.Cancel = Cancel
	End Sub

    Private Sub txtDescription_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDescription.TextChanged
        bAnythingChanged = True
    End Sub

    ''' <summary>
    ''' True after OK following an edit. A confirmed Cancel clears the flag.
    ''' </summary>
    Public Function AnythingChanged() As Boolean
        AnythingChanged = bAnythingChanged
    End Function
End Class
