' Dialog form that reports how it was dismissed: Load applies captions through FormLRSCaptions and
' clears the flag, then OK or Cancel hides the form and sets bCancelled for the calling code to
' read afterwards.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Public Class frmDiminishFreetext
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' True after Cancel, and False after Load or OK, so callers should check it only once the form
	''' has hidden.
	''' </summary>
	Public bCancelled As Boolean
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Hide()
        bCancelled = True
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        'Hide this instance of the form
        Me.Hide()
        bCancelled = False
	End Sub
	
	Private Sub frmDiminishFreetext_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		FormLRSCaptions(Me)
		bCancelled = False
		
	End Sub
End Class
