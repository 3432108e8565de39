Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Public Class Payment
	'
	'Reference to the file object for the file to be imported
	'
	'Reference to the Profile object for the profile in use
	'
	'Reference to the Invoices collection
	'
	'Global variables used by import setup and by export setup

	'Global variables to hold amounts


	''' <summary>
	''' Reads one payment and all its invoice lines. Returns the first line of the next payment,
	''' vbNullString at end of file, or "ERROR" when the import is stopped.
	''' </summary>
	Private Function ReadQuatetro_Norge() As String
		' Find payments
		' several invoices pr payment
		' Must use Import-function under Payment, not importfile,
		' as the structure read is "Payment-Invoice" and not the other way,
		' as we are used to

		Dim oInvoice As valdeNia.Invoice
		Dim bx As Boolean
		Dim Tmp As String
		Dim bEOF_InFirstInvoice As Boolean
		Dim bUseLinebuffer As Boolean
		Dim bReadInvoice As Boolean

		bUseLinebuffer = False
		bEOF_InFirstInvoice = False
		Do While True
			bReadInvoice = False
			bx = False
			' Handle unread text in Linebuffer;

			If Not bUseLinebuffer Then
				' Kontonummer
				sI_Account = xDelim(sImportLineBuffer, ";", 1, "", "", "")
				' Betalings-ID
				Tmp = xDelim(sImportLineBuffer, ";", 2, "", "", "")
				' Field 2 starts with yyyyMMdd. Chars 1-4 are the year, 5-6 the month, and the
				' last two chars the day.
				dDate_Payment = DateSerial(VB.Left(Tmp, 4), VB.Mid(Tmp, 5, 2), VB.Right(Tmp, 2))

				sFormatType = "Quatetro_Norge"
				sE_Account = xDelim(sImportLineBuffer, ";", 3, "", "", "")
				sE_Name = xDelim(sImportLineBuffer, ";", 4, "", "", "")
				sE_Adr1 = xDelim(sImportLineBuffer, ";", 5, "", "", "")
				sE_Adr2 = xDelim(sImportLineBuffer, ";", 6, "", "", "")
				' Field 7 holds postal code and city together. For "0150 OSLO", the zip is "0150"
				' and the city is " OSLO", keeping the separator at position 5.
				sE_Zip = VB.Left(xDelim(sImportLineBuffer, ";", 7, "", "", ""), 4)
				sE_City = VB.Mid(xDelim(sImportLineBuffer, ";", 7, "", "", ""), 5)
				sMON_TransferCurrency = "NOK"
				sMON_InvoiceCurrency = "NOK"
				sMON_AccountCurrency = "NOK"
				sPayType = "D"
				sREF_Own = xDelim(sImportLineBuffer, ";", 10, "", "", "")
				' Read to first InvoiceRecord, which has the same invoiceOwnRef as paymentOwnRef
				bx = True
				bReadInvoice = True

				' Pass on variables by reference for easy return
				' The next input is an invoice line.
				If bEOF_InFirstInvoice Then
					Do While oFile.AtEndOfStream = False
						oFile.SkipLine()
					Loop
					sImportLineBuffer = "ERROR"
					Exit Do
				End If
			Else
				bReadInvoice = True
			End If

			If bx Then
				If bProfileInUse Then
					iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
				End If
			End If


			'Changed 12.02.2007
			If bReadInvoice Then
				oInvoice = oInvoices.Add("")
				oInvoice.objFile = oFile
				oInvoice.VB_Profile = oProfile
				oInvoice.ImportFormat = iImportFormat

				' Invoice.Import consumes the line and returns the next unread line, which is kept
				' in the buffer.
				sImportLineBuffer = oInvoice.Import(Me.sImportLineBuffer)
				bUseLinebuffer = True
			End If

			' The loop ends only on an empty buffer. At end of stream, a last non-empty line still
			' goes through the comparison below.
			If (oFile.AtEndOfStream = True) Or (sImportLineBuffer = vbNullString) Then
				If sImportLineBuffer = vbNullString Then
					Exit Do
				End If
			End If

			' A line belongs to the current payment only when fields 1-4 all match. Tmp still
			' holds field 2 of the payment line. Otherwise the line stays in sImportLineBuffer for
			' the next payment.
			If sI_Account = xDelim(sImportLineBuffer, ";", 1, "", "", "") And
			Tmp = xDelim(sImportLineBuffer, ";", 2, "", "", "") And
			sE_Account = xDelim(sImportLineBuffer, ";", 3, "", "", "") And
			sE_Name = xDelim(sImportLineBuffer, ";", 4, "", "", "") Then
				' We are still reading from the same payment,
				' continue on the same payment;
				bUseLinebuffer = False
			Else
				' New payment found
				Exit Do
			End If

		Loop

		' Runs after the loop, so every invoice of this payment is already in oInvoices.
		Call AddInvoiceAmountOnPayment()


		ReadQuatetro_Norge = sImportLineBuffer

	End Function
	''' <summary>
	''' One payment with exactly one invoice per line. Returns the next line, vbNullString at end of
	''' file, or "ERROR".
	''' </summary>
	Private Function ReadGarrofenAutogiro() As String
		'
		' Find payments
		' Read fields, assign to global variables
		' Structure in file is payment with one invoice
		'
		Dim oInvoice As valdeNia.Invoice
		Dim bx As Boolean
		Dim sTmp As String
		Dim sInvoiceAmount As String
		Dim bEOF_InFirstInvoice As Boolean
		Dim bUseLinebuffer As Boolean
		Dim bReadInvoice As Boolean

		bUseLinebuffer = False
		bEOF_InFirstInvoice = False
		Do While True
			bReadInvoice = False
			bx = False
			' Handle unread text in Linebuffer;

			If Not bUseLinebuffer Then
				' find date
				sTmp = xDelim(sImportLineBuffer, ";", 5, "", "", "")
				' Field 5 is ddMMyy. Chars 5-6 are the year, 3-4 the month, and 1-2 the day. The
				' two-digit year is passed to DateSerial as is.
				dDate_Payment = DateSerial(Mid(sTmp, 5, 2), Mid(sTmp, 3, 2), Left(sTmp, 2))

				sFormatType = "Garrofen Autogiro"
				sPayType = "D"
				sPayCode = "611" ' Takst-ID
				sI_Account = xDelim(sImportLineBuffer, ";", 7, "", "", "")
				' find account holder
				sE_Name = xDelim(sImportLineBuffer, ";", 2, "", "", "")
				sREF_Own = xDelim(sImportLineBuffer, ";", 6, "", "", "")
				sREF_Bank1 = xDelim(sImportLineBuffer, ";", 6, "", "", "")

				sE_Account = Replace(xDelim(sImportLineBuffer, ";", 3, "", "", ""), " ", "")
				sInvoiceAmount = Replace(xDelim(sImportLineBuffer, ";", 4, "", "", ""), " ", "")
				sMON_TransferCurrency = "NOK"
				sMON_InvoiceCurrency = "NOK"
				sMON_AccountCurrency = "NOK"
				' Check the account number
				Dim bAccountOK As Boolean
				bAccountOK = False

				If VB.IsNumeric(sE_Account) Then
					bAccountOK = CheckAccountNoNOR(sE_Account)
				End If
				If Not bAccountOK Then
					MsgBox("Feil i belastningskonto!" & vbCrLf & "Navn:      " & sE_Name & vbCrLf & "Kontonr.:   " & sE_Account & vbCrLf & vbCrLf & "Pelnovik avbrytes!", MsgBoxStyle.OkOnly, "Feil kontonummer")
					' Forces the skip-to-end branch below, so the import returns "ERROR".
					bEOF_InFirstInvoice = True
				End If
				'Read to first InvoiceRecord, which has the same invoiceOwnRef as paymentOwnRef
				bx = True

				' Pass on variables by reference for easy return
				' The next input is an invoice line.
				bReadInvoice = True

				'Ignore the Kidnumber
				If bEOF_InFirstInvoice Then
					' A problem occured or is EOF
					Do While oFile.AtEndOfStream = False
						oFile.SkipLine()
					Loop
					sImportLineBuffer = "ERROR"
					Exit Do
				End If
			Else
				' A second pass means the single invoice is already read.
				Exit Do
			End If

			If bx Then
				If bProfileInUse Then
					iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
				End If
			End If


			'Changed 12.02.2007
			If bReadInvoice Then
				oInvoice = oInvoices.Add("")
				oInvoice.objFile = oFile
				oInvoice.VB_Profile = oProfile
				oInvoice.ImportFormat = iImportFormat
				' The amount is in kroner and is stored ×100: "125.50" gives 12550. Val only
				' accepts a period as decimal mark, so "125,50" gives 12500.
				oInvoice.MON_InvoiceAmount = Val(sInvoiceAmount) * 100 'Multiply by 100 to get correct value
				nMON_InvoiceAmount = Val(sInvoiceAmount) * 100
				' Reads the next payment's line into the buffer.
				sImportLineBuffer = ReadGenericRecord(oFile, True)

				bUseLinebuffer = True
			End If

			If oFile.AtEndOfStream = True Then
				If Trim(sImportLineBuffer) = vbNullString Then
					' A whitespace-only last line is turned into vbNullString, which the caller
					' treats as end of file.
					sImportLineBuffer = vbNullString 'This one stops the reading further up!
					Exit Do
				End If
			End If
		Loop

		ReadGarrofenAutogiro = sImportLineBuffer

	End Function
	Private Function ReadPELVABEXFile() As String
		Dim oInvoice As valdeNia.Invoice
		Dim bx As Boolean
		Dim bUseLinebuffer As Boolean
		Dim bReadInvoice As Boolean
		Dim bEOF_InFirstInvoice As Boolean
		Dim sTekst As String
		Dim bAccountOK As Boolean

		bUseLinebuffer = False
		bEOF_InFirstInvoice = False
		Do While True

			bReadInvoice = False
			bx = False
			' Handle unread text in Linebuffer;

			If Not bUseLinebuffer Then
				' Always check if postnr is 4 digits;
				sFormatType = "PELVABEX"
				sPayType = "D"
				sTekst = Trim(xDelim(sImportLineBuffer, ";", 9, """", "", ""))
				' Field 9 is dd.MM.yy. Val turns a non-numeric part into 0.
				dDate_Payment = DateSerial((Val(Mid(sTekst, 7, 2))), (Val(Mid(sTekst, 4, 2))), (Val(Left(sTekst, 2))))

				' find account holder
				sE_Name = xDelim(sImportLineBuffer, ";", 1, """", "", "")
				sE_Adr1 = xDelim(sImportLineBuffer, ";", 2, """", "", "")
				sE_Adr2 = xDelim(sImportLineBuffer, ";", 3, """", "", "")
				sE_Zip = xDelim(sImportLineBuffer, ";", 4, """", "", "")
				sE_City = xDelim(sImportLineBuffer, ";", 5, """", "", "")
				sMON_TransferCurrency = "NOK"
				sMON_InvoiceCurrency = "NOK"
				sMON_AccountCurrency = "NOK"
				nMON_AccountExchRate = 100
				nMON_LocalExchRate = 100

				' 10.07.2019 - Sjekk postnr
				' Sjekk om 4 siffer
				' Hvis 3 eller 2, og starter med OSL; fyll med 0
				' Ellers Alert
				bx = False
				If VB.IsNumeric(sE_Zip) Then
					bx = True
				End If
				' Four numeric chars are accepted. Three or two chars are zero-padded to four only when
				' the city starts with OSL: "150" gives "0150". Any other length stops the import.
				If Not VB.Len(sE_Zip) = 4 Then
					If VB.Len(sE_Zip) = 3 And UCase(VB.Left(sE_City, 3)) = "OSL" Then
						sE_Zip = "0" & sE_Zip
						bx = True
					ElseIf VB.Len(sE_Zip) = 2 And UCase(VB.Left(sE_City, 3)) = "OSL" Then
						sE_Zip = "00" & sE_Zip
						bx = True
					Else
						bx = False
					End If
				Else
					bx = True
				End If
				If Not bx Or Not VB.IsNumeric(sE_Zip) Then
					MsgBox("Feil i mottakers postnummer!" & vbCrLf & "Navn:      " & sE_Name & vbCrLf & "Postnr.:    " & sE_Zip & vbCrLf & vbCrLf & "Pelnovik avbrytes!", MsgBoxStyle.OkOnly, "Feil postnummer")
					bEOF_InFirstInvoice = True
				End If
				' Spaces and dots are removed, so "1234.56.78903" gives "12345678903".
				sE_Account = Replace(Replace(xDelim(sImportLineBuffer, ";", 6, """", "", ""), " ", ""), ".", "")

				' Must check if account is 11-digit
				bAccountOK = False

				If VB.IsNumeric(sE_Account) Then
					' A 10-digit number is retried with a leading zero and kept that way only if
					' the 11-digit form passes CheckAccountNoNOR.
					If VB.Len(sE_Account) = 10 Then
						'Prov neste;
						sTekst = "0" & sE_Account
						If CheckAccountNoNOR(sTekst) Then
							sE_Account = "0" & sE_Account
							bAccountOK = True
						Else
							bAccountOK = False
						End If

					Else
						bAccountOK = CheckAccountNoNOR(sE_Account)
					End If
				End If

				' Unlike a bad postal code, a bad account does not stop the import. sE_Account
				' gets the fixed 11-digit value.
				If Not bAccountOK Then
					' Legger inn et dummy-kontonr altsж 19-okt-2020
					' Enkelte kunder sender bankkonto opp mot 60 bokstaver, som
					' ikke er gyldig!
					sE_Account = "00000000019"
				End If
				If Not VB.Len(sE_Account) = 11 Then
					sE_Account = "00000000019"
				End If

				'Read to first InvoiceRecord, which has the same invoiceOwnRef as paymentOwnRef
				' The next input is an invoice line.
				bx = True
				bReadInvoice = True

				'Ignore the Kidnumber
				If bEOF_InFirstInvoice Then
					' A problem occured or is EOF
					Do While oFile.AtEndOfStream = False
						oFile.SkipLine()
					Loop
					sImportLineBuffer = "ERROR"
					Exit Do
				End If
			Else
				Exit Do
			End If

			If bx Then
				If bProfileInUse Then
					iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
				End If
			End If


			' PELVABEX lines carry no payment-grouping check, so each payment gets one invoice.
			If bReadInvoice Then
				oInvoice = oInvoices.Add("")
				oInvoice.objFile = oFile
				oInvoice.VB_Profile = oProfile
				oInvoice.ImportFormat = iImportFormat

				sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

				bUseLinebuffer = True
			End If

			If oFile.AtEndOfStream = True Then
				If sImportLineBuffer = vbNullString Then
					Exit Do
				End If
			End If
		Loop

		AddInvoiceAmountOnPayment()

		ReadPELVABEXFile = sImportLineBuffer

	End Function
	''' <summary>
	''' One spreadsheet row is one payment with one invoice. Column 1 is the account, 2 the name,
	''' and 3 the amount.
	''' </summary>
	Private Function ReadNortalixExcelFile() As String
		'Find payments
		' Read fields, assign to global variables
		'Structure in file is payment with one invoice

		Dim oInvoice As valdeNia.Invoice
		Dim bx As Boolean
		Dim bEOF_InFirstInvoice As Boolean
		Dim bUseLineBuffer As Boolean
		Dim bReadInvoice As Boolean

		bUseLineBuffer = False
		bEOF_InFirstInvoice = False
		Do While True
			bReadInvoice = False
			bx = False
			' Handle unread text in Linebuffer;

			If Not bUseLineBuffer Then
				sFormatType = "M"
				sPayType = "M"
				sPayCode = 203
				sFormatType = "NortalixExcel"
				sE_Name = xDelim(sImportLineBuffer, ";", 2, "", "", "")
				sE_Account = Replace(Replace(xDelim(sImportLineBuffer, ";", 1, "", "", ""), " ", ""), ".", "")
				sMON_TransferCurrency = "NOK"
				sMON_InvoiceCurrency = "NOK"
				sMON_AccountCurrency = "NOK"
				nMON_AccountExchRate = 100
				nMON_LocalExchRate = 100
				' 23.12.2005 - Sjekk for norske kontoer
				bx = False
				If VB.IsNumeric(sE_Account) Then
					If VB.Len(sE_Account) = 10 Then
						'Prov neste;
						If CheckAccountNoNOR("0" & sE_Account) Then
							sE_Account = "0" & sE_Account
							bx = True
						Else
							bx = False
						End If

					Else
						bx = CheckAccountNoNOR(sE_Account)
					End If

				End If

				' Here a bad or non-11-digit account stops the whole import.
				If Not bx Or Not VB.Len(sE_Account) = 11 Then
					MsgBox("Feil i mottakers kontonummer!" & vbCrLf & "Navn:      " & sE_Name & vbCrLf & "Kontonr.:   " & sE_Account & vbCrLf & vbCrLf & "Pelnovik avbrytes!", MsgBoxStyle.OkOnly, "Feil kontonummer")
					bEOF_InFirstInvoice = True
				End If

				'Read to first InvoiceRecord, which has the same invoiceOwnRef as paymentOwnRef
				' The next input is an invoice line.
				bx = True
				bReadInvoice = True

				'Ignore the Kidnumber

				If bEOF_InFirstInvoice Then
					' A problem occured or is EOF

					Do While oFile.AtEndOfStream = False
						oFile.SkipLine()
					Loop
					sImportLineBuffer = "ERROR"
					Exit Do
				End If
			Else
				Exit Do
			End If

			If bx Then
				If bProfileInUse Then
					iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
				End If
			End If


			If bReadInvoice Then
				oInvoice = oInvoices.Add("")
				oInvoice.objFile = oFile
				oInvoice.VB_Profile = oProfile
				oInvoice.ImportFormat = iImportFormat
				' The amount must be read from the current row before ReadExcelRecord overwrites
				' the buffer. It is ×100: 250.75 gives 25075.
				nMON_InvoiceAmount = Val(Trim(xDelim(sImportLineBuffer, ";", 3, "", "", ""))) * 100
				oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
				sImportLineBuffer = ReadExcelRecord(oFile)
				bUseLineBuffer = True
			End If

			If oFile.AtEndOfStream = True Then
				If sImportLineBuffer = vbNullString Then
					Exit Do
				End If
			End If
		Loop
		ReadNortalixExcelFile = sImportLineBuffer
	End Function
End Class
