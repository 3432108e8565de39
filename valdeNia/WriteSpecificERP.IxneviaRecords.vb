Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports ERPDll
Partial Module WriteSpecificERP

	''' <summary>
	''' Builds one comma-separated value list for a customer ledger posting from a payment and one
	''' of its invoices, appending field by field to the function's own return value. The result
	''' ends with ")" but opens no parenthesis, so it only forms a complete list when placed after
	''' text that opens one.
	''' </summary>
	Private Function WriteIxneviaCustomerRecord(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal eTypeofRecords As BabelFiles.TypeofRecords, ByVal sInvoiceCounter As String, ByVal sFreetext As String, ByVal oClient As Client, ByVal sMessageID As String, ByVal oMySelectDAL As DAL, ByVal lBuntID As Long) As String

		Dim nEndPosCustNO As Short
		Dim nStartPosEngagemetNO As Short

		nEndPosCustNO = 0
		nStartPosEngagemetNO = 0

		' Locate the first and second "#" in MyField; both positions stay 0 when missing. For
		' "12345#678#9" the first is 6 and the second 10. When there is no first "#", the second
		' search starts at position 1 and also finds nothing, so nEndPosCustNO = 0 always means
		' nStartPosEngagemetNO = 0.
		If InStr(1, oInvoice.MyField, "#") > 0 Then
			nEndPosCustNO = InStr(1, oInvoice.MyField, "#")
		End If
		If InStr(nEndPosCustNO + 1, oInvoice.MyField, "#") > 0 Then
			nStartPosEngagemetNO = InStr(nEndPosCustNO + 1, oInvoice.MyField, "#")
		End If

		'*****************************************************************************************
		' format ?
		'This implies that the records has to be in a very specific sequence:
		'1 - kredit record
		'  <bunt_id>, <beleb_ut_bel_verdi(8.4)>, <beleb_freetext>, <beleb_dato(dd.MM.yyyy)>, <beleb_dato(dd.MM.yyyy)>, <beleb_dato(dd.MM.yyyy)>, <depnr>, <ledger_kredit = 0> ,<ledger_debet = betalers kundenummer>, <vno (bilagsnr)>, <prosjektnr>, <sjefnr>, <type (0)>, <rmove>, <Contract>, <betaltype (6)>, <bet_tillegg ('' - hvis ikke KID)>, <rectype (0)>, <wherefrom (-1)>)
		'2 - debet record
		'  <bunt_id>, <beleb_ut_bel_verdi(8.4)>, <beleb_freetext>, <beleb_dato(dd.mm.yyyy)>, <beleb_dato(dd.MM.yyyy)>, <beleb_dato(dd.MM.yyyy)>, <depnr>, <ledger_kredit = 0> ,<ledger_debet = 109>, <vno (bilagsnr)>, <prosjektnr>, <sjefnr>, <type (0)>, <rmove>, <Contract>, <betaltype (6)>, <bet_tillegg ('' - hvis ikke KID)>, <rectype (0)>, <wherefrom (-1)>)
		WriteIxneviaCustomerRecord = ""
		WriteIxneviaCustomerRecord = lBuntID.ToString & ", "
		' The sign of the amount is dropped here; whether the posting is a debit or a credit is
		' carried instead by which of the two ledger columns below receives the customer number.
		' Four zeros are appended literally to whatever ConvertFromAmountToString returns.
		WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & ConvertFromAmountToString(System.Math.Abs(oInvoice.MON_InvoiceAmount), "", ".") & "0000, "

		' Text over 50 characters is cut to its first 50 without trimming, and shorter text is
		' trimmed. In both cases each single quote is doubled so the value stays inside its quoted
		' literal, which means the written text can exceed 50 characters after the doubling.
		If Len(sFreetext) > 50 Then
			WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "'" & Replace(Left(sFreetext, 50), "'", "''") & "', "
		Else
			WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "'" & Replace(Trim(sFreetext), "'", "''") & "', "
		End If
		WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "0, "
		' When RunTime() returns true, the payment date is written three times as dd.MM.yyyy.
		' Otherwise day and month are kept and the year is forced to 2099, so a payment on 15.03
		' becomes '15.03.2099' in all three date fields.
		If RunTime() Then
			WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & "', "
			WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & "', "
			WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & "', "
		Else
			WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM") & ".2099" & "', "
			WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM") & ".2099" & "', "
			WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM") & ".2099" & "', "
		End If
		WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "109, "
		' A negative amount puts the customer number in the first ledger column and 0 in the
		' second; zero or positive amounts swap them. For -250 and customer 109123 this writes
		' "109123, 0, ", and for 250 it writes "0, 109123, ". Neither value is quoted.
		If oInvoice.MON_InvoiceAmount < 0 Then
			WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & oInvoice.CustomerNo & ", "
			WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "0, "
		Else
			WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "0, "
			WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & oInvoice.CustomerNo & ", "
		End If
		WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & Trim(oPayment.VoucherNo) & ", "

		' Takes the trimmed text between the two "#" marks, or everything after a lone "#". With
		' "12345#678#9", Mid starts at 7 for 10 - 6 - 1 = 3 characters, giving "678"; "12345#678"
		' gives "678" too. Without any "#", MyField is written whole and untrimmed, except that
		' customer "109999" writes 9999 in its place.
		If nEndPosCustNO > 0 Then
			If nStartPosEngagemetNO > 0 Then
				WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & Trim(Mid(oInvoice.MyField, nEndPosCustNO + 1, nStartPosEngagemetNO - nEndPosCustNO - 1)) & ", "
			Else
				WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & Trim(Mid(oInvoice.MyField, nEndPosCustNO + 1)) & ", "
			End If
		Else
			If oInvoice.CustomerNo.Trim = "109999" Then
				WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "9999, "
			Else
				WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & oInvoice.MyField & ", "
			End If
		End If

		'contract

		If oInvoice.MATCH_Matched Then
			WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & Mid(oInvoice.CustomerNo.Trim, 2) & ", "
		Else
			WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & oInvoice.CustomerNo.Trim & ", "
		End If

		' From here on the list holds fixed constants, apart from the quoted value chosen by the
		' pay code test.
		WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "0, " 'type (0)
		WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "0, " 'remove
		WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "0, " 'contract 
		WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "6, " 'betaltype 
		WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "0, " 'bet_tillegg
		WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "0, " 'recType
		' For pay codes that IsOCR accepts, the invoice's Unique_Id is written trimmed and with
		' its quotes doubled; any other pay code writes an empty quoted string.
		If IsOCR(oPayment.PayCode) Then
			WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "'" & Replace(Trim(oInvoice.Unique_Id), "'", "''") & "', " 'bet_tillegg
		Else
			WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "'', " 'bet_tillegg
		End If
		WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "0, " 'from register
		WriteIxneviaCustomerRecord = WriteIxneviaCustomerRecord & "-1)" 'wherefrom
	End Function

	''' <summary>
	''' Builds the value list for a general ledger posting the way WriteIxneviaCustomerRecord does,
	''' with four differences. It fills the ledger columns from the invoice's MATCH_ID instead of
	''' its customer number. It writes the trimmed customer number without its first character
	''' whether or not the invoice is matched. It derives an extra code from MATCH_ID. It always
	''' leaves the pay-code value empty.
	''' </summary>
	Private Function WriteIxneviaGLRecord(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal eTypeofRecords As BabelFiles.TypeofRecords, ByVal sInvoiceCounter As String, ByVal sFreetext As String, ByVal oClient As Client, ByVal sMessageID As String, ByVal oMySelectDAL As DAL, ByVal lBuntID As Long) As String

		Dim nEndPosCustNO As Short
		Dim nStartPosEngagemetNO As Short

		nEndPosCustNO = 0
		nStartPosEngagemetNO = 0

		' Same "#" search as in WriteIxneviaCustomerRecord; the two positions feed the MyField
		' extraction further down.
		If InStr(1, oInvoice.MyField, "#") > 0 Then
			nEndPosCustNO = InStr(1, oInvoice.MyField, "#")
		End If
		If InStr(nEndPosCustNO + 1, oInvoice.MyField, "#") > 0 Then
			nStartPosEngagemetNO = InStr(nEndPosCustNO + 1, oInvoice.MyField, "#")
		End If

		'*****************************************************************************************
		' format ?
		'This implies that the records has to be in a very specific sequence:
		'1 - kredit record
		'  <bunt_id>, <beleb_ut_bel_verdi(8.4)>, <beleb_freetext>, <beleb_dato(dd.MM.yyyy)>, <beleb_dato(dd.MM.yyyy)>, <beleb_dato(dd.MM.yyyy)>, <depnr>, <ledger_kredit = 0> ,<ledger_debet = betalers kundenummer>, <vno (bilagsnr)>, <prosjektnr>, <sjefnr>, <type (0)>, <rmove>, <Contract>, <betaltype (6)>, <bet_tillegg ('' - hvis ikke KID)>, <rectype (0)>, <wherefrom (-1)>)
		'2 - debet record
		'  <bunt_id>, <beleb_ut_bel_verdi(8.4)>, <beleb_freetext>, <beleb_dato(dd.mm.yyyy)>, <beleb_dato(dd.MM.yyyy)>, <beleb_dato(dd.MM.yyyy)>, <depnr>, <ledger_kredit = 0> ,<ledger_debet = 109>, <vno (bilagsnr)>, <prosjektnr>, <sjefnr>, <type (0)>, <rmove>, <Contract>, <betaltype (6)>, <bet_tillegg ('' - hvis ikke KID)>, <rectype (0)>, <wherefrom (-1)>)
		WriteIxneviaGLRecord = ""
		WriteIxneviaGLRecord = lBuntID.ToString & ", "
		WriteIxneviaGLRecord = WriteIxneviaGLRecord & ConvertFromAmountToString(System.Math.Abs(oInvoice.MON_InvoiceAmount), "", ".") & "0000, "

		If Len(sFreetext) > 50 Then
			WriteIxneviaGLRecord = WriteIxneviaGLRecord & "'" & Replace(Left(sFreetext, 50), "'", "''") & "', "
		Else
			WriteIxneviaGLRecord = WriteIxneviaGLRecord & "'" & Replace(Trim(sFreetext), "'", "''") & "', "
		End If
		WriteIxneviaGLRecord = WriteIxneviaGLRecord & "0, "
		If RunTime() Then
			WriteIxneviaGLRecord = WriteIxneviaGLRecord & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & "', "
			WriteIxneviaGLRecord = WriteIxneviaGLRecord & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & "', "
			WriteIxneviaGLRecord = WriteIxneviaGLRecord & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & "', "
		Else
			WriteIxneviaGLRecord = WriteIxneviaGLRecord & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM") & ".2099" & "', "
			WriteIxneviaGLRecord = WriteIxneviaGLRecord & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM") & ".2099" & "', "
			WriteIxneviaGLRecord = WriteIxneviaGLRecord & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM") & ".2099" & "', "
		End If
		WriteIxneviaGLRecord = WriteIxneviaGLRecord & "109, "
		' MATCH_ID goes to the first ledger column for negative amounts and to the second
		' otherwise. A MATCH_ID containing "-" is reduced to the piece xDelim returns for index 1
		' with "-" as delimiter; one without "-" is written whole.
		If oInvoice.MON_InvoiceAmount < 0 Then
			If InStr(1, oInvoice.MATCH_ID, "-", CompareMethod.Text) > 0 Then
				WriteIxneviaGLRecord = WriteIxneviaGLRecord & xDelim(oInvoice.MATCH_ID, "-", 1, "", "", "") & ", "
			Else
				WriteIxneviaGLRecord = WriteIxneviaGLRecord & oInvoice.MATCH_ID & ", "
			End If
			WriteIxneviaGLRecord = WriteIxneviaGLRecord & "0, "
		Else
			WriteIxneviaGLRecord = WriteIxneviaGLRecord & "0, "
			If InStr(1, oInvoice.MATCH_ID, "-", CompareMethod.Text) > 0 Then
				WriteIxneviaGLRecord = WriteIxneviaGLRecord & xDelim(oInvoice.MATCH_ID, "-", 1, "", "", "") & ", "
			Else
				WriteIxneviaGLRecord = WriteIxneviaGLRecord & oInvoice.MATCH_ID & ", "
			End If
		End If
		WriteIxneviaGLRecord = WriteIxneviaGLRecord & Trim(oPayment.VoucherNo) & ", "

		' MyField is split on "#" as in the customer record, but without the "109999" exception:
		' with no "#" the whole field is written as is.
		If nEndPosCustNO > 0 Then
			If nStartPosEngagemetNO > 0 Then
				WriteIxneviaGLRecord = WriteIxneviaGLRecord & Trim(Mid(oInvoice.MyField, nEndPosCustNO + 1, nStartPosEngagemetNO - nEndPosCustNO - 1)) & ", "
			Else
				WriteIxneviaGLRecord = WriteIxneviaGLRecord & Trim(Mid(oInvoice.MyField, nEndPosCustNO + 1)) & ", "
			End If
		Else
			WriteIxneviaGLRecord = WriteIxneviaGLRecord & oInvoice.MyField & ", "
		End If

		'contract
		WriteIxneviaGLRecord = WriteIxneviaGLRecord & Mid(oInvoice.CustomerNo.Trim, 2) & ", " 'Utviklingsnr

		' Chooses a code from MATCH_ID: exactly "8150" gives 2 and "3053" gives 1. Otherwise the
		' hyphens are counted as the length lost by removing them; for "4000-12-7" that is 9 - 7 =
		' 2. With more than one hyphen, the piece xDelim returns for index 3 is written. Any other
		' MATCH_ID writes 0.
		If oInvoice.MATCH_ID = "8150" Then
			WriteIxneviaGLRecord = WriteIxneviaGLRecord & "2, "
		ElseIf oInvoice.MATCH_ID = "3053" Then
			WriteIxneviaGLRecord = WriteIxneviaGLRecord & "1, "
		ElseIf Len(oInvoice.MATCH_ID) - Len(Replace(oInvoice.MATCH_ID, "-", "")) > 1 Then
			WriteIxneviaGLRecord = WriteIxneviaGLRecord & xDelim(oInvoice.MATCH_ID, "-", 3, "", "", "") & ", " 'Sjefnr
		Else
			WriteIxneviaGLRecord = WriteIxneviaGLRecord & "0,"
		End If
		WriteIxneviaGLRecord = WriteIxneviaGLRecord & "0, " 'Type
		WriteIxneviaGLRecord = WriteIxneviaGLRecord & "0, " 'remove

		WriteIxneviaGLRecord = WriteIxneviaGLRecord & "0, " 'contract 
		WriteIxneviaGLRecord = WriteIxneviaGLRecord & "6, " 'betaltype 
		WriteIxneviaGLRecord = WriteIxneviaGLRecord & "0, " 'bet_tillegg
		WriteIxneviaGLRecord = WriteIxneviaGLRecord & "0, " 'recType
		' Unlike the customer record, this value is an empty quoted string for every pay code.
		WriteIxneviaGLRecord = WriteIxneviaGLRecord & "'', " 'bet_tillegg
		WriteIxneviaGLRecord = WriteIxneviaGLRecord & "0, " 'from register
		WriteIxneviaGLRecord = WriteIxneviaGLRecord & "-1)" 'wherefrom
	End Function

	''' <summary>
	''' Builds the value list for a payment whose invoice has no match. Up to the voucher number it
	''' works as the other two writers do, with the ledger columns filled from MATCH_ID as it
	''' stands. After that it writes the client's number and then fixed constants.
	''' </summary>
	Private Function WriteIxneviaNotMatchedRecord(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal eTypeofRecords As BabelFiles.TypeofRecords, ByVal sInvoiceCounter As String, ByVal sFreetext As String, ByVal oClient As Client, ByVal sMessageID As String, ByVal oMySelectDAL As DAL, ByVal lBuntID As Long) As String

		Dim nEndPosCustNO As Short
		Dim nStartPosEngagemetNO As Short

		nEndPosCustNO = 0
		nStartPosEngagemetNO = 0

		If InStr(1, oInvoice.MyField, "#") > 0 Then
			nEndPosCustNO = InStr(1, oInvoice.MyField, "#")
		End If
		If InStr(nEndPosCustNO + 1, oInvoice.MyField, "#") > 0 Then
			nStartPosEngagemetNO = InStr(nEndPosCustNO + 1, oInvoice.MyField, "#")
		End If

		'*****************************************************************************************
		' format ?
		'This implies that the records has to be in a very specific sequence:
		'1 - kredit record
		'  <bunt_id>, <beleb_ut_bel_verdi(8.4)>, <beleb_freetext>, <beleb_dato(dd.MM.yyyy)>, <beleb_dato(dd.MM.yyyy)>, <beleb_dato(dd.MM.yyyy)>, <depnr>, <ledger_kredit = 0> ,<ledger_debet = betalers kundenummer>, <vno (bilagsnr)>, <prosjektnr>, <sjefnr>, <type (0)>, <rmove>, <Contract>, <betaltype (6)>, <bet_tillegg ('' - hvis ikke KID)>, <rectype (0)>, <wherefrom (-1)>)
		'2 - debet record
		'  <bunt_id>, <beleb_ut_bel_verdi(8.4)>, <beleb_freetext>, <beleb_dato(dd.mm.yyyy)>, <beleb_dato(dd.MM.yyyy)>, <beleb_dato(dd.MM.yyyy)>, <depnr>, <ledger_kredit = 0> ,<ledger_debet = 109>, <vno (bilagsnr)>, <prosjektnr>, <sjefnr>, <type (0)>, <rmove>, <Contract>, <betaltype (6)>, <bet_tillegg ('' - hvis ikke KID)>, <rectype (0)>, <wherefrom (-1)>)
		WriteIxneviaNotMatchedRecord = ""
		WriteIxneviaNotMatchedRecord = lBuntID.ToString & ", "
		WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & ConvertFromAmountToString(System.Math.Abs(oInvoice.MON_InvoiceAmount), "", ".") & "0000, "

		If Len(sFreetext) > 50 Then
			WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & "'" & Replace(Left(sFreetext, 50), "'", "''") & "', "
		Else
			WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & "'" & Replace(Trim(sFreetext), "'", "''") & "', "
		End If
		WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & "0, "
		If RunTime() Then
			WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & "', "
			WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & "', "
			WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & "', "
		Else
			WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM") & ".2099" & "', "
			WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM") & ".2099" & "', "
			WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM") & ".2099" & "', "
		End If
		WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & "109, "
		' MATCH_ID is written whole here, hyphens included, first or second depending on the sign
		' of the amount as in the other writers.
		If oInvoice.MON_InvoiceAmount < 0 Then
			WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & oInvoice.MATCH_ID & ", "
			WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & "0, "
		Else
			WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & "0, "
			WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & oInvoice.MATCH_ID & ", "
		End If
		WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & Trim(oPayment.VoucherNo) & ", "

		' The client number takes the place that the other two writers fill from MyField; every
		' field after it is a constant.
		WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & oClient.ClientNo & ", "
		WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & "0, " 'Utviklingsnr
		WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & "0, " 'Sjefnr
		WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & "0, " 'Type
		WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & "0, " 'remove
		WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & "6, " 'betaltype 
		WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & "0, " 'bet_tillegg
		WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & "0, " 'recType
		WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & "'', " 'bet_tillegg
		WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & "0, " 'from register
		WriteIxneviaNotMatchedRecord = WriteIxneviaNotMatchedRecord & "-1)" 'wherefrom
	End Function

End Module
