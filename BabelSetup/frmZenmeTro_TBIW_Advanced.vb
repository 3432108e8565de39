' Settings dialog that holds references to other setup dialogs and opens each one modally from its
' own button. The caller must hand those forms in through Set_frms and Set_frmMailPrint before the
' buttons are used; until then the fields are Nothing. OK and Cancel only hide the form, so its
' option and checkbox states stay readable afterwards. Four option buttons are kept mutually
' exclusive by their handlers. The show-all option and the split checkbox stay selected only after
' the user types a matching code.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Partial Friend Class frmZenmeTro_TBIW_Advanced
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Apart from frmSpecial, these fields are filled by the setters below rather than created
	''' here.
	''' </summary>
	Dim frmZenmeTro_TBIW_Accounts As frmZenmeTro_TBIW_Accounts
	Dim frmZenmeTro_TBIW_Charges As frmZenmeTro_TBIW_Charges
	Dim frmLog As frmLog
	Dim frmZenmeTro_TBIW_MailPrint As frmZENMETRO_TBIW_MailPrint
	Dim frmZenmeTro_TBIW_MergePayments As frmZENMETRO_TBIW_MergePayments
	Dim frmZenmeTro_TBIW_NBcodes As frmZenmeTro_TBIW_NBcodes
	''' <summary>
	''' This instance is created with the form and reused on every opening; cmdSpecial refills its
	''' captions and text before each showing.
	''' </summary>
	Dim frmSpecial As New frmSpecial
	Dim frmZENMETRO_TBIW_CurrencyField As frmZENMETRO_TBIW_CurrencyField

	''' <summary>
	''' The arguments are positional and are stored in the order given.
	''' </summary>
	Public Sub Set_frms(ByVal frm1 As frmZENMETRO_TBIW_MergePayments, ByVal frm2 As frmLog, ByVal frm3 As frmZenmeTro_TBIW_Accounts, ByVal frm4 As frmZenmeTro_TBIW_Accounts, ByVal frm5 As frmZenmeTro_TBIW_Charges, ByVal frm6 As frmZenmeTro_TBIW_NBcodes, ByVal frm7 As frmZENMETRO_TBIW_CurrencyField)
		frmZenmeTro_TBIW_MergePayments = frm1
		frmLog = frm2
		frmZenmeTro_TBIW_Accounts = frm3
		frmZenmeTro_TBIW_Accounts = frm4
		frmZenmeTro_TBIW_Charges = frm5
		frmZenmeTro_TBIW_NBcodes = frm6
		frmZENMETRO_TBIW_CurrencyField = frm7
	End Sub
	''' <summary>
	''' The mail-print form arrives through this separate setter, which cmdMailPrint_Click relies
	''' on.
	''' </summary>
	Public Sub Set_frmMailPrint(ByVal frm As frmZENMETRO_TBIW_MailPrint)
		frmZenmeTro_TBIW_MailPrint = frm
	End Sub

	Private Sub CmdAccounts_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdAccounts.Click

		' ShowDialog is called directly here, so unlike the other buttons no owner form is passed.
		frmZenmeTro_TBIW_Accounts.ShowDialog()

	End Sub

	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
		' Hiding rather than closing keeps the instance and its control states, so the caller can
		' read them and show the form again.
		Me.Hide()
	End Sub

	Private Sub cmdCharges_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCharges.Click

		Call VB6.ShowForm(frmZenmeTro_TBIW_Charges, VB6.FormShowConstants.Modal, Me)

	End Sub

	Private Sub CmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdHelp.Click

	End Sub

	Private Sub cmdLog_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLog.Click

		Call VB6.ShowForm(frmLog, VB6.FormShowConstants.Modal, Me)

	End Sub

	Private Sub cmdMailPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMailPrint.Click

		Call VB6.ShowForm(frmZenmeTro_TBIW_MailPrint, VB6.FormShowConstants.Modal, Me)

	End Sub

	Private Sub cmdMerge_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMerge.Click

		Call VB6.ShowForm(frmZenmeTro_TBIW_MergePayments, VB6.FormShowConstants.Modal, Me)

	End Sub

	Private Sub CmdNBCodes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdNBCodes.Click

		Call VB6.ShowForm(frmZenmeTro_TBIW_NBcodes, VB6.FormShowConstants.Modal, Me)

	End Sub

	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		' Does the same as Cancel; neither button writes any setting itself.
		Me.Hide()
	End Sub

	Private Sub cmdSpecial_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSpecial.Click

		frmSpecial.Text = LRS(60137)
		' Mid from position 2 drops the first character of the same resource text, so a
		' five-character caption becomes its last four characters.
		frmSpecial.lblSpecial.Text = Mid(LRS(60137), 2)
		frmSpecial.cmdCancel.Text = LRS(55002) '= "&Avbryt"
		' The & operator treats Nothing as an empty string, so appending 100 spaces and trimming
		' yields the trimmed value, or "" when none is set.
		frmSpecial.txtSpecial.Text = Trim(oFilesetup.TreatSpecial & Space(100))
		Call VB6.ShowForm(frmSpecial, VB6.FormShowConstants.Modal, Me)

	End Sub

	Private Sub frmZenmeTro_TBIW_Advanced_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		' The extra parentheses pass Me as an expression, so the callee cannot reassign the
		' variable, though it still gets the same form.
		vb_Utils.FormvbStyle((Me), "dollar.jpg", 400, 110)
		FormLRSCaptions((Me))

	End Sub

	Private Sub optErrorsOnly_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optErrorsOnly.CheckedChanged
		' CheckedChanged fires on both checking and unchecking. The guard skips the unchecking
		' events raised below, so the handlers do not recurse.
		If eventSender.Checked Then
			If optErrorsOnly.Checked = True Then
				optErrorsWarnings.Checked = False
				optNone.Checked = False
				optShowAll.Checked = False
			End If
		End If

	End Sub

	Private Sub optErrorsWarnings_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optErrorsWarnings.CheckedChanged
		If eventSender.Checked Then
			If optErrorsWarnings.Checked = True Then
				optErrorsOnly.Checked = False
				optNone.Checked = False
				optShowAll.Checked = False
			End If
		End If

	End Sub

	Private Sub optNone_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optNone.CheckedChanged
		If eventSender.Checked Then
			If optNone.Checked = True Then
				optErrorsOnly.Checked = False
				optErrorsWarnings.Checked = False
				optShowAll.Checked = False
			End If
		End If

	End Sub

	''' <summary>
	''' MouseUp is used, so only a mouse click prompts for the code; setting Checked in code does
	''' not.
	''' </summary>
	Private Sub optShowAll_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles optShowAll.MouseUp
		Dim sUserCode As String

		If optShowAll.Checked = True Then

			' 1.10.2009 - Altered behaviour to set optErrorsOnly.checked as default

			optErrorsOnly.Checked = False
			optErrorsWarnings.Checked = False
			optNone.Checked = False


			' Pressing Cancel in InputBox returns an empty string, which falls to Case Else.
			sUserCode = Trim(InputBox("Code: ", "PelnoVik", ""))
			Select Case sUserCode

				Case "DNBCONNECTEDIT"
					' fall thru

				Case Else
					' Any other input reverts the group to errors-only.
					optErrorsOnly.Checked = True
					optErrorsWarnings.Checked = False
					optNone.Checked = False
					optShowAll.Checked = False

			End Select

		End If

	End Sub

	Private Sub chkSplitAfter450_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkSplitAfter450.MouseUp
		Dim sUserCode As String

		' Only checking the box is gated; unchecking needs no code.
		If chkSplitAfter450.Checked = True Then

			sUserCode = Trim(InputBox("Code: ", "PelnoVik", ""))
			Select Case sUserCode

				Case "DNBCONNECTCHANGE"
					' fall thru

				Case Else
					' A wrong or empty code clears the box again.
					chkSplitAfter450.Checked = False

			End Select

		End If

	End Sub

	Private Sub cmdCurrencyField_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCurrencyField.Click

		Call VB6.ShowForm(frmZENMETRO_TBIW_CurrencyField, VB6.FormShowConstants.Modal, Me)
		' The reference is dropped after the dialog closes, so a later click depends on Set_frms
		' having supplied the form again.
		frmZENMETRO_TBIW_CurrencyField = Nothing

	End Sub

End Class
