' Parses one delimited import line from one of four payment report layouts into the Payment's
' class-level fields and appends one Invoice, with its free-text lines, to oInvoices. Each reader
' takes columns from sImportLineBuffer with xDelim, fills the date, currency and amount fields,
' and takes from oCargo any values the line does not carry. When a profile is active, each reader
' asks CheckAccountNo for the output file id. The three text-layout readers return the buffer
' unchanged, while the spreadsheet reader first replaces sImportLineBuffer with the next usable
' worksheet row. Because the fields are shared, a reader only overwrites the values it assigns, so
' fields it leaves alone keep what earlier lines set.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Scripting

Partial Public Class Payment

	''' <summary>
	''' Reads a comma-separated netting line, with quotes as the text qualifier, and takes the
	''' payment date, pay code and local currency from oCargo rather than from the line.
	''' </summary>
	Private Function ReadAlnetroNettingFile() As String

		Dim oInvoice As valdeNia.Invoice
		Dim oFreeText As valdeNia.Freetext
		Dim bExportoLine As Boolean
		Dim bFromInvoicePaymentTransaction As Boolean
		Dim bFromCreditPaymentTransaction As Boolean

		bExportoLine = False
		bFromInvoicePaymentTransaction = False

		sFormatType = "Alnetro netting"
		sPayType = "D"

		' The external name joins columns 3 and 4 with " - ", so a line with "A" and "B" in those
		' columns gives "A - B".
		sE_Name = xDelim(sImportLineBuffer, ",", 3, Chr(34), "", "") & " - " & xDelim(sImportLineBuffer, ",", 4, Chr(34), "", "")

		' Name, but needed to differ between payments from invoices and credits
		sI_Name = xDelim(sImportLineBuffer, ",", 4, Chr(34), "", "")

		' Dato
		dDATE_Value = StringToDate(oCargo.DATE_Payment)
		dDate_Payment = dDATE_Value
		sPayCode = oCargo.PayCode
		' This replaces the "D" set at the top, so every line from this reader ends with pay type
		' "I".
		sPayType = "I"
		sMON_LocalCurrency = oCargo.MONCurrency

		' Amount
		nMON_LocalAmount = ConvertToAmount(xDelim(sImportLineBuffer, ",", 12, Chr(34), "", ""), "", ".", True, False)
		nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ",", 8, Chr(34), "", ""), "", ".", True, False)
		sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ",", 7, Chr(34), "", "")
		nMON_TransferredAmount = nMON_InvoiceAmount

		sMON_TransferCurrency = sMON_InvoiceCurrency
		' The rate is local per 100 invoice units, rounded to 6 decimals; local 1050 against
		' invoice 100 gives 1050.
		nMON_LocalExchRate = Math.Round(nMON_LocalAmount * 100 / nMON_InvoiceAmount, 6)

		' -------------------------------------------------------------------------
		If sPayCode = "902" Then
			' For pay code 902 the account is the column-4 name; for any other code it is column
			' 3.
			sI_Account = sI_Name
		Else
			sI_Account = xDelim(sImportLineBuffer, ",", 3, Chr(34), "", "")
		End If

		bExportoLine = True
		bFromCreditPaymentTransaction = True

		' Do Some checking to see if invoice (paymentinfo record) is to be exported per record
		' ------------------------------------------------------------------------------------
		If bFromCreditPaymentTransaction Then
			If bProfileInUse Then
				' This runs after the account fields are filled, so the lookup uses the current
				' line's account and own reference.
				iFilenameOut_ID = CheckAccountNo(Me.I_Account, sREF_Own, oProfile, False)
			End If
		End If

		If bExportoLine Then
			oInvoice = oInvoices.Add("")
			oInvoice.objFile = oFile
			oInvoice.VB_Profile = oProfile
			oInvoice.ImportFormat = iImportFormat
			oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
			oInvoice.MON_TransferredAmount = nMON_TransferredAmount
			oInvoice.MON_LocalAmount = nMON_LocalAmount

			' Column 1 becomes the invoice number, which also goes into the first free-text line.
			oInvoice.InvoiceNo = xDelim(sImportLineBuffer, ",", 1, Chr(34), "", "")

			oFreeText = oInvoice.Freetexts.Add("")
			oFreeText.Text = "Netting: " & oInvoice.InvoiceNo

			' Column 10 is stored as free text in chunks, because each free-text line holds at
			' most 40 characters here.
			Dim sTestAmount As String = xDelim(sImportLineBuffer, ",", 10, Chr(34), "", "")
			If Not EmptyString(sTestAmount) Then
				' Each pass takes 40 characters off the front, so a 95-character text becomes
				' lines of 40, 40 and 15.
				Do While Len(sTestAmount) > 0
					If Len(sTestAmount) > 40 Then
						oFreeText = oInvoice.Freetexts.Add("")
						oFreeText.Text = Left$(sTestAmount, 40)
						sTestAmount = Mid$(sTestAmount, 41)
					Else
						oFreeText = oInvoice.Freetexts.Add("")
						oFreeText.Text = sTestAmount
						sTestAmount = ""
					End If
				Loop
			End If
		End If

		' Returns the parsed line as it came in; this reader does not move the buffer on.
		Return sImportLineBuffer

	End Function
	''' <summary>
	''' Reads a semicolon-separated settlement line, using the oCargo currency as local, invoice and
	''' transfer currency, and stores each line as a pay code 615 transaction.
	''' </summary>
	Private Function ReadElavonFile() As String

		Dim oInvoice As valdeNia.Invoice
		Dim oFreeText As valdeNia.Freetext
		Dim bExportoLine As Boolean
		Dim bFromInvoicePaymentTransaction As Boolean
		Dim bFromCreditPaymentTransaction As Boolean

		bExportoLine = False
		bFromInvoicePaymentTransaction = False

		sFormatType = "Elavon"
		sPayType = "D"

		sE_Name = xDelim(sImportLineBuffer, ";", 4, Chr(34), "", "")

		' Name, but needed to differ between payments from invoices and credits
		sI_Name = oCargo.I_Name

		' Dato
		dDATE_Value = StringToDate(Left$(xDelim(sImportLineBuffer, ";", 5, Chr(34), "", ""), 4) & Mid$(xDelim(sImportLineBuffer, ";", 5, Chr(34), "", ""), 6, 2) & Right$(xDelim(sImportLineBuffer, ";", 5, Chr(34), "", ""), 2))
		dDate_Payment = dDATE_Value
		sPayCode = "615" ' Bank FX
		sPayType = "D" ' don't send this over
		sMON_LocalCurrency = oCargo.MONCurrency
		sMON_InvoiceCurrency = sMON_LocalCurrency
		sMON_TransferCurrency = sMON_InvoiceCurrency

		' Amount
		Dim sTmp As String = xDelim(sImportLineBuffer, ";", 9, Chr(34), "", "")
		' A negative column-9 amount is kept as it is, while a non-negative one is reduced by
		' oCargo.MON_InvoiceAmount; 500 with a cargo amount of 120 gives 380.
		If Left$(sTmp, 1) = "-" Then
			nMON_LocalAmount = ConvertToAmount(sTmp, "", ",", True, False)
		Else
			nMON_LocalAmount = ConvertToAmount(sTmp, "", ",", True, False) - oCargo.MON_InvoiceAmount
		End If
		nMON_InvoiceAmount = nMON_LocalAmount
		nMON_TransferredAmount = nMON_InvoiceAmount

		' -------------------------------------------------------------------------
		sI_Account = xDelim(sImportLineBuffer, ";", 10, Chr(34), "", "")
		sREF_Bank1 = xDelim(sImportLineBuffer, ";", 8, Chr(34), "", "") ' INN_Fakturanr = Oppdragsnr (H)

		bExportoLine = True
		bFromCreditPaymentTransaction = True

		' Do Some checking to see if invoice (paymentinfo record) is to be exported per record
		' ------------------------------------------------------------------------------------
		If bFromCreditPaymentTransaction Then
			If bProfileInUse Then
				iFilenameOut_ID = CheckAccountNo(Me.I_Account, sREF_Own, oProfile, False)
			End If
		End If

		If bExportoLine Then
			oInvoice = oInvoices.Add("")
			oInvoice.objFile = oFile
			oInvoice.VB_Profile = oProfile
			oInvoice.ImportFormat = iImportFormat
			oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
			oInvoice.MON_TransferredAmount = nMON_TransferredAmount
			oInvoice.MON_LocalAmount = nMON_LocalAmount

			' Column 6 serves as both the unique id and the invoice number, and the first
			' free-text line joins it to column 3.
			oInvoice.Unique_Id = xDelim(sImportLineBuffer, ";", 6, Chr(34), "", "")
			oInvoice.InvoiceNo = oInvoice.Unique_Id

			oFreeText = oInvoice.Freetexts.Add("")
			oFreeText.Text = "Elavon: " & oInvoice.Unique_Id & "-" & xDelim(sImportLineBuffer, ";", 3, Chr(34), "", "")

			oFreeText = oInvoice.Freetexts.Add("")
			' The amount line shows the invoice amount, which here equals the signed local amount
			' worked out above.
			oFreeText.Text = "   Beløp: " & ConvertFromAmountToString(nMON_InvoiceAmount, ".", ",")

		End If

		Return sImportLineBuffer


	End Function
	''' <summary>
	''' Reads the later semicolon layout, where the columns have moved and the currency comes from
	''' the line itself instead of from oCargo.
	''' </summary>
	Private Function ReadElavon_2017() As String

		Dim oInvoice As valdeNia.Invoice
		Dim oFreeText As valdeNia.Freetext
		Dim bExportoLine As Boolean
		Dim bFromInvoicePaymentTransaction As Boolean
		Dim bFromCreditPaymentTransaction As Boolean
		Dim sDateString As String
		Dim sTmp As String
		Dim sTmpAmountTransInUnspecifiedCur As String

		bExportoLine = False
		bFromInvoicePaymentTransaction = False

		sFormatType = "Elavon 2017"
		sPayType = "D"

		sE_Name = xDelim(sImportLineBuffer, ";", 6, Chr(34), "", "")

		' Name, but needed to differ between payments from invoices and credits
		sI_Name = oCargo.I_Name

		' Dato
		sDateString = xDelim(sImportLineBuffer, ";", 7, Chr(34), "", "")
		' Column 7 is cut from yyyy-mm-dd to yyyymmdd in the same way as in the earlier layout.
		dDATE_Value = StringToDate(Left$(sDateString, 4) & Mid$(sDateString, 6, 2) & Right$(sDateString, 2))
		dDate_Payment = dDATE_Value
		sPayCode = "615" ' Bank FX
		sPayType = "D" ' don't send this over
		sTmp = xDelim(sImportLineBuffer, ";", 12, Chr(34), "", "")
		'This amount may be in another currency
		sTmpAmountTransInUnspecifiedCur = xDelim(sImportLineBuffer, ";", 15, Chr(34), "", "")

		' Amount
		If Left$(sTmp, 1) = "-" Then
			nMON_LocalAmount = ConvertToAmount(sTmp, "", ".", True, False) 'not sure what to do here - are we always getting net amount in column 12
			nMON_TransferredAmount = ConvertToAmount(sTmpAmountTransInUnspecifiedCur, "", ".", True, False) 'not sure whether to use this or col 15
		Else
			nMON_LocalAmount = ConvertToAmount(sTmp, "", ".", True, False)
			nMON_TransferredAmount = ConvertToAmount(sTmpAmountTransInUnspecifiedCur, "", ".", True, False)
		End If
		' The invoice amount follows column 12, while the transferred amount comes from column 15,
		' so the two can differ.
		nMON_InvoiceAmount = nMON_LocalAmount
		' Column 13 supplies all three currency fields.
		sMON_LocalCurrency = xDelim(sImportLineBuffer, ";", 13, Chr(34), "", "")
		sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ";", 13, Chr(34), "", "")
		sMON_TransferCurrency = xDelim(sImportLineBuffer, ";", 13, Chr(34), "", "")

		' The account comes from column 22 and the bank reference from column 9.
		sI_Account = xDelim(sImportLineBuffer, ";", 22, Chr(34), "", "")
		sREF_Bank1 = xDelim(sImportLineBuffer, ";", 9, Chr(34), "", "") ' INN_Fakturanr = Oppdragsnr (I)

		bExportoLine = True
		bFromCreditPaymentTransaction = True

		' Do Some checking to see if invoice (paymentinfo record) is to be exported per record
		' ------------------------------------------------------------------------------------
		If bFromCreditPaymentTransaction Then
			If bProfileInUse Then
				iFilenameOut_ID = CheckAccountNo(Me.I_Account, sREF_Own, oProfile, False)
			End If
		End If

		If bExportoLine Then
			oInvoice = oInvoices.Add("")
			oInvoice.objFile = oFile
			oInvoice.VB_Profile = oProfile
			oInvoice.ImportFormat = iImportFormat
			oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
			oInvoice.MON_TransferredAmount = nMON_TransferredAmount
			oInvoice.MON_LocalAmount = nMON_LocalAmount

			oInvoice.Unique_Id = xDelim(sImportLineBuffer, ";", 8, Chr(34), "", "")
			oInvoice.InvoiceNo = oInvoice.Unique_Id

			oFreeText = oInvoice.Freetexts.Add("")
			oFreeText.Text = "Elavon: " & oInvoice.Unique_Id & "-" & xDelim(sImportLineBuffer, ";", 3, Chr(34), "", "")

			oFreeText = oInvoice.Freetexts.Add("")
			oFreeText.Text = "   Beløp: " & ConvertFromAmountToString(nMON_InvoiceAmount, ".", ",")

		End If

		Return sImportLineBuffer


	End Function

	''' <summary>
	''' Reads one semicolon-joined worksheet row as a payment in NOK at a fixed rate of 100, then
	''' reads ahead to the next usable row before returning it.
	''' </summary>
	Private Function ReadVippsXLS() As String

		Dim i As Integer
		Dim oInvoice As valdeNia.Invoice
		Dim oFreeText As valdeNia.Freetext
		Dim bExportoLine As Boolean
		Dim bFromInvoicePaymentTransaction As Boolean
		Dim bFromCreditPaymentTransaction As Boolean
		Dim sOCR As String
		Dim bCheckLine As Boolean = False
		Dim sTmpString As String
		Dim bValidCharacters As Boolean
		Dim bExportExtraInfoInsteadOfIncomeTaxCredit As Boolean

		bExportoLine = False
		bFromInvoicePaymentTransaction = False
		bFromCreditPaymentTransaction = False
		bValidCharacters = False
		bExportExtraInfoInsteadOfIncomeTaxCredit = False
		sOCR = ""

		sFormatType = "VippsXLS"
		sPayCode = "801"

		sTmpString = Trim$(xDelim(sImportLineBuffer, ";", 1, "", "", ""))
		If Not EmptyString(sTmpString) Then
			' Only an 8-character value starting with "20" goes to StringToDate; any other value
			' goes to CDate, which raises an error if it cannot parse the text.
			If sTmpString.Length = 8 Then
				If sTmpString.Substring(0, 2) = "20" Then
					bCheckLine = True
				End If
			End If
		End If

		If bCheckLine Then
			dDate_Payment = StringToDate(sTmpString)
		Else
			dDate_Payment = CDate(sTmpString)
		End If
		sI_Name = Trim$(xDelim(sImportLineBuffer, ";", 2, "", "", ""))
		sI_Account = Trim$(xDelim(sImportLineBuffer, ";", 3, "", "", ""))
		sREF_Own = Trim$(xDelim(sImportLineBuffer, ";", 5, "", "", ""))
		' The currencies are fixed to NOK whatever the row holds, and both exchange rates are set
		' to 100.
		sMON_TransferCurrency = "NOK"
		sMON_InvoiceCurrency = "NOK"
		sMON_AccountCurrency = "NOK"
		nMON_AccountExchRate = 100
		nMON_LocalExchRate = 100
		nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ";", 8, "", "", ""), "", ",.", True, False)
		If oCargo.Special = "EVRITOR_VIPPS" Or oCargo.Special = "BUTIKKDRIFT_VIPPS" Then
			' For these two special settings, 98.5% of the invoice amount is transferred, so 200
			' becomes 197; for any other setting the transferred amount is not set here.
			nMON_TransferredAmount = nMON_InvoiceAmount * 0.985
		End If

		oInvoice = oInvoices.Add("")
		oInvoice.objFile = oFile
		oInvoice.VB_Profile = oProfile
		oInvoice.ImportFormat = iImportFormat
		oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
		oInvoice.MON_TransferredAmount = nMON_TransferredAmount

		' Column 5 gives both sREF_Own and the invoice number, while the invoice's own reference
		' comes from column 6.
		oInvoice.InvoiceNo = Trim$(xDelim(sImportLineBuffer, ";", 5, "", "", ""))
		oInvoice.REF_Own = Trim$(xDelim(sImportLineBuffer, ";", 6, "", "", ""))


		Dim sOneOfTheseCharacters As String

		' These are the punctuation and accented characters passed to CheckForValidCharacters as
		' the extra set for the column-7 bank text.
		sOneOfTheseCharacters = ("|öäÖÄ§|!@#£¤$%€&/{([)]=}?+`\áàèéòóùúÀÁÈÉÒÓÙÚÊÊüÜ~e*;,:._-+:" & Chr(34) & "'")

		sTmpString = Trim(xDelim(sImportLineBuffer, ";", 7, "", "", "")) ' Text for bank
		sTmpString = CheckForValidCharacters(sTmpString, True, True, True, True, sOneOfTheseCharacters, False, "", False)

		oFreeText = oInvoice.Freetexts.Add("")
		' The text is upper-cased and then matched against keywords in a fixed order, and the
		' first match replaces it with a numbered label. Short keys such as "VT", "BD", "BJ" or
		' "JO" match anywhere in the text, so an earlier branch wins when a text holds more than
		' one key.
		If oCargo.Special = "EVRITOR_VIPPS" Then
			sTmpString = sTmpString.ToUpper
			If sTmpString.IndexOf("BULA") > -1 Then
				sTmpString = "10 Bula"
			ElseIf sTmpString.IndexOf("KARI") > -1 Then
				sTmpString = "11 Kari Traa"
			ElseIf sTmpString.IndexOf("ÅSNES") > -1 Then
				sTmpString = "13 Åsnes"
			ElseIf sTmpString.IndexOf("VOSSA") > -1 Or sTmpString.IndexOf("VT") > -1 Then
				sTmpString = "14 Vossatassar"
			ElseIf sTmpString.IndexOf("DÆHLIE") > -1 Or sTmpString.IndexOf("BD") > -1 Or sTmpString.IndexOf("BJ") > -1 Then
				sTmpString = "15 Bjørn Dæhlie"
			ElseIf sTmpString.IndexOf("JOHAUG") > -1 Or sTmpString.IndexOf("JO") > -1 Then
				sTmpString = "17 Johaug"
			ElseIf sTmpString.IndexOf("SWEET") > -1 Then
				sTmpString = "18 Sweet"
			ElseIf sTmpString.IndexOf("PORTO") > -1 Then
				sTmpString = "1 Adm"
			Else
				sTmpString = sTmpString
			End If
			' The invoice number (column 5) is appended to every Evritor text, mapped or not.
			sTmpString = sTmpString & " / " & oInvoice.InvoiceNo
		End If

		' Texts for any other special setting are only trimmed, with no mapping and no invoice
		' number added.
		oFreeText.Text = Trim$(sTmpString)
		bExportoLine = True
		bFromInvoicePaymentTransaction = False
		bFromCreditPaymentTransaction = True

		' Do Some checking to see if invoice (paymentinfo record) is to be exported per record
		' ------------------------------------------------------------------------------------
		If bFromCreditPaymentTransaction Then
			If bProfileInUse Then
				' The profile lookup runs before the buffer is replaced, so it still uses this
				' row's account and reference.
				iFilenameOut_ID = CheckAccountNo(Me.I_Account, sREF_Own, oProfile, False)
			End If
		End If

		'Read  next line

		sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 9, 99999999)

		'Make some loose control
		Do Until xDelim(sImportLineBuffer, ";", 1, "", "", "") <> "" And xDelim(sImportLineBuffer, ";", 2, "", "", "") <> "" And xDelim(sImportLineBuffer, ";", 8, "", "", "") <> ""
			' A row missing column 1, 2 or 8 is skipped. Since i starts at 0, the loop stops after
			' at most 21 more reads and returns whatever row it last read.
			i = i + 1
			'Check next line, if empty then skip reading any more
			sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 9, 99999999)

			If i > 20 Then
				Exit Do
			End If
		Loop

		' The returned buffer is the row after the one parsed here, not the parsed row.
		Return sImportLineBuffer
	End Function
End Class
