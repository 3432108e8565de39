' Event handlers for the manual matching form: one edits the payer's name and address, and the
' others act on the selected gridERP row. The name button fills a modal dialog from oPayment,
' reads the edits back when the dialog's bStoreInfo is set, saves them through
' oBabelFiles.MATCH_SaveNameAndAddress and refreshes the payer labels. Each grid menu handler
' takes TotalDebit minus TotalCredit as its amount and passes it to UpdateSpreads with text and a
' tag chosen by the form-level sSpecial. All handlers rely on state shared across the form:
' sSpecial, oPayment, gridERP_row and the lCol_ column indexes.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class frmMATCH_Manual
	Inherits System.Windows.Forms.Form

	' ************** Code to connect to the dB for list of accounts
	' End connection to ERP database

	''' <summary>
	''' Opens the name and address dialog prefilled from oPayment, and writes the edits back when
	''' the user confirms. SELLATRA does nothing.
	''' </summary>
	Private Sub cmdDRADERANameAddress_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdDRADERANameAddress.Click
		Dim sMySQL As String
		Dim i As Integer
		Dim iContainer As Integer
		Dim dAmount As Double
		Dim dAmountToSpread As Double
		Dim dAmountInCurrency As Double
		Dim bSpreadAll As Boolean
		Dim sText As String
		Dim dVATRate As Double
		Dim dVATAmount As Double
		Dim bNegativeAssignment As Boolean
		Dim sTmp As String

		Dim dMATCH_MatchLevel As Double

		Try
			Dim j As Integer

			' The SELLATRA case is empty, so for that value nothing is shown and oPayment is left
			' as it is.
			Select Case sSpecial

				Case "SELLATRA"

				Case Else

					' Works on the default instance of the dialog, so the prefill, the modal show
					' and the read-back below all use the same object.
					With frmDRADERANameAddress
						.txtName.Text = Trim(oPayment.E_Name)
						.txtAddress1.Text = Trim(oPayment.E_Adr1)
						.txtAddress2.Text = Trim(oPayment.E_Adr2)
						.txtAddress3.Text = Trim(oPayment.E_Adr3)
						.txtZipCode.Text = Trim(oPayment.E_Zip)
						' NORSK_FENRATIA uses the city box for the country code. Its label is
						' changed to "Landkode:" further down.
						If sSpecial = "NORSK_FENRATIA" Then
							.txtCity.Text = Trim(oPayment.E_CountryCode)
						Else
							.txtCity.Text = Trim(oPayment.E_City)
						End If
						' Index 0 is "Person" and index 1 is "Bedrift". Index 1 pairs with ExtraD1
						' values that start with "A", here and in the write-back below.
						.cmbType.Items.Add("Person")
						.cmbType.Items.Add("Bedrift")
						' 03.01.2017 - E-ExtraD1 charindex
						If Strings.Left(oPayment.ExtraD1, 1) = "A" Then
							.cmbType.SelectedIndex = 1
						Else
							.cmbType.SelectedIndex = 0
						End If

						If sSpecial = "KN" Then
							.cmbCompanyType.Visible = False
						ElseIf sSpecial = "NORSK_FENRATIA" Then
							' 05.06.2017 E- Mulighet for Gaveavtaler, og da treng vi ei liste i rullegardinet
							sMySQL = "SELECT es_type_nr, es_type_navn FROM Egenskap WHERE ES_type_reg = 'A' AND es_type_egenskap = 1"
							' Each row becomes an item of the form "nr - name". If the reader
							' fails, the exception carries the ERP error text and is wrapped again
							' in the Catch at the end.
							oERPDal.SQL = sMySQL
							If oERPDal.Reader_Execute Then
								Do While oERPDal.Reader_ReadRecord
									.cmbCompanyType.Items.Add(oERPDal.Reader_GetString("es_type_nr", True) & " - " & oERPDal.Reader_GetString("es_type_navn", True))
								Loop
							Else
								Throw New Exception(LRSCommon(45002) & oERPDal.ErrorMessage)
							End If
							j = 0
							' 19.10.2017 - Ny håndtering av Gaveavtalenr
							If Len(oPayment.ExtraD2) > 0 Then
								If Strings.Left(oPayment.ExtraD1, 1) = "A" Then
									' A worked case: if ExtraD2 is "12", then j = 2 and the first
									' three characters of each item are compared with "12 ". So
									' "12 - X" matches, but "123 - Y" does not match, because its
									' third character is not a space.
									j = Len(oPayment.ExtraD2)
									For i = 0 To (.cmbCompanyType.Items.Count - 1)
										' Only the item's leading type number is compared with
										' ExtraD2. If no item matches, SelectedIndex stays as it
										' was.
										If Strings.Left(VB6.GetItemString(.cmbCompanyType, i), j + 1) = oPayment.ExtraD2 & " " Then
											.cmbCompanyType.SelectedIndex = i
											Exit For
										End If
									Next i
									.lblCompanyType.Text = "Type bedrift:"
									.lblCompanyType.Visible = True
									.cmbCompanyType.Visible = True
									.txtGender.Enabled = False
									.txtGender.Visible = False
								Else
									' SelectedIndex 0 assumes the query returned at least one row.
									' On an empty list this assignment raises an exception, which
									' reaches the Catch.
									.cmbCompanyType.SelectedIndex = 0
									.lblCompanyType.Text = "Kjønn:"
									.lblCompanyType.Visible = True
									.cmbCompanyType.Visible = False
									.txtGender.Enabled = True
									.txtGender.Visible = True
									.txtGender.Text = oPayment.ExtraD2
								End If
							Else
								' With no stored ExtraD2, the gender box is shown instead of the
								' type list and gets "I" as its starting value.
								.cmbCompanyType.SelectedIndex = 0
								.lblCompanyType.Text = "Kjønn:"
								.lblCompanyType.Visible = True
								.cmbCompanyType.Visible = False
								.txtGender.Enabled = True
								.txtGender.Visible = True
								.txtGender.Text = "I"
							End If
							' For this special the city box holds the country code, so its label,
							' width and text are replaced. The dialog's own sSpecial is also set,
							' so the dialog knows which layout it is in.
							.lblCity.Text = "Landkode:"
							.txtCity.Width = 400
							.txtCity.Text = Trim(oPayment.E_CountryCode)
							.txtGender.Top = 2760
							.sSpecial = "NORSK_FENRATIA"
						Else
							.cmbCompanyType.Visible = False
							.lblCompanyType.Visible = False
						End If
						' Runs after every field has its final prefill value and before the dialog
						' is shown.
						.StoreLocalVariables()
						' Shown modal, so execution waits here until the dialog closes. After
						' that, bStoreInfo tells whether the edits are to be kept.
						VB6.ShowForm(frmDRADERANameAddress, VB6.FormShowConstants.Modal, Me)
						If .bStoreInfo Then
							' Store info to oPayment
							oPayment.E_Name = Trim$(.txtName.Text)
							oPayment.E_Adr1 = Trim$(.txtAddress1.Text)
							oPayment.E_Adr2 = Trim$(.txtAddress2.Text)
							oPayment.E_Adr3 = Trim$(.txtAddress3.Text)
							oPayment.E_Zip = Trim$(.txtZipCode.Text)
							If sSpecial = "NORSK_FENRATIA" Then
								' Only this special sets ExtraD3 to "UPDATENAME", and its city box
								' is stored as E_CountryCode, not E_City.
								oPayment.ExtraD3 = "UPDATENAME"
								oPayment.E_CountryCode = Trim$(.txtCity.Text)
							Else
								oPayment.E_City = Trim$(.txtCity.Text)
							End If
							If .cmbType.SelectedIndex = 1 Then
								oPayment.ExtraD1 = "A"
								' Mulighet for Gaveavtaler, og da treng vi ei liste i rullegardinet
								' 19.10.2017
								If sSpecial = "NORSK_FENRATIA" Then
									' Account, but split up in two parts
									' Return only numbers
									j = 0
									' 19.10.2017 - ny logikk
									For i = 1 To Len(.cmbCompanyType.Text)
										' Spøre om Mid(.cmbCompanyType.Text, i, 1) er numerisk
										If vbIsNumeric(Mid(.cmbCompanyType.Text, i, 1), "0123456789") Then
											' Let it pass
										Else
											Exit For
										End If
									Next i
									' After the loop, i is one past the last leading digit. "12 -
									' X" stops at i = 3 and gives "12". An all-digit text such as
									' "45" ends the loop with i = 3 and also keeps all of it. An
									' empty text skips the loop, leaves i at 1 and gives "".
									oPayment.ExtraD2 = Strings.Left(.cmbCompanyType.Text, i - 1)
								ElseIf sSpecial <> "KN" Then
									' Other specials keep only the first character of the combo
									' text. KN sets no ExtraD2 here, so its old value stays.
									oPayment.ExtraD2 = Strings.Left(.cmbCompanyType.Text, 1)
								End If
							Else
								oPayment.ExtraD1 = "P"
								' 19.10.2017, ny logikk
								If sSpecial = "NORSK_FENRATIA" Then
									' A person keeps the first character of the gender box as
									' ExtraD2, which is "I" unless the user changed it.
									oPayment.ExtraD2 = Strings.Left(.txtGender.Text, 1)
								End If
							End If

							' Called only after every oPayment field has been updated, so the save
							' sees the edited values.
							oBabelFiles.MATCH_SaveNameAndAddress()

							lblPayerName.Text = oPayment.E_Name
							lblPayersAdr1.Text = oPayment.E_Adr1
							lblPayersAdr2.Text = oPayment.E_Adr2
							' The third label line is built as zip, city and Adr3. Under
							' NORSK_FENRATIA the edit went to E_CountryCode, so the city shown
							' here is the old E_City.
							lblPayersAdr3.Text = Trim$(oPayment.E_Zip) & " " & Trim(oPayment.E_City) & " " & Trim$(oPayment.E_Adr3)

							' KN shows only the type letter, because it keeps no ExtraD2 from this
							' dialog. Other specials show the type and ExtraD2 joined by "-".
							If sSpecial = "KN" Then
								lblDRADERAType.Text = oPayment.ExtraD1
							Else
								lblDRADERAType.Text = oPayment.ExtraD1 & "-" & oPayment.ExtraD2
							End If
						End If

						' Closes the dialog whether or not the user confirmed.
						frmDRADERANameAddress.Close()

					End With

			End Select

		Catch ex As Exception

			' Adds the handler name to the front of the message. Only the message text is carried
			' into the new exception.
			Throw New Exception("Function: cmdDRADERANameAddress" & vbNewLine & ex.Message)

		End Try

	End Sub
	''' <summary>
	''' Splits the current row into three spreads through UpdateSpreads. "Hovedstol" gets the row's
	''' full amount, then "Renter" and "MVA" get zero amounts, with the eighth argument set to True
	''' for the last two. Between the calls, the check cell in column 0 is cleared. Nothing happens
	''' when lCol_Amount is 0 or less.
	''' </summary>
	Public Sub mnuQuaneRiaExCollectioInterestANDVATgridERP_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuQuaneRiaExCollectioInterestAndVATgridERP.Click
		Dim dAmount As Double


		With gridERP

			If lCol_Amount > 0 Then

				' Gjør ikke noenting med belop!
				dAmount = .Rows(gridERP_row).Cells(lCol_Amount).Value

				' Splitt opp i Hovedstol, Renter, MVA
				' 1 - Hovedstol
				UpdateSpreads((lCol_Amount), gridERP_row, dAmount, dAmount, False, "Hovedstol", False, False, "", 0, "", "")

				' remove the X:
				.Rows(gridERP_row).Cells(0).Value = False

				' 2 - Renter
				UpdateSpreads((lCol_Amount), gridERP_row, 0, 0, False, "Renter", False, True, "", 0, "", "")

				' remove the X:
				.Rows(gridERP_row).Cells(0).Value = False

				' 2 - MVA
				UpdateSpreads((lCol_Amount), gridERP_row, 0, 0, False, "MVA", False, True, "", 0, "", "")

			End If

		End With

	End Sub

	''' <summary>
	''' Context menu item 1. The net amount TotalDebit minus TotalCredit is passed as both amount
	''' arguments to UpdateSpreads, and sSpecial picks the text and tag. A value of sSpecial not
	''' tested here leaves the row unchanged.
	''' </summary>
	Public Sub mnuSpecialgridERP1_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuSpecialgridERP1.Click
		Dim dDebitAmount As Double
		Dim dCreditAmount As Double
		Dim sTmp As String
		Dim sAutoText As String
		Dim oInvoice As valdeNia.Invoice
		Dim oFreetext As valdeNia.Freetext
		Dim bSpreadAll As Boolean
		Dim bAllowChangeOfInitialAmount As Boolean
		Dim bAddToExisting As Boolean
		Dim sSpecialMessage As String
		Dim dAmountSpecial As Double

		' Sett opp Special direkte fra gridet - knapp 1
		dDebitAmount = TotalDebit()
		dCreditAmount = TotalCredit()

		If sSpecial = "GALRATOR" Then
			With gridERP
				' Rewrites the row's invoice number: a leading "0" is added and today's date in
				' YYMMDD form is appended. For "4711" this gives "04711" followed by six digits.
				' The change is applied on each click, so a second click builds on the already
				' rewritten value.
				.Rows(gridERP_row).Cells(lCol_InvoiceNo).Value = "0" & Trim$(CStr(.Rows(gridERP_row).Cells(lCol_InvoiceNo).Value)) & VB6.Format(Now, "YYMMDD")
			End With
		End If

		' 07.10.2021 - AUTOMATE for GALRATORnN
		If sSpecial = "GALRATOR" Then
			sTmp = gridERP.Rows(gridERP_row).Cells(lCol_InvoiceNo).Value
			UpdateSpreads((lCol_Amount), gridERP_row, dDebitAmount - dCreditAmount, dDebitAmount - dCreditAmount, False, sTmp, False, False, "GALRATOR_DELINNFRIELSE", 0, "", "")

		ElseIf sSpecial = "VISMA_COLLECTORS" Then
			' The text is the external client number, customer number and invoice number joined by
			' "-", for example "C1-200-4711".
			sTmp = gridERP.Rows(gridERP_row).Cells(lCol_ExternalClientNo).Value
			sTmp = sTmp & "-" & gridERP.Rows(gridERP_row).Cells(lCol_CustomerNo).Value
			sTmp = sTmp & "-" & gridERP.Rows(gridERP_row).Cells(lCol_InvoiceNo).Value
			UpdateSpreads((lCol_Amount), gridERP_row, dDebitAmount - dCreditAmount, dDebitAmount - dCreditAmount, False, sTmp, False, False, "VISMACOLLECTORS_INKASSO", 0, "", "")

		ElseIf sSpecial = "GARDAVEX_FAS" Then

			UpdateSpreads((lCol_Amount), gridERP_row, dDebitAmount - dCreditAmount, dDebitAmount - dCreditAmount, False, sTmp, False, False, "GARDAVEX_FAS_SPECIALREPORT", 0, "", "")

		ElseIf sSpecial = "WELRARIO_EQ" Then

			' Net amounts below 0.00000001, which includes zero and credit surpluses, are refused
			' with a message and no spread is made.
			If dDebitAmount - dCreditAmount < 0.00000001 Then
				MsgBox(LRS(60445), MsgBoxStyle.Information) ' "Det kan ikke velges 100% fordring"
				Exit Sub
			End If

			' New in version 2.05
			' Avvist
			' Vis starten på hver fremovervendte freetext.
			sTmp = ""
			' For an OCR pay code the text is "Avvist ", with a suffix when there is more than one
			' invoice. Otherwise the freetexts are joined, each with a leading space.
			If IsOCR(oPayment.PayCode) Then
				sTmp = "Avvist "
				If oPayment.Invoices.Count > 1 Then
					sTmp = sTmp & "flere fakturaer."
				End If

			Else
				For Each oInvoice In oPayment.Invoices
					For Each oFreetext In oInvoice.Freetexts
						sTmp = sTmp & " " & oFreetext.Text
						If sTmp.Length > 40 Then
							' This ends only the inner loop. The next invoice still appends at
							' least its first freetext, so the text can run well past 40
							' characters.
							Exit For
						End If
					Next oFreetext
				Next oInvoice
			End If


			sAutoText = ""

			' WELRARIO_EQ passes True as the fifth argument and uses the menu number, here "1", as
			' the tag. sAutoText is always empty in this handler.
			UpdateSpreads((lCol_Amount), gridERP_row, dDebitAmount - dCreditAmount, dDebitAmount - dCreditAmount, True, sTmp, False, False, "", 0, "1", sAutoText)

		End If

	End Sub
	''' <summary>
	''' Context menu item 2. GALRATOR gets the same invoice number rewrite as item 1, but with the
	''' FULLINNFRIELSE tag. WELRARIO_EQ uses the contract number as both the spread text and the
	''' auto text.
	''' </summary>
	Public Sub mnuSpecialgridERP2_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuSpecialgridERP2.Click

		Dim dDebitAmount As Double
		Dim dCreditAmount As Double
		Dim sTmp As String
		Dim sAutoText As String

		' Sett opp Special direkte fra gridet - knapp 2
		dDebitAmount = TotalDebit()
		dCreditAmount = TotalCredit()

		If sSpecial = "GALRATOR" Then
			With gridERP
				.Rows(gridERP_row).Cells(lCol_InvoiceNo).Value = "0" & Trim$(CStr(.Rows(gridERP_row).Cells(lCol_InvoiceNo).Value)) & VB6.Format(Now, "YYMMDD")
			End With
		End If

		' 07.10.2021 - AUTOMATE for GALRATORnN
		If sSpecial = "GALRATOR" Then
			sTmp = gridERP.Rows(gridERP_row).Cells(lCol_InvoiceNo).Value
			UpdateSpreads((lCol_Amount), gridERP_row, dDebitAmount - dCreditAmount, dDebitAmount - dCreditAmount, False, sTmp, False, False, "GALRATOR_FULLINNFRIELSE", 0, "", "")
		ElseIf sSpecial = "WELRARIO_EQ" Then

			If dDebitAmount - dCreditAmount < 0.00000001 Then
				MsgBox(LRS(60445), MsgBoxStyle.Information) ' "Det kan ikke velges 100% fordring"
				Exit Sub
			End If


			If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20191009" And Not RunTime() Then
				MsgBox("Fanget høyreklikk Utkjøpsakonto.")
			End If


			sTmp = ""
			sTmp = QUARONIA_RetrieveKontraktsnumber()
			' "Kontr.nr." is the value returned when no contract number is found. In that case the
			' auto text is empty, but the spread text still reads "Utkjøp Kontr.nr.".
			If sTmp = "Kontr.nr." Then
				' Not found - set as empty, and do not add starttext
				sAutoText = ""
			Else
				sAutoText = sTmp
			End If

			' Kontonr over?
			UpdateSpreads((lCol_Amount), gridERP_row, dDebitAmount - dCreditAmount, dDebitAmount - dCreditAmount, True, "Utkjøp " & sTmp, False, False, "", 0, "2", sAutoText)


		End If

	End Sub
	''' <summary>
	''' Context menu item 3, used only for WELRARIO_EQ. It follows the same contract number lookup
	''' as item 2, with the "Startleie " prefix and tag "3".
	''' </summary>
	Public Sub mnuSpecialgridERP3_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuSpecialgridERP3.Click

		Dim dDebitAmount As Double
		Dim dCreditAmount As Double
		Dim sTmp As String
		Dim sAutoText As String

		' Sett opp Special direkte fra gridet - knapp 3
		dDebitAmount = TotalDebit()
		dCreditAmount = TotalCredit()

		If sSpecial = "WELRARIO_EQ" Then

			If dDebitAmount - dCreditAmount < 0.00000001 Then
				MsgBox(LRS(60445), MsgBoxStyle.Information) ' "Det kan ikke velges 100% fordring"
				Exit Sub
			End If

			sTmp = ""
			sTmp = QUARONIA_RetrieveKontraktsnumber()
			If sTmp = "Kontr.nr." Then
				' Not found - set as empty, and do not add starttext
				sAutoText = ""
			Else
				sAutoText = sTmp
			End If


			' 20 Tiltakspakke corona 2020
			UpdateSpreads((lCol_Amount), gridERP_row, dDebitAmount - dCreditAmount, dDebitAmount - dCreditAmount, True, "Startleie " & sTmp, False, False, "", 0, "3", sAutoText)

		End If

	End Sub
	''' <summary>
	''' Context menu item 4, used only for WELRARIO_EQ. The spread text is the contract number
	''' alone, or "Kontr.nr." when none is found, and the tag is "4".
	''' </summary>
	Public Sub mnuSpecialgridERP4_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuSpecialgridERP4.Click

		Dim dDebitAmount As Double
		Dim dCreditAmount As Double
		Dim sTmp As String
		Dim sAutoText As String

		' Sett opp Special direkte fra gridet - knapp 4
		dDebitAmount = TotalDebit()
		dCreditAmount = TotalCredit()

		If sSpecial = "WELRARIO_EQ" Then

			If dDebitAmount - dCreditAmount < 0.00000001 Then
				MsgBox(LRS(60445), MsgBoxStyle.Information) ' "Det kan ikke velges 100% fordring"
				Exit Sub
			End If

			sTmp = ""
			sTmp = QUARONIA_RetrieveKontraktsnumber()
			If sTmp = "Kontr.nr." Then
				' Not found - set as empty, and do not add starttext
				sAutoText = ""
			Else
				sAutoText = sTmp
			End If

			UpdateSpreads((lCol_Amount), gridERP_row, dDebitAmount - dCreditAmount, dDebitAmount - dCreditAmount, True, sTmp, False, False, "", 0, "4", sAutoText)

		End If

	End Sub
	''' <summary>
	''' Context menu item 5, used only for WELRARIO_EQ. After the positive amount check, it passes
	''' empty spread and auto texts with tag "5".
	''' </summary>
	Public Sub mnuSpecialgridERP5_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuSpecialgridERP5.Click

		Dim dDebitAmount As Double
		Dim dCreditAmount As Double
		Dim sTmp As String
		Dim sAutoText As String

		dDebitAmount = TotalDebit()
		dCreditAmount = TotalCredit()

		If sSpecial = "WELRARIO_EQ" Then

			If dDebitAmount - dCreditAmount < 0.00000001 Then
				MsgBox(LRS(60445), MsgBoxStyle.Information) ' "Det kan ikke velges 100% fordring"
				Exit Sub
			End If

			sTmp = ""
			UpdateSpreads((lCol_Amount), gridERP_row, dDebitAmount - dCreditAmount, dDebitAmount - dCreditAmount, True, sTmp, False, False, "", 0, "5", "")


		End If

	End Sub
	''' <summary>
	''' Context menu item 6, used only for WELRARIO_EQ. It builds the same OCR or freetext text as
	''' item 1, but uses tag "6".
	''' </summary>
	Public Sub mnuSpecialgridERP6_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuSpecialgridERP6.Click
		Dim dDebitAmount As Double
		Dim dCreditAmount As Double
		Dim sTmp As String
		Dim sAutoText As String
		Dim oInvoice As valdeNia.Invoice
		Dim oFreetext As valdeNia.Freetext

		' Sett opp Special direkte fra gridet - knapp 6
		dDebitAmount = TotalDebit()
		dCreditAmount = TotalCredit()

		If sSpecial = "WELRARIO_EQ" Then
			If dDebitAmount - dCreditAmount < 0.00000001 Then
				MsgBox(LRS(60445), MsgBoxStyle.Information) ' "Det kan ikke velges 100% fordring"
				Exit Sub
			End If

			' Avvist
			' Vis starten på hver fremovervendte freetext.
			sTmp = ""
			If IsOCR(oPayment.PayCode) Then
				sTmp = "Avvist "
				If oPayment.Invoices.Count > 1 Then
					sTmp = sTmp & "flere fakturaer."
				End If

			Else
				For Each oInvoice In oPayment.Invoices
					For Each oFreetext In oInvoice.Freetexts
						sTmp = sTmp & " " & oFreetext.Text
						' As in item 1, this leaves only the inner loop, so each later invoice
						' adds at least one more freetext.
						If sTmp.Length > 40 Then
							Exit For
						End If
					Next oFreetext
				Next oInvoice
			End If

			sAutoText = ""

			UpdateSpreads((lCol_Amount), gridERP_row, dDebitAmount - dCreditAmount, dDebitAmount - dCreditAmount, True, sTmp, False, False, "", 0, "6", sAutoText)

		End If

	End Sub
	''' <summary>
	''' Context menu item 7, used only for WELRARIO_EQ. It uses the contract number lookup, the
	''' "Innfrielse " prefix and tag "7".
	''' </summary>
	Public Sub mnuSpecialgridERP7_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuSpecialgridERP7.Click

		Dim dDebitAmount As Double
		Dim dCreditAmount As Double
		Dim sTmp As String
		Dim sAutoText As String

		' Sett opp Special direkte fra gridet - knapp 7
		dDebitAmount = TotalDebit()
		dCreditAmount = TotalCredit()

		If sSpecial = "WELRARIO_EQ" Then

			If dDebitAmount - dCreditAmount < 0.00000001 Then
				MsgBox(LRS(60445), MsgBoxStyle.Information) ' "Det kan ikke velges 100% fordring"
				Exit Sub
			End If

			sTmp = ""
			sTmp = QUARONIA_RetrieveKontraktsnumber()
			If sTmp = "Kontr.nr." Then
				' Not found - set as empty, and do not add starttext
				sAutoText = ""
			Else
				sAutoText = sTmp
			End If


			UpdateSpreads((lCol_Amount), gridERP_row, dDebitAmount - dCreditAmount, dDebitAmount - dCreditAmount, True, "Innfrielse " & sTmp, False, False, "", 0, "7", sAutoText)

		End If

	End Sub
	''' <summary>
	''' Context menu item 8, used only for WELRARIO_EQ. It works like item 5, with empty texts and
	''' tag "8".
	''' </summary>
	Public Sub mnuSpecialgridERP8_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuSpecialgridERP8.Click

		Dim dDebitAmount As Double
		Dim dCreditAmount As Double
		Dim sTmp As String
		Dim sAutoText As String

		dDebitAmount = TotalDebit()
		dCreditAmount = TotalCredit()

		If sSpecial = "WELRARIO_EQ" Then

			If dDebitAmount - dCreditAmount < 0.00000001 Then
				MsgBox(LRS(60445), MsgBoxStyle.Information) ' "Det kan ikke velges 100% fordring"
				Exit Sub
			End If

			sTmp = ""
			UpdateSpreads((lCol_Amount), gridERP_row, dDebitAmount - dCreditAmount, dDebitAmount - dCreditAmount, True, sTmp, False, False, "", 0, "8", "")

		End If

	End Sub
	''' <summary>
	''' Context menu item 9 computes the debit and credit totals and then returns without using
	''' them.
	''' </summary>
	Public Sub mnuSpecialgridERP9_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuSpecialgridERP9.Click

		Dim dDebitAmount As Double
		Dim dCreditAmount As Double
		Dim sTmp As String

		' Sett opp Special direkte fra gridet - knapp 9
		dDebitAmount = TotalDebit()
		dCreditAmount = TotalCredit()

	End Sub
	''' <summary>
	''' Context menu item 10 works like item 9: the totals are computed and nothing else changes.
	''' </summary>
	Public Sub mnuSpecialgridERP10_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuSpecialgridERP10.Click

		Dim dDebitAmount As Double
		Dim dCreditAmount As Double
		Dim sTmp As String

		' Sett opp Special direkte fra gridet - knapp 10
		dDebitAmount = TotalDebit()
		dCreditAmount = TotalCredit()

	End Sub

End Class
