Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports valdeNia.BabelFiles
Friend Class frmCorrectNameAddress
	Inherits System.Windows.Forms.Form
	
	
	Private Sub thisForm_Paint(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        With eventArgs
            ' Separator sits between the city box, ending at 212, and OK at 231.
            .Graphics.DrawLine(Pens.Orange, 9, 223, 350, 223)
        End With
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		' Closing a form shown modally keeps it, so the caller can still read the text boxes.
		Me.Close()
	End Sub
	
	
    Private Sub frmCorrectNameAddress_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Call FormvbStyle(Me, "", 0, 110)
        Call FormLRSCaptions(Me)

    End Sub
End Class
