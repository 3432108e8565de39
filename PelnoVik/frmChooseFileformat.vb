Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Friend Class frmChooseFileformat
	Inherits System.Windows.Forms.Form
	'-----------------------------------
	'Picks the button for cmdOK
	'-----------------------------------
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Me.Close()
	End Sub
	'-----------------------------------
	'Pick a doubleclick in the listbox
	'-----------------------------------
	Private Sub lstFileformats_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstFileformats.DoubleClick
		' Double-click closes just as OK does; neither handler checks that an item is selected.
		Me.Close()
	End Sub
	
	''' <summary>
	''' Public, unlike the other handlers, so code outside the form can also call it.
	''' </summary>
	Public Sub frmChooseFileformat_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		'Set the caption of the window
		Me.Text = LRS(60007, Nothing, Nothing, Nothing)
		FormvbStyle(Me, "", 0, 110)
		
	End Sub
End Class
