' Two readers that parse fixed-layout text records from the open import file into the current
' payment's fields and its invoice collection. Each one starts from the record already held in
' sImportLineBuffer and chooses a branch by the record tag. The branches fill payment-level fields
' and add Invoice and Freetext objects, and the next record is fetched only once the current one
' has been consumed. A loop ends on a tag that starts the next payment, on a terminating tag, or
' at end of stream, and the unconsumed record is returned so the caller can continue from it.
' Option Compare Text makes the tag comparisons case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Public Class Payment

	''' <summary>
	''' Reads one payment. It starts with a "1" record of subtype "01" and continues through
	''' subtypes "02" to "12" until the next "01", a "9" record or end of stream.
	''' </summary>
	Private Function ReadISABEL_APS130_Foreign() As String

		Dim oInvoice As Invoice
		Dim oFreeText As Freetext
		Dim bFirstTime As Boolean
		Dim bReadLine As Boolean
		Dim bAccountDebited As Boolean
		Dim bCreditorDebited As Boolean
		Dim sParty As String

		'This format reads fields from both FileBuffer 1 and 9 (stored in sImportLineBuffer), thus
		' we cannot use bNewReadBuffer as we normally do
		bFirstTime = False
		Do While True
			'Init variables when reading new record
			bReadLine = True
			bAccountDebited = False
			bCreditorDebited = False
			' The first character picks the record family, and columns 6-7 pick the subtype within
			' family "1".
			Select Case Left(sImportLineBuffer, 1)
				Case "1"
					sPayType = "I"
					sPayCode = "150"
					sStatusCode = "00"
					' Defaults to not reading a new line, so a subtype that is not matched below
					' leaves the buffer unchanged.
					bReadLine = False
					bAccountDebited = False
					bCreditorDebited = False
					Select Case Mid(sImportLineBuffer, 6, 2)
						Case "01"

							' A second "01" belongs to the next payment, so the loop leaves
							' without reading further and the caller receives that record.
							If bFirstTime Then
								Exit Do
							End If
							' The date is stored as DDMMYY in columns 8-13 and is given the
							' century "20", so "150324" becomes 15 March 2024.
							dDate_Payment = DateSerial(CInt("20" & Mid(sImportLineBuffer, 12, 2)), CInt(Mid(sImportLineBuffer, 10, 2)), CInt(Mid(sImportLineBuffer, 8, 2)))
							sREF_Own = Trim(Mid(sImportLineBuffer, 14, 16)) 'BetalerKID
							sMON_InvoiceCurrency = Trim(Mid(sImportLineBuffer, 30, 3))
							' The amount comes from columns 35-49 and the sign flag from column
							' 34. For example, "000000000012345" with flag "D" gives -12345.
							nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 35, 15))
							If Mid(sImportLineBuffer, 34, 1) = "D" Then
								nMON_InvoiceAmount = nMON_InvoiceAmount * -1
							End If
							sI_Account = Trim(Mid(sImportLineBuffer, 60, 12))
							bReadLine = True
							bFirstTime = True

						Case "02"
							sI_Name = Trim(Mid(sImportLineBuffer, 8, 35))
							sI_Adr1 = Trim(Mid(sImportLineBuffer, 43, 35))
							sI_Adr2 = Trim(Mid(sImportLineBuffer, 78, 35))
							bReadLine = True

						Case "03"
							sI_Adr3 = Trim(Mid(sImportLineBuffer, 8, 35))
							bReadLine = True

						Case "04"
							sParty = Trim(Mid(sImportLineBuffer, 88, 35))
							' If the flag in column 123 is "1", the party is always a SWIFT code.
							' If the flag is blank, a value of length 8 or 11 is taken as SWIFT,
							' and anything else is taken as the bank name.
							If Mid(sImportLineBuffer, 123, 1) = "1" Then
								sBANK_SWIFTCode = sParty
							ElseIf Mid(sImportLineBuffer, 123, 1) = " " And (Len(sParty) = 8 Or Len(sParty) = 11) Then
								sBANK_SWIFTCode = sParty
							Else
								sBANK_Name = sParty
							End If
							bReadLine = True

						Case "05" 'Bankinfo, name and adr
							' When "04" already supplied the bank name, all three slots are
							' address lines. Otherwise the first slot is the bank name.
							If Not EmptyString(sBANK_Name) Then
								sBANK_Adr1 = Trim(Mid(sImportLineBuffer, 8, 35))
								sBANK_Adr2 = Trim(Mid(sImportLineBuffer, 43, 35))
								sBANK_Adr3 = Trim(Mid(sImportLineBuffer, 78, 35))
							Else
								sBANK_Name = Trim(Mid(sImportLineBuffer, 8, 35))
								sBANK_Adr1 = Trim(Mid(sImportLineBuffer, 43, 35))
								sBANK_Adr2 = Trim(Mid(sImportLineBuffer, 78, 35))
							End If
							bReadLine = True

						Case "06"
							sE_Account = Replace(Trim(Mid(sImportLineBuffer, 8, 34)), " ", "")
							sE_Name = Trim(Mid(sImportLineBuffer, 42, 35))
							sE_Adr1 = Trim(Mid(sImportLineBuffer, 77, 35))
							sBANK_CountryCode = Trim(Mid(sImportLineBuffer, 113, 2))
							bReadLine = True
							bAccountDebited = True

						Case "07"
							sE_Adr2 = Trim(Mid(sImportLineBuffer, 8, 35))
							sE_Adr3 = Trim(Mid(sImportLineBuffer, 43, 35))

							' The invoice is created here, so the "08" free-text branch depends on
							' a "07" record coming before it.
							oInvoice = oInvoices.Add()
							oInvoice.objFile = oFile
							oInvoice.VB_Profile = oProfile
							oInvoice.ImportFormat = iImportFormat
							oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
							oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
							If Not EmptyString(Trim(Mid(sImportLineBuffer, 88, 35))) Then
								oFreeText = oInvoice.Freetexts.Add()
								oFreeText.Text = Trim(Mid(sImportLineBuffer, 88, 35))

							End If
							bReadLine = True

						Case "08"
							If Not EmptyString(Trim(Mid(sImportLineBuffer, 8, 35))) Then
								oFreeText = oInvoice.Freetexts.Add()
								oFreeText.Text = Trim(Mid(sImportLineBuffer, 8, 35))

							End If

							If Not EmptyString(Trim(Mid(sImportLineBuffer, 43, 35))) Then
								oFreeText = oInvoice.Freetexts.Add()
								oFreeText.Text = Trim(Mid(sImportLineBuffer, 43, 35))

							End If

							If Not EmptyString(Trim(Mid(sImportLineBuffer, 78, 35))) Then
								oFreeText = oInvoice.Freetexts.Add()
								oFreeText.Text = Trim(Mid(sImportLineBuffer, 78, 35))

							End If
							bReadLine = True

						Case "09" '7
							' The 70-character field at column 8 takes precedence. The
							' 35-character field at column 78 is used only when the first one is
							' blank.
							If Not EmptyString(Trim(Mid(sImportLineBuffer, 8, 70))) Then
								sNOTI_NotificationMessageToBank = Trim(Mid(sImportLineBuffer, 8, 70)) 'BYDET - field 7
								iNOTI_NotificationParty = 2 'General
							ElseIf Not EmptyString(Trim(Mid(sImportLineBuffer, 78, 35))) Then
								sNOTI_NotificationMessageToBank = Trim(Mid(sImportLineBuffer, 78, 35)) 'RECEP - field 5
								iNOTI_NotificationParty = 1 'USE BY RECEIVER
							End If
							bReadLine = True

						Case "10" '8
							If Not EmptyString(Trim(Mid(sImportLineBuffer, 78, 35))) Then
								' The text is appended with no separator to whatever "09" stored.
								sNOTI_NotificationMessageToBank = sNOTI_NotificationMessageToBank & Trim(Mid(sImportLineBuffer, 78, 35))
								iNOTI_NotificationParty = 1 'USE BY RECEiVER
							End If

							' "OUR" charges both legs to the payer and "BEN" charges neither. Any
							' other code, including blank, charges only the domestic leg to the
							' payer.
							Select Case UCase(Trim(Mid(sImportLineBuffer, 46, 3)))
								Case "OUR"
									bMON_ChargeMeDomestic = True
									bMON_ChargeMeAbroad = True
								Case "BEN"
									bMON_ChargeMeDomestic = False
									bMON_ChargeMeAbroad = False
								Case Else
									bMON_ChargeMeDomestic = True
									bMON_ChargeMeAbroad = False
							End Select

							sE_CountryCode = Trim(Mid(sImportLineBuffer, 72, 2))
							bReadLine = True

						Case "11"
							bReadLine = True

						Case "12"
							bReadLine = True
					End Select

				Case "9" 'Kvittering og fortegnsendring for 1 transaksjon.
					Exit Do

				Case Else
					BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007", "", "", "", 0)

			End Select

			If oFile.AtEndOfStream Then
				Exit Do
			End If
			' Only an "06" record sets this flag, so the output file is resolved once the payer
			' account from "01" and the beneficiary data are known.
			If bAccountDebited Then
				If bProfileInUse Then
					iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
				End If
			End If
			If bReadLine Then
				sImportLineBuffer = ReadISABEL_APS130_ForeignRecord(oFile)
			End If
		Loop 'End LOOP EXIT IS AT 9 record

		' Resets the payment-level amount before AddInvoiceAmountOnPayment runs.
		nMON_InvoiceAmount = 0
		Call AddInvoiceAmountOnPayment()

		ReadISABEL_APS130_Foreign = sImportLineBuffer

	End Function
	''' <summary>
	''' Reads one payment in tagged-line form. It starts at ":32V", collects the payer and
	''' beneficiary accounts, the beneficiary name and address, and remittance lines, and stops at
	''' the next ":32V", at ":Z1:" or at end of stream.
	''' </summary>
	Private Function ReadSEBScreen_Finland() As String

		'Declarations SEB Foreign Debulk
		Dim oInvoice As Invoice
		Dim oFreeText As Freetext
		Dim bFirstTime As Boolean
		Dim bNewReadBuffer As Boolean
		Dim bCreditorDebited As Boolean
		Dim bAccountDebited As Boolean

		bFirstTime = False

		sFormatType = "SEBScreen"
		Do While True
			'Init variables when reading new record
			bNewReadBuffer = False
			bCreditorDebited = False
			bAccountDebited = False
			' The first four characters act as the tag, so ":59:" and ":57C" are matched with
			' their full prefix.
			Select Case Mid(sImportLineBuffer, 1, 4)


				' A second ":32V" starts the next payment and is left in the buffer for the
				' caller.
				Case ":32V"
					If bFirstTime Then
						Exit Do
					End If
					sPayType = "D" 'Assuming domestic
					dDate_Payment = StringToDate("20" & Mid(sImportLineBuffer, 6, 6))
					sMON_InvoiceCurrency = Mid(sImportLineBuffer, 12, 3)
					sMON_TransferCurrency = sMON_InvoiceCurrency
					' The decimal separator is a comma, and the factor of 100 stores the amount in
					' hundredths.
					nMON_InvoiceAmount = ConvertToAmount(Mid(sImportLineBuffer, 15), "", ",", True, False) * 100 'Om til øre
					nMON_TransferredAmount = nMON_InvoiceAmount

					'Add invoice record to the batch
					oInvoice = oInvoices.Add
					oInvoice.VB_Profile = oProfile
					oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
					oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
					oInvoice.ImportFormat = iImportFormat
					bNewReadBuffer = True
					bCreditorDebited = False
					bAccountDebited = False
					bFirstTime = True

				Case ":50:"
					sI_Account = Trim(Replace(Mid(sImportLineBuffer, 5), "-", ""))
					bNewReadBuffer = True
					bAccountDebited = True
					bFirstTime = True

				Case ":57C"
					' Drops the first five characters, then removes hyphens and slashes from the
					' account.
					sE_Account = Trim(Replace(Replace(Mid(sImportLineBuffer, 6), "-", ""), "/", ""))
					bNewReadBuffer = True
					bAccountDebited = False
					bFirstTime = True

				' Up to three continuation lines are read as address lines, stopping at the first
				' line that starts with ":7". The buffer then already holds the next record, so no
				' extra read is done.
				Case ":59:"
					sE_Name = Trim(Mid(sImportLineBuffer, 5))
					'Address 1
					sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
					If Left(sImportLineBuffer, 2) <> ":7" Then
						sE_Adr1 = sImportLineBuffer
						'Address 2
						sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
						If Left(sImportLineBuffer, 2) <> ":7" Then
							sE_Adr2 = Trim(sImportLineBuffer)
							'Address 3
							sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
							If Left(sImportLineBuffer, 2) <> ":7" Then
								sE_Adr3 = Trim(sImportLineBuffer)
								sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
							End If
						End If
					End If
					bNewReadBuffer = False

				' The first line is padded to 35 characters. Each following line that does not
				' start with ":" becomes another free text, until a tagged line appears or the
				' stream ends.
				Case ":70:"
					oFreeText = oInvoice.Freetexts.Add()
					oFreeText.Text = PadRight(Mid(sImportLineBuffer, 5), 35, " ")
					'First line of Remittance info
					sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
					Do While Left(sImportLineBuffer, 1) <> ":" And Not oFile.AtEndOfStream
						'Next line of info, if not ":72:" only free text
						oFreeText = oInvoice.Freetexts.Add()
						oFreeText.Text = sImportLineBuffer
						sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
					Loop
					bNewReadBuffer = False
					bCreditorDebited = False
					bAccountDebited = False
					bFirstTime = True

				Case ":72:"
					' The reference is the text after the first "="; if its first character is
					' "T", that character is skipped. Both branches set the same pay code.
					If Mid(sImportLineBuffer, InStr(sImportLineBuffer, "=") + 1, 1) = "T" Then
						sPayCode = "301"
						oInvoice.Unique_Id = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "=") + 2)
					Else
						sPayCode = "301"
						oInvoice.Unique_Id = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "=") + 1)
					End If
					' The word EXPRESS anywhere in the line marks the payment as priority.
					If InStr(sImportLineBuffer, "EXPRESS") > 0 Then
						bPriority = True
					End If
					bNewReadBuffer = True
					' The same reference is stored both on the payment and on the invoice.
					sREF_Own = oInvoice.Unique_Id
					oInvoice.REF_Own = oInvoice.Unique_Id

				Case ":Z1:"
					Exit Do

				Case Else
					BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007", "", "", "", 0)

			End Select

			If oFile.AtEndOfStream Then
				Exit Do
			End If
			If bAccountDebited Then
				If bProfileInUse Then
					iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
				End If
			End If
			' Branches that read ahead themselves leave this flag False, so no line is skipped.
			If bNewReadBuffer Then sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

		Loop 'End LOOP EXIT AT :z1: field

		ReadSEBScreen_Finland = sImportLineBuffer

	End Function
End Class
