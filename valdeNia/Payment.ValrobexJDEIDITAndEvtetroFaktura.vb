Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting

Partial Public Class Payment

	' Nodes>Values                  Need to be available from Invoice-class also

	''' <summary>
	''' Reads one semicolon-delimited record into a new invoice and returns the next line from the
	''' file. The loop runs once.
	''' </summary>
	Private Function ReadValrobexJDE_IDIT() As String
		'Dummyracord, some small fields are collected..
		Dim i As Short
		Dim sTmp As String
		Dim oInvoice As Invoice
		Dim bx, by, bz As Boolean
		Dim bReturnValue, bLastRecordOK As Boolean
		Dim bPrePaymentsExists As Boolean

		'A "dummy-record" may be the end of the import, then set bLastRecordOK = FALSE
		bReturnValue = False
		bLastRecordOK = True

		Do While True

			bx = False
			by = False
			bz = False


			'2-7-2005 - added because cargo was counted wrong!
			'added because cargo was counted wrong!

			oCargo.LastPayment_ID = oCargo.LastPayment_ID + 1

			' One invoice is added per record read.
			oInvoice = oInvoices.Add("")


			'DO NOT ASSIGN ANYTHING TO WARNING

			oInvoice.objFile = oFile
			oInvoice.VB_Profile = oProfile

			sI_Client = "24721"

			sTmp = xDelim(sImportLineBuffer, ";", 5, "", "", "")
			' Field 5 is read as yyyyMMdd: year first, month at positions 5 and 6, day as the last
			' two characters.
			dDate_Payment = StringToDate(Left(sTmp, 4) & Mid(sTmp, 5, 2) & Right(sTmp, 2))
			sE_Account = xDelim(sImportLineBuffer, ";", 6, "", "", "")
			sI_Account = sE_Account

			nMON_InvoiceAmount = CDbl(ConvertToAmount(Trim(CStr(xDelim(sImportLineBuffer, ";", 7, "", "", ""))), "", ".", True, False))
			nMON_TransferredAmount = nMON_InvoiceAmount
			oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
			' A zero in field 7 falls back to field 8 with its sign flipped, so credits come out
			' negative. If both fields are zero, the amount stays 0.
			If nMON_InvoiceAmount = 0 Then
				' 187.50-
				nMON_InvoiceAmount = CDbl(ConvertToAmount(Trim(CStr(xDelim(sImportLineBuffer, ";", 8, "", "", ""))), "", ".", True, False)) * -1
				nMON_TransferredAmount = nMON_InvoiceAmount
				oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
			End If
			sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ";", 9, "", "", "")

			sREF_Bank1 = xDelim(sImportLineBuffer, ";", 12, "", "", "")
			bx = True

			bLastRecordOK = True
			by = True
			bz = True

			If bz Then
				'MON_TransferredAmount is filled in if a Cargopayment

				'have to find ConsRef, if cargo
				'Without findning a new I_Account.  A cargopayment has one special account in
				'I_Account at totals-level.  The other accounts are coming from
				If bProfileInUse Then
					iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
				End If
			End If

			sPayType = "D"

			sTmp = sE_Account
			' Keeps what follows the first "+", e.g. "AB+1234" gives "1234". Without a "+", InStr
			' returns 0 and the whole value is kept. sTmp holds the unsplit value for sExtraD1.
			sE_Account = Mid(sE_Account, InStr(sE_Account, "+") + 1)

			' The prefix is looked up on the account before it is remapped below.
			sE_AccountPrefix = HB01_H1_AccountsLedger(sE_Account)

			'Set unique REF_EndToEnd if accountsposting
			If Not EmptyString(sE_AccountPrefix) Then
				' Only set when a prefix is found; otherwise sREF_EndToEnd keeps the value left
				' from the previous record.
				sREF_EndToEnd = DateToString(dDate_Payment)
			End If

			sE_Account = HB01_H1_AccountsMapping(sE_Account)

			If InStr(sTmp, "+") > 0 Then
				sExtraD1 = Left(sTmp, InStr(sTmp, "+") - 1)			'Keep, at least postings on AP will be OK then.  Bimport.dll will handle both payments.
			Else
				sExtraD1 = sTmp
			End If

			'Buypasses the default-way of obtaining a REF-string due to the requirements form the customer
			'See functioncall in Balance_Account  and Balance_ConectingBatches in Babelfiles.dll

			bLastRecordOK = True
			by = True
			bz = True

			If bz Then

				' iFilenameOut_ID from the earlier lookup is overwritten by this call.
				sI_Account = "1"

				If bProfileInUse Then
					iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
				End If

			End If

			' Reads ahead. The returned buffer is the next record, not the one just handled.
			If bx Then sImportLineBuffer = ReadGenericRecord(oFile, False)

			Exit Do

		Loop
		ReadValrobexJDE_IDIT = sImportLineBuffer

	End Function

	''' <summary>
	''' Reads one comma-delimited record into a new invoice. Accounts, client, currency and pay type
	''' are set by import format, and the next line is returned.
	''' </summary>
	Private Function ReadValrobexJDE_EvtetroFaktura() As String
        Dim oInvoice As Invoice
        Dim bx, by, bz As Boolean
        Dim bReturnValue As Boolean
        Dim sSupplierNo As String = ""
        Dim sVoucherNo As String = ""
        Dim sTmp As String
        Dim bLastRecordOK As Boolean
        bReturnValue = False
        bLastRecordOK = True

        Do
            bx = False
            by = False
            bz = False

            oInvoice = oInvoices.Add("")

            'DO NOT ASSIGN ANYTHING TO WARNING

            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile

            sVoucherNo = xDelim(sImportLineBuffer, ",", 2, "", "", "")
            sI_Client = "24721"
            ' Quotes are stripped so the field compares equal to "D" below.
            sVoucherType = Replace(xDelim(sImportLineBuffer, ",", 3, "", "", ""), Chr(34), "")
            sE_Account = xDelim(sImportLineBuffer, ",", 4, "", "", "")
            ' Removes "--", e.g. "--150.00" becomes "150.00", before the amount is converted.
            sTmp = Replace(Trim(CStr(xDelim(sImportLineBuffer, ",", 5, "", "", ""))), "--", "")

            nMON_InvoiceAmount = CDbl(ConvertToAmount(sTmp, "", ".", True, False))
            nMON_TransferredAmount = nMON_InvoiceAmount
            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
            oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
            sTmp = xDelim(sImportLineBuffer, ",", 6, "", "", "")

            If ImportFormat = 1839 Then 'nz format
                ' Format 1839 holds the date as month, day, year, e.g. "03/15/yyyy" gives yyyy,
                ' "03", "15"; other formats hold day first.
                dDate_Payment = StringToDate(Right(sTmp, 4) & Left(sTmp, 2) & Mid(sTmp, 4, 2))
            Else
                dDate_Payment = StringToDate(Right(sTmp, 4) & Mid(sTmp, 4, 2) & Left(sTmp, 2))
            End If

            If iImportFormat = 1845 Or iImportFormat = 1843 Then 'SE_A_IDIT or NO_A_IDIT
                ' sREF_EndToEnd is used to hold customervoucherno.
                sREF_EndToEnd = Replace(Left(Replace(xDelim(sImportLineBuffer, ",", 7, "", "", ""), "salgsrapport: ", ""), 25), Chr(34), "") 'customervoucherno
                sREF_Bank1 = sREF_EndToEnd
            Else
                ' sREF_EndToEnd is used to hold customervoucherno.
                sREF_EndToEnd = Replace(Left(xDelim(sImportLineBuffer, ",", 7, "", "", ""), 25), Chr(34), "") 'customervoucherno
                ' sREF_Bank1 is used to hold vouchersupplementaryinfo, normally customervoucherno.
                sREF_Bank1 = Replace(Left(xDelim(sImportLineBuffer, ",", 7, "", "", ""), 25), Chr(34), "")
            End If

            ' Only "D" vouchers get an invoice date, from field 8 in day, month, year order.
            If sVoucherType = "D" Then
                sTmp = Trim(xDelim(sImportLineBuffer, ",", 8, "", "", ""))
                oInvoice.InvoiceDate = StringToDate(Right(sTmp, 4) & Mid(sTmp, 4, 2) & Left(sTmp, 2))
            End If
            bx = True

            bLastRecordOK = True
            by = True
            bz = True

            If bz Then
                'MON_TransferredAmount is filled in if a Cargopayment

                'have to find ConsRef, if cargo
                'Without findning a new I_Account.  A cargopayment has
                'one special account in I_Account at totals-level.
                '  The other accounts are coming from
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            'Like Cargo
            sPayType = "D"

            If iImportFormat = 1838 Then 'DK_IDIT
                sE_Account = EvtetroFaktura_Mapping("DK", sVoucherType, sE_Account, sE_AccountPrefix, sSupplierNo, sExtraD1, sExtraD2, sVoucherNo, sREF_Bank1, sREF_EndToEnd)
                oInvoice.SupplierNo = sSupplierNo
                oInvoice.InvoiceNo = sVoucherNo
                'To reject the specialoccation on Stopp & Reserve-account:
                sI_Client = "24721"
                sMON_InvoiceCurrency = "DKK"
            End If

            If iImportFormat = 1840 Then 'FI_IDIT
                sE_Account = EvtetroFaktura_Mapping("FI", sVoucherType, sE_Account, sE_AccountPrefix, sSupplierNo, sExtraD1, sExtraD2, sVoucherNo, sREF_Bank1, sREF_EndToEnd)
                oInvoice.SupplierNo = sSupplierNo
                oInvoice.InvoiceNo = sVoucherNo
                'To reject the specialoccation on Stopp & Reserve-account:
                sI_Client = "23980"
                sMON_InvoiceCurrency = "EUR"
                sPayType = "I"
            End If

            If iImportFormat = 1842 Then 'NO_IDIT
                sE_Account = EvtetroFaktura_Mapping("NO", sVoucherType, sE_Account, sE_AccountPrefix, sSupplierNo, sExtraD1, sExtraD2, sVoucherNo, sREF_Bank1, sREF_EndToEnd)
                oInvoice.SupplierNo = sSupplierNo
                oInvoice.InvoiceNo = sVoucherNo
                'To reject the specialoccation on Stopp & Reserve-account:
                sI_Client = "23980"
                sMON_InvoiceCurrency = "NOK"
            End If

            If iImportFormat = 1843 Then 'NO_A_IDIT
                sE_Account = EvtetroFaktura_Mapping("NO_A", sVoucherType, sE_Account, sE_AccountPrefix, sSupplierNo, sExtraD1, sExtraD2, sVoucherNo, sREF_Bank1, sREF_EndToEnd)
                oInvoice.SupplierNo = sSupplierNo
                oInvoice.InvoiceNo = sVoucherNo
                'To reject the specialoccation on Stopp & Reserve-account:
                sI_Client = "23980"
                sMON_InvoiceCurrency = "NOK"
                If sE_Account = "1750800" Then
                    If sVoucherType = "D" Then
                        If nMON_InvoiceAmount < 0 Then
                            ' Debit amounts are rounded to whole hundreds toward zero, e.g. -250
                            ' gives Fix(-2.5) = -2, so -200, and 250 gives 200. Other
                            ' voucher types always floor, so -250 gives -300.
                            nMON_InvoiceAmount = Fix(nMON_InvoiceAmount / 100) * 100
                        Else
                            nMON_InvoiceAmount = Int(nMON_InvoiceAmount / 100) * 100
                        End If
                    Else
                        nMON_InvoiceAmount = Int(nMON_InvoiceAmount / 100) * 100
                    End If
                    ' nMON_TransferredAmount still holds the unrounded amount here, so the cut-off
                    ' remainder reaches oCargo, e.g. 250 - 200 = 50. It must be reset only after
                    ' this line.
                    oCargo.MON_InvoiceAmount = oCargo.MON_InvoiceAmount + (nMON_TransferredAmount - nMON_InvoiceAmount)
                    ' Field 4 is read again because sE_Account has already been remapped.
                    oCargo.REF = xDelim(sImportLineBuffer, ",", 4, "", "", "")
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                    oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                End If
            End If

            If iImportFormat = 1844 Then 'SE_IDIT
                sE_Account = EvtetroFaktura_Mapping("SE", sVoucherType, sE_Account, sE_AccountPrefix, sSupplierNo, sExtraD1, sExtraD2, sVoucherNo, sREF_Bank1, sREF_EndToEnd)
                oInvoice.SupplierNo = sSupplierNo
                oInvoice.InvoiceNo = sVoucherNo
                'To reject the specialoccation on Stopp & Reserve-account:
                sI_Client = "24718"
                sMON_InvoiceCurrency = "SEK"
            End If

            If iImportFormat = 1845 Then 'SE_A_IDIT
                sE_Account = EvtetroFaktura_Mapping("SE_A", sVoucherType, sE_Account, sE_AccountPrefix, sSupplierNo, sExtraD1, sExtraD2, sVoucherNo, sREF_Bank1, sREF_EndToEnd)
                oInvoice.SupplierNo = sSupplierNo
                oInvoice.InvoiceNo = sVoucherNo
                'To reject the specialoccation on Stopp & Reserve-account:
                sI_Client = "24718"
                sMON_InvoiceCurrency = "SEK"
            End If

            If iImportFormat = 1841 Then 'NL_IDIT
                sE_Account = EvtetroFaktura_Mapping("NL", sVoucherType, sE_Account, sE_AccountPrefix, sSupplierNo, sExtraD1, sExtraD2, sVoucherNo, sREF_Bank1, sREF_EndToEnd)
                oInvoice.SupplierNo = sSupplierNo
                oInvoice.InvoiceNo = sVoucherNo
                'To reject the specialoccation on Stopp & Reserve-account:
                sI_Client = "24721"
                sMON_InvoiceCurrency = "EUR"
                sPayType = "I"
            End If

            ' sREF_EndToEnd is undefined espesially for international account-payments due
            ' to several invoices in one payment with the same customervoucherno!

            sREF_EndToEnd = ""
            If Not (iImportFormat = 1845 Or iImportFormat = 1843) Then 'not SE_A_IDIT or NO_A_IDIT
                ' Outside formats 1843 and 1845, credits move the invoice date to the 10th of the
                ' same month; this relies on DateToString giving yyyyMMdd, so yyyyMM15 becomes
                ' yyyyMM10.
                If nMON_InvoiceAmount < 0 Then
                    If Not EmptyOrNullString(oInvoice.InvoiceDate) Then
                        oInvoice.InvoiceDate = StringToDate(Left$(DateToString(oInvoice.InvoiceDate), 6) & "10")
                    End If
                End If
            End If

            ' Records with the same client, payment date and currency share this value and are
            ' grouped into one payment. sI_Client and the currency must be set per format before
            ' this line.
            sMergeCriteria = sI_Client & Left$(DateToString(dDate_Payment), 10) & sMON_InvoiceCurrency
            bMergeThis = True

            'Buypasses the default-way of obtaining a REF-string due to the requirements form the customer
            'See functioncall in Balance_Account  and Balance_ConectingBatches in Babelfiles.dll

            bLastRecordOK = True
            by = True
            bz = True

            If bz Then

                sI_Account = "1"

                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If

            End If

            If bx Then
                sImportLineBuffer = ReadGenericRecord(oFile, False)
            End If

            Exit Do

        Loop

        ' Totals are added after the invoice amounts are final, including any rounding above.
        AddInvoiceAmountOnPayment()
        AddTransferredAmountOnPayment()
        Return sImportLineBuffer

    End Function


End Class
