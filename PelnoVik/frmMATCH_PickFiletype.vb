' Dialog that asks the user to pick a format from lstFormats and reports the outcome in
' bCancelled. OK and a list double-click hide the form with bCancelled False, while Cancel hides
' it with True. The caller reads bCancelled after the form hides.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms

Friend Class frmMATCH_PickFiletype
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Set True on load, so it stays True unless OK or a double-click runs.
    ''' </summary>
    Public bCancelled As Boolean

	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
		Me.Hide()
        bCancelled = True

	End Sub

	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Me.Hide()
		bCancelled = False
	End Sub

	
	Private Sub frmMATCH_PickFiletype_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim ctl As System.Windows.Forms.Control
		
        Call vb_Utils.FormvbStyle(Me, "dollar.jpg", 0, 110)
        Call vb_Utils.FormLRSCaptions(Me)
		
		For Each ctl In Me.Controls
			If VB.TypeName(ctl) = "PictureBox" Then
				' Makes the top-left PictureBox the heading's parent, so the transparent label
				' draws over that picture.
				If ctl.Left = 0 And ctl.Top = 0 Then
					lblHeading.Location = New System.Drawing.Point(180, 18)
					lblHeading.BackColor = System.Drawing.Color.Transparent
					lblHeading.Parent = ctl
				End If
			End If
		Next ctl
		
		' Initial cancel = TRUE
        bCancelled = True

    End Sub

	Private Sub lstFormats_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstFormats.DoubleClick
		Me.Hide()
        bCancelled = False

	End Sub
End Class
