' Form code for manual matching that moves the view back and forth between payments and between
' the open invoices inside a payment. PreviousItem steps back a whole payment in mode 1, skipping
' locked payments and, when ERP SQL exists, payments not reported open in the ERP; in other modes
' it steps back one invoice. NextInvoice and PreviousInvoice move the shared form counters
' lRealInvoiceCounter (index into oPayment.Invoices) and lDisplayInvoiceCounter (position shown to
' the user). When no open invoice is left, they move to another payment, recount with
' NoOfInvoices, reposition with FirstInvoice or LastInvoice and redraw through ShowData.
Option Strict Off
Option Explicit On
Partial Friend Class frmMATCH_Manual
	Inherits System.Windows.Forms.Form


	''' <summary>
	''' Returns True only when a move was made; returns False when unsaved changes exist in the
	''' matched grid or no previous payment can be reached.
	''' </summary>
	Private Function PreviousItem(Optional ByRef bUnLock As Boolean = True) As Boolean
		Dim bx As Boolean
		Dim bResponse As Boolean
		Dim bwithoutPayment As Boolean
		Dim iCompany_ID As Short
		' fakefiks 21.04.09
		Dim bDummy As Boolean
		'
		Dim lNewBabel As Double
		Dim lNewBatch As Double
		Dim lNewPayment As Double
		Dim oInvoice As valdeNia.Invoice
		Dim bTestBatch As Boolean

		' The indexes of the current payment are kept so it can be unlocked once a new payment is
		' accepted, or reloaded if the move fails.
		lNewBabel = oBabelFiles.Item(1).Index
		lNewBatch = oBabelFiles.Item(1).Batches(1).Index
		lNewPayment = oBabelFiles.Item(1).Batches(1).Payments(1).Index
		'This function will show the previous payment inside
		'Mode is the mode we see the payments in
		'When mode=1, show all payments
		'Mode=2, only show ERROR paymenst
		'Mode=3, only show payments suggested for OK with a single unmatched payment
		'Mode=4, only show payments suggested for OK with more than one unmatched payment
		'Mode=5, only show OK payments where all paymentts are matched
		'Mode=6, only show OK payments where all payments are matched manually

		' Added .net 09/04/2018
		If CheckIfChangesAreDoneInSPRMatched() Then
			' New 03.07.07
			' If no need to unlock, then bUnlock = false
			' if we go back from SAVE payment, - no unlock
			bwithoutPayment = False
			' With unsaved grid changes nothing moves, and bResponse stays False for the final
			' return.
			PreviousItem = False
		Else
			bwithoutPayment = True
		End If

		MnuMatch.Enabled = True
		bResponse = bwithoutPayment
		If bwithoutPayment Then
			If Mode = 1 Then
				' Keeps stepping back until an acceptable payment is reached or
				' MATCH_PreviousPayment fails, since each failure sets bTestBatch to True.
				Do While Not bTestBatch
					If oBabelFiles.MATCH_PreviousPayment(True, False) Then
						lRealInvoiceCounter = 1
						If bActivePaymentIsMatched Then
							bActivePaymentIsMatched = False
						Else
							If Not bLastPaymentReachedAndMatched Then
								' Do nothing!
							Else
								'We will stop here, so reset this variable
								bLastPaymentReachedAndMatched = False
							End If
						End If

						' Test if new is locked or not
						bTestBatch = Not bb_utils.IsPaymentLocked(CInt(oBabelFiles.Item(1).Index), CInt(oBabelFiles.Item(1).Batches(1).Index), CInt(oBabelFiles.Item(1).Batches(1).Payments(1).Index), bManMatchFromERP)

						' True here means the reached payment is not locked; if it is locked, the
						' loop steps back again.
						If bTestBatch Then
							' With an ERP connection, a payment reported open in the ERP is kept
							' and the old payment is released. Otherwise the new payment is
							' unlocked and bTestBatch is reset, so the loop continues further
							' back.
							If bERPSQLExist Then
								' Added 16.04.2012
								If Not LoadSQLs(oBabelFiles.Item(1).Batches(1).Payments(1).I_Account) Then
									' If the SQLs for the payment's account cannot be loaded,
									' manual matching is exited.
									ExitManual(True, False)
								End If

								' und avdating - 26.04.12
								If bb_utils.CheckIfPaymentIsOpenInERP(oBabelFiles.Item(1).Batches(1).Payments(1), oClient, sCheckERPSQL, bCheckIfPaymentIsOpenInERP, True, Nothing, 0) Then
									' Remove lock on old payment
									bTestBatch = True
									UnlockPayment(lNewBabel, lNewBatch, lNewPayment, False)
								Else
									' Unlock new payment
									UnlockPayment(oBabelFiles.Item(1).Index, oBabelFiles.Item(1).Batches(1).Index, oBabelFiles.Item(1).Batches(1).Payments(1).Index, False)
									' Changed 01.09.2011
									bTestBatch = False
								End If
							Else
								' Added 16.04.2012
								If Not LoadSQLs(oBabelFiles.Item(1).Batches(1).Payments(1).I_Account) Then
									ExitManual(True, False)
								End If
								' Without ERP SQL, any unlocked payment is accepted and the lock
								' on the previous payment is released.
								UnlockPayment(lNewBabel, lNewBatch, lNewPayment, False)
							End If
							If bTestBatch Then
								ShowData(True)
							End If
						End If
					Else
						' Failure, for example when already at the first payment, ends the loop,
						' shows the error text and makes the function return False.
						lblError.Text = oBabelFiles.MATCH_ErrorText
						bTestBatch = True
						Beep()
						MsgBox(oBabelFiles.MATCH_ErrorText, MsgBoxStyle.Exclamation)
						bResponse = False

						' The payment left at the start is reloaded by its saved indexes.
						' Company_ID is restored afterwards, so the profile keeps the value it had
						' before the reload.
						iCompany_ID = oBabelFiles.VB_Profile.Company_ID
						bDummy = oBabelFiles.MATCH_RetrieveData(False, iCompany_ID, False, False, True, lNewBabel, lNewBatch, lNewPayment)
						oBabelFiles.VB_Profile.Company_ID = iCompany_ID

						If Not bDummy Then
							' If even the reload fails, error 1 is raised to the caller.
							Err.Raise(1, "PreviousItem", "An unexpected error has occured, Contact Your dealer!")
						End If
					End If
				Loop
			Else
				' Modes other than 1 step back one invoice, and PreviousInvoice may fall over to
				' the previous payment.
				If PreviousInvoice() Then
					ShowData()
				Else
					'Tell user that the record is locked
					lblError.Text = LRS(60103, Nothing, Nothing, Nothing)
					Beep()
				End If
			End If
		End If

		' Focus goes to the seek button only when the form is loaded and the button is enabled and
		' visible; without an ERP connection it goes to the matched grid instead.
		If bLoaded And ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Enabled And ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Visible Then
			' 18.10.2018 - Without ERP connection, set focus to the grid
			If bNoERPConnection Then
				SetFocusInsprMatched()
			Else
				ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Select() 'Set focus to the SEEK Button
			End If
		Else
			ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Text = ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Text 'Select the old value
		End If
		PreviousItem = bResponse
	End Function


	''' <summary>
	''' Blanks the payer, receiver, seek and matched labels and hides gridMatched.
	''' </summary>
	Private Sub EmptyLabelsInTheForm()
		'Empty labels in the form
		lblPayerName.Text = ""
		lblPayersAdr1.Text = ""
		lblPayersAdr2.Text = ""
		lblPayersAdr3.Text = ""
		lblPayersCC.Text = ""

		lblDRADERAType.Text = ""

		lblReceiverName.Text = ""
		lblReceiverAdr1.Text = ""
		lblReceiverAdr2.Text = ""
		lblReceiverAdr3.Text = ""

		lblSeek.Text = ""
		lblMatchedHeading.Text = ""
		lblSelectedAmount.Text = ""
		gridMatched.Visible = False
	End Sub

	''' <summary>
	''' Finds the next invoice that is neither original nor matched. Example: with 4 invoices where
	''' invoice 2 is original and the counter is 1, index 2 is skipped, the counter becomes 3 and
	''' the display counter rises by one.
	''' </summary>
	Private Function NextInvoice() As Boolean
		Dim iTempInvoiceCounter As Integer
		Dim iOldRealInvoiceCounter As Integer
		Dim bx As Boolean

		iOldRealInvoiceCounter = lRealInvoiceCounter
		NextInvoice = False

		If oPayment.Invoices.Count > 1 Then
			For iTempInvoiceCounter = lRealInvoiceCounter + 1 To oPayment.Invoices.Count
				lRealInvoiceCounter = iTempInvoiceCounter
				If Not oPayment.Invoices.Item(iTempInvoiceCounter).MATCH_Original And Not oPayment.Invoices.Item(iTempInvoiceCounter).MATCH_Matched Then
					lDisplayInvoiceCounter = lDisplayInvoiceCounter + 1
					NextInvoice = True
					Exit For
				End If
			Next iTempInvoiceCounter
			' When no open invoice follows, the view moves to the next payment and resets to its
			' first open invoice.
			If Not NextInvoice Or oPayment.Invoices.Item(lRealInvoiceCounter).MATCH_Original Or oPayment.Invoices.Item(lRealInvoiceCounter).MATCH_Matched Then
				If oBabelFiles.MATCH_NextPayment(True, False, "") Then
					iNoOfInvoices = NoOfInvoices()
					FirstInvoice()
					NextInvoice = True
					lRealInvoiceCounter = 1
					ShowData(True)
				Else
					lblError.Text = oBabelFiles.MATCH_ErrorText
					Beep()
					NextInvoice = False
					' On failure the real counter returns to its old value so the current invoice
					' stays selected.
					lRealInvoiceCounter = iOldRealInvoiceCounter
				End If
			End If
		Else
			' A payment with one invoice cannot step inside itself, so the view always moves to
			' the next payment.
			If oBabelFiles.MATCH_NextPayment(True, False, "") Then
				iNoOfInvoices = NoOfInvoices()
				FirstInvoice()
				lRealInvoiceCounter = 1
				NextInvoice = True
				ShowData(True)
			Else
				lblError.Text = oBabelFiles.MATCH_ErrorText
				Beep()
				NextInvoice = False
				lRealInvoiceCounter = iOldRealInvoiceCounter
			End If
		End If

		'Set text of NoOfInvoices
		lblNoOfInvoices.Text = Str(lDisplayInvoiceCounter) & " / " & Str(iNoOfInvoices)
	End Function
	''' <summary>
	''' Mirrors NextInvoice, scanning backwards from the current index for an invoice that is
	''' neither original nor matched.
	''' </summary>
	Private Function PreviousInvoice() As Boolean
		Dim iTempInvoiceCounter As Integer
		Dim iOldRealInvoiceCounter As Integer
		Dim bx As Boolean

		iOldRealInvoiceCounter = lRealInvoiceCounter
		PreviousInvoice = False

		If oPayment.Invoices.Count > 1 Then
			For iTempInvoiceCounter = lRealInvoiceCounter - 1 To 1 Step -1
				lRealInvoiceCounter = iTempInvoiceCounter
				If Not oPayment.Invoices.Item(lRealInvoiceCounter).MATCH_Original And Not oPayment.Invoices.Item(iTempInvoiceCounter).MATCH_Matched Then
					lDisplayInvoiceCounter = lDisplayInvoiceCounter - 1
					PreviousInvoice = True
					Exit For
				End If
			Next iTempInvoiceCounter
			If Not PreviousInvoice Or oPayment.Invoices.Item(lRealInvoiceCounter).MATCH_Original Or oPayment.Invoices.Item(lRealInvoiceCounter).MATCH_Matched Then
				' Counters are reset before moving. LastInvoice then positions on the new
				' payment's last open invoice, with the display counter equal to the invoice
				' count.
				lRealInvoiceCounter = 1
				lDisplayInvoiceCounter = 1
				If oBabelFiles.MATCH_PreviousPayment(True, False) Then
					iNoOfInvoices = NoOfInvoices()
					lRealInvoiceCounter = 1
					LastInvoice()
					PreviousInvoice = True
					ShowData(True)
				Else
					lblError.Text = oBabelFiles.MATCH_ErrorText
					Beep()
					PreviousInvoice = False
					lRealInvoiceCounter = iOldRealInvoiceCounter
				End If
			End If
		Else
			lRealInvoiceCounter = 1
			lDisplayInvoiceCounter = 1
			If oBabelFiles.MATCH_PreviousPayment(True, False) Then
				iNoOfInvoices = NoOfInvoices()
				LastInvoice()
				PreviousInvoice = True
				ShowData(True)
			Else
				lblError.Text = oBabelFiles.MATCH_ErrorText
				Beep()
				PreviousInvoice = False
			End If
		End If

		'Set text of NoOfInvoices
		lblNoOfInvoices.Text = Str(lDisplayInvoiceCounter) & " / " & Str(iNoOfInvoices)
	End Function
	''' <summary>
	''' Scans from the end for an open invoice. If none is open, the loop stops at index 1. Example:
	''' with 3 invoices and invoice 3 matched, the counter ends at 2.
	''' </summary>
	Private Sub LastInvoice()
		Dim iTempInvoiceCounter As Integer
		Dim bx As Boolean

		lDisplayInvoiceCounter = iNoOfInvoices
		If oPayment.Invoices.Count > 1 Then
			For iTempInvoiceCounter = oPayment.Invoices.Count To 1 Step -1
				lRealInvoiceCounter = iTempInvoiceCounter
				If Not oPayment.Invoices.Item(iTempInvoiceCounter).MATCH_Original And Not oPayment.Invoices.Item(iTempInvoiceCounter).MATCH_Matched Then
					Exit For
				End If
			Next iTempInvoiceCounter
		Else
			lRealInvoiceCounter = 1
		End If

		'Set text of NoOfInvoices
		lblNoOfInvoices.Text = Str(lDisplayInvoiceCounter) & " / " & Str(iNoOfInvoices)
	End Sub
	''' <summary>
	''' Counts invoices that are not original, are final and are not matched. A payment with at most
	''' one invoice always counts as 1, and a multi-invoice payment with no qualifying invoice
	''' counts as 0.
	''' </summary>
	Private Function NoOfInvoices() As Integer
		Dim oInvoice As valdeNia.Invoice

		If oPayment.Invoices.Count > 1 Then
			For Each oInvoice In oPayment.Invoices
				If Not oInvoice.MATCH_Original And oInvoice.MATCH_Final And Not oInvoice.MATCH_Matched Then
					NoOfInvoices = NoOfInvoices + 1
				End If
			Next
		Else
			NoOfInvoices = 1
		End If
	End Function
	''' <summary>
	''' Positions on the first invoice that is neither original nor matched. Example: invoice 1
	''' original and invoice 2 open gives a counter of 2; with no open invoice the counter ends at
	''' Count.
	''' </summary>
	Private Sub FirstInvoice()
		Dim iTempInvoiceCounter As Integer
		Dim bx As Boolean
		Dim oInvoice As valdeNia.Invoice

		lDisplayInvoiceCounter = 1
		lRealInvoiceCounter = 0
		If oPayment.Invoices.Count > 1 Then
			For Each oInvoice In oPayment.Invoices
				lRealInvoiceCounter = lRealInvoiceCounter + 1
				If Not oInvoice.MATCH_Original And Not oInvoice.MATCH_Matched Then
					Exit For
				End If
			Next oInvoice
		Else
			lRealInvoiceCounter = 1
		End If

		'Set text of NoOfInvoices
		lblNoOfInvoices.Text = Str(lDisplayInvoiceCounter) & " / " & Str(iNoOfInvoices)
	End Sub
	''' <summary>
	''' Delegates to ShowData_NEW, passing bNewPayment through by reference.
	''' </summary>
	Private Sub ShowData(Optional ByRef bNewPayment As Boolean = False)
		ShowData_NEW(bNewPayment)
	End Sub



End Class
