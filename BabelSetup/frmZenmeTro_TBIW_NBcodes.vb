' Lets the user pick a registration code for the current setup, with an explanation and a
' currency-only flag, and stores them on oFilesetup. Load fills cmbCode from bb_utils.LoadNBCodes,
' then ConnectAndRetrieve selects the entry whose first two characters match the stored code. OK
' saves through SaveInfo and hides the form, while Cancel only hides it. The first combo entry
' stands for no code.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Friend Class frmZenmeTro_TBIW_NBcodes
	
	' The code needed to get / set chosen registration code in Setup
	Dim bRecordExists As Boolean
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
		Me.Hide()
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Dim bExit As Boolean
		bExit = False
		' Any entry after the first needs an explanation; without one a warning is shown, nothing
		' is saved and the form stays open.
		If cmbCode.SelectedIndex > 0 Then
			If Not EmptyString(txtExplanation.Text) Then
				bExit = True
			Else
				MsgBox(LRS(60446), MsgBoxStyle.Exclamation, LRS(60447))
			End If
		Else
			bExit = True
		End If
		If bExit Then
			SaveInfo()
			Me.Hide()
		End If
	End Sub
	
	Private Sub frmZenmeTro_TBIW_NBcodes_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim i As Integer
		
		bRecordExists = False
		'UPGRADE_WARNING: Form method frmZenmeTro_TBIW_NBcodes.FormvbStyle must be called with an instance of Form. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0E3FC98B-ADBE-44CA-B1CC-D92616EAC2A5"'
		FormvbStyle(Me, "dollar.jpg", 400, 110)
		FormLRSCaptions(Me)
		
		' fetch NorgesBankCodes from vbLRSnb1.NorgesBankCodes
		Dim sNBCodes() As String
		sNBCodes = VB6.CopyArray(bb_utils.LoadNBCodes(False, True))
		'
		' Add NorgesBankCodes to cmbCode
		If Not Array_IsEmpty(sNBCodes) Then
			For i = 0 To UBound(sNBCodes)
				cmbCode.Items.Add(sNBCodes(i))
			Next i
		End If
		
		' retrieve current registration code:
		ConnectAndRetrieve()
		
	End Sub
	
	Private Sub ConnectAndRetrieve()
		
		Dim sMyCode As String
		Dim bFound As Boolean
		Dim i As Integer
		
		' Str puts a leading space before positive numbers, so Trim is needed: a stored 14 becomes
		' "14" and matches an item starting with "14".
		sMyCode = Trim(Str(oFilesetup.CodeNB))
		bFound = False
		
		For i = 0 To cmbCode.Items.Count - 1
			' Each item is selected in turn so that cmbCode.Text holds its text; if none matches,
			' the last item stays selected until the check after the loop resets it.
			cmbCode.SelectedIndex = i
			If sMyCode = Microsoft.VisualBasic.Left(cmbCode.Text, 2) Then
				txtExplanation.Text = oFilesetup.ExplanationNB
				bFound = True
				Exit For
			End If
		Next i
		
		'Option for currency only
		If oFilesetup.CodeNBCurrencyOnly Then
			chkForCurrencyOnly.Checked = True
		Else
			chkForCurrencyOnly.Checked = False
		End If
		
		If Not bFound Then
			cmbCode.SelectedIndex = 0
		End If
		
	End Sub

	Private Sub frmZenmeTro_TBIW_NBcodes_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Dim Cancel As Boolean = eventArgs.Cancel
		Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
		eventArgs.Cancel = Cancel
	End Sub
	
	Private Sub SaveInfo()
		If cmbCode.SelectedIndex > 0 Then
			oFilesetup.CodeNB = CInt(Microsoft.VisualBasic.Left(cmbCode.Text, 2))
			oFilesetup.ExplanationNB = Trim(txtExplanation.Text)
			oFilesetup.CodeNBCurrencyOnly = chkForCurrencyOnly.Checked
		Else
			' -1 marks that no code was chosen, and the explanation becomes a single space.
			oFilesetup.CodeNB = -1
			oFilesetup.ExplanationNB = " "
			oFilesetup.CodeNBCurrencyOnly = chkForCurrencyOnly.Checked
		End If
		
	End Sub
End Class
