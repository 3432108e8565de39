' These Payment readers turn the current import line, or a block of tagged lines, into payment
' fields and an attached Invoice with freetext. They then return the next unread line through
' sImportLineBuffer. Each reader expects sImportLineBuffer to already hold its first line, and it
' shares oFile, oInvoices, oProfile and the payment fields with the rest of the class. The two UK
' readers handle one line per payment, read one line ahead and finish with
' AddInvoiceAmountOnPayment. The MT100 reader loops over tagged lines until a ":20:" line or end
' of stream. Option Compare Text makes string comparisons case-insensitive, including the Select
' Case on tags.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting
Imports valdeNia.BabelFiles
Imports valdeNia.BBDB_FileCollection
Imports valdeNia.Cargo
Imports valdeNia.DataAccess

Partial Public Class Payment

#Region "Public variables and methods"

	' Here are all variables

	' Payment

#End Region

#Region "Almevio_UK"
	''' <summary>
	''' Reads one fixed-width line: sort code in columns 1-8 with dashes removed, account in 11-18,
	''' name and own reference both in 24-39, amount in 44-53, freetext in 54-75 and own account in
	''' 88-95. Currency is fixed to GBP.
	''' </summary>
	Private Function Read_Almevio_UK() As String

		' Enlarged Structure:
		' Field    24 - 39, Length = 16: Beneficiary                        String
		' Field    44 - 53, Length = 10: Invoice Amount (1,000,000)         String

		' Variables specific for this Locale:
		Dim i, o, l, g As Boolean
		Dim oInvoice As Invoice
		Dim oFreetext As Freetext

		' Of these flags only i and l are tested below, and both end up True on every call, so
		' every line yields an invoice and a read-ahead.
		g = False ' Used to start level on Invoice
		i = False ' Used to start level on Payment
		o = False ' Used to start level on Batch
		' ----------------------------------------

		' Set which section we shall start to save from:
		' ----------------------------------------------
		o = True
		l = True
		' ----------------------------------------------

		' Set Paytype static here;
		sFormatType = "Almevio_UK"
		sPayType = "M"
		sPayCode = "200"
		eBANK_BranchType = BabelFiles.BankBranchType.SortCode
		sMON_TransferCurrency = "GBP"
		sMON_InvoiceCurrency = "GBP"
		sMON_AccountCurrency = "GBP"
		nMON_AccountExchRate = 100
		nMON_LocalExchRate = 100
		' XNET 19.01.2012
		eBANK_BranchType = BabelFiles.BankBranchType.SortCode

		sE_Name = Mid$(sImportLineBuffer, 24, 16)
		' XNET 13.20.2011
		sBANK_BranchNo = Trim$(Replace(Mid$(sImportLineBuffer, 1, 8), "-", ""))
		sE_Account = Mid$(sImportLineBuffer, 11, 8)
		nMON_InvoiceAmount = ConvertToAmount(CStr(Mid$(sImportLineBuffer, 44, 10)), "", ".,", True, False)
		' The payment date is not in the record; it comes from GetBankday, given today, "GB" and
		' 2.
		dDate_Payment = GetBankday(Date.Today, "GB", 2)
		sI_Account = Mid$(sImportLineBuffer, 88, 8)
		sREF_Own = Mid$(sImportLineBuffer, 24, 16)

		i = True

		' Check if this account is used the first time:
		If o = True Then

			If bProfileInUse Then
				' Runs only when a profile is active, and its result becomes iFilenameOut_ID for
				' this payment.
				iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
			End If

		End If

		' Added 19.03.2020, to avoid crash when no record to import
		If i = True Then
			' Add an Invoice
			oInvoice = oInvoices.Add("")
			oInvoice.objFile = oFile
			oInvoice.VB_Profile = oProfile
			oInvoice.ImportFormat = iImportFormat
			oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
			oFreetext = oInvoice.Freetexts.Add("")
			' Freetext is the 22 characters from column 54, so the invoice keeps the line's
			' description.
			oFreetext.Text = Trim$(Mid$(Me.sImportLineBuffer, 54, 22))

			oInvoice.REF_Own = sREF_Own

			' Set flag for no more Payments:
			g = True
		End If


		' Read nextline ONLY if not EOF;
		If l = True Then
			' At end of stream the buffer is emptied rather than read, so the caller sees an empty
			' line and can stop.
			If oFile.AtEndOfStream = True Then
				sImportLineBuffer = ""
			Else
				sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
			End If
		End If

		' Runs after the invoice is added, so the invoice amount set above is in place when it is
		' called.
		AddInvoiceAmountOnPayment()
		Return sImportLineBuffer

	End Function
#End Region

#Region "MT100"
	''' <summary>
	''' Walks tagged lines, dispatching on their first four characters, until it meets ":20:" or the
	''' end of the stream. The ":20:" line is left unread in the buffer for the caller.
	''' </summary>
	Private Function ReadMT100() As String
		Dim oInvoice As Invoice = Nothing
		Dim oFreetext As Freetext
		Dim bWrongENDTOENDValue As Boolean
		Dim bx As Boolean

		bWrongENDTOENDValue = False

		sFormatType = "MT100"

		bx = False

		Do While True

			Dim bIsBBAN As Boolean = False
			Dim bIsPayment As Boolean = False
			bx = True

			' Each branch reads its own continuation lines. After the Select, one more line is
			' read only while bx is True.
			Select Case Mid(sImportLineBuffer, 1, 4)
				Case ":20:"
					Exit Do
				Case ":32A"
					' The tag carries a six-digit date from column 6; "20" is prefixed to give
					' StringToDate a four-digit year.
					dDate_Payment = StringToDate("20" & Trim(Mid$(sImportLineBuffer, 6, 6)))
					sMON_InvoiceCurrency = Trim(Mid$(sImportLineBuffer, 12, 3))
					nMON_InvoiceAmount = ConvertToAmount(CStr(Trim(Mid$(sImportLineBuffer, 15))), "", ",.", True, False)
					' XNET 18.03.2013
					sMON_TransferCurrency = sMON_InvoiceCurrency
					nMON_TransferredAmount = nMON_InvoiceAmount
					' Add an Invoice
					oInvoice = oInvoices.Add("")
					oInvoice.VB_Profile = oProfile
					oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
					oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
					oInvoice.ImportFormat = iImportFormat
					bx = True
				Case ":50:"
					' The name follows the tag, and the next three lines are taken as address
					' lines; only the second and third are trimmed.
					sI_Name = Trim(Mid$(sImportLineBuffer, 5))
					' Get next 3 lines
					sImportLineBuffer = ReadGenericRecord(oFile, False)
					sI_Adr1 = sImportLineBuffer
					sImportLineBuffer = ReadGenericRecord(oFile, False)
					sI_Adr2 = Trim(sImportLineBuffer)
					sImportLineBuffer = ReadGenericRecord(oFile, False)
					sI_Adr3 = Trim(sImportLineBuffer)
					bx = True
				Case ":53B"
					' Slashes and dashes are removed from the account. Setting bIsPayment makes
					' the check below run CheckAccountNo for this payment.
					sI_Account = Trim(Mid$(sImportLineBuffer, 6))
					sI_Account = Replace(Replace(sI_Account, "/", ""), "-", "")
					sPayType = "D"
					sPayCode = "150"
					bIsPayment = True
				Case ":57A"
					' Get BICCode
					sBANK_BranchNo = Trim(Mid$(sImportLineBuffer, 6))
					' RemoveSpecial characters 06.04.2019
					sBANK_BranchNo = Replace(sBANK_BranchNo, "-", "")
				Case ":59:"
					sE_Account = Trim(Mid$(sImportLineBuffer, 5))
					' RemoveSpecial characters 06.04.2019
					sE_Account = Replace(Replace(sE_Account, "/", ""), "-", "")
					sImportLineBuffer = ReadGenericRecord(oFile, False)
					sE_Name = Trim(sImportLineBuffer)
					sImportLineBuffer = ReadGenericRecord(oFile, False)
					sE_Adr1 = Trim(sImportLineBuffer)
					sImportLineBuffer = ReadGenericRecord(oFile, False)
					sE_Adr2 = Trim(sImportLineBuffer)
					' The own reference is the first 12 characters of the beneficiary name, copied
					' to both the payment and the current invoice.
					sREF_Own = Left(sE_Name, 12)
					oInvoice.REF_Own = Left(sE_Name, 12)

				Case ":70:"
					oFreetext = oInvoice.Freetexts.Add("")
					oFreetext.Text = Mid$(sImportLineBuffer, 5)
					sImportLineBuffer = ReadGenericRecord(oFile, False)
					' Continuation lines become separate freetexts until a line starting with ":"
					' or the end of stream. The buffer is left on that next tag line, so bx is
					' cleared to keep it from being skipped.
					Do While Not Left(sImportLineBuffer, 1) = ":" And Not oFile.AtEndOfStream = True
						oFreetext = oInvoice.Freetexts.Add("")
						oFreetext.Text = Me.sImportLineBuffer
						Me.sImportLineBuffer = ReadGenericRecord(oFile, False)
					Loop
					bx = False
					bIsBBAN = False
					bIsPayment = False
					bWrongENDTOENDValue = True
				Case Else
					' Added 08.08.2019
					BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007", "", "",
															 "", 0)

			End Select

			' The end-of-stream check comes before the read-ahead, so the line in the buffer is
			' returned as is.
			If oFile.AtEndOfStream = True Then
				Exit Do
			End If

			If bIsPayment Then ' 11. If new payment is started
				' When new payment in sequence
				If bProfileInUse Then
					iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
				End If
				bIsPayment = False
			End If
			If bx Then sImportLineBuffer = ReadGenericRecord(oFile, False)

		Loop
		Return sImportLineBuffer

	End Function

#End Region

#Region "Teldafen_UK"

	''' <summary>
	''' Reads one comma-separated line with quoted fields. When fields 7 and 8 are both empty it is
	''' handled as a salary line; otherwise it is a normal payment with its own account, reference
	''' and date.
	''' </summary>
	Private Function ReadTeldafen_UK() As String

		' Variables specific for this Locale:
		Dim i, l, g As Boolean
		Dim oInvoice As Invoice
		Dim oFreetext As Freetext

		Dim sUrenr As String

		g = False ' Used to start level on Invoice
		bCancel = False 'Cancel this foul transaction
		i = False ' Used to start level on Payment
		l = True
		'----------------------------------------

		sFormatType = "Teldafen_UK"

		' The whole line is trimmed first so that xDelim field positions are not thrown off by
		' leading spaces.
		sImportLineBuffer = Trim(Me.sImportLineBuffer)

		If EmptyString(xDelim(sImportLineBuffer, ",", 7, """", "", "")) And EmptyString(xDelim(sImportLineBuffer, ",", 8, """", "", "")) Then
			' Same as SALARY (new 27.08.2014)
			' DORBEVEL Salary,,,,
			sI_Account = oCargo.I_Account
			sE_Name = xDelim(sImportLineBuffer, ",", 2, """", "", "")  'Name Payer
			sE_Account = xDelim(sImportLineBuffer, ",", 3, """", "", "")
			' DateSerial rebuilds today without a time part.
			dDate_Payment = DateSerial(Year(Date.Today), Month(Date.Today), Microsoft.VisualBasic.Day(Date.Today)) 'today
			' Val stops at the first character it cannot parse, so "12.50" gives 12.5 but "1,200"
			' gives 1.
			nMON_InvoiceAmount = Val(xDelim(sImportLineBuffer, ",", 4, """", "", ""))
			sREF_Own = sE_Name 'Name Payer
			sPayType = "S"
			sPayCode = "203"
			eBANK_BranchType = BabelFiles.BankBranchType.SortCode
			' XOKNET 11.04.2019 added replace
			sBANK_BranchNo = Replace(xDelim(sImportLineBuffer, ",", 1, """", "", ""), "-", "")
			sMON_TransferCurrency = "GBP"
			sMON_InvoiceCurrency = "GBP"
			sMON_AccountCurrency = "GBP"
			nMON_AccountExchRate = 100
			nMON_LocalExchRate = 100
			' Salary lines get a fixed freetext, while other lines use field 6.
			sUrenr = "DORBEVEL Salary"
		Else

			sE_Name = xDelim(sImportLineBuffer, ",", 2, """", "", "")  'Name Payer
			sE_Account = xDelim(sImportLineBuffer, ",", 4, """", "", "") 'Account payer
			dDate_Payment = StringToDate(xDelim(sImportLineBuffer, ",", 9, """", "", "")) 'SC any date format
			sI_Account = xDelim(sImportLineBuffer, ",", 7, """", "", "")
			nMON_InvoiceAmount = ConvertToAmount(CStr(xDelim(sImportLineBuffer, ",", 5, """", "", "")), "", ".,", True, False)
			sREF_Own = xDelim(sImportLineBuffer, ",", 8, """", "", "") ' invoicenumebers(1019,24)

			' A non-empty field 10 is taken as the currency. Field 3 is then read as a SWIFT code;
			' without field 10, field 3 is a sort code and GBP is used.
			If Not EmptyString(xDelim(sImportLineBuffer, ",", 10, """", "", "")) Then
				' IBAN
				sPayType = "I"
				sPayCode = "150"
				sMON_TransferCurrency = xDelim(sImportLineBuffer, ",", 10, """", "", "")
				sMON_InvoiceCurrency = sMON_TransferCurrency
				' XNET 19.01.2012
				eBANK_BranchType = BabelFiles.BankBranchType.SWIFT
				sBANK_SWIFTCode = xDelim(sImportLineBuffer, ",", 3, """", "", "")
			Else
				' SORTCODE
				sPayType = "M"
				sPayCode = "200"
				eBANK_BranchType = BabelFiles.BankBranchType.SortCode
				' XOKNET 11.04.2019 added replace
				sBANK_BranchNo = Replace(xDelim(sImportLineBuffer, ",", 3, """", "", ""), "-", "")
				sMON_TransferCurrency = "GBP"
				sMON_InvoiceCurrency = "GBP"
				sMON_AccountCurrency = "GBP"
				nMON_AccountExchRate = 100
				nMON_LocalExchRate = 100
			End If
			sUrenr = xDelim(sImportLineBuffer, ",", 6, """", "", "") 'Name 24,2010
		End If


		' Add an Invoice
		oInvoice = oInvoices.Add("")
		oInvoice.objFile = oFile
		oInvoice.VB_Profile = oProfile
		oInvoice.ImportFormat = iImportFormat
		oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
		oInvoice.REF_Own = sREF_Own
		oFreetext = oInvoice.Freetexts.Add("")
		oFreetext.Text = sUrenr

		' l is set True above and never changed, so the account check depends only on
		' bProfileInUse.
		If l = True Then
			If bProfileInUse Then
				iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
			End If
		End If

		' The next line is read ahead for the caller; at end of stream vbNullString is returned
		' instead.
		If oFile.AtEndOfStream = False Then
			sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
		Else
			sImportLineBuffer = vbNullString
		End If


		AddInvoiceAmountOnPayment()

		Return sImportLineBuffer

	End Function

#End Region

End Class
