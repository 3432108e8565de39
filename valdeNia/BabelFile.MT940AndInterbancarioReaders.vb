Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Runtime.InteropServices
Imports System.IO
Imports LibraryStorage
Imports System.Security.Permissions
Imports System.Xml.Serialization

Partial Public Class BabelFile

	'********* END PROPERTY VARIABLES ***********


	'------------------------------------------------------------------------------------------------------------------------
	Private Function ReadMT940(ByVal bImportCredits As Boolean, ByVal bImportDebits As Boolean) As Boolean

		' Walks the MT940 records in order. Balance and header records are consumed here, and each
		' selected 61 record is handed to a new Batch, which reads it and its following lines
		' itself.
		Dim bBatchAdded As Boolean
		Dim oBatch As Batch
		Dim bNewBabelFileCreated As Boolean
		Dim bFindNewBatch As Boolean
		Dim bCreditAdviceTransaction As Boolean
		Dim lTransactionEndsAt As Integer
		Dim bReturn As Boolean
		Dim dAmountsInFile As Double
		Dim bIsCredit As Boolean
		Dim dCamtV53Amount1 As Double
		Dim dCamtV53Amount2 As Double
		Dim lAddToCharacterPosition As Integer
		Dim sString As String
		Dim bAmountsAdded As Boolean

		bNewBabelFileCreated = False
		bFindNewBatch = False

		'First check the values in 1:F (ident Sender and ident receiver)
		sImportLineBuffer = ReadRecords.ReadMT940Record(oFile, True)  '18.01.2007

		' The first header line has the sender BIC in columns 7-14, e.g. "{1:F01NDEANOKKAXXX..."
		' gives "NDEANOKK".
		sIDENT_Sender = Mid$(sImportLineBuffer, 7, 8)

		Select Case sIDENT_Sender

			Case "ABNANL2A"
				oCargo.Bank = BabelFiles.Bank.ABN_Amro_NL
			Case "NDEANOKK"
				oCargo.Bank = BabelFiles.Bank.Miderel_NO
			Case Else
				oCargo.Bank = BabelFiles.Bank.No_Bank_Specified

		End Select

		' These two checks run after the Select, so a match here overrides the bank chosen above.
		' The ING check reads one column further right than the Select.
		If Mid$(sImportLineBuffer, 7, 12) = "ODFONOKKAXXX" Then
			'Valvoro
			oCargo.Bank = BabelFiles.Bank.Valvoro
			sEDI_MessageNo = Mid(sImportLineBuffer, 19, 10)
		End If

		If Mid$(sImportLineBuffer, 8, 8) = "INGBNL2A" Then
			'ING Bank NL
			oCargo.Bank = BabelFiles.Bank.Ing_Bank_NL
		End If

		' The receiver identity is read from a fixed 11-character field at column 47.
		sIDENT_Receiver = Mid$(sImportLineBuffer, 47, 11)


		Do While True
			' Check first line for BabelFile
			bFileFromBank = True

			sStatusCode = "02"

			' Dispatch is on the first four characters. Option Compare Text makes these matches
			' case-insensitive.
			Select Case Left$(sImportLineBuffer, 4)

				Case "{1:F"
					bReturn = True
					bFindNewBatch = False
					bBatchAdded = False
					If oCargo.Bank = BabelFiles.Bank.Miderel_NO Then
						lTransactionEndsAt = 0
						lTransactionEndsAt = InStr(1, sImportLineBuffer, "2:O940", CompareMethod.Text)
						' If "2:O940" is missing, InStr returns 0 and the message number is read
						' from column 10.
						sEDI_MessageNo = Mid(sImportLineBuffer, lTransactionEndsAt + 10, 28)
					End If

				Case ":20:"

					bReturn = True
					bFindNewBatch = False

				Case "0000", "940 ", ":940"

					bReturn = True
					bFindNewBatch = False

				Case ":21:"

					bReturn = True
					bFindNewBatch = False

				Case ":25:" 'NBNKInterntAcct
					oCargo.I_Account = Trim$(Mid$(sImportLineBuffer, 5))
					If InStr(oCargo.I_Account, " ") > 0 Then
						'Remove extracodes
						oCargo.I_Account = Left$(oCargo.I_Account, InStr(oCargo.I_Account, " ") - 1)
					End If
					bReturn = True
					bFindNewBatch = False



				Case ":28:" 'REF_EndToEndRef
					oCargo.REF = Mid$(sImportLineBuffer, 5)
					bReturn = True
					bFindNewBatch = False

				Case ":28C"
					oCargo.REF = Mid$(sImportLineBuffer, 6)
					bReturn = True
					bFindNewBatch = False

				Case ":60F", ":60M" 'ALTBOpnngBal_CdtDbtInd, MON_AccountCurrency, DAT_OpngBal, MON_OpngBal
					dAmountsInFile = 0
					oCargo.MONCurrency = Mid(sImportLineBuffer, 13, 3) 'MON_AccountCurrency
					lTransactionEndsAt = 0
					' Columns 6 to 15 hold the D/C mark, the date and the currency, so the search
					' for the amount's comma starts at column 16.
					lTransactionEndsAt = InStr(16, sImportLineBuffer, ",", CompareMethod.Text)
					If lTransactionEndsAt = 0 Then
						Err.Raise(1, "ReadMT940,", "No opening balance found")
					Else
						' The amount runs up to and including two characters after the comma. For
						' example, "1234,56" with the comma at 20 gives length 20+3-16=7. A line
						' ending in "1234," yields "1234," and becomes "1234,00".
						sString = Mid$(sImportLineBuffer, 16, lTransactionEndsAt + 3 - 16)
						If Right$(sString, 1) = "," Then
							sString = sString & "00"
						End If
						dCamtV53Amount1 = ConvertToAmount(sString, "", ",", False, False)
						If Mid$(sImportLineBuffer, 6, 1) = "D" Then
							dCamtV53Amount1 = dCamtV53Amount1 * -1 'MON_OpngBal
						End If
					End If

					bReturn = True
					bFindNewBatch = False

				Case ":61:"

					' Find the direction of the payment
					If IsNumeric(Mid$(sImportLineBuffer, 11, 1)) Then
						' No R, and number on col 11
						If Mid$(sImportLineBuffer, 15, 1) = "D" Then
							bIsCredit = True

							If bImportDebits Then
								bFindNewBatch = True
								bReturn = False
								bBatchAdded = True
							Else
								bReturn = True
								bFindNewBatch = False
							End If
						ElseIf Mid$(sImportLineBuffer, 15, 1) = "R" Then

							If Mid$(sImportLineBuffer, 16, 1) = "D" Then
								bIsCredit = False

								' Credit reversal
								If bImportDebits Then
									bReturn = True
									bFindNewBatch = False
								Else
									bFindNewBatch = True
									bReturn = False
									bBatchAdded = True
								End If
							Else
								bIsCredit = True
								bReturn = True

								'Debit reversal
								If bImportDebits Then
									bFindNewBatch = True
									bReturn = False
									bBatchAdded = True
								Else
									bReturn = True
									bFindNewBatch = False
								End If
							End If
						Else
							bIsCredit = False

							If Not bImportCredits Then
								bReturn = True
								bFindNewBatch = False
							Else
								bFindNewBatch = True
								bReturn = False
								bBatchAdded = True
							End If
						End If
					Else
						If Mid$(sImportLineBuffer, 11, 1) = "D" Then
							bIsCredit = True

							If bImportDebits Then
								bFindNewBatch = True
								bReturn = False
								bBatchAdded = True
							Else
								bReturn = True
								bFindNewBatch = False
							End If
						ElseIf Mid$(sImportLineBuffer, 11, 1) = "R" Then

							If Mid$(sImportLineBuffer, 12, 1) = "D" Then
								bIsCredit = False

								' Credit reversal
								If bImportDebits Then
									bReturn = True
									bFindNewBatch = False
								Else
									bFindNewBatch = True
									bReturn = False
									bBatchAdded = True
								End If
							Else
								bIsCredit = True

								'Debit reversal
								If bImportDebits Then
									bFindNewBatch = True
									bReturn = False
									bBatchAdded = True
								Else
									bReturn = True
									bFindNewBatch = False
								End If
							End If
						Else
							bIsCredit = False

							If Not bImportCredits Then
								bReturn = True
								bFindNewBatch = False
							Else
								bFindNewBatch = True
								bReturn = False
								bBatchAdded = True
							End If

						End If
					End If

					' The 61 layout is value date in 5-10, optional entry date MMDD (4 columns)
					' and optional R of a reversal mark. For example, ":61:2301020102D1234,56NTRF"
					' gives offset 4, the mark D at column 15 and the amount "1234,56".
					lAddToCharacterPosition = 0
					If IsNumeric(Mid$(sImportLineBuffer, 11, 1)) Then
						lAddToCharacterPosition = 4
					End If
					If Mid$(sImportLineBuffer, 15, 1) = "R" Then
						lAddToCharacterPosition = lAddToCharacterPosition + 1
					End If

					If Mid$(sImportLineBuffer, 11 + lAddToCharacterPosition, 1) = "C" Then
						' Credit advice ?
						bCreditAdviceTransaction = False
					Else
						' Debit advice?
						bCreditAdviceTransaction = True
					End If
					' A non-digit here is a letter between the mark and the amount, so the amount
					' starts one column later.
					If Not IsNumeric(Mid$(sImportLineBuffer, 12 + lAddToCharacterPosition, 1)) Then
						' Currency on col 12 + lAddToCharacterPosition
						lAddToCharacterPosition = lAddToCharacterPosition + 1
					Else
						' No currency given, assume NOK
					End If

					lTransactionEndsAt = InStr(12 + lAddToCharacterPosition, sImportLineBuffer, ",", CompareMethod.Text)
					If lTransactionEndsAt = 0 Then
						Err.Raise(1, "ReadMT940,", "No amount found")
					Else
						sString = Mid$(sImportLineBuffer, 12 + lAddToCharacterPosition, lTransactionEndsAt + 3 - 12 - lAddToCharacterPosition)

						'20.02.2023 - Some banks dont use ",00" at end of the amount.
						Select Case True

							' Select Case True applies only the first matching case. For example,
							' "12,NT" becomes "12,00" and "12,5N" becomes "12,50".
							Case Not vbIsNumeric(Mid(sString, Len(sString) - 1, 1), "0123456789")
								sString = Left(sString, Len(sString) - 2) & "00"

							Case Not vbIsNumeric(Microsoft.VisualBasic.Right(sString, 1), "0123456789")
								sString = Left(sString, Len(sString) - 1) & "0"

						End Select

						' Records with bIsCredit set are subtracted and all others added, giving
						' the net movement that is compared at the 62 record.
						If bIsCredit Then
							dAmountsInFile = dAmountsInFile - ConvertToAmount(sString, vbNullString, ",", False, False)
						Else
							dAmountsInFile = dAmountsInFile + ConvertToAmount(sString, vbNullString, ",", False, False)
						End If

					End If

				Case ":62F" 'OLD_ALTBClsgBal_CdtDbtInd
					'30.11.2018 - Added If bBatchAdded Then - If not, the bank (Miderel Norway) may have sent several batches in one file. Then the last batch already ended with :62F:, and we exited the function leaving some records unread
					If bBatchAdded Then
						' REMLBalance, for future usage
						lTransactionEndsAt = InStr(16, sImportLineBuffer, ",", CompareMethod.Text)
						If lTransactionEndsAt = 0 Then
							Err.Raise(1, "ReadMT940,", "No closing balance found")
						Else
							sString = Mid$(sImportLineBuffer, 16, lTransactionEndsAt + 3 - 16)
							dCamtV53Amount2 = ConvertToAmount(sString, "", ",", False, False)

							'Debet or credit?
							If Mid$(sImportLineBuffer, 6, 1) = "D" Then
								dCamtV53Amount2 = dCamtV53Amount2 * -1
							End If
						End If

						'Check if the two amounts equals the difference
						If Not (Math.Round(dCamtV53Amount2 - dCamtV53Amount1 - dAmountsInFile, 2) = 0) Then
							Err.Raise(1, "ReadMT940,", "The total sum of imported amounts, differs from the difference between the opening balance and the closing balance.")
						End If
					End If

					bReturn = True
					bFindNewBatch = False
				Case ":62M" 'ClsgBal_CdtDbtInd
					If bBatchAdded Then
						' REMLBalance, for future usage
						lTransactionEndsAt = InStr(16, sImportLineBuffer, ",", CompareMethod.Text)
						If lTransactionEndsAt = 0 Then
							Err.Raise(1, "ReadMT940,", "No closing balance found")
						Else
							sString = Mid$(sImportLineBuffer, 16, lTransactionEndsAt + 3 - 16)
							dCamtV53Amount2 = ConvertToAmount(sString, "", ",", False, False)

							'Debet or credit?
							If Mid$(sImportLineBuffer, 6, 1) = "D" Then
								dCamtV53Amount2 = dCamtV53Amount2 * -1
							End If
						End If

						'Check if the two amounts equals the difference
						If Not (dCamtV53Amount2 - dCamtV53Amount1 = dAmountsInFile) Then
							Err.Raise(1, "ReadMT940,", "The total sum of imported amounts, differs from the difference between the opening balance and the closing balance.")
						End If
					End If

					bReturn = True
					bFindNewBatch = False

				Case ":64:" 'AvlblBal, for future usage
					bReturn = True
					bFindNewBatch = False


				Case ":65:" 'FutrBal, for future usage
					bReturn = True
					bFindNewBatch = False

				Case ":86:" 'EndToEndRef
					' The first 86 record after a batch import is consumed without further action,
					' and the flag is cleared.
					If bNewBabelFileCreated Then
						bNewBabelFileCreated = False
						bReturn = True
						bFindNewBatch = False
					Else
						If bIsCredit Then
							' It is a credit on the account
							bReturn = True
							bFindNewBatch = False
						Else
							' It is a debit on the account
							bReturn = True
							bFindNewBatch = False
						End If
					End If

				Case "-}{5"
					' end of file
					' Is read in ImportTransactions
					bReturn = True
					bFindNewBatch = False

				Case Else


					' Struct error ?
					BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-029", "", "", "", 0)

			End Select

			' The record is skipped only when bReturn is set. On a 61 record that opens a batch,
			' bReturn is False, so the same line is passed to Batch.Import.
			If bReturn Then
				sImportLineBuffer = ReadRecords.ReadMT940Record(oFile, False)  '18.01.2007

			End If
			If bFindNewBatch Then
				oBatch = oBatches.Add("")
				oBatch.objFile = oFile
				oBatch.VB_Profile = oProfile
				oBatch.ImportFormat = iImportFormat
				oBatch.StatusCode = sStatusCode

				' Import consumes the transaction and its following lines and returns the first
				' line it did not use. The loop then dispatches that line.
				sImportLineBuffer = oBatch.Import(sImportLineBuffer)
				bNewBabelFileCreated = True
			End If

			' The loop stops at end of stream, on an empty line, or on the "ERROR" marker returned
			' by Import.
			If oFile.AtEndOfStream Or Len(sImportLineBuffer) = 0 Then
				Exit Do
			ElseIf sImportLineBuffer = "ERROR" Then
				' If matchcode is of, then there are prenotifications with blank matchcode,
				' and these batches must be skipped, tell readstructure about the skipped status
				Exit Do
			End If
		Loop

		' Add amounts to Babelfile
		' Must be one object for each UniqueERPID
		'Find highest Timestamp within the same UniqueERPID (=Reference)
		bAmountsAdded = AddInvoiceAmountOnBabelFile()

	End Function
	'------------------------------------------------------------------------------------------------------------------------
	Private Function ReadCorporate_Banking_Interbancario(ByVal bImportCredits As Boolean, ByVal bImportDebits As Boolean) As Boolean
		' Corporate Banking Interbancario (Italy)
		Dim oBatch As Batch
		' Record types are the first three characters of each line: RH header, 61 account and
		' opening balance, 62 transaction, 63 additional info, 64 closing balance, EF end.
		Dim bNewBatchAdded As Boolean
		Dim bFindNewBatch As Boolean
		Dim bSTARTAdded As Boolean
		Dim dTransAmount As Double
		Dim dAmountsInFile As Double = 0.0
		Dim bIsCredit As Boolean
		Dim bReturn As Boolean
		Dim dTotalSumTransRecordsAmountInFile As Double = 0.0
		Dim sTmp As String

		bSTARTAdded = False
		bFindNewBatch = False
		bNewBatchAdded = False

		sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, True)
		Do While True
			' Check first line for BabelFile
			bFileFromBank = True
			sStatusCode = "02"

			Select Case Left$(sImportLineBuffer, 3)

				Case " RH"
					'Start record
					bReturn = True
					bFindNewBatch = False
					sIDENT_Sender = Mid$(sImportLineBuffer, 4, 5).Trim
					sIDENT_Receiver = Mid$(sImportLineBuffer, 9, 5).Trim

					sTmp = Mid$(sImportLineBuffer, 14, 6).Trim
					If sTmp.Length = 6 Then
						' Columns 14-19 are DDMMYY, e.g. "150323" gives 15 March 2023, and the
						' two-digit year follows DateSerial's rule. Any other length falls back to
						' today's date.
						dDATE_Production = DateSerial(sTmp.Substring(4, 2), sTmp.Substring(2, 2), sTmp.Substring(0, 2))
					Else
						dDATE_Production = Date.Today
					End If
					sEDI_MessageNo = Mid$(sImportLineBuffer, 20, 20).Trim

				Case " 61"
					'Transaction page header (only MT940)
					bReturn = True
					bFindNewBatch = False
					oCargo.I_Account = Mid$(sImportLineBuffer, 63, 12).Trim
					sTmp = Mid$(sImportLineBuffer, 75, 3).Trim
					If sTmp.Length = 3 Then
						oCargo.MONCurrency = sTmp
					End If
					' The opening balance is in columns 85-99 and its sign in column 84. Commas
					' are removed before CDbl, so the value parses under the current culture's
					' rules.
					dTransAmount = CDbl(Mid$(sImportLineBuffer, 85, 15).Trim.Replace(",", ""))
					If Mid$(sImportLineBuffer, 84, 1) = "D" Then
						dTransAmount *= -1
					End If

				Case " 62"
					'Transaction record
					If bImportCredits And bImportDebits Then
						bReturn = False
						bFindNewBatch = True
						bNewBatchAdded = True
						bIsCredit = False
					ElseIf bImportCredits Then
						' Column 26 holds the C/D mark of the transaction.
						If Mid$(sImportLineBuffer, 26, 1) = "C" Then
							bReturn = False
							bFindNewBatch = True
							bNewBatchAdded = True
							bIsCredit = False
						Else
							bReturn = True
							bFindNewBatch = False
							bIsCredit = True
						End If
					ElseIf bImportDebits Then
						If Mid$(sImportLineBuffer, 26, 1) = "D" Then
							bReturn = False
							bFindNewBatch = True
							bNewBatchAdded = True
							bIsCredit = False
						Else
							bReturn = True
							bFindNewBatch = False
							bIsCredit = True
						End If
					End If

				Case " 63"
					'Transaction additional info
					If bIsCredit Then
						bReturn = True
						bFindNewBatch = False
					End If

				Case " 64"
					' Closing balance
					bReturn = True
					bFindNewBatch = False
					If bNewBatchAdded Then
						'Check total sum of amounts in the batches in the file compared with the total sum of amounts in the transaction records
						' First check the total sum the amounts for the batches
						dAmountsInFile = 0
						For Each oBatch In Batches
							dAmountsInFile = dAmountsInFile + oBatch.MON_InvoiceAmount
						Next

						' The closing balance is in columns 21-35 and its sign in column 20.
						dTotalSumTransRecordsAmountInFile = CDbl(Mid$(sImportLineBuffer, 21, 15).Trim.Replace(",", ""))
						If Mid$(sImportLineBuffer, 20, 1) = "D" Then
							dTotalSumTransRecordsAmountInFile *= -1
						End If
						'Check if the two amounts equals the difference
						If Not (dTotalSumTransRecordsAmountInFile - dTransAmount = dAmountsInFile) Then
							Err.Raise(1, "ReadCorporate_Banking_Interbancario,", "The total sum of imported amounts, differs from the difference between the opening balance and the closing balance.")
						End If
					End If
					bReturn = True
					bFindNewBatch = False

				Case " 65"
					'Closing available balance
					bReturn = True
					bFindNewBatch = False

				Case " EF"
					'End record
					If bSTARTAdded Then
						bReturn = True
						bFindNewBatch = False
						bSTARTAdded = False
					Else
						bReturn = True
						bFindNewBatch = False
					End If

				Case Else
					' Struct error ?
					BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-128", "", "", "", 0)

			End Select

			If bReturn Then
				sImportLineBuffer = ReadRecords.ReadMT940Record(oFile, False)
			End If

			If bFindNewBatch Then
				oBatch = oBatches.Add(String.Empty)
				oBatch.objFile = oFile
				oBatch.VB_Profile = oProfile
				oBatch.ImportFormat = iImportFormat
				oBatch.StatusCode = sStatusCode

				sImportLineBuffer = oBatch.Import(sImportLineBuffer)

				bSTARTAdded = True
				' Resets the flag so that a 63 record after an imported batch does not reuse the
				' previous record's value.
				bIsCredit = False
			End If

			If oFile.AtEndOfStream Or Len(sImportLineBuffer) = 0 Then
				Exit Do
			ElseIf sImportLineBuffer = "ERROR" Then
				' If matchcode is of, then there are prenotifications with blank matchcode,
				' and these batches must be skipped, tell readstructure about the skipped status
				Exit Do
			End If
		Loop

		' Add amounts to Babelfile
		' Must be one object for each UniqueERPID
		'Find highest Timestamp within the same UniqueERPID (=Reference)

		AddInvoiceAmountOnBabelFile()

	End Function
End Class
