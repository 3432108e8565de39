Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment
	
	Private Function ReadZENMETROSingapore_Standard() As String
		
		'This format is used for Singapore domestic and international salary and
		' suppliers payments.Payments can be done in SGD or USD.Local payments should have a BIC code
		' not be SWIFT (11) but BANKCODE,ACCOUNT,ADR1,ADR2,ADR3
		
		'!!!You may have 5000 lines, but only pays 1000 lines
		
		Dim sAdr As String
		Dim oInvoice As Invoice
		Dim sTmp As String
		Dim bx As Boolean
		Dim oFreeText As Freetext
		
		Dim bFirstInvoiceOnPayment As Boolean
		Dim bNewPayment As Boolean
		Dim bImportThisPayment As Boolean
		
		' These flags are reset on every call, so each buffered line is read as a payment line
		' that gets one invoice.
		bFirstInvoiceOnPayment = False
		bNewPayment = False
		bImportThisPayment = False
		
		If Not bFirstInvoiceOnPayment Then
			
			'Testing to see if it is a payment line, or just another inv info line
			
			sTmp = vb_Utils.xDelim(sImportLineBuffer, ";", 1, """", "", "")
			
			' The date field must be exactly eight characters with no "/" or "." separators, or
			' the import stops with error 30010. Characters 1-4 are the year, 5-6 the month and
			' 7-8 the day.
			If Len(sTmp) <> 8 Or InStr(sTmp, "/") > 0 Or InStr(sTmp, ".") > 0 Then
				Err.Raise(30010, , "Error in paymentdate - should be like 'YYYYMMDD' - this one is " & sTmp)
			Else
				dDate_Payment = DateSerial(CInt(Left(sTmp, 4)), CInt(Mid(sTmp, 5, 2)), CInt(Right(sTmp, 2)))
			End If
			
			sFormatType = "ZENMETROSingapore_Standard"
			
			sI_Account = Trim(Replace(vb_Utils.xDelim(sImportLineBuffer, ";", 2, """", "", ""), "'", ""))
			
			'The import file is always in Norwegian kr.Payment currency should be SGD or USD
			nMON_InvoiceAmount = Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 3, "", "", ""))
			sMON_TransferCurrency = Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 4, """", "", ""))
			' Invoice and transfer currency both come from field 4, and no conversion is made
			' here.
			sMON_InvoiceCurrency = Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 4, """", "", ""))
			sE_Name = Left(Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 5, """", "", "")), 140)
			sE_Adr1 = Left(Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 6, """", "", "")), 35)
			sE_Adr2 = Left(Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 7, """", "", "")), 35)
			sE_Adr3 = Left(Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 8, """", "", "")), 35)
			' Hyphens, apostrophes and dots are removed from the receiver account.
			sE_Account = Trim(Replace(Replace(Replace(vb_Utils.xDelim(sImportLineBuffer, ";", 9, """", "", ""), "-", ""), "'", ""), ".", ""))
			' An empty receiver account makes the payment a cheque sent to the receiver.
			If Len(Trim(sE_Account)) = 0 Then
				'Cheque
				sPayCode = "160"
				eCheque = valdeNia.BabelFiles.ChequeType.SendToReceiver
			End If
			
			sBANK_SWIFTCode = Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 10, """", "", ""))
			
			sBANK_CountryCode = vb_Utils.xDelim(sImportLineBuffer, ";", 16, """", "", "")
			If EmptyString(sBANK_CountryCode) Then
				' The country code falls back to characters 5-6 of the BIC, which hold the country
				' in a BIC. For example "AAAABBCC" gives "BB".
				sBANK_CountryCode = Mid(sBANK_SWIFTCode, 5, 2)
			End If
			
			'Check first for ZENMETRO standard line
			If Not EmptyString(vb_Utils.xDelim(sImportLineBuffer, ";", 11, """", "", "")) Then
				' The first two characters of field 11 choose the branch type, and the rest from
				' position 3 is the branch number. For example "FW123456789" gives Fedwire
				' "123456789".
				Select Case Left(vb_Utils.xDelim(sImportLineBuffer, ";", 11, """", "", ""), 2)
					Case "SC"
						'Sort code
						sBANK_BranchNo = Trim(Mid(vb_Utils.xDelim(sImportLineBuffer, ";", 11, """", "", ""), 3))
						eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
					Case "FW"
						sBANK_BranchNo = Trim(Mid(vb_Utils.xDelim(sImportLineBuffer, ";", 11, """", "", ""), 3))
						eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.Fedwire
					Case "CH"
						sBANK_BranchNo = Trim(Mid(vb_Utils.xDelim(sImportLineBuffer, ";", 11, """", "", ""), 3))
						eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.Chips
					Case Else
						'We have to try to figure it out by ourself after the old algorithm
						BANK_BranchNo = Trim(Mid(vb_Utils.xDelim(sImportLineBuffer, ";", 11, "", "", ""), 3))
						' Without a known prefix, only GB and US set a branch type. Other
						' countries keep the branch type the payment already had.
						If sBANK_CountryCode = "GB" Then
							eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
						ElseIf sBANK_CountryCode = "US" Then 
							eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.Fedwire
						End If
				End Select
			End If
			sBANK_Name = Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 12, """", "", ""))
			sBANK_Adr1 = Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 13, """", "", ""))
			sBANK_Adr2 = Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 14, """", "", ""))
			sBANK_Adr3 = Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 15, """", "", ""))
			' Field 17 is kept in sTmp and later split into free texts of 40 characters. A 95
			' character text gives three lines of 40, 40 and 15.
			sTmp = Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 17, """", "", ""))
			
			sREF_Own = Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 18, """", "", ""))
			sREF_EndToEnd = Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 19, """", "", ""))
			sPurposeCode = Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 20, """", "", ""))
			'Set PayType for the Norwegian backup/filedef
			If sBANK_CountryCode = "SG" And sMON_InvoiceCurrency = "SGD" Then
				'Domestic Singapore payment - use S for salary
				sPayType = "D"
				' Only a domestic payment, meaning SG country and SGD, with purpose code SALA
				' becomes salary "S".
				If sPurposeCode = "SALA" Then
					sPayType = "S"
				End If
			Else
				' Any other combination, including SG in USD, is international "I".
				sPayType = "I"
			End If
			
			'An Y in field before "OUR" should signal that all the amount is for our debit.
			'In the followng fields, some posible values for the "OUR"
			'1. "SHARE"
			'2. space
			
			If Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 21, """", "", "")).ToUpper = "Y" Then
				' The priority and own-account flags are only ever set to True here. A value other
				' than "Y" leaves the earlier value in place.
				bPriority = True
			End If
			
			If Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 22, """", "", "")).ToUpper = "Y" Then
				bToOwnAccount = True
			End If
			sUltimateE_Name = Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 23, """", "", ""))
			' Option Compare Text makes this match case-insensitive. Any value other than OUR
			' gives shared charges: domestic charges are ours and foreign charges are the
			' receiver's.
			If Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 24, """", "", "")) = "OUR" Then
				' All variables read will indicate who carries expenses.
				bMON_ChargeMeAbroad = True
				bMON_ChargeMeDomestic = True
			Else
				bMON_ChargeMeAbroad = False
				bMON_ChargeMeDomestic = True
			End If
			
			bNewPayment = True
			
			bImportThisPayment = True
			If bx Then
				sImportLineBuffer = "ERROR"
			End If
			
		Else
			
			
			If sImportLineBuffer = vbNullString Then
				'Do nothing
			End If
			bImportThisPayment = True
			
		End If
		
		If bNewPayment Then
			' With a profile, CheckAccountNo picks the output file from the debit account and own
			' reference.
			If bProfileInUse Then
				iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
			End If
		End If
		
		If bImportThisPayment Then
			
			' Each payment gets one invoice carrying the amounts read above.
			oInvoice = oInvoices.Add("")
			oInvoice.objXLSheet = oXLWSheet
			oInvoice.VB_Profile = oProfile
			oInvoice.objFile = oFile
			oInvoice.ImportFormat = iImportFormat
			oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
			oInvoice.MON_TransferredAmount = nMON_TransferredAmount
			If Len(sTmp) > 0 Then
				Do 
					oFreeText = oInvoice.Freetexts.Add("")
					oFreeText.Text = Left(sTmp, 40)
					sTmp = Mid(sTmp, 41)
				Loop Until Len(sTmp) = 0
			End If
			bFirstInvoiceOnPayment = True
			
			
		End If
		
		' The next line is read before the invoice amount is added, and it is returned so the
		' caller can decide how to go on.
		sImportLineBuffer = ReadGenericRecord(oFile, False)
		'UPGRADE_WARNING: Couldn't resolve default property of object AddInvoiceAmountOnPayment(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		AddInvoiceAmountOnPayment()
		
		ReadZENMETROSingapore_Standard = sImportLineBuffer
		
	End Function
	''' <summary>
	''' Numbers the invoices 1..n in collection order. It returns True on an empty collection and
	''' False if an error occurs.
	''' </summary>
	Public Function ReIndexInvoices() As Boolean
		Dim dCounter As Double
		Dim oInvoice As Invoice
		
		On Error GoTo ERR_ReIndexInvoices
		
		dCounter = 0
		For Each oInvoice In Invoices
			dCounter = dCounter + 1
			oInvoice.Index = dCounter
		Next oInvoice
		
		ReIndexInvoices = True
		
		Exit Function
		
ERR_ReIndexInvoices: 
		ReIndexInvoices = False
		
	End Function
	''' <summary>
	''' Acts only when the payment has at least one invoice with a number or ID and at least one
	''' invoice with neither. Only the second kind is changed.
	''' </summary>
	Public Sub ISOSRedoFreetextToStruct()
		
		Dim bEmptyInvoiceNo As Boolean
		Dim bEmptyUnique_ID As Boolean
		Dim bFirstPayment As Boolean
		
		Dim oInvoice As Invoice
		
		bEmptyInvoiceNo = False
		bFirstPayment = False
		bEmptyUnique_ID = False
		
		For	Each oInvoice In Me.Invoices
			If EmptyString(oInvoice.InvoiceNo) And EmptyString(oInvoice.Unique_Id) Then
				bEmptyUnique_ID = True
			Else
				' 20.02.2013 - Must have in amount on freetext to redo invoiceinfo..18.02.2013
				' If there are no invoice info in the first invoice, do nothing
				bFirstPayment = True
			End If
		Next oInvoice
		
		If bFirstPayment And bEmptyUnique_ID Then
			' XNET - 26.09.2013 - Getting two counters
			For	Each oInvoice In Me.Invoices
				If EmptyString(oInvoice.InvoiceNo) And EmptyString(oInvoice.Unique_Id) Then
					' Create selected number of invoices according to the spec in freetext no 2 and make one invoice for each amountloop
					' If there are no invoice info in the first invoice, do nothing
					If oInvoice.Freetexts.Count > 0 Then
						' XNET 22.02.2013
						' If there are no invoice info in the first invoice, do nothing
						If oInvoice.Freetexts.Item(1).Text.Length > 0 Then
							' The invoice number is the first 20 characters of the first free
							' text, trimmed afterwards.
							oInvoice.InvoiceNo = Left(oInvoice.Freetexts.Item(1).Text, 20).Trim
						Else
							oInvoice.Freetexts.Item(1).Text = "0"
						End If
					Else
						oInvoice.Freetexts.Add("").Text = "0"
					End If
					
				End If
			Next oInvoice
		End If
		
	End Sub
	
	''' <summary>
	''' Reads one comma-separated line. Field 3 is the debit account, 4 the sort code, 5 the
	''' account, 6 the amount, 7 the name, 8 the text and 9 the date.
	''' </summary>
	Private Function ReadJALMETRO_Supplier() As String
		
		Dim oInvoice As Invoice
		Dim oFreeText As Freetext
		Dim sTmp As String
		Dim sTmp2 As String = ""
		Dim sOldREF As String
		Dim bOK, bx As Boolean
		Dim bNewPayment As Boolean
		
		sOldREF = ""
		bOK = False
		bCancel = False
		bx = False
		bNewPayment = True
		
		sFormatType = "JALMETRO_Supplier"
		
		sImportLineBuffer = Trim(sImportLineBuffer)
		sI_Account = Trim(vb_Utils.xDelim(sImportLineBuffer, ",", 3, "", "", ""))
		eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
		sBANK_BranchNo = Trim(vb_Utils.xDelim(sImportLineBuffer, ",", 4, "", "", ""))
		sE_Account = Trim(vb_Utils.xDelim(sImportLineBuffer, ",", 5, "", "", ""))
		
		' Receiver accounts are left-padded to 8 digits, so "123456" becomes "00123456".
		sE_Account = vb_Utils.PadLeft(sE_Account, 8, "0")
		
		' This format passes "." to ConvertToAmount, while the salary format passes ",".
		nMON_InvoiceAmount = vb_Utils.ConvertToAmount(Trim(Trim(vb_Utils.xDelim(sImportLineBuffer, ",", 6, "", "", ""))), "", ".", True, False)
		
		sE_Name = Trim(vb_Utils.xDelim(sImportLineBuffer, ",", 7, "", "", ""))
		
		sTmp = Trim(vb_Utils.xDelim(sImportLineBuffer, ",", 9, "", "", ""))
		' An empty date field gives today's date.
		If EmptyString(sTmp) Then
			dDate_Payment = DateSerial(Year(Date.Today), Month(Date.Today), Microsoft.VisualBasic.DateAndTime.Day(Date.Today))
		Else
			' The day can have one or two digits, and the year is always taken as 20xx. "5JAN24"
			' gives day 5, JAN and year 2024. "15JAN24" gives day 15.
			If Not IsNumeric(Mid(sTmp, 2, 1)) Then
				dDate_Payment = DateSerial(CInt("20" & Right(sTmp, 2)), MonthFrom3Letters(Mid(sTmp, 2, 3)), CInt(Left(sTmp, 1)))
			Else
				dDate_Payment = DateSerial(CInt("20" & Right(sTmp, 2)), MonthFrom3Letters(Mid(sTmp, 3, 3)), CInt(Left(sTmp, 2)))
			End If
		End If
		
		' The receiver name is also used as the own reference on both the payment and the invoice.
		sREF_Own = sE_Name
		
		sPayType = "M"
		sPayCode = "200"
		' The transfer, invoice and account currency are all fixed to GBP.
		sMON_TransferCurrency = "GBP"
		sMON_InvoiceCurrency = "GBP"
		sMON_AccountCurrency = "GBP"
		nMON_AccountExchRate = 100
		nMON_LocalExchRate = 100
		
		oInvoice = oInvoices.Add("")
		oInvoice.objFile = oFile
		oInvoice.VB_Profile = oProfile
		oInvoice.ImportFormat = iImportFormat
		oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
		oInvoice.REF_Own = sREF_Own
		'UPGRADE_WARNING: Couldn't resolve default property of object oFreeText. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		oFreeText = oInvoice.Freetexts.Add("")
		
		sTmp = Trim(vb_Utils.xDelim(sImportLineBuffer, ",", 8, "", "", ""))
		' An empty text field gets a default text chosen by oCargo.Special.
		If Not EmptyString(sTmp) Then
			oFreeText.Text = sTmp
		Else
			If oCargo.Special = "JALMETRO_UK" Then
				oFreeText.Text = "JALMETRO UK Ltd."
			Else
				oFreeText.Text = "JALMETRO Subsea"
			End If
		End If
		
		If bNewPayment Then
			If bProfileInUse Then
				iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
			End If
		End If
		
		' No more amounts to add
		If Not oFile.AtEndOfStream = True Then
			' At end of stream the buffer becomes vbNullString, so the caller gets no further
			' line.
			sImportLineBuffer = ReadGenericRecord(oFile, False)
		Else
			'UPGRADE_WARNING: Couldn't resolve default property of object sImportLineBuffer. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			sImportLineBuffer = vbNullString
		End If
		
		' XNET 29.06.2012 - Testing for last line in file
		If Left(sImportLineBuffer, 3) = "TRA" Then
			' mark this line as done, we are at the end of file
			sImportLineBuffer = ""
		End If
		
		'Add invoiceamount to payment amount
		'UPGRADE_WARNING: Couldn't resolve default property of object AddInvoiceAmountOnPayment(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		AddInvoiceAmountOnPayment()
		ReadJALMETRO_Supplier = sImportLineBuffer
		
	End Function
	
	''' <summary>
	''' Reads one semicolon-separated line. Field 1 is the name, 3 the sort code, 4 the account, 5
	''' the amount and 8 the debit account.
	''' </summary>
	Private Function ReadJALMETRO_Salary() As String
		
		Dim oInvoice As Invoice
		Dim oFreeText As Freetext
		Dim sTmp2 As String = ""
		Dim sTmp3 As String = ""
		Dim sOldREF As String
		Dim bOK, bx As Boolean
		Dim bNewPayment As Boolean
		
		sOldREF = ""
		bOK = False
		bCancel = False
		bx = False
		bNewPayment = True
		
		sFormatType = "JALMETRO_Salary"
		
		sImportLineBuffer = Trim(sImportLineBuffer)
		sI_Account = Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 8, "", "", ""))
		eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
		sBANK_BranchNo = Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 3, "", "", ""))
		sE_Account = Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 4, "", "", ""))
		
		sE_Account = vb_Utils.PadLeft(sE_Account, 8, "0")
		
		nMON_InvoiceAmount = vb_Utils.ConvertToAmount(Trim(Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 5, "", "", ""))), "", ",", True, False)
		
		sE_Name = Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 1, "", "", ""))
		
		' Salary lines carry no date, so the payment date is always today.
		dDate_Payment = DateSerial(Year(Date.Today), Month(Date.Today), Microsoft.VisualBasic.DateAndTime.Day(Date.Today))
		
		sREF_Own = sE_Name
		
		' Salary pay type, with a fixed free text on the single invoice.
		sPayType = "S"
		sPayCode = "200"
		sMON_TransferCurrency = "GBP"
		sMON_InvoiceCurrency = "GBP"
		sMON_AccountCurrency = "GBP"
		nMON_AccountExchRate = 100
		nMON_LocalExchRate = 100
		
		oInvoice = oInvoices.Add("")
		oInvoice.objFile = oFile
		oInvoice.VB_Profile = oProfile
		oInvoice.ImportFormat = iImportFormat
		oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
		oInvoice.REF_Own = sREF_Own
		oFreeText = oInvoice.Freetexts.Add("")
		oFreeText.Text = "DalleNix Salary"
		
		If bNewPayment Then
			If bProfileInUse Then
				iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
			End If
		End If
		
		If Not oFile.AtEndOfStream = True Then
			sImportLineBuffer = ReadGenericRecord(oFile, False)
		Else
			'UPGRADE_WARNING: Couldn't resolve default property of object sImportLineBuffer. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			sImportLineBuffer = vbNullString
		End If
		
		'Add invoiceamount to payment amount
		'UPGRADE_WARNING: Couldn't resolve default property of object AddInvoiceAmountOnPayment(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		AddInvoiceAmountOnPayment()
		ReadJALMETRO_Salary = sImportLineBuffer
		
	End Function
	
End Class
