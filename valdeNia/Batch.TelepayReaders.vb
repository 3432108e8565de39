' Reads a TELEPAY-style payment file into the batch. The header record (BETFOR00) fills the batch
' fields. Each transaction record is handed to a new Payment, whose Import consumes its records
' and returns the next unread line. The trailer (BETFOR99) ends the batch. Both readers share the
' class's line buffer, open file and payments collection, and return the buffer so the caller sees
' the line that stopped the loop. Afterwards amounts are totalled and either domestic payments are
' marked or overdue dates are adjusted. Text comparison makes every string test here
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.FileIO
Imports System.Linq
Partial Public Class Batch

	''' <summary>
	''' Expects the batch header already in sImportLineBuffer: a BETFOR01 or BETFOR21 seen before
	''' any header ends the loop at once.
	''' </summary>
	Private Function ReadTelepayFile() As String
		' **********   TELEPAY (BI basis) **********
		Dim bReturnValue As Boolean
		Dim oPayment As Payment
		Dim dPaymentDate As Date
		Dim sPayCode As String
		Dim sPayType As String
		Dim sREF_Own As String
		Dim bFirstRecord As Boolean
		Dim bPayWanted As Boolean
		Dim bx As Boolean

		' bFirstRecord stays True until the header is read; a second BETFOR00 after that ends the
		' loop and stays in the buffer for the next batch.
		bFirstRecord = True
		Do While True
			bPayWanted = False
			bReturnValue = False

			Select Case Mid(sImportLineBuffer, 41, 8)
				Case "BETFOR00"
					If bFirstRecord Then
						bFirstRecord = False
						'1 - SequenceNoTotal (Sequencno of last record in the payment)
						nSequenceNoStart = Val(Mid(sImportLineBuffer, 71, 4))
						'2 - Status code
						sStatusCode = Mid(sImportLineBuffer, 4, 2)
						'3 - Enterprise number
						sI_EnterpriseNo = Mid(sImportLineBuffer, 49, 11)
						'4 - Branch
						sI_Branch = Mid(sImportLineBuffer, 60, 11)
						'5 - Operator ID
						sOperatorID = Mid(sImportLineBuffer, 115, 11)
						'6 - Currency (ISO Code)
						'N/A
						'7 - Client number
						'N/A
						'8 - Version
						sVersion = Mid(sImportLineBuffer, 95, 10)
						'9 - Formattype
						sFormatType = "TELEPAY"
						' The header is the only record this loop reads past itself: bReturnValue
						' makes the next line be read below, and that line goes to the new
						' payment.
						bReturnValue = True
						bPayWanted = True
					Else
						Exit Do
					End If

				Case "BETFOR01"
					If Not bFirstRecord Then
						' A transaction record is not read past, so the new payment's Import
						' starts from the line still in the buffer.
						bReturnValue = False
						bPayWanted = True
					Else
						Exit Do
					End If

				Case "BETFOR21"
					If Not bFirstRecord Then
						bReturnValue = False
						bPayWanted = True
					Else
						Exit Do
					End If

				Case "BETFOR22"
					' A BETFOR22 continues the previous payment, so date, pay code, pay type and
					' own reference are copied from the last payment created; the date string is
					' split as four year digits, two month digits and the last two as day.
					dPaymentDate = DateSerial(CInt(VB.Left(oPayment.DATE_Payment, 4)), CInt(Mid(oPayment.DATE_Payment, 5, 2)), CInt(VB.Right(oPayment.DATE_Payment, 2)))
					sPayCode = oPayment.PayCode
					sPayType = oPayment.PayType
					sREF_Own = oPayment.REF_Own
					bReturnValue = False
					bPayWanted = True

				Case "BETFOR99"
					'3. Sequence number
					nSequenceNoEnd = Val(Mid(sImportLineBuffer, 71, 4))
					'5. Date of production
					'& position 81 to 86 = DDMMAA
					If Len(Trim(Mid(sImportLineBuffer, 81, 2))) Then
						' The year is always the current one; positions 81–82 are passed as the
						' month and 83–84 as the day, while a blank 81–82 gives today's date.
						dDATE_Production = DateSerial(CInt(VB6.Format(Now, "YYYY")), CInt(Mid(sImportLineBuffer, 81, 2)), CInt(Mid(sImportLineBuffer, 83, 2)))
					Else
						dDATE_Production = DateSerial(CInt(VB6.Format(Now, "YYYY")), CInt(VB6.Format(Now, "MM")), CInt(VB6.Format(Now, "DD")))
					End If
					Exit Do

				Case Else
					' An unrecognised record type is reported with code 10010-002 and ends the
					' batch.
					BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-002", "", "", "", 0)
					Exit Do
			End Select
			' End of stream stops the loop before another line is read or a payment created, even
			' if the buffer holds a transaction record.
			If oFile.AtEndOfStream = True Then
				Exit Do
			End If

			If bReturnValue Then
				' RALNOTIX files use their own record reader; all others use the standard reader
				' with False.
				If oCargo.Special = "RALNOTIX" Then
					sImportLineBuffer = ReadRecords.ReadTelepayRalnotixRecord(oFile, False)
				Else
					sImportLineBuffer = ReadRecords.ReadTelepayRecord(oFile, False)
				End If
				' A header followed directly by the trailer creates no payment; the next pass
				' handles BETFOR99.
				If Mid(sImportLineBuffer, 41, 8) = "BETFOR99" Then
					bPayWanted = False
				End If
			End If

			If bPayWanted Then
				oPayment = oPayments.Add("")
				oPayment.objFile = oFile
				oPayment.VB_Profile = oProfile
				oPayment.ImportFormat = iImportFormat

				' Only a BETFOR22 line gets the values saved from the previous payment, set before
				' Import so Import sees them.
				If Mid(sImportLineBuffer, 41, 8) = "BETFOR22" Then
					oPayment.DATE_Payment = VB6.Format(dPaymentDate, "YYYYMMDD")
					oPayment.PayCode = sPayCode
					oPayment.PayType = sPayType
					oPayment.REF_Own = sREF_Own
				End If
				' Import consumes this payment's records and returns the first line it did not
				' use, which picks the branch on the next pass.
				sImportLineBuffer = oPayment.Import(sImportLineBuffer)
				bx = True
			End If

		Loop

		' *********** End TELEPAY (BI basis) ***********
		If sStatusCode = "00" Or StatusCode = "01" Then
			' Accepted
			bReturnValue = AddInvoiceAmountOnBatch() ' Total invoice amount
		Else
			' For any other status, transferred amounts are totalled too, and that call's result
			' replaces the invoice total's.
			bReturnValue = AddInvoiceAmountOnBatch() 'Decimals
			bReturnValue = AddTransferredAmountOnBatch() 'Decimals
		End If

		Dim sTmp As String
		sTmp = ""

		' Domestic payments are marked only for import format 8, and never for VELRETEC.
		If oCargo.Special <> "VELRETEC" Then
			If iImportFormat = 8 Then
				bThisIsTBIO = True
				For Each oPayment In Payments
					' Each payment the utility judges domestic with these fixed arguments gets
					' PayType D, overriding what Import set.
					If bb_utils.IsPaymentDomestic(oPayment, "", True, True, False, "") Then
						oPayment.PayType = "D"
					End If
				Next 'oPayment IN oPayments

			End If
		End If

		' The returned line is the trailer, the next header or the rejected record.
		ReadTelepayFile = sImportLineBuffer
	End Function

	''' <summary>
	''' Same loop as ReadTelepayFile, extended for TELEPAY2 and, with TelepayType "+", TELEPAY+:
	''' more fields carry over to BETFOR22 payments, reading differs, and empty bank data is filled
	''' in after import.
	''' </summary>
	Private Function ReadTelepay2File(Optional ByRef TelepayType As String = "") As String
		' **********   TELEPAY2 (BI basis) **********
		Dim bReturnValue As Boolean = True
		Dim oPayment As Payment
		Dim dPaymentDate As Date
		Dim sPayCode As String
		Dim sPayType As String
		Dim sREF_Own As String
		Dim sMON_InvoiceCurrency As String
		Dim sMON_TransferCurrency As String
		Dim bFirstRecord As Boolean
		Dim bPayWanted As Boolean
		Dim sBANK_I_SWIFTCode As String
		Dim sBANK_SWIFTCode As String
		Dim sE_Zip As String
		Dim sE_CountryCode As String
		Dim sREF_EndToEnd As String
		Dim sBANK_BranchNo As String
		Dim bx As Boolean
		bFirstRecord = True
		Do While True
			bPayWanted = False
			bReturnValue = False

			Select Case Mid(sImportLineBuffer, 41, 8)
				Case "BETFOR00"
					If bFirstRecord Then
						bFirstRecord = False
						'1 - SequenceNoTotal (Sequencno of last record in the payment)
						nSequenceNoStart = Val(Mid(sImportLineBuffer, 71, 4))
						'2 - Status code
						sStatusCode = Mid(sImportLineBuffer, 4, 2)
						' Status 00 with R in position 8 is treated as status 01.
						If sStatusCode = "00" Then
							If Mid(sImportLineBuffer, 8, 1) = "R" Then
								sStatusCode = "01"
							End If
						End If
						'3 - Enterprise number
						sI_EnterpriseNo = Mid(sImportLineBuffer, 49, 11)
						'4 - Branch
						sI_Branch = Mid(sImportLineBuffer, 60, 11)
						'5 - Operator ID
						sOperatorID = Mid(sImportLineBuffer, 115, 11)
						'6 - Currency (ISO Code)
						'N/A
						'7 - Client number
						'N/A
						'8 - Version
						sVersion = Mid(sImportLineBuffer, 95, 10)
						'9 - Reference own
						Me.sREF_Own = Trim(Mid(sImportLineBuffer, 297, 15))
						'9 - Formattype
						If TelepayType = "+" Then
							sFormatType = "TELEPAY+"
						Else
							sFormatType = "TELEPAY2"
						End If
						bReturnValue = True
						bPayWanted = True
					Else
						Exit Do
					End If

				Case "BETFOR01"
					If Not bFirstRecord Then
						bReturnValue = False
						bPayWanted = True
					Else
						Exit Do
					End If

				Case "BETFOR21"
					If Not bFirstRecord Then
						bReturnValue = False
						bPayWanted = True
					Else
						Exit Do
					End If

				Case "BETFOR22"
					dPaymentDate = DateSerial(CInt(VB.Left(oPayment.DATE_Payment, 4)), CInt(Mid(oPayment.DATE_Payment, 5, 2)), CInt(VB.Right(oPayment.DATE_Payment, 2)))
					sPayCode = oPayment.PayCode
					sPayType = oPayment.PayType
					sREF_Own = oPayment.REF_Own
					sMON_InvoiceCurrency = oPayment.MON_InvoiceCurrency
					sMON_TransferCurrency = oPayment.MON_TransferCurrency


					' Only TELEPAY+ carries the bank, zip, country and end-to-end values forward;
					' these locals hold the latest BETFOR22's values and stay unset if none was
					' seen.
					If TelepayType = "+" Then

						sBANK_I_SWIFTCode = oPayment.BANK_I_SWIFTCode
						sBANK_SWIFTCode = oPayment.BANK_SWIFTCode
						sE_Zip = oPayment.E_Zip
						sE_CountryCode = oPayment.E_CountryCode
						sREF_EndToEnd = oPayment.REF_EndToEnd
						sBANK_BranchNo = oPayment.BANK_BranchNo


					End If

					bReturnValue = False
					bPayWanted = True

				Case "BETFOR99"
					'3. Sequence number
					nSequenceNoEnd = Val(Mid(sImportLineBuffer, 71, 4))
					'5. Date of production
					'& position 81 to 86 = DDMMAA
					If Len(Trim(Mid(sImportLineBuffer, 81, 2))) Then
						dDATE_Production = DateSerial(CInt(VB6.Format(Now, "YYYY")), CInt(Mid(sImportLineBuffer, 81, 2)), CInt(Mid(sImportLineBuffer, 83, 2)))
					Else
						dDATE_Production = DateSerial(CInt(VB6.Format(Now, "YYYY")), CInt(VB6.Format(Now, "MM")), CInt(VB6.Format(Now, "DD")))
					End If
					Exit Do

				Case Else
					BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-002", "", "", "", 0)
					Exit Do
			End Select
			If oFile.AtEndOfStream = True Then
				Exit Do
			End If

			If bReturnValue Then
				' LINE80 is tested first, so it overrides TELEPAY+ and uses the standard reader
				' with True.
				If oCargo.Special = "LINE80" Then
					sImportLineBuffer = ReadRecords.ReadTelepayRecord(oFile, True)

				ElseIf TelepayType = "+" Then
					sImportLineBuffer = ReadRecords.ReadTelepayPlusRecord(oFile)
				Else
					sImportLineBuffer = ReadRecords.ReadTelepayRecord(oFile, False)
				End If
				If Mid(sImportLineBuffer, 41, 8) = "BETFOR99" Then
					bPayWanted = False
				End If
			End If

			If bPayWanted Then
				oPayment = oPayments.Add("")
				oPayment.objFile = oFile
				oPayment.VB_Profile = oProfile
				oPayment.ImportFormat = iImportFormat
				If Mid(sImportLineBuffer, 41, 8) = "BETFOR22" Then
					oPayment.DATE_Payment = VB6.Format(dPaymentDate, "YYYYMMDD")
					oPayment.PayCode = sPayCode
					oPayment.PayType = sPayType
					oPayment.REF_Own = sREF_Own
					oPayment.MON_InvoiceCurrency = sMON_InvoiceCurrency
					oPayment.MON_TransferCurrency = sMON_TransferCurrency
				End If

				sImportLineBuffer = oPayment.Import(sImportLineBuffer)
				If TelepayType = "+" Then
					' A batch own reference missing from the header is taken from the cargo's REF
					' after a payment is imported.
					If EmptyString(Me.sREF_Own) Then
						Me.sREF_Own = oCargo.REF
					End If
					' For pay types M and S, both currencies are set to the cargo currency. The
					' debit SWIFT and the other bank fields are filled only when empty.
					If oPayment.PayType = "M" Or oPayment.PayType = "S" Then
						oPayment.MON_InvoiceCurrency = oCargo.MONCurrency
						oPayment.MON_TransferCurrency = oCargo.MONCurrency
						If EmptyString(oPayment.BANK_I_SWIFTCode) Then oPayment.BANK_I_SWIFTCode = sBANK_I_SWIFTCode

						If EmptyString(oPayment.BANK_SWIFTCode) Then oPayment.BANK_SWIFTCode = sBANK_SWIFTCode
						If EmptyString(oPayment.E_Zip) Then oPayment.E_Zip = sE_Zip
						If EmptyString(oPayment.E_CountryCode) Then oPayment.E_CountryCode = sE_CountryCode
						If EmptyString(oPayment.BANK_BranchNo) Then
							oPayment.BANK_BranchNo = sBANK_BranchNo
							' For a GB payment with a six-character SWIFT value and no branch
							' number from either source, that value is moved to the branch number
							' as a sort code and the SWIFT cleared.
							If EmptyString(oPayment.BANK_BranchNo) And oPayment.E_CountryCode = "GB" And Len(oPayment.BANK_SWIFTCode) = 6 Then
								oPayment.BANK_BranchNo = oPayment.BANK_SWIFTCode
								oPayment.BANK_SWIFTCode = ""
								oPayment.BANK_BranchType = BabelFiles.BankBranchType.SortCode
							End If
						End If

					End If
				End If

				bx = True
			End If


		Loop


		If bProfileInUse Then
			'Change the date of overdue payments to today if the client is set up to adjust overdue dates
			Dim sAccount As String = "ABC"
			Dim bISOAdjustOverdueDates As Boolean = False
			Dim bAccountHitInList As Boolean = False
			For Each oPayment In Payments

				' Only payment dates strictly before today are considered.
				If StringToDate(oPayment.DATE_Payment) < Date.Today Then

					If oPayment.I_Account <> sAccount Then
						sAccount = oPayment.I_Account
						bAccountHitInList = False
						bISOAdjustOverdueDates = False

						For Each oFilesetup As FileSetup In oProfile.FileSetups
							' Only file setups whose ID equals the payment's output file ID are
							' searched; a matching setup without clients clears the flag, and with
							' none matching it stays False.
							If Val(CStr(oFilesetup.FileSetup_ID)) = oPayment.VB_FilenameOut_ID Then
								If oFilesetup.Clients.Count > 0 Then
									For Each oClient As Client In oFilesetup.Clients
										' The flag is set from each client before its accounts are
										' checked. The search stops at the client whose account or
										' converted account matches; otherwise the last client
										' visited decides.
										bISOAdjustOverdueDates = oClient.ISOAdjustOverdueDates
										For Each oAccount As Account In oClient.Accounts
											If oAccount.Account = oPayment.I_Account Then
												bAccountHitInList = True
												Exit For
											ElseIf oAccount.ConvertedAccount = oPayment.I_Account Then
												bAccountHitInList = True
												Exit For
											End If
										Next
										If bAccountHitInList Then
											Exit For
										End If
									Next
								Else
									bISOAdjustOverdueDates = False
								End If
								If bAccountHitInList Then
									Exit For
								End If
							End If
						Next
						If bISOAdjustOverdueDates Then
							' The overdue date becomes today as YYYYMMDD.
							oPayment.DATE_Payment = VB6.Format(Date.Today, "YYYYMMDD")
						End If

					Else
						If bISOAdjustOverdueDates Then
							oPayment.DATE_Payment = VB6.Format(Date.Today, "YYYYMMDD")
						End If
					End If
				End If
			Next
		End If

		If sStatusCode = "00" Or StatusCode = "01" Then
			' Accepted
			bReturnValue = AddInvoiceAmountOnBatch() ' Total invoice amount
		Else
			bReturnValue = AddInvoiceAmountOnBatch() 'Decimals
			bReturnValue = AddTransferredAmountOnBatch() 'Decimals
		End If

		' Returns the line that ended the loop for the caller to process.
		ReadTelepay2File = sImportLineBuffer
	End Function
End Class
