' Two readers turn fixed-width payment records into one payment. Each reads header fields from the
' class field sImportLineBuffer, then creates an Invoice for each record. Invoice.Import consumes
' lines through oFile and returns the next line. The loop ends when a record belongs to another
' payment or the stream and buffer are both empty. The leftover buffer is returned so the caller
' can start the next payment with it. Option Compare Text makes every string "=" below
' case-insensitive, so "our" matches "OUR".
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment
	' local variable(s) to hold property value(s)
	' 26.10.05 added next FUD:
	' Bank

	Private Function ReadCodaFile() As String

		' Import CODA
		' ***********************************************************************************
		' Description     : Imports CODA paymentfiles
		' Lastchanged     : 12.09.03
		' ***********************************************************************************
		Dim pos As Short
		Dim i As Boolean
		Dim lIndex As Integer
		Dim lAdd As Integer
		Dim sOldCodaDate As String
		Dim sOldCodaType As String
		Dim oInvoice As Invoice
		Dim bFirst As Boolean
		Dim l, x As Boolean
		Dim iCounter As Short

		bFirst = True

		Do While True

			l = False
			i = False
			' Finds the F, K or U type letter, scanning from column 10 to column 20. Every later
			' column is written as "n - pos", so the record may start up to ten columns early. If
			' no letter is found, pos ends at -1 and every field is read one column further right.
			pos = 10
			Do Until InStr("FKU", Mid(sImportLineBuffer, 20 - pos, 1), CompareMethod.Text) > 0
				pos = pos - 1
				If pos < 0 Then
					Exit Do
				End If
			Loop
			If bFirst Then

				sOldCodaDate = Mid(sImportLineBuffer, 14 - pos, 6)
				sOldCodaType = Mid(sImportLineBuffer, 20 - pos, 1)
				oCargo.REF = sOldCodaType
				' The date is yymmdd with the century fixed at "20". CInt throws if any part is
				' not numeric.
				dDate_Payment = DateSerial(CInt("20" & Mid(sImportLineBuffer, 14 - pos, 2)), CInt(Mid(sImportLineBuffer, 16 - pos, 2)), CInt(Mid(sImportLineBuffer, 18 - pos, 2)))
				sFormatType = "CODA"
				If sOldCodaType = "K" Then
					sPayType = "D"
				End If
				' Own account: with pos = 0 this is columns 3 to 13, with spaces removed.
				sI_Account = Replace(Mid(sImportLineBuffer, 3, 11 - pos), " ", "")
				sE_Account = Mid(sImportLineBuffer, 21 - pos, 35)
				sREF_Own = Trim(Mid(sImportLineBuffer, 72 - pos, 30))
				If sREF_Own = "" Then
					' If the reference is blank, it is taken from the input filename, between
					' "PAYX" and the first dot. For "PAYX123.txt": the start is 1 + 4 = 5 and the
					' length is 8 - 5 - 1 + 1 = 3, giving "123".
					sREF_Own = Mid(oCargo.FilenameIn, InStr(UCase(oCargo.FilenameIn), "PAYX", CompareMethod.Text) + 4, InStr(oCargo.FilenameIn, ".", CompareMethod.Text) - 5 - InStr(UCase(oCargo.FilenameIn), "PAYX", CompareMethod.Text) + 1)
				End If
				If oCargo.Special = "TORDELIX_DANMARK" Then
					sREF_Own = Trim(Mid(sImportLineBuffer, 102 - pos, 30)) & " " & Trim(Mid(sImportLineBuffer, 275 - pos, 15))
				End If
				'Name
				sE_Name = Mid(sImportLineBuffer, 102 - pos, 30)

				' 11.04.2006 - Changes for Dorrorel
				If oCargo.Special = "DORROREL" Then
					If Left(sE_Name, 1) = "+" Then
						bToOwnAccount = True
						iNOTI_NotificationParty = 2
						sE_Name = Mid(sE_Name, 2)
					End If
				End If

				sE_Adr1 = Mid(sImportLineBuffer, 132 - pos, 30)
				sE_Adr2 = Mid(sImportLineBuffer, 162 - pos, 30)
				sStatusCode = "00"
				' Types F and K are domestic and take the currency from the special setting. U is
				' international and reads bank and charge fields.
				If sOldCodaType <> "U" Then
					sPayType = "D"
					sE_Zip = Mid(sImportLineBuffer, 192 - pos, 4)
					sE_City = Mid(sImportLineBuffer, 196 - pos, 26)
					If oCargo.Special = "TORDELIX_DANMARK" Then
						sMON_TransferCurrency = "DKK"
						sMON_InvoiceCurrency = "DKK"
						sMON_AccountCurrency = "DKK"
					ElseIf oCargo.Special = "TORDELIX_SVERIGE" Then
						sMON_TransferCurrency = "SEK"
						sMON_InvoiceCurrency = "SEK"
						sMON_AccountCurrency = "SEK"
						sE_Zip = Replace(Mid(sImportLineBuffer, 192 - pos, 6), " ", "")
						sE_City = Mid(sImportLineBuffer, 198 - pos, 26)
						sREF_Own = Mid(sImportLineBuffer, 230 - pos, 26)
					Else
						sMON_TransferCurrency = "NOK"
						sMON_InvoiceCurrency = "NOK"
						sMON_AccountCurrency = "NOK"
					End If
					' Both exchange rates are set to 100 for a domestic payment.
					nMON_AccountExchRate = 100
					nMON_LocalExchRate = 100
					' Statement text is copied only when an invoice with free text already exists
					' in the collection.
					If oInvoices.Count > 0 Then
						If oInvoices.Item(1).Freetexts.Count > 0 Then
							sText_E_Statement = oInvoices.Item(1).Freetexts.Item(1).Text
						End If
					End If
				Else
					sPayType = "I"
					'International
					sE_Adr3 = Mid(sImportLineBuffer, 434 - pos, 30)
					sE_CountryCode = Mid(sImportLineBuffer, 469 - pos, 2)
					' Banksection;
					sBANK_SWIFTCode = Mid(sImportLineBuffer, 299 - pos, 11)
					sBANK_Name = Mid(sImportLineBuffer, 310 - pos, 30)
					sBANK_Adr1 = Mid(sImportLineBuffer, 340 - pos, 30)
					sBANK_Adr2 = Mid(sImportLineBuffer, 370 - pos, 30)
					sBANK_Adr3 = Mid(sImportLineBuffer, 400 - pos, 30)
					sBANK_CountryCode = Mid(sImportLineBuffer, 430 - pos, 2)
					sBANK_SWIFTCodeCorrBank = Mid(sImportLineBuffer, 471 - pos, 11)
					sMON_InvoiceCurrency = Mid(sImportLineBuffer, 296 - pos, 3)
					' Only "BEN" clears domestic charges and only "OUR" sets foreign charges. Any
					' other code gives domestic charges to the payer and foreign charges to the
					' beneficiary.
					If Mid(sImportLineBuffer, 485 - pos, 3) = "BEN" Then
						bMON_ChargeMeDomestic = False
					Else
						bMON_ChargeMeDomestic = True
					End If
					If Mid(sImportLineBuffer, 482 - pos, 3) = "OUR" Then
						bMON_ChargeMeAbroad = True
					Else
						bMON_ChargeMeAbroad = False
					End If
					If Mid(sImportLineBuffer, 529 - pos, 1) = "J" Then
						bPriority = True
					Else
						bPriority = False
					End If

				End If

				' add information in Invoice collection
				' ****************************************
				l = True
				i = True


			Else

				' Each continuation pass resets the amount before summing, so the total always
				' equals the invoices added so far.
				nMON_InvoiceAmount = 0
				' Fill the nMON_InvoiceAmount with the sum of invoice amounts;
				AddInvoiceAmountOnPayment()

				If sOldCodaType = "U" Then
					' pos has already been recomputed for this new line. An international line
					' joins the payment only if account, name (ignoring "+"), date, own account,
					' type, currency and SWIFT all match. Otherwise the loop exits with the line
					' still buffered for the next payment.
					If Mid(sImportLineBuffer, 21 - pos, 35) = sE_Account And _
						Replace(Mid(sImportLineBuffer, 102 - pos, 30), "+", "") = sE_Name And _
						Mid(sImportLineBuffer, 14 - pos, 6) = sOldCodaDate And _
						Replace(Mid(sImportLineBuffer, 3, 11 - pos), " ", "") = sI_Account And _
						Mid(sImportLineBuffer, 20 - pos, 1) = sOldCodaType And _
						Mid(sImportLineBuffer, 296 - pos, 3) = sMON_InvoiceCurrency And _
						Mid(sImportLineBuffer, 299 - pos, 11) = sBANK_SWIFTCode Then
						i = True
					Else
						Exit Do
					End If
				Else
					' A domestic line must repeat the name with the "+" prefix whenever
					' bToOwnAccount is set.
					If Mid(sImportLineBuffer, 21 - pos, 35) = sE_Account And _
						Mid(sImportLineBuffer, 102 - pos, 30) = If(bToOwnAccount, "+", "") & sE_Name And _
						Mid(sImportLineBuffer, 14 - pos, 6) = sOldCodaDate And _
						Replace(Mid(sImportLineBuffer, 3, 11 - pos), " ", "") = sI_Account And _
						Mid(sImportLineBuffer, 20 - pos, 1) = sOldCodaType Then

						i = True
					Else
						Exit Do
					End If

				End If
			End If

			' l is true only on the header pass, so the profile lookup runs once per payment.
			If l Then
				If bProfileInUse Then
					iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
				End If
			End If

			' Import reads this invoice's lines and returns the next unread line. That line is
			' tested on the next pass.
			If i Then
				oInvoice = oInvoices.Add("")
				oInvoice.objFile = oFile
				oInvoice.VB_Profile = oProfile
				oInvoice.ImportFormat = iImportFormat
				sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
				bFirst = False
			End If

			' The loop stops only when the stream is exhausted and the buffer is empty, so a final
			' buffered line still gets one more pass.
			If oFile.AtEndOfStream Then
				If sImportLineBuffer = "" Then
					Exit Do
				End If
			End If

		Loop

		' Fill the nMON_InvoiceAmount with the sum of invoice amounts;
		nMON_InvoiceAmount = 0
		x = AddInvoiceAmountOnPayment()

		' The line returned here either starts the next payment or is "" at the end of the file.
		ReadCodaFile = sImportLineBuffer

	End Function
	Private Function ReadVALMELOR() As String
		' Import VALMELOR paymentfiles
		' ***********************************************************************************
		' Description     : Imports VALMELOR paymentfiles
		' Lastchanged     : 01.06.2011
		' ***********************************************************************************
		Dim sOldDate As String
		Dim sOldType As String
		Dim oInvoice As Invoice
		Dim bFirst As Boolean
		Dim l, i, x As Boolean
		Dim lIndex As Integer
		Dim lAdd As Integer
		Dim iCounter As Short
		Dim sTmp As String

		Dim sStateBankCode, sStateBankText As String
		Dim sBranchNo As String

		bFirst = True

		Do While True

			x = False
			i = False
			If Mid(sImportLineBuffer, 1, 2) = "PX" Then
				If bFirst Then

					sOldDate = Mid(sImportLineBuffer, 14, 6)
					sOldType = Mid(sImportLineBuffer, 20, 1)
					dDate_Payment = DateSerial(CInt("20" & Mid(sImportLineBuffer, 14, 2)), CInt(Mid(sImportLineBuffer, 16, 2)), CInt(Mid(sImportLineBuffer, 18, 2)))
					sFormatType = "VALMELOR"
					' Hyphens are removed from the own account. For VALMELOR_SWEDEN, the result is
					' also written back into oCargo.
					sI_Account = Trim(Replace(Mid(sImportLineBuffer, 3, 11), "-", ""))

					If oCargo.Special = "VALMELOR_SWEDEN" Then
						oCargo.I_Account = sI_Account
					End If


					sE_Account = Trim(Mid(sImportLineBuffer, 21, 35))
					sREF_Own = Trim(Mid(sImportLineBuffer, 56, 10))
					If sOldType = "D" Then
						sPayType = "D"
						'Name
						sE_Name = Mid(sImportLineBuffer, 66, 30)
						sE_Adr1 = Mid(sImportLineBuffer, 96, 30)
						sE_Adr2 = Mid(sImportLineBuffer, 126, 30)
						sE_Zip = Mid(sImportLineBuffer, 156, 4)
						sE_City = Mid(sImportLineBuffer, 160, 30)

						' Any non-blank character in column 190 marks a domestic transfer to own
						' account.
						If Mid(sImportLineBuffer, 190, 1) <> " " Then
							bToOwnAccount = True
						End If

						'Changed 20050907 ; all sStatuskoder in domestic file is = "00"
						sStatusCode = "00"
						If oCargo.Special = "VALMELOR_LANDANIX_UK" Then  'Added 02.01.2007 - changed to VALMELOR_LANDANIX_UK-15.01.2007
							sMON_TransferCurrency = "GBP"
							sMON_InvoiceCurrency = "GBP"
							sMON_AccountCurrency = "GBP"
						Else
							sMON_TransferCurrency = "NOK"
							sMON_InvoiceCurrency = "NOK"
							sMON_AccountCurrency = ""
						End If
						nMON_AccountExchRate = 100
						nMON_LocalExchRate = 100
						sBANK_BranchNo = Trim(Mid(sImportLineBuffer, 475, 8))
						If oCargo.Special = "PGSUK" Then
							eBANK_BranchType = BabelFiles.BankBranchType.SortCode
						End If
						oCargo.PayCode = "D"
						sPayType = "D"
						' For VALMELOR_SWEDEN, a hyphen in the beneficiary account gives pay code
						' 150; every other domestic payment gets 151.
						If oCargo.Special = "VALMELOR_SWEDEN" And InStr(sE_Account, "-") > 0 Then
							sPayCode = "150"
						Else
							sPayCode = "151"
						End If
					Else
						sPayType = "I"
						' International
						sE_Name = Mid(sImportLineBuffer, 66, 35)
						sE_Adr1 = Mid(sImportLineBuffer, 101, 35)
						sE_Adr2 = Mid(sImportLineBuffer, 136, 35)
						sE_Adr3 = Mid(sImportLineBuffer, 171, 35)
						sE_CountryCode = Mid(sImportLineBuffer, 206, 2)
						sBANK_SWIFTCode = Trim(Mid(sImportLineBuffer, 211, 11))
						sBANK_Name = Trim(Mid(sImportLineBuffer, 222, 35))
						sBANK_Adr1 = Trim(Mid(sImportLineBuffer, 257, 35))
						sBANK_Adr2 = Trim(Mid(sImportLineBuffer, 292, 35))
						sBANK_Adr3 = Trim(Mid(sImportLineBuffer, 327, 35))
						sBANK_CountryCode = Mid(sImportLineBuffer, 362, 2)
						sBANK_SWIFTCodeCorrBank = Trim(Mid(sImportLineBuffer, 436, 11))
						If Mid(sImportLineBuffer, 430, 3) = "OUR" Then
							bMON_ChargeMeAbroad = True
						Else
							bMON_ChargeMeAbroad = False
						End If
						If Mid(sImportLineBuffer, 433, 3) = "BEN" Then
							bMON_ChargeMeDomestic = False
						Else
							bMON_ChargeMeDomestic = True
						End If
						' pos. 447 - 452 ForwardContractNo
						sFRW_ForwardContractNo = Trim(Mid(sImportLineBuffer, 447, 6))
						' pos. 453 - 460 Forward contract rate
						nFRW_ForwardContractRate = Val(Mid(sImportLineBuffer, 453, 8))
						' pos. 461 - 468 Exchange rate agreed
						nERA_ExchRateAgreed = Val(Mid(sImportLineBuffer, 461, 8))
						sERA_DealMadeWith = Trim(Mid(sImportLineBuffer, 469, 6))
						sMON_AccountCurrency = "" 'We don't know what currency will be transfered
						sStateBankCode = Trim(Mid(sImportLineBuffer, 364, 6))
						sStateBankText = Mid(sImportLineBuffer, 370, 60)
						oCargo.PayCode = "I"
						sPayType = "I"
						sBANK_BranchNo = Trim(Mid(sImportLineBuffer, 475, 8))
						' If column 482 is non-blank and column 483 is a digit, the branch number
						' is widened to nine characters (475–483) and the payment is not to own
						' account. If only column 483 is non-blank, the payment is marked as to
						' own account instead.
						If Not EmptyString(Mid(sImportLineBuffer, 482, 1)) And IsNumeric(Mid(sImportLineBuffer, 483, 1)) Then
							sBANK_BranchNo = Trim(Mid(sImportLineBuffer, 475, 9))
							bToOwnAccount = False
						ElseIf Not EmptyString(Mid(sImportLineBuffer, 483, 1)) Then
							bToOwnAccount = True
						End If
						If Not EmptyString(sBANK_BranchNo) Then
							eBANK_BranchType = BabelFiles.BankBranchType.SortCode
						End If
						' For US banks, a 9-character numeric branch is Fedwire. If no branch is
						' given, a 9-character numeric correspondent code is moved into the branch
						' number as Fedwire, and the correspondent SWIFT code is cleared.
						If sBANK_CountryCode = "US" Then
							If Len(sBANK_BranchNo) = 9 And vbIsNumeric(sBANK_BranchNo, "") And Left(sBANK_BranchNo, 2) <> "FW" Then
								eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
							End If
							If EmptyString(sBANK_BranchNo) Then
								If Len(sBANK_SWIFTCodeCorrBank) = 9 And vbIsNumeric(sBANK_SWIFTCodeCorrBank, "") And Left(sBANK_SWIFTCodeCorrBank, 2) <> "FW" Then
									sBANK_BranchNo = sBANK_SWIFTCodeCorrBank
									sBANK_SWIFTCodeCorrBank = ""
									eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
								End If
							End If
						End If
						sTmp = Trim(Mid(sImportLineBuffer, 484, 11))
						Select Case Len(sTmp)
							Case 0
								sBANK_SWIFTCodeCorrBank = ""
								sBANK_BranchNoCorrBank = ""
							Case 8, 11
								'UNTIL THE DAY WE KNOW THAT CORRBANKS WILL TAKE NEED STATEBANKCODES AS INPUT,
								'WE MUST SWIFT-code and trimm :-(
								sBANK_SWIFTCodeCorrBank = sTmp
								sBANK_BranchNoCorrBank = ""
								eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.SWIFT
							Case 9
								sBANK_SWIFTCodeCorrBank = ""
								sBANK_BranchNoCorrBank = sTmp
								eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.Fedwire
							Case 6
								sBANK_SWIFTCodeCorrBank = ""
								sBANK_BranchNoCorrBank = sTmp
								eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.SortCode
						End Select
						sBANK_NameAddressCorrBank1 = Trim(Mid(sImportLineBuffer, 495, 35))
						sBANK_NameAddressCorrBank2 = Trim(Mid(sImportLineBuffer, 530, 35))
						sBANK_NameAddressCorrBank3 = Trim(Mid(sImportLineBuffer, 565, 35))
						sBANK_NameAddressCorrBank4 = Trim(Mid(sImportLineBuffer, 600, 35))
						sNOTI_NotificationMessageToBank = Trim(Mid(sImportLineBuffer, 635, 140))
					End If

					' add information in Invoice collection
					' ****************************************
					x = True
					i = True
					l = True

				Else
					Exit Do
				End If
			ElseIf Mid(sImportLineBuffer, 1, 2) = "PM" Then
				'Added 29.07.2009
				i = True
				l = False
			End If

			If x Then
				If bProfileInUse Then
					iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
				End If
			End If

			' On a PX header, the header line is replaced by the following record before
			' Invoice.Import sees it.
			If l Then
				sImportLineBuffer = ReadVALMELORRecord(oFile)
			End If

			If i Then
				oInvoice = oInvoices.Add("")
				oInvoice.objFile = oFile
				oInvoice.VB_Profile = oProfile
				oInvoice.ImportFormat = iImportFormat
				oInvoice.STATEBANK_Code = sStateBankCode
				oInvoice.STATEBANK_Text = sStateBankText
				sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
				' The currency comes from the buffer Import returned. A dot in column 157 puts it
				' at 160. Otherwise DALNEVIK domestic uses EUR and international uses column 55.
				' The transfer currency always follows, replacing the GBP or NOK set earlier.
				If Mid(sImportLineBuffer, 157, 1) = "." Then
					sMON_InvoiceCurrency = Mid(sImportLineBuffer, 160, 3)
				ElseIf sOldType = "D" And oCargo.Special = "DALNEVIK" Then
					sMON_InvoiceCurrency = "EUR"
				ElseIf sOldType <> "D" Then
					sMON_InvoiceCurrency = Mid(sImportLineBuffer, 55, 3)
				End If
				sMON_TransferCurrency = sMON_InvoiceCurrency
				l = True
				bFirst = False

			End If

			If oFile.AtEndOfStream Then
				If sImportLineBuffer = "" Then
					Exit Do
				End If
			End If

			If l Then
				sImportLineBuffer = ReadVALMELORRecord(oFile)
			End If

		Loop

		' The total is recomputed once over all invoices before the leftover buffer is returned.
		nMON_InvoiceAmount = 0
		AddInvoiceAmountOnPayment()

		ReadVALMELOR = sImportLineBuffer

	End Function

End Class
