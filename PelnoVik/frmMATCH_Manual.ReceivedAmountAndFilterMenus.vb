' Handles the manual-matching form's menu commands: editing the received amount, currency and
' charges of the current payment, splitting ERP grid amounts, returning to the last matched
' payment, deleting matched lines, and setting payment and client-group filters. The commands
' share the form's oPayment, oBabelFiles, gridERP and gridMatched, plus column-index fields that
' count as configured only when greater than zero. Commands that change the payment or load
' another one reset lDisplayInvoiceCounter and lRealInvoiceCounter to 1 before calling ShowData.
' Amount edits and line deletions can rematch through MatchItem. Each filter command writes the
' same value to a form field and to the matching property on oBabelFiles, so the two never differ.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Collections.Generic
Imports Microsoft.VisualBasic.Compatibility
Imports valdeNia.BabelFiles

Partial Friend Class frmMATCH_Manual
	Inherits System.Windows.Forms.Form
	' Module level variables for ERP-column
	' Module level variables for Match-column
	' Used a lot of times in Matching, module level to avoid sending as a parameter:

	Public Sub mnuChangeReceivedAmount_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuChangeReceivedAmount.Click

		Dim nAmount As Double
		Dim sCurrency As String
		Dim nCharges As Double
		' Holds the "use original amount" state as it was before the dialog opened, so the code
		' after the dialog can tell whether the user toggled the checkbox.
		Dim bToUseOriginal As Boolean
		Dim bFilledOkay As Boolean
		Dim bStoreNewAmount As Boolean


		On Error GoTo ErrorChangeAmo

		' populate amount and currency below
		' 29.08.2017 - Do not show like 2345.67999999999997
		frmChangeReceivedAmount.txtAmount.Text = VB6.Format(oPayment.MON_OriginallyPaidAmount / 100, "##,##0.00")
		frmChangeReceivedAmount.txtCurrency.Text = oPayment.MON_OriginallyPaidCurrency
		frmChangeReceivedAmount.txtCharges.Text = VB6.Format(oPayment.MON_ChargesAmount / 100, "##,##0.00")
		If bUseOriginalAmount Then
			frmChangeReceivedAmount.chkUseOriginalAmount.CheckState = System.Windows.Forms.CheckState.Checked
			bToUseOriginal = True
		Else
			frmChangeReceivedAmount.chkUseOriginalAmount.CheckState = System.Windows.Forms.CheckState.Unchecked
			bToUseOriginal = False
		End If
		' The dialog is modal, so the lines below run only after it closes; its bStoreInfo flag
		' tells whether the user confirmed.
		VB6.ShowForm(frmChangeReceivedAmount, VB6.FormShowConstants.Modal, Me)

		' bFilledOkay starts False, so a cancelled dialog skips all validation and storing.
		If frmChangeReceivedAmount.bStoreInfo Then
			bFilledOkay = True
			' Check amount;
			nAmount = vb_Utils.ConvertToAmount(Trim(frmChangeReceivedAmount.txtAmount.Text), " .", ".,", True, False)
			' Every failed check shows its own message without stopping, so one confirm can raise
			' up to four messages and still store nothing.
			If Not vb_Utils.vbIsNumeric(nAmount, "") Then
				bFilledOkay = False
				MsgBox(LRS(19727, vb_Utils.ConvertFromAmountToString(nAmount, "", "")) & vbNewLine & LRS(19730), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, LRS(19731)) '"Original betalt beløp kunne ikke tolkes !"
			End If
			' Check Currency;
			sCurrency = Trim(frmChangeReceivedAmount.txtCurrency.Text)
			' The currency must be exactly three characters after trimming: "NOK" passes, while
			' "NO" or "NOKK" fails.
			If Len(sCurrency) <> 3 Then
				bFilledOkay = False
				MsgBox(LRS(19728, sCurrency) & vbNewLine & LRS(19730), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, LRS(19731)) '"Original valuta ( &1 ) må bestå av følgende tre bokstaver !"
			End If
			' Check amount;
			nCharges = vb_Utils.ConvertToAmount(Trim(frmChangeReceivedAmount.txtCharges.Text), " .", ".,", True, False)
			If Not vb_Utils.vbIsNumeric(nCharges, "") Then
				bFilledOkay = False
				MsgBox(LRS(19729, vb_Utils.ConvertFromAmountToString(nCharges, "", "")) & vbNewLine & LRS(19730), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, LRS(19731)) '"Charges kunne ikke tolkes !"
			End If
			' Charges < Amount??
			If nCharges >= nAmount Then
				' Equal values also fail, so an amount of 100 with charges of 100 is rejected.
				bFilledOkay = False
				MsgBox(LRS(19729, vb_Utils.ConvertFromAmountToString(nCharges, "", "")) & vbNewLine & LRS(19730), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, LRS(19731)) '"Charges kan ikke være større enn innbetalt beløp"
			End If
		End If

		If bFilledOkay Then
			' The edits are stored only when the checkbox differs from its entry state. For
			' example, if it was checked on entry and is still checked, bStoreNewAmount ends False
			' and the edited amount, currency and charges are dropped.
			bStoreNewAmount = True
			If frmChangeReceivedAmount.chkUseOriginalAmount.CheckState = System.Windows.Forms.CheckState.Checked Then
				If bToUseOriginal Then
					bStoreNewAmount = False
				End If
			End If
			If frmChangeReceivedAmount.chkUseOriginalAmount.CheckState = System.Windows.Forms.CheckState.Unchecked Then
				If Not bToUseOriginal Then
					bStoreNewAmount = False
				End If
			End If

			' Writes the validated values to the payment and then rematches and redraws.
			If bStoreNewAmount Then

				' Update objects;
				oPayment.MON_OriginallyPaidAmount = nAmount
				oPayment.MON_OriginallyPaidCurrency = sCurrency
				oPayment.MON_ChargesAmount = nCharges

				' The flag goes both to the form field and to the payment, so the dialog reopens
				' with the matching checkbox state.
				If frmChangeReceivedAmount.chkUseOriginalAmount.CheckState = System.Windows.Forms.CheckState.Checked Then
					bUseOriginalAmount = True
					oPayment.MATCH_UseoriginalAmountInMatching = True
				Else
					bUseOriginalAmount = False
					oPayment.MATCH_UseoriginalAmountInMatching = False
				End If

				' 11.09.2019 Re-validate the amount to match
				If gridMatched.RowCount > 3 Then
					' match to recalculate amounts!!
					bStoreNewAmount = True
					' Rematch only when gridMatched has more than three rows, the same row
					' threshold used in DeleteLineMatched and the EVDEMEX_FASE2 transfer.
					MatchItem(bStoreNewAmount)
				End If

				' Must reread the database again, and the old payment;
				lDisplayInvoiceCounter = 1
				' Both counters go back to 1 before ShowData reloads, the same reset
				' ShowLastMacthedPayment does after loading a payment.
				lRealInvoiceCounter = 1
				bStoreNewAmount = True
				ShowData(bStoreNewAmount)

			End If
		End If

		' Setting the My.Forms default instance to Nothing disposes it, so the next click builds a
		' fresh dialog instead of reusing the old field values.
		frmChangeReceivedAmount = Nothing

		Exit Sub

' Any runtime error in the handler lands here, shows Err.Description and releases the dialog
' instance if one is still held.
ErrorChangeAmo:
		MsgBox(LRS(48013) & " " & LRS(19730) & vbNewLine & Err.Description, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, LRS(19731))
		If My.Forms.m_frmChangeReceivedAmount Is Nothing = False Then
			frmChangeReceivedAmount = Nothing
		End If
	End Sub
	''' <summary>
	''' Runs only when a discount column is configured. It passes the current row's amount and its
	''' discount cell to UpdateSpreads for the amount column.
	''' </summary>
	Public Sub mnuDiscountAmountgridERP_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDiscountAmountgridERP.Click
		Dim nDiscount As Double
		With gridERP
			If lCol_DiscountAmount > 0 Then
				nDiscount = .Rows(gridERP_row).Cells(lCol_Amount).Value
				UpdateSpreads(lCol_Amount, gridERP_row, nDiscount, CDbl(.Rows(gridERP_row).Cells(lCol_DiscountAmount).Value), False, "", False, False, "", 0, "", "")
			End If
		End With
	End Sub

	Public Sub mnuGoToLastMatched_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuGoToLastMatched.Click
		ShowLastMacthedPayment()
	End Sub

	''' <summary>
	''' The EVDEMEX_FASE2 branch takes the place of the amount split completely, so it never calls
	''' UpdateSpreads.
	''' </summary>
	Public Sub mnuQuaneRiaExCollectioInterestgridERP_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuQuaneRiaExCollectioInterestgridERP.Click
		Dim nHovedstol As Double
		With gridERP
			' EVDEMEX_FASE2 copies ERP column 2 into MyField3 of matched row 1, only when matched
			' lines exist and no invoice-number column is configured.
			If sSpecial = "EVDEMEX_FASE2" Then
				' New 09.03.2010, transfer POLL-Id from column 2 in remittance file to Your Ref
				' 15.09.2011 - Yes, it is a very special and a little ugly solution, but it works
				' and I have put column E on the same row in Match-window to the column in ERP-window;
				If gridMatched.RowCount > 3 Then
					If Not (lCol_InvoiceNo > 0) Then
						' 26.06.2012 - Changed iJ, row from 1 to 2
						gridMatched.Rows(1).Cells(lColMatchedMyField3).Value = .Rows(gridERP_row).Cells(2).Value
					End If
				End If
			Else
				' Outside EVDEMEX_FASE2, the row's full amount is sent to UpdateSpreads labelled
				' "Hovedstol". The row's selection cell is then cleared, and a second call with
				' zero amounts is labelled "Renter" with a different flag set.
				If lCol_Amount > 0 Then
					nHovedstol = .Rows(gridERP_row).Cells(lCol_Amount).Value
					UpdateSpreads(lCol_Amount, gridERP_row, nHovedstol, nHovedstol, False, "Hovedstol", False, False, "", 0, "", "")
					' Clearing cell 0 between the two calls means the second UpdateSpreads sees
					' the row as unselected.
					.Rows(gridERP_row).Cells(0).Value = False
					UpdateSpreads(lCol_Amount, gridERP_row, 0, 0, False, "Renter", False, True, "", 0, "", "")
				End If
			End If
		End With
	End Sub

	''' <summary>
	''' Swaps the loaded payment for the last matched one. It needs all three saved indexes above
	''' zero and the payment unlocked by others, and each of these failures shows its own message.
	''' </summary>
	Private Sub ShowLastMacthedPayment()
		Dim bReturnValue As Boolean

		If lLastMatchedBabelIndex > 0 And lLastMatchedBatchIndex > 0 And lLastMatchedPaymentIndex > 0 Then
			' The lock check runs before the current payment is unlocked, so a locked target
			' leaves the current payment loaded and locked.
			If Not bb_utils.IsPaymentLocked(lLastMatchedBabelIndex, lLastMatchedBatchIndex, lLastMatchedPaymentIndex, bManMatchFromERP) Then
				' Remove old lock
				UnlockPayment(oBabelFiles.Item(1).Index, oBabelFiles.Item(1).Batches(1).Index, oBabelFiles.Item(1).Batches(1).Payments(1).Index, False)
				' Afterwards only item 1, batch 1, payment 1 of oBabelFiles are read, so the
				' retrieve is expected to leave the requested payment in that position.
				bReturnValue = oBabelFiles.MATCH_RetrieveData(False, oBabelFiles.VB_Profile.Company_ID, False, False, True, lLastMatchedBabelIndex, lLastMatchedBatchIndex, lLastMatchedPaymentIndex)
				If bReturnValue Then
					lDisplayInvoiceCounter = 1
					lRealInvoiceCounter = 1
					' Check which ERP applies:
					If Not LoadSQLs(oBabelFiles.Item(1).Batches(1).Payments(1).I_Account) Then
						' If no ERP SQL setup fits the payment's I_Account, the form is told to
						' exit.
						bJustGetOutOfHere = True
						ExitManual(True, False)
					Else
						' With an ERP SQL, the payment is shown only if it is still open in the
						' ERP; if not, ShowData is skipped but the matched-state update below
						' still runs.
						If bERPSQLExist Then
							' Check if the database is changed by others, if the payment no longer is open;
							bReturnValue = bb_utils.CheckIfPaymentIsOpenInERP(oPayment, oClient, sCheckERPSQL, bCheckIfPaymentIsOpenInERP, True, Nothing, 0)
							If bReturnValue Then
								ShowData(bReturnValue)
							End If
						Else
							' 09.03.2017 - New functionality
							ShowData(True)
						End If

						' 27.08.2018 - set to match manual if ShowLastMacthed is clicked a second time
						If oBabelFiles.Item(1).Batches(1).Payments(1).MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched Then
							' For an already matched payment, toolbar item 6 and the Match menu
							' are disabled and the title changes. DeleteLineMatched enables them
							' again.
							ToolbarMatchManual.Items.Item(6).Enabled = False
							MnuMatch.Enabled = False
							Me.Text = LRS(60169) ' "Match Manual - Payment is matched"
							bActivePaymentIsMatched = True

							' 01.09.2020 - Enable/Disable for movement buttons
							EnableDisableMovementButtons()
						Else
							' For an unmatched payment, the heading shows progress instead of the
							' matched title.
							bActivePaymentIsMatched = False
							ShowProgressInHeading()
							' 01.09.2020 - Enable/Disable for movement buttons
							EnableDisableMovementButtons()
						End If
					End If
				Else
					MsgBox(LRS(48014), MsgBoxStyle.Information, LRS(48013))
				End If

			Else
				MsgBox(LRS(60277), MsgBoxStyle.Information, LRS(15603))
			End If
		Else
			MsgBox(LRS(60278), MsgBoxStyle.Information, LRS(19717))

		End If

	End Sub 'Private Sub ShowLastMacthedPayment()

	Public Sub mnuDeleteLine_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDeleteLine.Click
		DeleteLineMatched()
	End Sub

	''' <summary>
	''' The outer Select has only Case Else, so sSpecial alone decides; for values other than ODIN
	''' and DEMO the click does nothing.
	''' </summary>
	Private Sub mnuFilterSpecial_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFilterSpecial.Click
		Dim sInputString As String

		Select Case oBabelFiles.FilterType
			Case Else
				Select Case sSpecial
					Case "ODIN", "DEMO"

						' 06.11.2017
						If Strings.Left(sFilter, 7) <> "VALUTA-" Then
							' Any filter that is not a currency filter is replaced with "NOK", so
							' the prompt defaults to NOK.
							sFilter = "NOK"
						End If
						' The prompt repeats until the input is empty or exactly three characters.
						' An empty result, which Cancel also gives, leaves the filter and menus
						' unchanged.
						Do
							sInputString = InputBox("Legg inn valuta (3 bokstaver)", "Valuta:", PadRight(Strings.Right(sFilter, 3), 3, "XXX"))
							If sInputString = "" Then
								Exit Do
							Else
								If Len(sInputString) = 3 Then
									' Input "EUR" gives sFilter "VALUTA-EUR", a checked special
									' menu and the menu text "- Valuta - EUR".
									sFilter = "VALUTA-" & sInputString
									oBabelFiles.FilterType = "VALUTA-" & sInputString
									mnuFilterAll.Checked = False
									mnuFilterAnonymous.Checked = False
									mnuFilterMine.Checked = False
									mnuFilterSpecial.Checked = True
									mnuFilterProposed.Checked = False
									' sFilter was just set with the "VALUTA-" prefix, so the IIf
									' here always takes the currency suffix.
									mnuFilterSpecial.Text = "- Valuta" & IIf(Strings.Left(sFilter, 7) = "VALUTA-", " - " & Strings.Right(sFilter, 3), "")
									Exit Do
								End If
							End If
						Loop
				End Select
		End Select

	End Sub


	''' <summary>
	''' This handler and the two below it set sFilter and oBabelFiles.FilterType to the same keyword
	''' and leave exactly one of the five filter menu items checked.
	''' </summary>
	Public Sub mnuFilterAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFilterAll.Click
		sFilter = "ALL"
		oBabelFiles.FilterType = "ALL"
		Me.mnuFilterAll.Checked = True
		Me.mnuFilterAnonymous.Checked = False
		Me.mnuFilterMine.Checked = False
		Me.mnuFilterSpecial.Checked = False
		Me.mnuFilterProposed.Checked = False
	End Sub

	Public Sub mnuFilterAnonymous_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFilterAnonymous.Click
		sFilter = "ANONYMOUS"
		oBabelFiles.FilterType = "ANONYMOUS"
		Me.mnuFilterAll.Checked = False
		Me.mnuFilterAnonymous.Checked = True
		Me.mnuFilterMine.Checked = False
		Me.mnuFilterSpecial.Checked = False
		Me.mnuFilterProposed.Checked = False
	End Sub

	Public Sub mnuFilterMine_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFilterMine.Click
		sFilter = "MINE"
		oBabelFiles.FilterType = "MINE"
		Me.mnuFilterAll.Checked = False
		Me.mnuFilterAnonymous.Checked = False
		Me.mnuFilterMine.Checked = True
		Me.mnuFilterSpecial.Checked = False
		Me.mnuFilterProposed.Checked = False
	End Sub

	''' <summary>
	''' Works like a radio group. It stores the clicked item's text as the client-group filter, then
	''' checks that item and unchecks its client-group siblings.
	''' </summary>
	Private Sub SetCheckStateOnClienGroups(ByRef oObject As Object)
		Dim mnuFilter As New System.Windows.Forms.ToolStripMenuItem
		Dim mnuChild As System.Windows.Forms.ToolStripMenuItem

		mnuFilter = oObject

		' The menu text, not the item name, is the filter value, kept both in the form field and
		' on oBabelFiles.
		sClientGroupFilter = mnuFilter.Text
		oBabelFiles.ClientGroupFilter = mnuFilter.Text

		Dim CurrentItemName As String = mnuFilter.Name
		mnuFilter = mnuFilter.OwnerItem
		' Siblings come from the owner item's drop-down. Entries that are not ToolStripMenuItem,
		' such as separators, are skipped.
		For I As Integer = 0 To mnuFilter.DropDownItems.Count - 1
			If mnuFilter.DropDownItems(I).GetType.Name = "ToolStripMenuItem" Then
				mnuChild = mnuFilter.DropDownItems(I)
				' Only siblings whose first BtnFindAmount name characters equal
				' "mnuFilterClientGroup" are touched, so other entries in the same drop-down keep
				' their checked state.
				If Strings.Left(mnuChild.Name, BtnFindAmount) = "mnuFilterClientGroup" Then
					If Not mnuChild.Name = CurrentItemName Then
						mnuChild.Checked = False
					Else
						mnuChild.Checked = True
					End If
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Clears the client-group filter on oBabelFiles, but the form field takes the reset item's own
	''' text, so the two values differ after a reset.
	''' </summary>
	Public Sub mnuFilterReset_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim mnuFilter As New System.Windows.Forms.ToolStripMenuItem
		Dim mnuChild As System.Windows.Forms.ToolStripMenuItem

		oBabelFiles.ClientGroupFilter = String.Empty

		mnuFilter = eventSender
		sClientGroupFilter = mnuFilter.Text

		'First child - iteam with separator;
		mnuFilter = mnuFilter.OwnerItem

		' The client-group items are unchecked only when iNoOfClientGroupFilter is above zero;
		' otherwise only the filter values change.
		If iNoOfClientGroupFilter > 0 Then

			For I As Integer = 0 To mnuFilter.DropDownItems.Count - 1
				If mnuFilter.DropDownItems(I).GetType.Name = "ToolStripMenuItem" Then
					mnuChild = mnuFilter.DropDownItems(I)
					If Strings.Left(mnuChild.Name, BtnFindAmount) = "mnuFilterClientGroup" Then
						mnuChild.Checked = False
					End If
				End If
			Next
		End If

	End Sub

	''' <summary>
	''' All fifteen client-group handlers are identical: each passes the clicked item to
	''' SetCheckStateOnClienGroups, and only when client-group filters exist.
	''' </summary>
	Public Sub mnuFilterClientGroup1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		If iNoOfClientGroupFilter > 0 Then
			SetCheckStateOnClienGroups(eventSender)
		End If
	End Sub

	Public Sub mnuFilterClientGroup2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		If iNoOfClientGroupFilter > 0 Then
			SetCheckStateOnClienGroups(eventSender)
		End If
	End Sub
	Public Sub mnuFilterClientGroup3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		If iNoOfClientGroupFilter > 0 Then
			SetCheckStateOnClienGroups(eventSender)
		End If
	End Sub
	Public Sub mnuFilterClientGroup4_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		If iNoOfClientGroupFilter > 0 Then
			SetCheckStateOnClienGroups(eventSender)
		End If
	End Sub
	Public Sub mnuFilterClientGroup5_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		If iNoOfClientGroupFilter > 0 Then
			SetCheckStateOnClienGroups(eventSender)
		End If
	End Sub
	Public Sub mnuFilterClientGroup6_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		If iNoOfClientGroupFilter > 0 Then
			SetCheckStateOnClienGroups(eventSender)
		End If
	End Sub
	Public Sub mnuFilterClientGroup7_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		If iNoOfClientGroupFilter > 0 Then
			SetCheckStateOnClienGroups(eventSender)
		End If
	End Sub
	Public Sub mnuFilterClientGroup8_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		If iNoOfClientGroupFilter > 0 Then
			SetCheckStateOnClienGroups(eventSender)
		End If
	End Sub
	Public Sub mnuFilterClientGroup9_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		If iNoOfClientGroupFilter > 0 Then
			SetCheckStateOnClienGroups(eventSender)
		End If
	End Sub

	Public Sub mnuFilterClientGroup10_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		If iNoOfClientGroupFilter > 0 Then
			SetCheckStateOnClienGroups(eventSender)
		End If
	End Sub
	Public Sub mnuFilterClientGroup11_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		If iNoOfClientGroupFilter > 0 Then
			SetCheckStateOnClienGroups(eventSender)
		End If
	End Sub
	Public Sub mnuFilterClientGroup12_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		If iNoOfClientGroupFilter > 0 Then
			SetCheckStateOnClienGroups(eventSender)
		End If
	End Sub
	Public Sub mnuFilterClientGroup13_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		If iNoOfClientGroupFilter > 0 Then
			SetCheckStateOnClienGroups(eventSender)
		End If
	End Sub
	Public Sub mnuFilterClientGroup14_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		If iNoOfClientGroupFilter > 0 Then
			SetCheckStateOnClienGroups(eventSender)
		End If
	End Sub

	Public Sub mnuFilterClientGroup15_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		If iNoOfClientGroupFilter > 0 Then
			SetCheckStateOnClienGroups(eventSender)
		End If
	End Sub

	''' <summary>
	''' Removes the current matched line and undoes its side effects: invoice highlight, ERP
	''' checkbox and freetext lock. It then updates the total and may auto-match.
	''' </summary>
	Private Sub DeleteLineMatched()
		' Deleting a line makes the payment matchable again, which undoes the disabling done when
		' a matched payment is shown.
		ToolbarMatchManual.Items(6).Enabled = True
		MnuMatch.Enabled = True

		Dim lCounter As Long
		Dim lSelStart As Long
		Dim lSelLength As Long

		With gridMatched
			If lColMatchedInvoice > 0 Then
				If Len(Trim(.CurrentRow.Cells(lColMatchedInvoice).Value)) > 0 Then
					' Reset the colour of the invoice in the notification text
					lSelStart = FindSelStartAndLength((txtNotification.Text), Trim(.CurrentRow.Cells(lColMatchedInvoice).Value), lSelLength, False)
					' A start of 0 means the invoice text was not found. Otherwise the start is
					' treated as 1-based, hence the minus one, and the selection length is reset
					' to 0 after recolouring.
					If lSelStart > 0 Then
						txtNotification.SelectionStart = CInt(lSelStart - 1)
						txtNotification.SelectionLength = CInt(lSelLength)
						txtNotification.SelectionColor = System.Drawing.Color.Black
						txtNotification.SelectionLength = 0
					End If
				End If
			End If

			' Row 0 is never removed. "REG" rows go directly, and "GL" and "TOT" rows are refused
			' with an error.
			If .CurrentRow.Cells(0).Value = "REG" And .CurrentRow.Index > 0 Then
				.Rows.Remove(.CurrentRow)
			ElseIf .CurrentRow.Cells(0).Value <> "GL" And .CurrentRow.Cells(0).Value <> "TOT" And .CurrentRow.Index > 0 Then
				' Uncheck the invoice in the ERP grid
				If lCol_InvoiceNo > 0 And lColMatchedInvoice > 0 Then
					' Only the first ERP row whose invoice number equals the deleted line's
					' invoice is unchecked, and only when both invoice columns are configured.
					For lCounter = 0 To gridERP.RowCount - 1
						If gridERP.Rows(lCounter).Cells(lCol_InvoiceNo).Value = .CurrentRow.Cells(lColMatchedInvoice).Value Then
							gridERP.Rows(lCounter).Cells(0).Value = False
							Exit For
						End If
					Next
				End If
				.Rows.Remove(.CurrentRow)
			Else
				lblError.Text = LRS(60110)
			End If

			' With fewer than four rows left, the freetext column becomes editable and
			' highlighted; this is the counterpart of the more-than-three-rows test used
			' elsewhere.
			If .RowCount < 4 Then
				gridMatched.Columns(lColMatchedFreetext).ReadOnly = False
				gridMatched.Columns(lColMatchedFreetext).DefaultCellStyle.BackColor = System.Drawing.Color.LightGoldenrodYellow
			End If
		End With

		sprMatchedUpdateTotalLine()

		' When jump-to-next is configured and debit and credit differ by less than 0.001 after the
		' deletion, the payment is matched at once, for example at a debit of 500.00 and a credit
		' of 500.00.
		If bJumpToNextFromSetup And gridMatched.CurrentRow.Index > 0 Then
			If System.Math.Abs(TotalDebit() - TotalCredit()) < 0.001 Then
				MatchItem(False)
			End If
		End If
	End Sub

End Class
