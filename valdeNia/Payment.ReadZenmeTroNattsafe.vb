' Reads one payment from a comma-separated night-safe deposit file. It starts from the record
' already held in sImportLineBuffer and keeps reading records until it meets a TOT record, a new
' BK record or the end of the file. Every record feeds the same invoice, the first in oInvoices,
' which is created when needed. TP records supply amounts, account, references, dates and pay
' code, while BK and BS records only add to the local and euro totals; any record with a nonzero
' amount also becomes a freetext line. The record that stops the loop is returned so the caller
' can start the next payment from it.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Public Class Payment
	'********* START PROPERTY SETTINGS ***********************
	
	'********* END PROPERTY SETTINGS ***********************
	
	Private Function ReadZenmeTroNattsafe() As String
		
		Dim oInvoice As Invoice
		Dim oFreeText As Freetext
		
		Dim sMyString As String
		Dim dNewDate As Date
		Dim bNewDate As Boolean
		
		Dim bBK As Boolean
		Dim LocalStop As Boolean
		Dim bContinue As Boolean
		Dim sTekst As String
		Dim oAccount As Account
		
		
		' Each pass handles the record in sImportLineBuffer and then reads the next one. bNewDate
		' starts each pass False, so the value date falls back to the dummy unless the record sets
		' it.
		Do While True
			bNewDate = False
			sMyString = "D"
			sFormatType = "ZenmeTroNattsafe"
			bContinue = True

			' A TOT record ends the payment before anything from it is stored, and it stays in the
			' buffer for the caller.
			If xDelim(sImportLineBuffer, ",", 1) = "TOT" Then
				Exit Do
			End If
			
			' All records of one payment share one invoice; only the first pass creates it and
			' copies file, profile, format and status onto it.
			If oInvoices.Count = 0 Then
				oInvoice = oInvoices.Add()
				oInvoice.objFile = oFile
				oInvoice.VB_Profile = oProfile
				oInvoice.ImportFormat = iImportFormat
				oInvoice.StatusCode = sStatusCode
			Else
				oInvoice = oInvoices.Item(1)
			End If
			
			If xDelim(sImportLineBuffer, ",", 5) = "TP" Then
				' Dots are removed before conversion, so "1.250" counts as 1250. Field 7 adds to
				' the transferred and invoice amounts and field 6 to the account amount, so totals
				' grow across several TP records.
				nMON_TransferredAmount = nMON_TransferredAmount + CDbl(Replace(xDelim(sImportLineBuffer, ",", 7), ".", ""))
				nMON_InvoiceAmount = nMON_InvoiceAmount + CDbl(Replace(xDelim(sImportLineBuffer, ",", 7), ".", ""))
				nMON_AccountAmount = nMON_AccountAmount + CDbl(Replace(xDelim(sImportLineBuffer, ",", 6), ".", ""))
				sMON_AccountCurrency = xDelim(sImportLineBuffer, ",", 11)
				nMON_OriginallyPaidAmount = nMON_InvoiceAmount
				sMON_OriginallyPaidCurrency = sMON_AccountCurrency
				oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
				oInvoice.MON_AccountAmount = nMON_AccountAmount
				oInvoice.MON_TransferredAmount = nMON_TransferredAmount
				sREF_Bank2 = "Avd: " & xDelim(sImportLineBuffer, ",", 4)
				sI_Account = xDelim(sImportLineBuffer, ",", 3)
				sTekst = Trim$(xDelim(sImportLineBuffer, ",", 4))
				' Branch numbers that are not four characters long are zero-padded to three, so
				' "43" becomes "043".
				If Len(sTekst) = 4 Then
					sI_Name = sTekst
				Else
					sI_Name = PadLeft(sTekst, 3, "0")
				End If
				'Set iFilenameOut_ID
				iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile)
				
				
				Dim sCurrentClientNo As String = ""
				Dim bClientFound As Boolean = False
				' Searches the file setup chosen by CheckAccountNo for the client whose trimmed
				' account equals field 3; the first match wins and both loops stop.
				For Each oClient In oProfile.FileSetups.Item(iFilenameOut_ID).Clients
					For Each oAccount In oClient.Accounts
						If Trim(oAccount.Account) = sI_Account Then
							sCurrentClientNo = UCase(oClient.ClientNo)
							bClientFound = True
							Exit For
						End If
					Next oAccount
					If bClientFound Then Exit For
				Next oClient
				' Three-digit branch numbers get a client-specific prefix: with "043", client RNA
				' gives "1043" and RNB gives "1543", and any other client keeps "043".
				If Len(sI_Name) = 4 Then
					sI_Name = sI_Name
				ElseIf sCurrentClientNo = "RNA" Then  'Currently, this applies only to USD, i.e ICS
					sI_Name = "1" & sI_Name
				ElseIf sCurrentClientNo = "RNB" Then  'eIncasso GBP (043.370) and EUR (043.571)
					sI_Name = "15" & Right(sI_Name, 2)
				End If
				
				sE_Name = "ZenmeTro"
				'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				sREF_Own = xDelim(sImportLineBuffer, ",", 10)
				'UPDATE check date
				sTekst = sREF_Own
				'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(sImportLineBuffer, ",", 2). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				sREF_Bank1 = xDelim(sImportLineBuffer, ",", 2)
				sMyString = xDelim(sImportLineBuffer, ",", 8)
				' Fields 8 and 9 hold yyyymmdd payment and value dates.
				dDate_Payment = DateSerial(Mid(sMyString, 1, 4), Mid(sMyString, 5, 2), Mid(sMyString, 7, 2))
				sMyString = xDelim(sImportLineBuffer, ",", 9)
				dDATE_Value = DateSerial(Mid(sMyString, 1, 4), Mid(sMyString, 5, 2), Mid(sMyString, 7, 2))
				If bProfileInUse Then
					iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile)
				End If
				sPayCode = "650"
				bNewDate = False
				' The reference may carry a corrected value date only when its characters 4-5,
				' with leading zeros stripped, equal the branch in field 4; for example, branch
				' "4" matches "04".
				If xDelim(sImportLineBuffer, ",", 4) = LStrip(Mid(sTekst, 4, 2), "0") Then
					If Right(sREF_Own, 2) = "99" Then
						sPayCode = "651"
						' For references ending in 99, characters 6-7 give a day in the current
						' month. A date more than 10 days ahead moves back a month, or back a
						' year in January.
						sMyString = Mid(sREF_Own, 6, 2)
						dNewDate = DateSerial(Year(Now), Month(Now), CInt(sMyString))
						' If the day read is 25 and today is the 5th, this month's 25th is more
						' than 10 days ahead, so the previous month's 25th is taken. The next
						' check goes back a year if the date is still too far ahead.
						If dNewDate > Date.FromOADate(Now.ToOADate + 10) Then
							If Month(Now) > 1 Then
								dNewDate = DateSerial(Year(Now), Month(Now) - 1, CInt(Left$(sMyString, 2)))
							End If
						End If
						If dNewDate > Date.FromOADate(Now.ToOADate + 10) Then dNewDate = DateSerial(Year(Now) - 1, Month(Now), CInt(sMyString))
						' The derived date replaces the value date only if it falls between 5 days
						' before the value date and the value date itself.
						If Not (dNewDate > dDATE_Value Or dNewDate < Date.FromOADate(dDATE_Value.ToOADate - 5)) Then
							dDATE_Value = dNewDate
							bNewDate = True
						End If
					Else
						' Otherwise characters 6-9 are read as ddmm. A reference shorter than nine
						' characters yields fewer than four characters and leaves the value date
						' unchanged. The accepted window here is 15 days before the value date.
						sMyString = Mid(sTekst, 6, 4)
						If Len(sMyString) = 4 Then
							dNewDate = DateSerial(Year(Now), CInt(Right(sMyString, 2)), CInt(Left$(sMyString, 2)))
							If dNewDate > Date.FromOADate(Now.ToOADate + 10) Then dNewDate = DateSerial(Year(Now) - 1, CInt(Right(sMyString, 2)), CInt(Left$(sMyString, 2)))
							If Not (dNewDate > dDATE_Value Or dNewDate < Date.FromOADate(dDATE_Value.ToOADate - 15)) Then
								dDATE_Value = dNewDate
								bNewDate = True
							End If
						Else
							bNewDate = False
						End If
					End If
				Else
					bNewDate = False
				End If
			Else
				If xDelim(sImportLineBuffer, ",", 5) = "BK" Then
					nMON_LocalAmount = nMON_LocalAmount + CDbl(Replace(xDelim(sImportLineBuffer, ",", 7), ".", ""))
				End If
				If xDelim(sImportLineBuffer, ",", 5) = "BS" Then
					nMON_EuroAmount = nMON_EuroAmount + CDbl(Replace(xDelim(sImportLineBuffer, ",", 7), ".", ""))
				End If
				' Non-TP records count as having a date, so the dummy date below does not
				' overwrite the value date.
				bNewDate = True  'Runs if no TP-record is found
			End If
			
			'If rest of amount <> 0 then add a freetext-object
			If CDbl(Replace(xDelim(sImportLineBuffer, ",", 7), ".", "")) <> 0 Then
				' Each nonzero record adds a line built from the reference, record type, branch,
				' bank reference and amount, right-aligned in 12 characters; TP lines get a dashed
				' prefix.
				oFreeText = oInvoice.Freetexts.Add
				If xDelim(sImportLineBuffer, ",", 5) = "TP" Then
					oFreeText.Text = "--------" & xDelim(sImportLineBuffer, ",", 10) & "-" & xDelim(sImportLineBuffer, ",", 5) & "-" & xDelim(sImportLineBuffer, ",", 4) & "-" & xDelim(sImportLineBuffer, ",", 2) & "-" & PadLeft(VB6.Format(xDelim(sImportLineBuffer, ",", 7), "##,##0.00"), 12, " ")
					' Fields 7 and 6 are compared as text, and when they differ a second line
					' shows field 7 minus field 6; for example, 1.250 against 1.200 shows a
					' difference of 50.
					If xDelim(sImportLineBuffer, ",", 7) <> xDelim(sImportLineBuffer, ",", 6) Then
						oFreeText = oInvoice.Freetexts.Add
						oFreeText.Text = ("AVVIK i POSE: " & VB6.Format(CDbl(Replace(xDelim(sImportLineBuffer, ",", 7), ".", "")) - CDbl(Replace(xDelim(sImportLineBuffer, ",", 6), ".", "")), "##,##0.00"))
					End If
				Else
					oFreeText.Text = xDelim(sImportLineBuffer, ",", 10) & "-" & xDelim(sImportLineBuffer, ",", 5) & "-" & xDelim(sImportLineBuffer, ",", 4) & "-" & xDelim(sImportLineBuffer, ",", 2) & "-" & PadLeft(VB6.Format(xDelim(sImportLineBuffer, ",", 7), "##,##0.00"), 12, " ")
				End If
			End If
			
			'Set DueDate to a dummy value (1990), to avoid setting the warning "missing due date" in validation
			If Not bNewDate Then dDATE_Value = DateSerial(1990, 1, 1)
			
			bContinue = True
			LocalStop = True
			bBK = True
			' At end of stream with an empty buffer, the loop stops without reading further.
			If oFile.AtEndOfStream Then
				If sImportLineBuffer = "" Then Exit Do
			End If
			If bContinue Then sImportLineBuffer = ReadZenmeTroNattsafeRecord(oFile)
			
			'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			If xDelim(sImportLineBuffer, ",", 5) = "BK" Then
				' A BK record starts the next payment, so it is left in the buffer unprocessed and
				' handed back.
				Exit Do
			End If

		Loop 
		
		' Returns the record that ended the loop: a TOT or BK line, or the empty buffer at end of
		' file.
		ReadZenmeTroNattsafe = sImportLineBuffer
		
	End Function
End Class 'Payment
