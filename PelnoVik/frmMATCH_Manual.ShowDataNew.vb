' Fills the manual-matching form with one payment taken from the form-level oBabelFiles, oBatch,
' oPayment and oInvoice objects, and with the display flags shared with the rest of the partial
' class (Mode, sSpecial, bUseOriginalAmount, bOmitPayment and bInitialPresentation). The sub fills
' the header labels, the payer and receiver blocks and the notification text first, then formats
' the KID or the amount-difference label. When bNewPayment is True it also rebuilds the matched
' grid, starts ERP searches through FindCustomer, FindInvoice and FreeSearch, and inserts rows for
' already matched invoices between sprMatched_Melt and sprMatched_Freeze. Any exception is caught,
' and the user chooses whether to continue.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports vb = Microsoft.VisualBasic
Partial Friend Class frmMATCH_Manual
	Inherits System.Windows.Forms.Form
	
	Private Sub ShowData_NEW(Optional ByRef bNewPayment As Boolean = False)
		
		' this sub shows data in the screen
		' First a little setup *************************************
		' Note : If more than one payment is shown at screen, this sub may
		' have to be rewritten;
		Dim i As Integer
		Dim oInvoice As valdeNia.Invoice
		Dim oFreetext As valdeNia.Freetext
		Dim sTmp As String
		' variable added 26.11.2004
		Dim bFirstIsWritten As Boolean
		' Holds 1-based positions from InStr or FindSelStartAndLength, and is reused as the
		' running highlight position in the grid loop.
		Dim nStart As Integer
		Dim lSelLength As Long
		Dim iCounter As Short
		Dim nLen As Short
		Dim nStart2 As Short
		Dim bFieldIsOk As Boolean
		Dim bMultiMatch As Boolean
		Dim bMatchFound As Boolean
		Dim myComboBoxCell As System.Windows.Forms.DataGridViewComboBoxCell
		Dim myRow As System.Windows.Forms.DataGridViewRow
		Dim myRow2 As New System.Windows.Forms.DataGridViewRow
		Dim myComboBoxColumn As System.Windows.Forms.DataGridViewComboBoxColumn
		Dim myCheckBoxCell As System.Windows.Forms.DataGridViewCheckBoxCell
		Dim iSelStart As Integer = 0
		' Collects distinct customer numbers of matched invoices, so that a FreeSearch can be run
		' once per customer after the grid is filled.
		Dim alMatchedCustomers As New List(Of String)
		Dim sSingleIntrumNo As String = ""
		Dim bOK As Boolean = True
		
		Try
			
			' Clears the free-text search box on the toolbar so no old search text carries over to
			' this payment.
			ToolbarMatchManual.Items.Item(BtntxtFreeSeek).Text = "" 'Empty the textbox for freetext search
			' clear earlier marked grids

			bAllGridERPRecordsAreMarked = False
			' Resets the sort state of both grids, so that -1 means no sort column is selected.
			lSortCol = -1
			xSortCol = -1
			bDescending = False
			' Multi-match is off unless one special case below turns it on; it changes which
			' invoices get grid rows and how their freetext column is filled.
			bMultiMatch = False

			If bNewPayment Then
				'New payment
				' *******************************************************************
				' ** Change 04.02.2009
				If bControlsDeactivated Then
					' Re-enables controls that were switched off earlier, before the new payment's
					' values are loaded into them.
					DeActivate_Activate_Controls(True)
				End If
				' ** End Change 04.02.2009
				oBabelFile = oBabelFiles.Item(1)
				' A new payment is always read from index 1 of the files, batches and payments
				' collections, so the caller must have placed the wanted payment first.
				oBatch = oBabelFiles(1).Batches(1)
				oPayment = oBabelFiles(1).Batches(1).Payments(1)
				If Not txtHistoryDays Is Nothing Then
					' The history-days box is only written when it exists on this form.
					txtHistoryDays.Text = sHistoryDays
				End If


				If sSpecial = "SG FINANS" Then
					' Reset customerno
					txtSGCustomerNo.Text = ""
					chkSGRegion.CheckState = System.Windows.Forms.CheckState.Checked
					' Maps the first three characters of ExtraD1 to a combo index; for example
					' "INK..." selects index 1, and an unknown prefix falls back to index 0.
					Select Case VB.Left(oPayment.ExtraD1, 3)
						Case "INN"
							cmbSISMOSetCode.SelectedIndex = 0
						Case "INK"
							cmbSISMOSetCode.SelectedIndex = 1
						Case "DIR"
							cmbSISMOSetCode.SelectedIndex = 2
						Case "EKS"
							cmbSISMOSetCode.SelectedIndex = 3
						Case Else
							cmbSISMOSetCode.SelectedIndex = 0 ' Default - but actually sholdn't happen
					End Select

				End If
			End If

			'Let the user know whether the payment is locked
			If Not EmptyString(oBabelFiles.UserIDInPayment) Then
				' Shows the user ID stored on the payment collection as the lock holder; an empty
				' ID clears the button text.
				ToolbarMatchManual.Items.Item(btnWhoLocked).Text = oBabelFiles.UserIDInPayment
			Else
				ToolbarMatchManual.Items.Item(btnWhoLocked).Text = ""
			End If

			'Set up the interface differently for when the form is shown from Open incoming vs Matched incoming
			If Mode < 2 Then
				' Any Mode below 2 is forced to 1, so later checks only need to tell 1 from 2.
				Mode = 1 'Just in case
				lblIncomingHeading.Text = LRS(60073, Nothing, Nothing, Nothing)
				frameMATCH_Incoming.BackColor = System.Drawing.Color.White
				Frame2.BackColor = System.Drawing.Color.White
				txtNotification.BackColor = System.Drawing.Color.White
			ElseIf Mode = 2 Then
				lblIncomingHeading.Text = LRS(60073, Nothing, Nothing, Nothing) & " " & LRS(60095, Nothing, Nothing, Nothing)
				' Mode 2 gets an orange background; RGB builds an OLE colour and FromOle converts
				' it to a .NET Color.
				Frame2.BackColor = System.Drawing.ColorTranslator.FromOle(RGB(255, 215, 100))
				txtNotification.BackColor = System.Drawing.ColorTranslator.FromOle(RGB(255, 215, 100))
			End If

			' New 29.08.2005
			UpdateProgress()

			' Picks the invoice at lRealInvoiceCounter; in Mode 2 that invoice alone supplies the
			' amount and the notification text.
			oInvoice = oPayment.Invoices.Item(lRealInvoiceCounter)
			lblDate.Text = oPayment.DATE_Payment

			lblToAccount.Text = oPayment.I_Account
			'09.11.2009 for Mode = 1 New lines added
			If Mode = 1 Then
				' Amounts are stored in hundredths, so 123456 is shown as 1,234.56 with the
				' current culture's separators; only Mode 1 also looks up the GL and result
				' accounts for the receiving account.
				lblAmount.Text = VB6.Format((oPayment.MON_InvoiceAmount / 100), "##,##0.00")
				sGLAccount = FindGLAccount(oPayment.I_Account)
				sGLResultAccount = FindGLResultsAccount(oPayment.I_Account)
			Else
				lblAmount.Text = VB6.Format((oInvoice.MON_InvoiceAmount / 100), "##,##0.00")
			End If
			lblCurrency.Text = oPayment.MON_InvoiceCurrency
			lblRef1.Text = oPayment.REF_Bank1

			' When REF_Bank2 is longer than btnWhoLocked characters, the label shows that many
			' leading characters, a line break, and then the text from character 18 onward.
			If VB.Len(oPayment.REF_Bank2) > btnWhoLocked Then
				'This will take into consideration the bank number when the swift-code contains a bank number
				lblRef2.Text = VB.Left(oPayment.REF_Bank2, btnWhoLocked) & vbNewLine & Mid(oPayment.REF_Bank2, 18)
			Else
				lblRef2.Text = oPayment.REF_Bank2
			End If
			lblRef3.Text = oPayment.REF_Own
			lblFromAccount.Text = oPayment.E_Account

			bUseUltimateInfo = False
			' Ultimate payer data replaces the normal payer data only when all four E_ name and
			' address fields are empty and at least one Ultimate field is filled.
			If EmptyString(oPayment.E_Name) And EmptyString(oPayment.E_Adr1) And EmptyString(oPayment.E_Adr2) And EmptyString(oPayment.E_Adr3) Then
				' if E_info is empty, and Ultimate is filled, use Ultimate for E_info
				If Not EmptyString(oPayment.UltimateE_Name) Or Not EmptyString(oPayment.UltimateE_Adr1) Or Not EmptyString(oPayment.UltimateE_Adr2) Or Not EmptyString(oPayment.UltimateE_Adr3) Then
					bUseUltimateInfo = True
				End If
			End If

			If bUseUltimateInfo Then
				framePayer.Text = LRS(60447, Nothing, Nothing, Nothing) 'Skyldner
				lblPayerName.Text = oPayment.UltimateE_Name
				lblPayersAdr1.Text = oPayment.UltimateE_Adr1
				lblPayersAdr2.Text = oPayment.UltimateE_Adr2
				' Builds the third address line from zip, city and Adr3, skipping empty parts; zip
				' "0150" with an empty city and Adr3 "X" gives "0150 X".
				sTmp = ""
				If Not EmptyString(oPayment.UltimateE_Zip) Then
					sTmp = sTmp & Trim$(oPayment.UltimateE_Zip) & " "
				End If
				If Not EmptyString(oPayment.UltimateE_City) Then
					sTmp = sTmp & Trim$(oPayment.UltimateE_City) & " "
				End If
				If Not EmptyString(oPayment.UltimateE_Adr3) Then
					sTmp = sTmp & Trim$(oPayment.UltimateE_Adr3) & " "
				End If
				sTmp = Trim$(sTmp)
				lblPayersAdr3.Text = sTmp
				sTmp = ""
				If Not EmptyString(oPayment.UltimateE_CountryCode) Then
					lblPayersCC.Text = Trim$(oPayment.UltimateE_CountryCode)
				Else
					lblPayersCC.Text = ""
				End If
			Else
				framePayer.Text = LRS(60076, Nothing, Nothing, Nothing) 'Betaler
				lblPayerName.Text = oPayment.E_Name
				lblPayersAdr1.Text = oPayment.E_Adr1
				lblPayersAdr2.Text = oPayment.E_Adr2
				sTmp = ""
				If Not EmptyString(oPayment.E_Zip) Then
					sTmp = sTmp & Trim$(oPayment.E_Zip) & " "
				End If
				If Not EmptyString(oPayment.E_City) Then
					sTmp = sTmp & Trim$(oPayment.E_City) & " "
				End If
				If Not EmptyString(oPayment.E_Adr3) Then
					sTmp = sTmp & Trim$(oPayment.E_Adr3) & " "
				End If
				sTmp = Trim$(sTmp)
				lblPayersAdr3.Text = sTmp
				sTmp = ""
				If Not EmptyString(oPayment.E_CountryCode) Then
					lblPayersCC.Text = Trim$(oPayment.E_CountryCode)
				Else
					lblPayersCC.Text = ""
				End If
			End If

			'Added 28.11.07
			If sSpecial = "REDCROSS" Or sSpecial = "NORSK_FOLKEHJELP" Then
				' In these special cases the type label joins ExtraD1 and ExtraD2 with a hyphen.
				lblDRADERAType.Text = oPayment.ExtraD1 & "-" & oPayment.ExtraD2
			ElseIf sSpecial = "KN" Then
				lblDRADERAType.Text = oPayment.ExtraD1
				' The name and address button is hidden when KN_DefineMenigheter accepts the payer
				' name, and shown otherwise.
				If TreatSpecial.KN_DefineMenigheter(oPayment.E_Name) Then
					cmdDRADERANameAddress.Visible = False
				Else
					cmdDRADERANameAddress.Visible = True
				End If
				' The payer's organisation number reuses the voucher label; the label is hidden
				' when the number is empty.
				If Not EmptyString(oPayment.e_OrgNo) Then
					lblVoucherNo.Visible = True
					lblVoucherNo.Text = "Fnr.: " & oPayment.e_OrgNo
				Else
					lblVoucherNo.Visible = False
					lblVoucherNo.Text = ""
				End If
			End If

			lblReceiverName.Text = oPayment.I_Name
			lblReceiverAdr1.Text = oPayment.I_Adr1
			lblReceiverAdr2.Text = oPayment.I_Adr2
			' Unlike the payer's line, empty parts are not skipped here, so an empty city leaves
			' two spaces between zip and Adr3.
			lblReceiverAdr3.Text = Trim$(oPayment.I_Zip) & " " & Trim$(oPayment.I_City) & " " & Trim$(oPayment.I_Adr3)

			'SISMO
			If sSpecial = "SISMO" Then
				' The voucher label's prefix depends on sSpecial; one case chooses "KID" or "OSL"
				' before the unique payment ID, depending on IsOCR for the pay code.
				lblVoucherNo.Text = "BB_Id: " & oPayment.Unique_PaymentID.ToString
			ElseIf sSpecial = "KREDINOR_K90" Or sSpecial = "KREDINOR_K90NY" Then
				lblVoucherNo.Text = LRS(60239, Nothing, Nothing, Nothing) & " " & Trim$(oPayment.VoucherNo) & "-" & Trim$(Str(oPayment.Index))
			ElseIf sSpecial = "SG FINANS" Then
				If IsOCR(oPayment.PayCode) Then
					lblVoucherNo.Text = "Unik Id: " & "KID" & oPayment.Unique_PaymentID.ToString
				Else
					lblVoucherNo.Text = "Unik Id: " & "OSL" & oPayment.Unique_PaymentID.ToString
				End If
			Else
				lblVoucherNo.Text = "BB_Id: " & oPayment.Unique_PaymentID.ToString
			End If

			' The special-mark checkbox only mirrors the payment's flag while it is enabled;
			' otherwise it keeps its current state.
			If chkSpecialMark.Enabled Then
				If oPayment.SpecialMark Then
					chkSpecialMark.CheckState = System.Windows.Forms.CheckState.Checked
				Else
					chkSpecialMark.CheckState = System.Windows.Forms.CheckState.Unchecked
				End If
			End If
			' Set True while the screen is filled and back to False at the end of the Try block;
			' if an exception is thrown before that point, it stays True.
			bInitialPresentation = True

			' The note box and the pin image are shown only when the payment has a match note.
			If EmptyString(oPayment.Match_Note) Then
				txtNote.Visible = False
				imgYellowPin.Visible = False
				txtNote.Text = ""
			Else
				txtNote.Visible = True
				imgYellowPin.Visible = True
				txtNote.Text = oPayment.Match_Note
			End If

			If Mode = 1 Then
				sTmp = ""
				' One flag for the whole payment, so the LRS(19736) heading is written once,
				' before the first qualifying freetext of any invoice.
				bFirstIsWritten = True
				If IsOCR(oPayment.PayCode) Then
					sTmp = ""
					For Each oInvoice In oPayment.Invoices
						' For original OCR invoices each KID gets a header line with its amount,
						' followed by all of its freetexts; non-original invoices add only their
						' qualifier 3 texts.
						If oInvoice.MATCH_Original Then
							sTmp = sTmp & "KID: " & oInvoice.Unique_Id & " - Beløp: " & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, ".", ",") & vbNewLine

							For Each oFreetext In oInvoice.Freetexts
								If oFreetext.Qualifier = 3 Then
									If bFirstIsWritten Then
										sTmp = sTmp & LRS(19736, Nothing, Nothing, Nothing) & vbNewLine
										bFirstIsWritten = False
									End If
								End If
								' This append is outside the qualifier test, so every freetext of
								' an original invoice is listed, and qualifier 3 only triggers the
								' heading.
								sTmp = sTmp & oFreetext.Text & vbNewLine
							Next oFreetext

						Else
							For Each oFreetext In oInvoice.Freetexts
								If oFreetext.Qualifier = 3 Then
									If bFirstIsWritten Then
										sTmp = sTmp & LRS(19736, Nothing, Nothing, Nothing) & vbNewLine
										bFirstIsWritten = False
									End If
									sTmp = sTmp & oFreetext.Text & vbNewLine
								End If
							Next oFreetext
						End If
					Next oInvoice
				ElseIf oPayment.PayCode = 518 Then
					' For pay code 518 the first invoice's Unique_Id, when present, leads the text
					' with an LRS(19735) prefix.
					If oPayment.Invoices.Count > 0 Then
						If Not EmptyString(oPayment.Invoices.Item(1).Unique_Id) Then
							sTmp = LRS(19735, Nothing, Nothing, Nothing) & oPayment.Invoices.Item(1).Unique_Id & vbNewLine
						End If
					End If
					For Each oInvoice In oPayment.Invoices
						If oInvoice.MATCH_Original Then
							For Each oFreetext In oInvoice.Freetexts
								If oFreetext.Qualifier = 3 Then
									If bFirstIsWritten Then
										sTmp = sTmp & LRS(19736, Nothing, Nothing, Nothing) & vbNewLine
										bFirstIsWritten = False
									End If
								End If
								sTmp = sTmp & oFreetext.Text & vbNewLine
							Next oFreetext
						Else
							For Each oFreetext In oInvoice.Freetexts
								If oFreetext.Qualifier = 3 Then
									If bFirstIsWritten Then
										sTmp = sTmp & LRS(19736, Nothing, Nothing, Nothing) & vbNewLine
										bFirstIsWritten = False
									End If
									sTmp = sTmp & oFreetext.Text & vbNewLine
								End If
							Next oFreetext
						End If
					Next oInvoice
				Else
					For Each oInvoice In oPayment.Invoices
						If oInvoice.MATCH_Original Then

							For Each oFreetext In oInvoice.Freetexts
								' Qualifier 5 texts of original invoices are skipped; qualifier 3
								' and 4 texts come after the one-time heading, and all others are
								' right-trimmed.
								If oFreetext.Qualifier <> 5 Then
									If oFreetext.Qualifier = 4 Or oFreetext.Qualifier = 3 Then
										If bFirstIsWritten Then
											sTmp = sTmp & LRS(19736, Nothing, Nothing, Nothing) & vbNewLine
											bFirstIsWritten = False
										End If
										sTmp = sTmp & oFreetext.Text & vbNewLine
									Else
										If sSpecial = "EVRITOR" And oInvoice.REF_Bank = "LINDORFF" Then
											' added 15.05.08 - Show betalingsreferanse (Avtalenummer)
											sTmp = sTmp & RTrim$(oFreetext.Text) & " " & oInvoice.InvoiceNo & vbNewLine
										Else
											sTmp = sTmp & RTrim$(oFreetext.Text) & vbNewLine
										End If
									End If
								End If
							Next oFreetext
						Else
							' not Original invoice
							For Each oFreetext In oInvoice.Freetexts
								If oFreetext.Qualifier = 3 Or oFreetext.Qualifier = 4 Then
									' added 20081126
									If bFirstIsWritten Then
										sTmp = sTmp & LRS(19736, Nothing, Nothing, Nothing) & vbNewLine
										bFirstIsWritten = False
									End If
									sTmp = sTmp & oFreetext.Text & vbNewLine
								End If
								'added 20081202
								If oPayment.E_Name <> vbNullString Then
									' A non-zero InStr position counts as True here, because
									' Option Strict is Off; matching payers add every freetext of
									' non-original invoices, not only qualifier 3 and 4.
									If sSpecial = "EVRITOR" And ((oInvoice.REF_Bank = "LINDORFF" Or InStr(oPayment.E_Name, "KLARNA") > 0) Or InStr(UCase(oPayment.E_Name), "ADYEN") Or (InStr(UCase(oPayment.E_Name), "WELLS FARGO BANK") > 0)) Then
										sTmp = sTmp & RTrim$(oFreetext.Text) & vbNewLine
									End If
								End If
							Next oFreetext

						End If

						' And binds tighter than Or, so this is (EVRITOR and the name contains the
						' text) or EVRITOR_KLARNA; REF_Own fills the text only when nothing else
						' was collected.
						If sSpecial = "EVRITOR" And InStr(oPayment.E_Name, "KLARNA") > 0 Or sSpecial = "EVRITOR_KLARNA" Then
							If EmptyString(sTmp) Then
								sTmp = oPayment.REF_Own
							End If
						End If

					Next oInvoice
				End If

				' 25.05.10
				If sSpecial = "SCANDIC" Then
					If InStr(oPayment.E_Name, "DINERS CLUB") > 0 Then
						' FriserDinersText rewrites the collected text for this payer before it is
						' shown.
						sTmp = FriserDinersText(sTmp)
					End If
				End If

                txtNotification.Text = sTmp
                ' Selecting the whole text and colouring it black removes earlier blue or red
                ' markings; setting the length back to 0 drops the selection before later code
                ' marks matched references.
                txtNotification.SelectionStart = 0
                txtNotification.SelectionLength = VB.Len(sTmp)
                txtNotification.SelectionColor = System.Drawing.Color.Black
                txtNotification.SelectionLength = 0

				' A payment whose freetext has split status 1 cannot switch modes, so toolbar item
				' 9 and the payment-mode menu are disabled; invoice mode stays disabled in both
				' branches.
				If oPayment.StatusSplittedFreetext = 1 Then
					ToolbarMatchManual.Items.Item(9).Enabled = False
					mnuPaymentMode.Enabled = False
					mnuInvoiceMode.Enabled = False
				Else
					ToolbarMatchManual.Items.Item(9).Enabled = True
					mnuPaymentMode.Enabled = True
					mnuInvoiceMode.Enabled = False
				End If
			Else
				'Handles the reauired matching - Invoice-focused
				sTmp = ""
				' In Mode 2 only the current invoice is shown: its KID for OCR payments, or all
				' its freetexts one per line.
				If IsOCR(oPayment.PayCode) Then
					' 21.08.07 changed check with special in line above.
					sTmp = "KID: " & oInvoice.Unique_Id
				Else
					For Each oFreetext In oInvoice.Freetexts
						sTmp = sTmp & oFreetext.Text & vbNewLine
					Next oFreetext
				End If
                txtNotification.Text = sTmp
            End If

			If IsOCR(oPayment.PayCode) Or IsAutogiro(oPayment.PayCode) Then
				' The KID block is shown only for a single-invoice OCR or autogiro payment; with
				' several invoices it is hidden.
				If oPayment.Invoices.Count = 1 Then
					lblHeadKID.Visible = True
					lblHeadKID.Enabled = True
					lblKID.Visible = True
					lblKID.Enabled = True
					sTmp = Trim$(oPayment.Invoices.Item(1).Unique_Id)
					'2019-09-30 An improved loop
					For i = 0 To UBound(aKIDDesc, 2)
						bFieldIsOk = True
						If Len(sTmp) <> Val(aKIDDesc(0, i)) Then bFieldIsOk = False
						If Val(aKIDDesc(1, i)) > 0 Then
							' The client number check runs only when the layout gives a start
							' position above 0.
							If oClient.ClientNo <> Mid(sTmp, CInt(Val(aKIDDesc(1, i))), CInt(Val(aKIDDesc(2, i)))) Then bFieldIsOk = False
						End If
						If Val(aKIDDesc(7, i)) = 10 Then
							' Modulus type 10 or 11 calls the matching check digit test; any other
							' value skips the check.
							If IsModulus10(sTmp) = False Then bFieldIsOk = False
						ElseIf Val(aKIDDesc(7, i)) = 11 Then
							If IsModulus11(sTmp) = False Then bFieldIsOk = False
						End If
						If bFieldIsOk Then
							If Val(aKIDDesc(5, i)) > 0 Then 'Added - Put in "-" in KID-format
								nStart2 = CShort(Val(aKIDDesc(5, i)))
								nLen = CShort(Val(aKIDDesc(6, i)))
								' Inserts two dashes; "1234567890" with start 3 and length 4
								' becomes "12-3456-7890".
								sTmp = VB.Left(sTmp, nStart2 - 1) & "-" & Mid(sTmp, nStart2, nLen) & "-" & Mid(sTmp, nStart2 + nLen)
							End If
							' The label is written for every layout, so the last one decides the
							' text; once dashes are added, sTmp is two characters longer for later
							' length checks.
							lblKID.Text = sTmp
						Else
							lblKID.Text = sTmp
						End If
					Next i
				Else
					lblHeadKID.Visible = False
					lblHeadKID.Enabled = False
					lblKID.Visible = False
					lblKID.Enabled = False
				End If
			Else
				' New test for change of amount
				If oPayment.MON_OriginallyPaidAmount > oPayment.MON_InvoiceAmount Then
					lblHeadKID.Visible = False
					lblHeadKID.Enabled = False
					lblKID.Visible = True
					lblKID.Enabled = True
					lblKID.TextAlign = System.Drawing.ContentAlignment.MiddleRight
					lblKID.Text = LRS(60227, Nothing, Nothing, Nothing) & " " & VB6.Format(((oPayment.MON_OriginallyPaidAmount - oPayment.MON_InvoiceAmount) / 100), "##,##0.00")
				Else
					lblHeadKID.Visible = False
					lblHeadKID.Enabled = False
					lblKID.Visible = False
					lblKID.Enabled = False
				End If
			End If

			'PaymentNotice On Autogiro
			If oPayment.PayCode = "602" Then
				lblNotifyGiroMail.ForeColor = System.Drawing.ColorTranslator.FromOle(RGB(254, 153, 21))
				lblNotifyGiroMail.BackColor = System.Drawing.Color.White
				lblNotifyGiroMail.Visible = True
				lblNotifyGiroMail.Text = LRS(60096, Nothing, Nothing, Nothing)
			Else
				lblNotifyGiroMail.Visible = False
			End If

            ' This flag decides whether the matched rows show the original currency or the invoice
            ' currency.
            If oPayment.MATCH_UseoriginalAmountInMatching = True Then
                bUseOriginalAmount = True
            Else
                bUseOriginalAmount = False
            End If

            ' Added 22.02.2016
            If sSpecial = "KEYSTONE" Then
                ' In this special case the flag follows the currencies instead: same account and
                ' original currency means the original amount is not used.
                If oPayment.MON_AccountCurrency = oPayment.MON_OriginallyPaidCurrency Then
                    bUseOriginalAmount = False
                Else
                    bUseOriginalAmount = True
                End If
            End If

            ' The original amount is shown only when it differs from the invoice amount; red marks
            ' a different currency and blue the same one.
            If oPayment.MON_OriginallyPaidAmount <> oPayment.MON_InvoiceAmount Then
                lblHeadOriginalAmount.Visible = True
                lblOriginalAmount.Visible = True
                lblOriginalAmount.Text = oPayment.MON_OriginallyPaidCurrency & " " & VB6.Format((oPayment.MON_OriginallyPaidAmount / 100), "##,##0.00")
                If Trim(oPayment.MON_OriginallyPaidCurrency) <> Trim(oPayment.MON_InvoiceCurrency) Then ' 16.10.06
                    lblOriginalAmount.ForeColor = System.Drawing.Color.Red
                Else
                    lblOriginalAmount.ForeColor = System.Drawing.Color.Blue
                End If
            Else
                lblHeadOriginalAmount.Visible = False
                lblOriginalAmount.Visible = False
                lblOriginalAmount.Text = ""
            End If

            ' New code 23.04.2018 - When oPayment.StatusCode = -1 the whole payment
            ' was omitted in the import
            If oPayment.StatusCode = "-1" Then
                ' Status code "-1" marks a payment that was omitted when it was imported; the flag
                ' is kept in bOmitPayment for the rest of the class.
                bOmitPayment = True
            Else
                bOmitPayment = False
            End If

            ' If we have a new Payment, show a complete screen with matched and erp-items
            If bNewPayment Then
                ' Enable controls when showing new payment
                gridMatched.Enabled = True
                ToolbarMatchManual.Items.Item(6).Enabled = True
                ToolbarMatchManual.Items.Item(BtnFindAmount).Enabled = True
                ToolbarMatchManual.Items.Item(BtnFindAccount).Enabled = True
                ToolbarMatchManual.Items.Item(BtnFindInvoice).Enabled = True
                ' Free-search buttons are enabled only when they are visible, so hidden buttons
                ' stay disabled.
                If ToolbarMatchManual.Items.Item(BtnSeekFree1).Visible = True Then ToolbarMatchManual.Items.Item(BtnSeekFree1).Enabled = True
                If ToolbarMatchManual.Items.Item(BtnSeekFree2).Visible = True Then ToolbarMatchManual.Items.Item(BtnSeekFree2).Enabled = True
                If ToolbarMatchManual.Items.Item(BtnSeekFree3).Visible = True Then ToolbarMatchManual.Items.Item(BtnSeekFree3).Enabled = True
                If ToolbarMatchManual.Items.Item(BtnSeekFree4).Visible = True Then ToolbarMatchManual.Items.Item(BtnSeekFree4).Enabled = True
                If ToolbarMatchManual.Items.Item(BtnSeekFree5).Visible = True Then ToolbarMatchManual.Items.Item(BtnSeekFree5).Enabled = True
                If ToolbarMatchManual.Items.Item(BtnSeekFree6).Visible = True Then ToolbarMatchManual.Items.Item(BtnSeekFree6).Enabled = True
                If ToolbarMatchManual.Items.Item(BtnSeekFree7).Visible = True Then ToolbarMatchManual.Items.Item(BtnSeekFree7).Enabled = True
                gridERP.Enabled = True
                lblSelectedAmount.Text = ""

                ' Reset selected amount and headers 
                lblMatchedHeading.ForeColor = System.Drawing.SystemColors.WindowText
                lblMatchedHeading.Text = LRS(60091, Nothing, Nothing, Nothing) 'Betalinger du vil matche

                ' Fill up grid with alle info on our matched items
                SprMatchedConstruct()

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

                If bNoERPConnection Then
                    ' Do not show ERP-items
                Else
                    ' Most special cases list ERP items through FindCustomer(True, True); the
                    ' listed ones either search by invoice number or call FindCustomer(False,
                    ' True).
                    If sSpecial <> "EUROFINANS" And sSpecial <> "SISMO" And sSpecial <> "NORCARGO" And sSpecial <> "SG FINANS" And sSpecial <> "SKAGERAK ENERGI" And sSpecial <> "HAUGALAND KRAFT" And sSpecial <> "KREDINOR_K90" And sSpecial <> "KREDINOR_K90NY" Then
                        'Vis ERP-poster for å hente fra ERP, men vent med automatch
                        If sSpecial = "LHL" Then
                            ' In this special case the ERP grid is emptied before the customer
                            ' search, so the row count check below only sees rows from this
                            ' search.
                            gridERP.Rows.Clear()
                        End If
                        FindCustomer(True, True)
                    Else
                        If sSpecial = "EUROFINANS" Then
                            'Show items based on a search in Finance on InvoiceNo
                            gridERP.Rows.Clear()
                            If oPayment.Invoices.Count > 0 Then
                                ' In Mode 1 the For Each loops above reuse oInvoice, so at this
                                ' point it refers to the last invoice they visited.
                                If Not EmptyString(oInvoice.InvoiceNo) Then
                                    FindInvoice(oInvoice.InvoiceNo)
                                Else
                                    If oPayment.Invoices.Item(1).Freetexts.Count > 0 Then
                                        ' Falls back to the first freetext: its digits are kept
                                        ' and cut to 7, so "Faktura 1234567/2" becomes "1234567",
                                        ' and the search runs only if exactly 7 digits remain.
                                        sTmp = oPayment.Invoices.Item(1).Freetexts.Item(1).Text
                                        sTmp = KeepNumericsOnly(sTmp)
                                        sTmp = VB.Left(sTmp, 7)
                                        If Len(sTmp) = 7 And IsNumeric(sTmp) Then
                                            FindInvoice(sTmp)
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            'The grid should not show ERP-items when automatching
                            FindCustomer(False, True)
                        End If
                    End If
                End If 'If bNoERPConnection Then

                If sSpecial = "LINDORFF" And oPayment.ExtraD1 = "RTV" Then
                    ' Multi-match makes the loop below also add invoices marked MATCH_Final and
                    ' fill the freetext column from Unique_Id.
                    bMultiMatch = True
                ElseIf sSpecial = "LHL" Then
                    ' If the customer search found no ERP rows, an invoice search with an empty
                    ' key is run instead.
                    If gridERP.Rows.Count = 0 Then
                        'Search for people even if name does not match
                        FindInvoice("")
                    End If
                End If

                ' Matched rows are added only when the payment's match status is above Unmatched.
                If oPayment.MATCH_Matched > valdeNia.BabelFiles.MatchStatus.Unmatched Then
                    ' Hide checkBox - Will there ever be a case where we fill in matched items both from ERP and
                    ' from before????
                    gridMatched.Columns(0).Visible = False
                    alMatchedCustomers.Clear()

                    ' set up format for AmountDebit;
                    gridMatched.Columns(lColMatchedAmountDebit).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    gridMatched.Columns(lColMatchedAmountCredit).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    ' The discount and exchange-rate columns can be missing, which is shown by an
                    ' index of 0 or less, so they are tested before use.
                    If lColMatchedDiscountAmount > 0 Then
                        gridMatched.Columns(lColMatchedDiscountAmount).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    End If
                    gridMatched.Columns(lColMatchedExchangeRate).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    ' The _one_ and only call for sprMatched_Melt

                    sprMatched_Melt()

                    'Add the matched items in the grid
                    For Each oInvoice In oPayment.Invoices

                        'The last condition is introduced for the DIMENSJON - payments
                        myRow = Nothing
                        ' A row is built for each matched invoice, and in multi-match also for
                        ' each final one; other invoices leave myRow as Nothing and add no row.
                        If oInvoice.MATCH_Matched Or (bMultiMatch And oInvoice.MATCH_Final) Then

                            myRow = New System.Windows.Forms.DataGridViewRow
                            ' CreateCells sizes the row's cells to gridMatched's columns, so the
                            ' column indexes below can be used.
                            myRow.Height = 18

                            myRow.CreateCells(gridMatched)

                            'auto
                            myRow.Cells.Item(0).Value = "PARTLY"


                            ' 05.01.09 - if AP, put CustomerNo into SupplierNo
                            If oInvoice.MATCH_MatchType <> valdeNia.BabelFiles.MatchType.MatchedOnSupplier Then
                                ' Supplier matches put the invoice's CustomerNo into the supplier
                                ' column; all other types put it into the customer column.
                                myRow.Cells.Item(lColMatchedCustomerNo).Value = oInvoice.CustomerNo
                            Else
                                myRow.Cells.Item(lColMatchedSupplierNo).Value = oInvoice.CustomerNo
                            End If
                            ' 06.02.2018
                            ' new - add to a collection, so that we later can get all matched ERP-invoices
                            If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched Then
                                If Not EmptyString(oInvoice.CustomerNo) Then
                                    If Not alMatchedCustomers.Contains(oInvoice.CustomerNo) Then
                                        alMatchedCustomers.Add(oInvoice.CustomerNo)
                                    End If
                                End If
                                If bThisIsIntrum Then
                                    If EmptyString(sSingleIntrumNo) Then
                                        sSingleIntrumNo = oInvoice.InvoiceNo
                                    End If
                                End If
                            End If

                            If bColMatchedExternalClientNoVisible Or VB.Left(sSpecial, 5) = "ELKEM" Then
                                myRow.Cells.Item(lColMatchedExternalClientNo).Value = oInvoice.MATCH_ClientNo
                            End If

                            If oInvoice.MATCH_PartlyPaid = True Then
                                myRow.Cells.Item(lColMatchedPartlyMatched).Value = "P"
                            End If
                            myRow.Cells.Item(lColMatchedInvoice).Value = oInvoice.InvoiceNo
                            ' And binds tighter than Or here as well; in these cases the invoice's
                            ' Unique_Id is searched in the notification text and marked blue.
                            If sSpecial = "LINDORFF" And oPayment.ExtraD1 = "RTV" Or (((sSpecial = "EVRITOR") Or (sSpecial = "EVRITOR_KLARNA")) And InStr(oPayment.E_Name, "KLARNA") > 0) Then
                                ' Check if we should mark a ref.mark;
                                nStart = InStr(txtNotification.Text, oInvoice.Unique_Id)
                                If nStart > 0 Then
                                    ' InStr gives 1-based positions and SelectionStart is 0-based,
                                    ' so one is subtracted.
                                    txtNotification.SelectionStart = nStart - 1
                                    txtNotification.SelectionLength = VB.Len(oInvoice.Unique_Id)
                                    txtNotification.SelectionColor = System.Drawing.Color.Blue
                                    txtNotification.SelectionLength = 0
                                End If
                            Else
                                If Len(oInvoice.InvoiceNo) > 0 Then
                                    ' find out Selstart and sellength, and mark the txtText with blue
                                    nStart = FindSelStartAndLength(txtNotification.Text, Trim(myRow.Cells.Item(lColMatchedInvoice).Value), lSelLength, False)
                                    If nStart > 0 Then
                                        txtNotification.SelectionStart = nStart - 1
                                        txtNotification.SelectionLength = CInt(lSelLength)
                                        txtNotification.SelectionColor = System.Drawing.Color.Blue
                                        txtNotification.SelectionLength = 0
                                    End If
                                End If
                            End If

                            If oInvoice.MON_InvoiceAmount < 0 Then
                                ' Negative amounts go to the debit column as a positive number:
                                ' -50000 with discount 1000 gives (-49000) / -100 = 490.00;
                                ' positive 50000 minus 1000 gives 490.00 credit.
                                myRow.Cells.Item(lColMatchedAmountDebit).Value = VB6.Format(((oInvoice.MON_InvoiceAmount + oInvoice.MON_DiscountAmount) / -100), "##,##0.00")
                            Else
                                myRow.Cells.Item(lColMatchedAmountCredit).Value = VB6.Format(((oInvoice.MON_InvoiceAmount - oInvoice.MON_DiscountAmount) / 100), "##,##0.00")
                            End If
                            If bUseOriginalAmount Then
                                myRow.Cells.Item(lColMatchedCurrency).Value = oPayment.MON_OriginallyPaidCurrency
                            Else
                                myRow.Cells.Item(lColMatchedCurrency).Value = oPayment.MON_InvoiceCurrency
                            End If
                            If lColMatchedExchangeRate > 0 Then
                                ' The exchange rate is written only when it is not equal to 0; in
                                ' one special case it is written only for rows whose MyField is
                                ' "BACKPAY".
                                If Not IsEqualAmount(0, oPayment.MON_LocalExchRate) Then
                                    ' 07.02.2012 - When amount is posted with backpayments
                                    If sSpecial = "UTLEIEMEGLEREN" Then
                                        If oInvoice.MyField = "BACKPAY" Then
                                            myRow.Cells.Item(lColMatchedExchangeRate).Value = oPayment.MON_LocalExchRate
                                        End If
                                    Else
                                        myRow.Cells.Item(lColMatchedExchangeRate).Value = oPayment.MON_LocalExchRate
                                    End If
                                End If
                            End If
                            If lColMatchedDiscountAmount > 0 Then
                                myRow.Cells.Item(lColMatchedDiscountAmount).Value = VB6.Format((oInvoice.MON_DiscountAmount / 100), "##,##0.00")
                            End If
                            If lColMatchedARName > 0 Then
                                myRow.Cells.Item(lColMatchedARName).Value = oInvoice.MATCH_ERPName
                            End If
                            If bMultiMatch = True Then
                                ' find invoice no, and put into Column lColMatchedFreetext.
                                bMatchFound = False
                                For Each oFreetext In oInvoice.Freetexts
                                    ' An asterisk at position BtneMail in any of the invoice's
                                    ' freetexts marks its Unique_Id with a trailing "*".
                                    If Mid(oFreetext.Text, BtneMail, 1) = "*" Then
                                        bMatchFound = True
                                    End If
                                Next
                                If bMatchFound = True Then
                                    myRow.Cells.Item(lColMatchedFreetext).Value = oInvoice.Unique_Id & "*"
                                Else
                                    myRow.Cells.Item(lColMatchedFreetext).Value = oInvoice.Unique_Id
                                End If
                            Else
                                If sSpecial = "EVRITOR_ADYEN" Then
                                    For Each oFreetext In oInvoice.Freetexts
                                        ' Each freetext overwrites the cell, so the invoice's last
                                        ' freetext is the one shown.
                                        myRow.Cells.Item(lColMatchedFreetext).Value = oFreetext.Text
                                    Next
                                Else
                                    ' Qualifier 4 texts are joined with no separator; over 40
                                    ' characters they are cut to the first 40 plus "...".
                                    iCounter = 0
                                    sTmp = ""
                                    For Each oFreetext In oInvoice.Freetexts
                                        If oFreetext.Qualifier = 4 Then
                                            If iCounter = 0 Then
                                                sTmp = oFreetext.Text
                                            Else
                                                sTmp = sTmp & oFreetext.Text
                                            End If
                                            iCounter = iCounter + 1
                                        End If
                                    Next
                                    If Not EmptyString(sTmp) Then
                                        If sTmp.Length > 40 Then
                                            sTmp = sTmp.Substring(0, 40) & "..."
                                        Else

                                        End If
                                        myRow.Cells.Item(lColMatchedFreetext).Value = sTmp
                                    End If
                                End If
                            End If
                            ' 23.03.2005 - set hidden columns
                            If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnGL Then
                                myRow.Cells.Item(lColMatchedLedgerAccount).Value = oInvoice.MATCH_ID
                            ElseIf oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.Matched Then
                                myRow.Cells.Item(lColMatchedMatchID).Value = oInvoice.MATCH_ID
                            ElseIf oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnCustomer Then
                                myRow.Cells.Item(lColMatchedCustomerNo).Value = oInvoice.MATCH_ID
                                ' 18.03.2013 - Added this line to set value for AKontoID-column
                                myRow.Cells.Item(lColMatchedAKontoID).Value = oInvoice.MATCH_ID
                            ElseIf oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnSupplier Then
                                myRow.Cells.Item(lColMatchedMatchID).Value = oInvoice.MATCH_ID
                            Else
                                ' if we put in more than one item from ERP-grid, no MATCH_ID has been found
                                If Not bMultiMatch Then
                                    ' An unknown match type with no multi-match warns the user but
                                    ' still adds the row.
                                    MsgBox(LRS(60170, Nothing, Nothing, Nothing), MsgBoxStyle.Exclamation)
                                End If
                            End If
                            If sSpecial <> "AKTIV_KAPITAL" Then
                                myRow.Cells.Item(lColMatchedMyField).Value = oInvoice.MyField
                            End If

                            If sSpecial = "LINDORFF" Then
                                ' In this special case the pay code and role cells are combo boxes
                                ' filled from the invoice's Extra1 and from its invoice number and
                                ' MyField.
                                myComboBoxCell = CType(myRow.Cells.Item(lColMatchedPayCode), System.Windows.Forms.DataGridViewComboBoxCell)
                                Call Evdarel_PopulateWithRole(myComboBoxCell, oInvoice.Extra1)
                            End If

                            If sSpecial = "LINDORFF" Then
                                myComboBoxCell = CType(myRow.Cells.Item(lColMatchedRole), System.Windows.Forms.DataGridViewComboBoxCell)
                                iCounter = 0
                                If Not EmptyString(oInvoice.InvoiceNo) Then
                                    myComboBoxCell.Items.Add(EvdarelGetDifferentRoles_New(myComboBoxCell, oInvoice.InvoiceNo, oInvoice.MyField))
                                    ' Selects the first entry; iCounter was just reset to 0.
                                    myComboBoxCell.Value = iCounter
                                End If
                            End If

                            ' Added 13.07.2017
                            If sSpecial = "SISMO" Then
                                myRow.Cells.Item(lColMatchedRole).Value = oInvoice.MyField
                            End If

                            If sSpecial = "AKTIV_KAPITAL" Then
                                ' Added if  23.06.2011
                                If oInvoice.MyField = "AVDRAGSKID" Then
                                    ' In this special case MyField is shown as an editable boolean
                                    ' that is True only for "AVDRAGSKID".
                                    myRow.Cells.Item(lColMatchedMyField).Value = True
                                Else
                                    myRow.Cells.Item(lColMatchedMyField).Value = False
                                End If
                                ' Let user change this value
                                myRow.Cells.Item(lColMatchedMyField).ReadOnly = False
                            End If

                        Else
                            ' Added 04072017
                            If sSpecial = "BUTIKKDRIFT_TELLER" Then
                                ' For unmatched invoices in this special case, 68 characters of
                                ' the text are coloured red; nStart becomes 2, or 36 past the
                                ' previous start once it is no longer below BtnFindAmount.
                                If nStart < BtnFindAmount Then
                                    nStart = 2
                                Else
                                    nStart = iSelStart + 36
                                End If
                                txtNotification.SelectionStart = nStart - 1
                                txtNotification.SelectionLength = 68
                                txtNotification.SelectionColor = System.Drawing.Color.Red
                                txtNotification.SelectionLength = 0
                            End If
                        End If
                        ' This runs for every invoice, so the next invoice's red marking starts
                        ' from this invoice's position.
                        iSelStart = nStart
                        ' 030507
                        If Not myRow Is Nothing Then

                            ' Added 170407
                            If sSpecial = "GARDAVEX" Then
                                ' ta med beskrivelse i Friteksten
                                If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched Then
                                    ' In this special case, final matched invoices take their
                                    ' freetext column from qualifier 4 and 5 texts, and the last
                                    ' such text wins.
                                    If oInvoice.MATCH_Matched = True And oInvoice.MATCH_Final = True Then
                                        ' ta med beskrivelse
                                        For Each oFreetext In oInvoice.Freetexts
                                            If oFreetext.Qualifier = 4 Or oFreetext.Qualifier = 5 Then
                                                myRow.Cells.Item(lColMatchedFreetext).Value = oFreetext.Text
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                            ' Added 23.03.2017
                            If sSpecial = "LHL" Then
                                ' This writes to the invoice object itself, not only to the grid,
                                ' putting the result account found for the receiving account into
                                ' Dim1.
                                oInvoice.Dim1 = sGLResultAccount
                            End If
                            ' Added 24.03.2017
                            If sSpecial = "GRIEG" Then
                                ' get InternalDim3 for this payment from payment:
                                myRow.Cells.Item(lColMatchedDimension3).Value = oPayment.Invoices(1).Dim3
                            End If

                            ' Added 15.12.2015 - when original amount in a currency <> NOK
                            myRow.Cells.Item(lColMatchedCurrencyAmount).Value = VB6.Format((oInvoice.MON_CurrencyAmount / 100), "##,##0.00")
                            myRow.Cells.Item(lColMatchedCurrency2).Value = oInvoice.MON_Currency

                            ' Added 26.02.2015 - Dimension1 - 10
                            myRow.Cells.Item(lColMatchedDimension1).Value = oInvoice.Dim1
                            myRow.Cells.Item(lColMatchedDimension2).Value = oInvoice.Dim2
                            myRow.Cells.Item(lColMatchedDimension3).Value = oInvoice.Dim3
                            myRow.Cells.Item(lColMatchedDimension4).Value = oInvoice.Dim4
                            myRow.Cells.Item(lColMatchedDimension5).Value = oInvoice.Dim5
                            myRow.Cells.Item(lColMatchedDimension6).Value = oInvoice.Dim6
                            myRow.Cells.Item(lColMatchedDimension7).Value = oInvoice.Dim7
                            myRow.Cells.Item(lColMatchedDimension8).Value = oInvoice.Dim8
                            myRow.Cells.Item(lColMatchedDimension9).Value = oInvoice.Dim9
                            myRow.Cells.Item(lColMatchedDimension10).Value = oInvoice.Dim10

                            ' Added 26.02.2015 MyField2 and MyField3
                            myRow.Cells.Item(lColMatchedMyField2).Value = oInvoice.MyField2
                            myRow.Cells.Item(lColMatchedMyField3).Value = oInvoice.MyField3
                            myRow.Cells.Item(lColBackPaymentAccount).Value = oInvoice.BackPaymentAccount

                            ' Each row is inserted above the grid's last two rows, so those rows
                            ' stay at the bottom while matched invoices keep their order.
                            gridMatched.Rows.Insert(gridMatched.RowCount - 2, myRow)
                        End If
                    Next 'For each oInvoice - Add matched items to the grid

                    ' All matched rows are inserted between sprMatched_Melt and sprMatched_Freeze;
                    ' new inserts should stay inside that pair.
                    sprMatched_Freeze()

                End If

                ' The totals are recalculated after the rows are added, so they include the
                ' inserted matched rows.
                sprMatchedUpdateTotalLine()

                ' mark AmountDebit or AmountCredit.
                gridMatched.CurrentCell = gridMatched(iFirstEditableColumn, 0)

                ' 17.11.2006
                DuplicatesInsprERP()


                ' WM_SETREDRAW with True turns drawing of the grid back on through the Win32
                ' SendMessage call, and Refresh repaints it.
                SendMessage(gridMatched.Handle, WM_SETREDRAW, True, 0)
                gridMatched.Refresh()

            End If

            'Handle payment
            OmitPayment(False)

            ' Set focus on Search box
            If bLoaded And ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Enabled = True And ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Visible = True Then
                If bNoERPConnection Then
                    ' If we skip showing of any ERP-items, set focus into matched grid
                    SetFocusInsprMatched()
                End If
            Else
                If bNoERPConnection Then
                    ' Set focus back to the matched grid
                    gridMatched.TabIndex = 0
                End If
            End If

            ' 17.11.2006
            ShowProgressInHeading()

            ' Movement buttons are updated once the payment and its position are known.
            EnableDisableMovementButtons()

            ' Moves the caret to the start so the top of the notification text is shown.
            txtNotification.SelectionStart = 0

            If bNewPayment Then
                ' For pay code 629 the plus and minus images are shown through ShowHidePlusMinus;
                ' for all other codes they are hidden and disabled.
                If oPayment.PayCode = "629" Then ' Expense report. Added 30.07.2019
                    ShowHidePlusMinus(True, True, True)
                Else
                    imgPlus.Visible = False
                    imgPlus.Enabled = False
                    imgMinus.Visible = False
                    imgMinus.Enabled = False
                End If
                ' 06.02.2018
                If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched Then
                    ' For a fully matched payment, either the first matched invoice number is
                    ' searched, or a free search runs for each collected customer number.
                    If bThisIsIntrum And Not EmptyString(sSingleIntrumNo) Then
                        FindInvoice(sSingleIntrumNo)
                    Else
                        For Each sCustomerNo As String In alMatchedCustomers
                            ' 06.02.2018
                            Dim bAKontoMatchWithoutMatchedInvoices As Boolean = False
                            Dim iQueryCounter As Integer = 0
                            ' Looks for the first query whose flag at aQueryArray(0, BtnSave, n)
                            ' is "True"; Exit For leaves the counter at that index.
                            For iQueryCounter = 0 To UBound(aQueryArray, 3)
                                If aQueryArray(0, BtnSave, iQueryCounter) = "True" Then
                                    bAKontoMatchWithoutMatchedInvoices = True
                                    Exit For
                                End If
                            Next iQueryCounter
                            If bAKontoMatchWithoutMatchedInvoices Then
                                ' The free-search index is the query position minus 3, so a match
                                ' at position 5 runs FreeSearch(2, "", customer number).
                                FreeSearch(CShort(iQueryCounter - 3), "", sCustomerNo)
                            End If
                        Next
                    End If
                End If

            End If

            ' If the clipboard holds text, it is replaced with an empty string, retried up to 5
            ' times at 200 ms intervals.
            If Not EmptyString(My.Computer.Clipboard.GetText) Then
                Clipboard.SetDataObject("", False, 5, 200)
            End If
            ToolbarMatchManual.Focus()
            ' The toolbar gets focus first, so that focus can then reach the invoice search box it
            ' hosts.
            txtInvoiceSeek.Focus()

            txtDemoText.Visible = False
            ' The demo text and its exit picture are hidden for each payment, and the button is
            ' reset to its show caption.
            cmdDemo.Text = "Vis demotekst"
            PictureDemoExit.Visible = False

            ' 02.02.2011
            If sSpecial = "DEMO" Then
                cmdDemo.Visible = True
            Else
                cmdDemo.Visible = False
            End If

            If sSpecial = "SISMO" Then
                ' The set-code combo goes back to its first entry for each payment shown.
                cmbSISMOSetCode.SelectedIndex = 0
            End If

            ' can not set focus to invoicesearch if no invoicesearch here:
            bOK = True
            ' added 230207
            If sSpecial = "GARDAVEX_APTIC" Then
                ' In this special case the invoice search box may be hidden, either by itself or
                ' through the toolbar, so focus is only set when both are visible.
                If Not ToolbarMatchManual.Visible Then
                    bOK = False
                Else
                    If Not txtInvoiceSeek.Visible Then
                        bOK = False
                    End If
                End If
            End If
            ' Sets focus to invoicefield only for new payments:
            If bOK Then
                ' txtInvoiceSeek is a toolbar host item, so its Control becomes the form's active
                ' control.
                Me.ActiveControl = txtInvoiceSeek.Control
            End If
            ' reset filterselections for NEW payment;
            bFilterIsOn = bFilterDefaultValue
            bFilterInUse = False
            bInitialPresentation = False
            sSingleIntrumNo = vbNullString
        Catch ex As Exception
            ' The error text comes from Err.Description; answering No runs End, which stops the
            ' whole application at once.
            If MsgBox("Error in ShowData" & vbCrLf & Err.Description & vbCrLf & "Continue?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                End
            End If
        End Try

    End Sub
End Class
