' Prepares payments for export using two Excel lookups, then merges them. It also holds two
' smaller passes that tag payments for OCR handling and client grouping. TreatzenmeTorArbeidsgiver
' first reads a person sheet keyed by REF_Own to set E_Account, e_OrgNo and a dated REF_Bank1,
' cancelling payments with no match. It then reads a rate sheet keyed by BANK_Name to convert
' amounts, set currencies and add two invoice freetexts. Only when both sheets are found does it
' merge payments that share REF_Own through zenmeTorCalculateArbeidsgiver and remove the cancelled
' ones. The loop variables oBabelFile, oBatch, oPayment and oInvoice are not declared in these
' functions, so each loop here and in the helper reassigns the same references.
Option Strict Off
Option Explicit On
Imports valdeNia.BabelFiles
Imports valdeNia.BabelFile
Imports valdeNia.Batch
Imports valdeNia.Payment
Imports valdeNia.Invoice
Imports valdeNia.Enums

Imports System.Windows.Forms

Partial Module TreatSpecial
	'XNET - 28.09.2011 - Added next function
	Function TreatzenmeTorArbeidsgiver(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef iFileSetup_ID As Object) As Boolean
		Dim oApp As Microsoft.Office.Interop.Excel.Application
		Dim oBook As Microsoft.Office.Interop.Excel.Workbook
		Dim oSheet As Microsoft.Office.Interop.Excel.Worksheet
		Dim i, j, iCountEmptyLines As Integer
		Dim sTmp As String 'Orgnr
		Dim bResult, bFound As Boolean
		Dim aPersoner(,) As String
		Dim aKurser(,) As String
		Dim sSvenskPersonNr As String
		Dim sOrgNr As String
		Dim sRegNr As String
		Dim sKontonr As String
		Dim sNavn As String
		Dim sBelop As String
		Dim dBelop As Double ' Beløp i norske kroner
		Dim decAmount As Decimal

		' Any runtime error, including a failed Excel open or a bad cell conversion, jumps to
		' err_Renamed, which closes the open workbook unsaved, quits Excel and returns False.
		On Error GoTo err_Renamed
		' bResult stays True only while each required workbook is found; a missing one shows a
		' message box and skips every step after it.
		bResult = True

		'List of employee persnr
		If Dir(oBabelFiles.VB_Profile.Custom1Value) <> "" Then

			'List of Exchange rates
			If Dir(oBabelFiles.VB_Profile.Custom3Value) <> "" Then

				oApp = New Microsoft.Office.Interop.Excel.Application
				' Turning off Excel dialogs keeps the automation from stopping on a prompt.
				oApp.DisplayAlerts = False
				' The third Open argument opens the workbook read-only.
				oBook = oApp.Workbooks.Open(getlongpath(oBabelFiles.VB_Profile.Custom3Value), System.Type.Missing, True, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing)
				oSheet = oBook.Worksheets(1)

				' Row 1 is skipped as a header. Columns used are 1 person number, 2 and 3 name
				' parts joined by a space, 4 reg number, 5 account, 6 amount, and 8 the value
				' later copied to E_Account and e_OrgNo.
				i = 2
				iCountEmptyLines = 0

				Do
					sSvenskPersonNr = ""
					sOrgNr = ""
					sKontonr = ""
					sNavn = ""
					sBelop = ""

					sSvenskPersonNr = oSheet.Cells(i, 1).Value
					sOrgNr = oSheet.Cells(i, 8).Value
					sRegNr = oSheet.Cells(i, 4).Value
					sKontonr = oSheet.Cells(i, 5).Value
					sBelop = oSheet.Cells(i, 6).Value
					sNavn = oSheet.Cells(i, 2).Value & " " & oSheet.Cells(i, 3).Value

					' A row is kept only if it has both a person number and column 8; in aPersoner
					' the first index is the field (0 to 5) and the second is the entry.
					If Not EmptyString(sSvenskPersonNr) And Not EmptyString(sOrgNr) Then
						' Find the ansattes Firmas Organisasjonsnummer
						'Add an employee to our array
						If Array_IsEmpty(aPersoner) Then
							ReDim aPersoner(5, 0)
						Else
							' Redim preserve did not enable us to redim whole second dimension
							'   not just the last one
							ReDim Preserve aPersoner(5, UBound(aPersoner, 2) + 1)
						End If
						aPersoner(0, UBound(aPersoner, 2)) = sSvenskPersonNr
						aPersoner(1, UBound(aPersoner, 2)) = sOrgNr
						aPersoner(2, UBound(aPersoner, 2)) = sRegNr
						aPersoner(3, UBound(aPersoner, 2)) = sKontonr
						aPersoner(4, UBound(aPersoner, 2)) = sBelop
						aPersoner(5, UBound(aPersoner, 2)) = sNavn
					Else
						' The counter is never reset, so reading stops at the 51st row with an
						' empty person number anywhere below the header, not 51 in a row; rows
						' with a person number but no column 8 are skipped without being counted.
						If EmptyString(sSvenskPersonNr) Then
							iCountEmptyLines = iCountEmptyLines + 1
						End If
					End If

					If iCountEmptyLines > 50 Then
						Exit Do
					End If

					i = i + 1
				Loop

				oBook.Close()
				oBook = Nothing
				' This Excel instance is quit here, and a new one is started later for the rate
				' sheet.
				oApp.Quit()
				oApp = Nothing

			Else
				MsgBox("Finner ikke filen med svenske personnr - " & vbCrLf & oBabelFiles.VB_Profile.Custom3Value)
				bResult = False
			End If

			If bResult Then

				' ---- Add right organizationnumber for all payments, based on the person number
				'------------------------------------------------------------------

				For Each oBabelFile In oBabelFiles
					For Each oBatch In oBabelFile.Batches
						For Each oPayment In oBatch.Payments
							bFound = False
							' Every payment, matched or not, gets the same fixed payer name and
							' address fields before the lookup.
							oPayment.I_Name = "xTra Personell Care AS"
							oPayment.I_Adr1 = "Postboks 100 Sentrum"
							oPayment.I_Zip = "0101"
							oPayment.I_City = "Oslo"
							oPayment.I_Adr3 = "Norge"
							oPayment.I_Adr2 = "556000-0000"
							' REF_Own is trimmed for the comparison and the search stops at the
							' first match. If no row was collected, aPersoner is unset, UBound
							' raises an error and the handler returns False.
							sTmp = Trim$(oPayment.REF_Own)
							For j = 0 To UBound(aPersoner, 2)
								If sTmp = aPersoner(0, j) Then

									oPayment.E_Account = aPersoner(1, j)
									' The first two characters of E_Account are read as a year and
									' prefixed with "20" if below the current year's last two
									' digits, else "19"; characters 3 to 6 follow. In 2024,
									' "050301" gives 05 < 24, so "20050301"; "850612" gives 85 >=
									' 24, so "19850612".
									If Val(Mid(oPayment.E_Account, 1, 2)) < Val(Mid$(Trim$(Str$(Year(Now))), 3, 2)) Then
										oPayment.REF_Bank1 = "20" & Mid(oPayment.E_Account, 1, 2) & Mid(oPayment.E_Account, 3, 2) & Mid(oPayment.E_Account, 5, 2)
									Else
										oPayment.REF_Bank1 = "19" & Mid(oPayment.E_Account, 1, 2) & Mid(oPayment.E_Account, 3, 2) & Mid(oPayment.E_Account, 5, 2)
									End If
									bFound = True
									oPayment.e_OrgNo = aPersoner(1, j)
									Exit For
								End If
							Next j

							If Not bFound Then
								' Unmatched payments are cancelled, and they and their invoices
								' are flagged for the special report; the removal pass below
								' deletes them. REF_Own is written back trimmed.
								oPayment.Cancel = True
								oPayment.ToSpecialReport = True
								For Each oInvoice In oPayment.Invoices
									oInvoice.ToSpecialReport = True
								Next oInvoice
								oPayment.REF_Own = sTmp
							End If
						Next oPayment
					Next oBatch
				Next oBabelFile

				' ---- end add of organizationnumber ---------------------------------

				If Dir(oBabelFiles.VB_Profile.Custom2Value) <> "" Then

					oApp = New Microsoft.Office.Interop.Excel.Application
					oApp.DisplayAlerts = False
					oBook = oApp.Workbooks.Open(getlongpath(oBabelFiles.VB_Profile.Custom2Value), System.Type.Missing, True, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing)
					oSheet = oBook.Worksheets(1)

					' Rate data starts at row 4: column 2 is matched against BANK_Name and column
					' 3 is the rate. A row with an empty key or a rate of zero or less counts as
					' empty, and more than 10 such rows in total end the read. The rate is stored
					' with CStr and read back with CDbl, both in the current culture.
					i = 4
					iCountEmptyLines = 0

					Do
						sOrgNr = ""
						dBelop = 0.0#

						sOrgNr = CStr(oSheet.Cells(i, 2).Value)
						dBelop = CDbl(oSheet.Cells(i, 3).Value)

						If Not EmptyString(sOrgNr) And dBelop > 0 Then
							If Array_IsEmpty(aKurser) Then
								ReDim aKurser(1, 0)
							Else
								' Redim preserve did not enable us to redim whole second dimension
								'   not just the last one
								ReDim Preserve aKurser(1, UBound(aKurser, 2) + 1)
							End If
							aKurser(0, UBound(aKurser, 2)) = sOrgNr
							aKurser(1, UBound(aKurser, 2)) = CStr(dBelop)
						Else
							iCountEmptyLines = iCountEmptyLines + 1
						End If

						If iCountEmptyLines > 10 Then
							Exit Do
						End If

						i = i + 1
					Loop

					' Only the workbook is closed here; this Excel instance is quit in the cleanup
					' after the main branches.
					oBook.Close()
					oBook = Nothing

					For Each oBabelFile In oBabelFiles
						For Each oBatch In oBabelFile.Batches
							For Each oPayment In oBatch.Payments
								bFound = False
								' BANK_Name is matched case-insensitively; a payment with no
								' matching rate keeps its amounts and currencies.
								sTmp = Trim$(oPayment.BANK_Name)
								For j = 0 To UBound(aKurser, 2)
									If UCase$(sTmp) = UCase$(aKurser(0, j)) Then
										'Rates are given as for instance 11,34 or 10,95
										'Multipication factor is 1 + % charge
										oPayment.MON_AccountAmount = oPayment.MON_InvoiceAmount / CDbl(aKurser(1, j)) * 100
										' Worked example: invoice amount 100000 with rate 11.34
										' gives 100000 / 11.34 * 100 = 881834.2, times 1.102 =
										' 971781.3, and Int below transfers 971781.
										oPayment.MON_AccountAmount = oPayment.MON_AccountAmount * 1.102

										'Set currency
										oPayment.MON_AccountCurrency = "SEK"

										' Characters 1-4 of REF_Bank1 are the four-digit year
										' written above. Both branches truncate the amount the
										' same way and differ only in the fee text.
										If (Year(Now) - Val(Mid$(oPayment.REF_Bank1, 1, 4))) >= 27 Then
											' In 2024, REF_Bank1 "19850612" gives 2024 - 1985 =
											' 39, which is at least 27, so this branch applies. A
											' payment that never matched has an empty REF_Bank1;
											' Val returns 0 for it, so it also lands here.
											oPayment.MON_TransferredAmount = Int(oPayment.MON_AccountAmount)
											'Adding the fee separetelly
											oPayment.REF_Bank2 = "0,2393"
										Else
											oPayment.MON_TransferredAmount = Int(oPayment.MON_AccountAmount)
											'Adding the fee separetelly
											oPayment.REF_Bank2 = "0,1362"
										End If

										' Set MON InvoiceCurrency
										oPayment.MON_InvoiceCurrency = "SEK"
										' The rate goes into MON_LocalExchRate and is echoed on
										' the first invoice, so that invoice must exist.
										oPayment.MON_LocalExchRate = CDbl(aKurser(1, j))

										oPayment.Invoices(1).Freetexts.Add("")
										' Str always writes a period and a leading space, which
										' LTrim removes, so rate 11.34 becomes "Valutakurs:
										' 011.34". Each Add appends a line, so Count points at the
										' new one.
										oPayment.Invoices(1).Freetexts(oPayment.Invoices(1).Freetexts.Count).Text = "Valutakurs:  0" & LTrim$(Str(oPayment.MON_LocalExchRate))

										oPayment.Invoices(1).Freetexts.Add("")
										oPayment.Invoices(1).Freetexts(oPayment.Invoices(1).Freetexts.Count).Text = "Arbeidsgiveravgift: " & oPayment.REF_Bank2

										bFound = True
										Exit For
									End If
								Next j

							Next oPayment
						Next oBatch
					Next oBabelFile

				Else
					MsgBox("Finner ikke filen med valutakurser - " & vbCrLf & oBabelFiles.VB_Profile.Custom2Value)
					bResult = False
				End If

			End If

			' Merging runs after the conversion pass because it sums the MON_TransferredAmount
			' values set there.
			If bResult Then
				'Get amount for the employer
				For Each oBabelFile In oBabelFiles
					For Each oBatch In oBabelFile.Batches
						For Each oPayment In oBatch.Payments
							' Once the helper has handled the first payment of a REF_Own group,
							' every other member is DoNotShow and skipped here, so only that first
							' payment carries the total.
							If Not oPayment.DoNotShow Then
								' The indexes and Cancel flag are saved before the call, because
								' the helper's loops reassign the shared oBabelFile, oBatch and
								' oPayment; the Item lookups restore them.
								Dim lFileIndex As Integer = CInt(oBabelFile.Index)
								Dim lBatchIndex As Integer = CInt(oBatch.Index)
								Dim lPaymentIndex As Integer = CInt(oPayment.Index)
								Dim bWasCancelled As Boolean = oPayment.Cancel
								sTmp = oPayment.REF_Own
								decAmount = zenmeTorCalculateArbeidsgiver(oBabelFiles, sTmp)
								' Added next line 09.03.2011 - a payment could have got amount
								oBabelFile = oBabelFiles.Item(lFileIndex)
								oBatch = oBabelFile.Batches.Item(lBatchIndex)
								oPayment = oBatch.Payments.Item(lPaymentIndex)
								oPayment.MON_TransferredAmount = decAmount
								' The helper cancelled every payment with this REF_Own, including
								' this one. Restoring its earlier Cancel state keeps this payment as
								' the carrier of the merged total unless it was already cancelled,
								' and the rest are removed below.
								oPayment.Cancel = bWasCancelled
								oPayment.OmitExport = False
							End If
						Next oPayment
					Next oBatch
				Next oBabelFile

				'Delete empoyer-payments
				decAmount = 0
				For Each oBabelFile In oBabelFiles
					For Each oBatch In oBabelFile.Batches
						' Walking from Count down to 1 lets Remove(j) drop an item without
						' shifting the indexes still to be visited.
						For j = oBatch.Payments.Count To 1 Step -1

							If oBatch.Payments.Item(j).Cancel Then
								oBatch.Payments.Remove(j)
							Else
								decAmount = decAmount + (oBatch.Payments.Item(j).MON_TransferredAmount / 100)
							End If
						Next j
					Next oBatch
				Next oBabelFile

				oFilesetup = oBabelFiles.VB_Profile.FileSetups(iFileSetup_ID)
				' 20.05.2019
				For Each oBabelFile In oBabelFiles
					For Each oBatch In oBabelFile.Batches
						For Each oPayment In oBatch.Payments
							' The special-report flags set on unmatched payments are cleared on
							' every payment that is still present.
							oPayment.ToSpecialReport = False
						Next oPayment
					Next oBatch
				Next oBabelFile

				bResult = True
			End If
		Else
			MsgBox("Finner ikke filen med liste over ansattes fødselsnummer - " & vbCrLf & oBabelFiles.VB_Profile.Custom1Value)
			bResult = False
		End If
		' After a full run, the Excel instance still open is the one started for the rate sheet,
		' and it is quit here.
		If Not oSheet Is Nothing Then
			oSheet = Nothing
		End If
		If Not oBook Is Nothing Then
			oBook = Nothing
		End If
		If Not oApp Is Nothing Then
			oApp.Quit()
			oApp = Nothing
		End If
		TreatzenmeTorArbeidsgiver = bResult
		Exit Function

err_Renamed:
		If Not oSheet Is Nothing Then
			oSheet = Nothing
		End If
		If Not oBook Is Nothing Then
			oBook.Close(False)
			oBook = Nothing
		End If
		If Not oApp Is Nothing Then
			oApp.Quit()
			oApp = Nothing
		End If
		TreatzenmeTorArbeidsgiver = False
	End Function
	''' <summary>
	''' Sums MON_TransferredAmount over payments whose REF_Own equals sTmp exactly and that are not
	''' yet DoNotShow, marking each one Cancel and DoNotShow so it is counted once. Example: three
	''' visible payments of 500, 300 and 200 return 1000, and all three are cancelled; a second call
	''' with the same key returns 0.
	''' </summary>
	Private Function zenmeTorCalculateArbeidsgiver(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef sTmp As String) As Decimal
		Dim decAmount As Decimal
		decAmount = 0
		For Each oBabelFile In oBabelFiles
			For Each oBatch In oBabelFile.Batches
				For Each oPayment In oBatch.Payments
					If oPayment.REF_Own = sTmp Then
						If Not oPayment.DoNotShow Then
							decAmount = decAmount + oPayment.MON_TransferredAmount
							oPayment.Cancel = True
							oPayment.DoNotShow = True
						End If
					End If
				Next oPayment
			Next oBatch
		Next oBabelFile
		zenmeTorCalculateArbeidsgiver = decAmount

	End Function
	''XokNET - 06.10.2011
	Public Function TreatEvdarelOCROnly(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

		On Error GoTo err_Renamed


		' Payments that IsOCR rejects by PayCode are marked Exported; OCR payments get ExtraD1
		' "BBS" and each of their invoices gets Extra1 "BC". Returns True, or False on any error.
		For Each oBabelFile In oBabelFiles
			For Each oBatch In oBabelFile.Batches
				For Each oPayment In oBatch.Payments

					'unntak ved returoppdrag
					If Not IsOCR(oPayment.PayCode) Then
						oPayment.Exported = True

					Else
						oPayment.ExtraD1 = "BBS"
						For Each oInvoice In oPayment.Invoices
							oInvoice.Extra1 = "BC"
						Next oInvoice

					End If
				Next
			Next
		Next

		TreatEvdarelOCROnly = True

		Exit Function

err_Renamed:

		TreatEvdarelOCROnly = False

	End Function
	' Combing OLD and NEW clients:
	Public Function TreatVallaNor(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

		On Error GoTo err_Renamed


		For Each oBabelFile In oBabelFiles
			For Each oBatch In oBabelFile.Batches
				For Each oPayment In oBatch.Payments
					' Each invoice overwrites VB_ClientNo, so the last invoice decides: a trimmed
					' Unique_Id of exactly 13 characters gives "NEW" and any other length gives
					' "OLD". A payment with no invoices keeps its value.
					For Each oInvoice In oPayment.Invoices
						If Len(Trim$(oInvoice.Unique_Id)) = 13 Then
							oPayment.VB_ClientNo = "NEW"
						Else
							oPayment.VB_ClientNo = "OLD"
						End If
					Next
				Next
			Next
		Next

		TreatVallaNor = True

		Exit Function

err_Renamed:

		TreatVallaNor = False

	End Function

End Module
