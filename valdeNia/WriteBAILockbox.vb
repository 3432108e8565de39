' Builds fixed-width lockbox export records from the payments in BabelFiles and appends them to
' one output file. The main function first scans each BabelFile for one qualifying payment, then
' writes a type 1 file header once. For each qualifying batch it opens a lockbox group with type 2
' and type 5 headers whenever the lockbox number or receiving account changes, closing the
' previous group with type 7 and type 8 records. Each exported payment yields a type 6 detail
' record followed by type 4 overflow records for its invoices. Counters, sums, batch numbers and
' the lockbox number are module fields shared by every writer, so the writers must run in the main
' function's order, starting with the file header that sets the line count; a type 9 control
' record ends the file.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module WriteBAILockbox
	
    Private sLine As String
	Private oBatch As Batch
	''' <summary>
	''' Lockbox-group totals for the type 7 record, cleared only by the batch header; since a batch
	''' header is written only when a new group opens, they add up every batch that shares that
	''' lockbox and account.
	''' </summary>
	Private BatchSumAmount As Decimal
	Private BatchNoRecords As Double
	''' <summary>
	''' Totals for the type 8 trailer, cleared by the file header and again after each trailer, so
	''' each trailer covers just its own lockbox group.
	''' </summary>
	Private nFileSumAmount As Double
	Private dFileFirstDate As Date
	''' <summary>
	''' Batch number printed in types 4 to 7; iOldBatchNumber keeps the previous value so a group
	''' closed after the number has moved on still carries its own number.
	''' </summary>
	Private iBatchNumber As Short
	Private iOldBatchNumber As Short
	Private nEntryNumber As Double
	Private nFileEntryNumber As Double
	Private nFileHash As Double
	Private nBatchHash As Double
	''' <summary>
	''' Count of all records written, the control record included; the file header sets it to 1 and
	''' the control record prints it.
	''' </summary>
	Private nLines As Double
	''' <summary>
	''' Sequence of type 4 lines within the current payment, reset by each detail record, so the
	''' first overflow line of every payment is 01.
	''' </summary>
	Private nOverflowLines As Double
	
	Private sLockboxNo As String
	
	''' <summary>
	''' Upper-cased Special value of the current BabelFile; two of its values change batch
	''' numbering, lockbox lookup and the overflow layout.
	''' </summary>
	Private sSpecial As String
	
	''' <summary>
	''' Returns True only when no exception occurs; each BabelFile is scanned up to twice, once to
	''' see whether anything qualifies and once per batch to decide whether that batch is written,
	''' then its payments are written one by one and flagged Exported so later calls skip them.
	''' </summary>
	Public Function WriteBAILockBoxDnBNOR(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String, ByRef sCompanyNo As String, ByRef iFiletype As BabelFiles.FileType) As Boolean
		Dim oFs As Scripting.FileSystemObject
		Dim oFile As Scripting.TextStream
		Dim oBabelFile As BabelFile
		Dim oBatch As Batch
		Dim oPayment As Payment
		Dim oInvoice As Invoice
		Dim oFreetext As Freetext
		Dim bLastOverflow As Boolean
		Dim bFoundPayment As Boolean
		Dim bFoundBatch As Boolean
		Dim bExportPayment As Boolean
        Dim sTmp, sOwnref_TEMP As String
		Dim bFileHeaderWritten As Boolean
		Dim bFirstFreetextInvoice As Boolean
		Dim bAllocatedAccount As Boolean
		Dim nCounter As Short
		Dim sText As String
		Dim sLastBatchType As String
		Dim sLastI_account As String
		Dim sLastLockboxNo As String
		Dim sLastProdDate As String
		
		Try
			oFs = New Scripting.FileSystemObject
			' Opens in append mode and creates the file when missing, so records already in the
			' file are kept.
			oFile = oFs.OpenTextFile(sFilenameOut, IOMode.ForAppending, True)
			
			nLines = 0
			iBatchNumber = 0
			
			For Each oBabelFile In oBabelFiles
				' Because sCompanyNo is ByRef, a number filled in from the first file's profile
				' also reaches the caller and is reused for later files.
				If EmptyString(sCompanyNo) Then
					sCompanyNo = oBabelFile.VB_Profile.CompanyNo
				End If
				sSpecial = UCase(oBabelFile.Special)
				bFoundPayment = False
				
				For Each oBatch In oBabelFile.Batches
					For Each oPayment In oBatch.Payments
						If oPayment.VB_FilenameOut_ID = iFormat_ID Then
							If CorrectBAIOutFormat(oPayment, iFiletype) And Not oPayment.Cancel And Not oPayment.Exported Then
								' A payment qualifies with paycode 660 or 665, with 661 to 665
								' when the voucher type is 22, 32 or 42, or with 601, 609 or 637
								' and a positive invoice amount.
								If oPayment.PayCode = "660" Or oPayment.PayCode = "665" Or (Val(oPayment.PayCode) > 660 And Val(oPayment.PayCode) < 666 And (oPayment.VoucherType = "22" Or oPayment.VoucherType = "32" Or oPayment.VoucherType = "42")) Or ((oPayment.PayCode = "601" Or oPayment.PayCode = "609" Or oPayment.PayCode = "637") And oPayment.MON_InvoiceAmount > 0) Then
									If Not bMultiFiles Then
										bFoundPayment = True
									Else
										If oPayment.I_Account = sI_Account Then
											' In multi-file mode the own reference suffix after
											' "&?" must match sOwnRef; for "ABC&?XY" InStr gives 4
											' and Right takes 7-4-1=2 characters, "XY". A
											' reference without the marker matches only an empty
											' sOwnRef.
											If InStr(oPayment.REF_Own, "&?") Then
												sOwnref_TEMP = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
											Else
												sOwnref_TEMP = ""
											End If
											If sOwnref_TEMP = sOwnRef Then
												bFoundPayment = True
											End If
										End If
									End If
								Else
									' Payments of this format and file type whose paycode does not
									' qualify are flagged Exported even during the scan, so no
									' later pass looks at them again.
									oPayment.Exported = True
								End If
							End If
						End If
						If bFoundPayment Then Exit For
					Next oPayment
					If bFoundPayment Then Exit For
				Next oBatch
				
				If bFoundPayment Then
					If Not bFileHeaderWritten Then
						sLine = WriteBAILockBoxFileHeader(oBabelFile, sCompanyNo)
						oFile.WriteLine((sLine))
						bFileHeaderWritten = True
					End If
					
					For Each oBatch In oBabelFile.Batches
						bFoundBatch = False
						For Each oPayment In oBatch.Payments
							If oPayment.VB_FilenameOut_ID = iFormat_ID Then
								If CorrectBAIOutFormat(oPayment, iFiletype) And Not oPayment.Cancel And Not oPayment.Exported Then
									If oPayment.PayCode = "660" Or oPayment.PayCode = "665" Or (Val(oPayment.PayCode) > 660 And Val(oPayment.PayCode) < 666 And (oPayment.VoucherType = "22" Or oPayment.VoucherType = "32" Or oPayment.VoucherType = "42")) Or ((oPayment.PayCode = "601" Or oPayment.PayCode = "609" Or oPayment.PayCode = "637") And oPayment.MON_InvoiceAmount > 0) Then
										If Not bMultiFiles Then
											bFoundBatch = True
										Else
											If oPayment.I_Account = sI_Account Then
												If InStr(oPayment.REF_Own, "&?") Then
													sOwnref_TEMP = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
												Else
													sOwnref_TEMP = ""
												End If
												If sOwnref_TEMP = sOwnRef Then
													bFoundBatch = True
												End If
											End If
										End If
									Else
										oPayment.Exported = True
									End If
								End If
							End If
							If bFoundBatch Then Exit For
						Next oPayment
						
						If bFoundBatch Then
							
							' The batch's first payment decides its lockbox number and type. For
							' paycode 660 outside the two special modes, the lockbox comes from
							' the voucher number and the batch number from Batch_ID; otherwise the
							' number is looked up in the account setup.
							If oBatch.Payments(1).PayCode = "660" Then
								' Do not accumulate batches in a such order,
								' they will be written sorted on Lockbox_No.
								If sSpecial <> "ZALRAVEX" And sSpecial <> "SEACORNEW" Then
									' The old number is kept because the previous group may still
									' need closing with it below, after iBatchNumber has already
									' taken this batch's ID.
									iOldBatchNumber = iBatchNumber
									iBatchNumber = Val(oBatch.Batch_ID)
								End If
								If sSpecial = "SEACORNEW" Then
									sLockboxNo = FindFakeLockboxNo(oBatch.Payments(1))
								Else
									sLockboxNo = oBatch.Payments(1).VoucherNo
								End If
							Else
								sLockboxNo = FindFakeLockboxNo(oBatch.Payments(1))
							End If
							
							' A change of lockbox or account starts a new group. nLines above 1
							' means records beyond the file header exist, so the previous group is
							' closed first with its own date and lockbox number.
							If sLastLockboxNo <> sLockboxNo Or sLastI_account <> oBatch.Payments(1).I_Account Then
								If nLines > 1 Then
									
									' For 660 outside the special modes iBatchNumber already holds
									' the new Batch_ID, so the old number belongs to the closing
									' group; in the other case the batch header has not yet
									' incremented it, so the current value is still correct.
									If oBatch.Payments(1).PayCode = "660" And (sSpecial <> "ZALRAVEX" And sSpecial <> "SEACORNEW") Then
										' Do not accumulate batches in a such order,
										' they will be written sorted.
										sLine = WriteBAILockBoxAddendumRecord(sLastProdDate, sLastLockboxNo, iOldBatchNumber)
									Else
										sLine = WriteBAILockBoxAddendumRecord(sLastProdDate, sLastLockboxNo, iBatchNumber)
									End If
									oFile.WriteLine((sLine))
									
									sLine = WriteBAILockBoxFileTrailerRecord(sLastProdDate, sLastLockboxNo)
									oFile.WriteLine((sLine))
								End If
								' Remembering the account lets the next batch compare against it;
								' the type 5 header then resets the group sums and, outside the
								' 660 case, increments the batch number.
								sLastBatchType = oBatch.Payments(1).DnBNORTBIPayType
								sLastI_account = oBatch.Payments(1).I_Account
								
								sLine = WriteBAILockBoxFileHeader_2(oBabelFile, sCompanyNo)
								oFile.WriteLine((sLine))
								
								sLine = WriteBAILockBoxBatchHeader(oBatch, sCompanyNo)
								oFile.WriteLine((sLine))
							End If
							
							sLastLockboxNo = sLockboxNo
							For Each oPayment In oBatch.Payments
								bExportPayment = False
								If EmptyString(sLastBatchType) Then
									sLastBatchType = oPayment.DnBNORTBIPayType
								End If
								If oPayment.VB_FilenameOut_ID = iFormat_ID Then
									If CorrectBAIOutFormat(oPayment, iFiletype) And Not oPayment.Cancel And Not oPayment.Exported Then
										' Only paycodes 660 to 665 are exported here; the filter
										' repeats the scan tests so each payment in a chosen batch
										' is checked on its own.
										If oPayment.PayCode = "660" Or oPayment.PayCode = "665" Or (Val(oPayment.PayCode) > 660 And Val(oPayment.PayCode) < 665 And (oPayment.VoucherType = "22" Or oPayment.VoucherType = "32" Or oPayment.VoucherType = "42")) Then
											If Not bMultiFiles Then
												bExportPayment = True
											Else
												If oPayment.I_Account = sI_Account Then
													If InStr(oPayment.REF_Own, "&?") Then
														sOwnref_TEMP = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
													Else
														sOwnref_TEMP = ""
													End If
													If sOwnref_TEMP = sOwnRef Then
														bExportPayment = True
													End If
												End If
											End If
										Else
											oPayment.Exported = True
										End If
									ElseIf CorrectBAIOutFormat(oPayment, iFiletype) Then
										' Cancelled or already exported payments of this file
										' type with this format ID are also flagged as exported here.
										oPayment.Exported = True
									End If
								End If
								' Every exported payment writes one type 6 record, which resets
								' the overflow sequence, before its type 4 lines.
								If bExportPayment Then
									sLine = WriteBAILockBoxEntryDetailRecord(oBatch, oPayment)
									oFile.WriteLine((sLine))
									nCounter = 0
									sTmp = ""
									
									' Paycodes 661 to 665 carry invoice text; for 661 to 664
									' invoices already flagged MATCH_Original are skipped, while
									' 665 writes every invoice.
									If CDbl(oPayment.PayCode) > 660 And CDbl(oPayment.PayCode) <= 665 Then
										sText = ""
										For Each oInvoice In oPayment.Invoices
											If Not oInvoice.MATCH_Original Or CDbl(oPayment.PayCode) = 665 Then
												bFirstFreetextInvoice = True
												sText = ""
												For Each oFreetext In oInvoice.Freetexts
													sText = sText & " " & oFreetext.Text
												Next oFreetext
												sText = Trim(sText)
												' In the two special modes each invoice gets one
												' line, flagged last only for the invoice whose
												' Index equals the invoice count.
												If sSpecial = "ZALRAVEX" Or sSpecial = "SEACORNEW" Then
													' Write each invoice on ONE line
													If oInvoice.Index = oPayment.Invoices.Count Then
														bLastOverflow = True
													Else
														bLastOverflow = False
													End If
													sLine = WriteBAILockBoxEntryDetailOverflowRecord(oBatch, oPayment, oInvoice, Left(sText, 33), bLastOverflow, bFirstFreetextInvoice)
													oFile.WriteLine((sLine))
													bFirstFreetextInvoice = False
												Else
													bLastOverflow = False
													' Text is cut into 33-character lines: 70 characters
													' give lines of 33 and 33, leaving 4, and that third
													' line, shorter than 34, carries the end flag 9.
													' Only the first line of each invoice carries its
													' number and amounts.
													Do
														' Last overflow?
														If Len(sText) < 34 Then
															bLastOverflow = True
														End If
														' Fill one overflowline
														sLine = WriteBAILockBoxEntryDetailOverflowRecord(oBatch, oPayment, oInvoice, Left(sText, 33), bLastOverflow, bFirstFreetextInvoice)
														bFirstFreetextInvoice = False
														oFile.WriteLine((sLine))
														
														'Shorten sText
														If Len(sText) < 34 Then
															Exit Do
														Else
															sText = Mid(sText, 34)
														End If
													Loop Until False
												End If
												bFirstFreetextInvoice = False
											End If
										Next oInvoice
									ElseIf oPayment.PayCode = "660" Then
										' For 660 each invoice gives one line with empty text, and
										' the invoice whose Index equals the count ends the
										' payment with flag 9.
										bLastOverflow = False
										bFirstFreetextInvoice = True
										For Each oInvoice In oPayment.Invoices
											bFirstFreetextInvoice = True
											If oInvoice.Index = oPayment.Invoices.Count Then
												bLastOverflow = True
											End If
											sLine = WriteBAILockBoxEntryDetailOverflowRecord(oBatch, oPayment, oInvoice, "", bLastOverflow, bFirstFreetextInvoice)
											oFile.WriteLine((sLine))
											bFirstFreetextInvoice = False
										Next oInvoice
									End If
									oPayment.Exported = True
								End If
							Next oPayment
						End If
						
						' The last production date seen is used as the date on the type 7 and type
						' 8 records when the group is closed.
						sLastProdDate = oBatch.DATE_Production
					Next oBatch
				End If
			Next oBabelFile
			
			' Closes the last open group and ends the file with the control record, whose count
			' then includes these three records.
			If nLines > 0 Then
				If iBatchNumber > 0 Then
					sLine = WriteBAILockBoxAddendumRecord(sLastProdDate, sLockboxNo, iBatchNumber)
				Else
					sLine = WriteBAILockBoxAddendumRecord(sLastProdDate, sLockboxNo, iOldBatchNumber)
				End If
				oFile.WriteLine((sLine))
				
				sLine = WriteBAILockBoxFileTrailerRecord(sLastProdDate, sLockboxNo)
				oFile.WriteLine((sLine))
				
				sLine = WriteBAILockBoxFileControlRecord()
				oFile.WriteLine((sLine))
			End If
			
		Catch ex As Exception
			' The exception is wrapped with the payment being handled, so a failure can be traced
			' to it; the Finally block still closes the file.
			Throw New Payment.PaymentException("Function: WriteBAILockBoxDnBNOR" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)
		Finally
			If Not oFile Is Nothing Then
				oFile.Close()
				oFile = Nothing
			End If
			
			If Not oFs Is Nothing Then
				oFs = Nothing
			End If
		End Try
		
		WriteBAILockBoxDnBNOR = True
		
	End Function
	''' <summary>
	''' Type 1 record; it resets the file totals and sets nLines to 1, so it must be the first
	''' writer called for a file.
	''' </summary>
	Public Function WriteBAILockBoxFileHeader(ByRef oBabelFile As BabelFile, ByRef sCompanyNo As String) As String
		Dim sTmp As String
		
		nFileSumAmount = 0
		nFileEntryNumber = 0
		dFileFirstDate = Date.FromOADate(Now.ToOADate + 1000)
		nLines = 1
		sTmp = "1"
		sTmp = sTmp & "00"
        ' The company number is cut to 10 characters and right-aligned with spaces.
        sTmp = sTmp & PadLeft(Left(sCompanyNo, 10), 10, " ")
		sTmp = sTmp & "ZenmeTro NOR NY"
		' 011-016 File Creation Date
		sTmp = sTmp & VB6.Format(Today, "YYMMDD")
		' 017-020 File Creation Time
        sTmp = sTmp & VB6.Format(Now, "hhmm")
        sTmp = sTmp & Space(47)
        WriteBAILockBoxFileHeader = sTmp

    End Function
	
    ''' <summary>
    ''' Type 2 record of fixed constants, written once at the start of each lockbox group.
    ''' </summary>
    Public Function WriteBAILockBoxFileHeader_2(ByRef oBabelFile As BabelFile, ByRef sCompanyNo As String) As String
		Dim sTmp As String
		
		nLines = nLines + 1
		sTmp = "2"
		sTmp = sTmp & "  "
		sTmp = sTmp & Space(10)
		sTmp = sTmp & "400"
		sTmp = sTmp & "080"
		sTmp = sTmp & "080"
		sTmp = sTmp & "2"
		sTmp = sTmp & Space(57)
        WriteBAILockBoxFileHeader_2 = sTmp

    End Function
    ''' <summary>
    ''' Type 5 record opening a lockbox group; it clears the group sum, record count and entry
    ''' number used by the detail and type 7 records.
    ''' </summary>
    Public Function WriteBAILockBoxBatchHeader(ByRef oBatch As Batch, ByRef sCompanyNo As String) As String
		Dim sTmp As String
		
		BatchSumAmount = 0
		BatchNoRecords = 0
		
		' Outside the 660 case, and in the special modes, numbers run sequentially from 1 instead
		' of coming from Batch_ID.
		If oBatch.Payments(1).PayCode <> "660" Or sSpecial = "ZALRAVEX" Or sSpecial = "SEACORNEW" Then
			' Sort payments in lockboxno order,
			' rather than lockbox order of the others
			iOldBatchNumber = iBatchNumber
			iBatchNumber = iBatchNumber + 1
		End If
		nEntryNumber = 0
		
		nLines = nLines + 1
		sTmp = "5"
		' Three digits from the right: batch 7 becomes "007", while 1234 would print "234".
		sTmp = sTmp & Right("000" & LTrim(Str(iBatchNumber)), 3)
		sTmp = sTmp & "000"
		' 009-015 Lockbox number
		sTmp = sTmp & Right("0000000" & sLockboxNo, 7)
		
		' 016-021 Processing date (YYMMDD)
		' IF ITEM TYPE 601, PROCESSING DATE OF
		' DEPOSIT (date of posting on bank statement)
		' ITEM TYPE 660
		If oBatch.Payments(1).PayCode = "660" Or oBatch.Payments(1).PayCode = "665" Then
			' For 660 and 665 the date comes from the first payment's payment date, otherwise from
			' the batch production date, taking the last six characters in either case.
			sTmp = sTmp & Right(oBatch.Payments(1).DATE_Payment, 6)
		Else
			' TBD 601, PROCESSING DATE OF
			' DEPOSIT (date of posting on bank statement)
			sTmp = sTmp & Right(oBatch.DATE_Production, 6)
		End If
        ' 022-031 Company ID This field must contain the bank-registered company ID
        sTmp = sTmp & PadLeft(Left(sCompanyNo, 10), 10, " ")
        
        sTmp = sTmp & "ZenmeTro NOR NY"
        If oBatch.Payments(1).PayCode <> "660" Then
            ' 042-044 BAI2 Code
            sTmp = sTmp & Left(oBatch.Version & Space(3), 3)
        Else
            sTmp = sTmp & Space(3)
        End If
        
        ' Strips a fixed digit sequence from the receiving account, keeps the first 17 characters
        ' and right-aligns them with spaces.
        sTmp = sTmp & PadLeft(Left(Replace(oBatch.Payments(1).I_Account, "561001100", "", , , CompareMethod.Text), 17), 17, " ")
        sTmp = sTmp & Space(20)
        
        WriteBAILockBoxBatchHeader = sTmp

    End Function
	''' <summary>
	''' Type 6 record; it adds the invoice amount to both the group sum and the file sum and
	''' advances both entry counters, so each exported payment must pass through here exactly once.
	''' </summary>
	Public Function WriteBAILockBoxEntryDetailRecord(ByRef oBatch As Batch, ByRef oPayment As Payment) As String
		Dim sTmp As String
		
		nLines = nLines + 1
		' Reset
		nOverflowLines = 0
		
		' Keep batchsums
		BatchSumAmount = BatchSumAmount + oPayment.MON_InvoiceAmount
		' Keep filesums
		nFileSumAmount = nFileSumAmount + oPayment.MON_InvoiceAmount
		BatchNoRecords = BatchNoRecords + 1
		' Keep track of entrynumbers
		nEntryNumber = nEntryNumber + 1
		nFileEntryNumber = nFileEntryNumber + 1
		
		sTmp = "6"
		sTmp = sTmp & Right("000" & LTrim(Str(iBatchNumber)), 3)
		If oPayment.PayCode = "660" Then
			sTmp = sTmp & PadLeft(CStr(nEntryNumber), 3, "0")
			' The amount is printed as CStr gives it, zero-padded on the left: 12345 becomes
			' "0000012345".
			sTmp = sTmp & PadLeft(CStr(oPayment.MON_InvoiceAmount), 10, "0")
			sTmp = sTmp & PadLeft(oPayment.REF_Bank2, 9, "0")
			sTmp = sTmp & PadLeft(oPayment.REF_Own, 13, "0")
			sTmp = sTmp & PadLeft(oPayment.REF_Bank1, 9, "0")
			sTmp = sTmp & PadLeft(oPayment.ExtraD2, 6, "0")
		Else
			sTmp = sTmp & PadLeft(CStr(nEntryNumber), 3, "0")
			sTmp = sTmp & PadLeft(CStr(oPayment.MON_InvoiceAmount), 10, "0")
            ' The branch number is padded to 8 digits and followed by the digit AddCDV7Digit
            ' returns for it.
            sTmp = sTmp & PadLeft(oPayment.BANK_BranchNo, 8, "0") & AddCDV7Digit(oPayment.BANK_BranchNo)
            sTmp = sTmp & PadLeft(oPayment.ExtraD1, 13, "0")
            ' For 665 the last nine characters of the own reference are used; otherwise the
            ' statement text, or nine zeros when that is empty.
            If CDbl(oPayment.PayCode) = 665 Then
                sTmp = sTmp & PadLeft(Right(oPayment.REF_Own, 9), 9, "0")
            Else
                If Not EmptyString(oPayment.Text_I_Statement) Then
                    sTmp = sTmp & PadLeft(oPayment.Text_I_Statement, 9, "0")
                Else
                    sTmp = sTmp & "000000000"
                End If
            End If
            ' 062-067 Customer available date
            sTmp = sTmp & Mid(oPayment.DATE_Payment, 5, 2) & Mid(oPayment.DATE_Payment, 7, 2) & Mid(oPayment.DATE_Payment, 3, 2)
        End If
		' The payer name closes the record, padded on the right with spaces to 26.
		sTmp = sTmp & PadRight(oPayment.E_Name, 26, " ")
        WriteBAILockBoxEntryDetailRecord = sTmp

    End Function
	''' <summary>
	''' Type 4 overflow record numbered within the current payment by nOverflowLines; bLastOverflow
	''' sets the end flag and bFirst decides whether invoice number and amounts appear.
	''' </summary>
	Public Function WriteBAILockBoxEntryDetailOverflowRecord(ByRef oBatch As Batch, ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef sText As String, ByRef bLastOverflow As Boolean, ByRef bFirst As Boolean) As String
		Dim sTmp As String
		
		' Keep track of entrynumbers
		nOverflowLines = nOverflowLines + 1
		nLines = nLines + 1
		
		sTmp = "4"
		' 005-007 Batch Number
		sTmp = sTmp & Right("000" & LTrim(Str(iBatchNumber)), 3)
		' 008-010 Itemnumber
		' 011-013 SequenceNo
		If oPayment.PayCode = "660" Then
            sTmp = sTmp & PadLeft(CStr(nEntryNumber), 3, "0")
            ' 014 Recordtype
            sTmp = sTmp & "6"
            ' 015-016 Sequence Number (range 01-99)
            sTmp = sTmp & PadLeft(LTrim(Str(nOverflowLines)), 2, "0")
            ' 017 END OF RECORD Code (9=End of DETAILED Record)
            If bLastOverflow Then
                sTmp = sTmp & "9"
            Else
                sTmp = sTmp & "0"
            End If
        Else
            ' 011-013 ItemNumber
            sTmp = sTmp & PadLeft(CStr(nEntryNumber), 3, "0")
            ' 014 Recordtype
            sTmp = sTmp & "6"
            ' 015-016 Sequence Number (range 01-99)
            sTmp = sTmp & PadLeft(LTrim(Str(nOverflowLines)), 2, "0")
            ' 017 END OF RECORD Code (9=End of DETAILED Record)
            If bLastOverflow Then
                sTmp = sTmp & "9"
            Else
                sTmp = sTmp & "0"
            End If
		End If
		' Only an invoice's first line shows its number, transferred amount and discount;
		' continuation lines blank these 36 columns. A zero transferred amount is also left blank.
		If bFirst Then
            sTmp = sTmp & PadRight(oInvoice.InvoiceNo, 16, " ")
            If oInvoice.MON_TransferredAmount = 0 Then
                sTmp = sTmp & New String(" ", 10)
            Else
                ' In the special modes an invoice without a number shows no amounts, only blanks.
                If (sSpecial = "ZALRAVEX" Or sSpecial = "SEACORNEW") And EmptyString(oInvoice.InvoiceNo) Then
                    sTmp = sTmp & New String(" ", 10)
                Else
                    sTmp = sTmp & PadLeft(CStr(oInvoice.MON_TransferredAmount), 10, "0")
                End If
            End If
            If (sSpecial = "ZALRAVEX" Or sSpecial = "SEACORNEW") And EmptyString(oInvoice.InvoiceNo) Then
                sTmp = sTmp & New String(" ", 10)
            Else
                If (sSpecial = "ZALRAVEX" Or sSpecial = "SEACORNEW") And EmptyString(oInvoice.InvoiceNo) Then
                    sTmp = sTmp & New String(" ", 10)
                Else
                    sTmp = sTmp & PadLeft(CStr(oInvoice.MON_DiscountAmount), 10, "0")
                End If
            End If
        Else
            ' Blank amount-fields
            sTmp = sTmp & New String(" ", 16)
            sTmp = sTmp & New String(" ", 10)
            sTmp = sTmp & New String(" ", 10)
        End If
        ' For ZALRAVEX and SEACORNEW the text field is always blank, whatever text the caller
        ' passes.
        If (sSpecial = "ZALRAVEX" Or sSpecial = "SEACORNEW") Then
            sTmp = sTmp & Space(33)
        Else
            ' 025-057 Text
            If oPayment.PayCode = "660" Then
                sTmp = sTmp & Space(33)
            ElseIf CDbl(oPayment.PayCode) > 660 And CDbl(oPayment.PayCode) < 665 Then
                ' For 661 to 665 the text is cut to 33 characters and padded on the right with
                ' spaces; any other paycode leaves the field blank.
                sTmp = sTmp & PadRight(Left(sText, 33), 33, " ")
            ElseIf CDbl(oPayment.PayCode) = 665 Then
                sTmp = sTmp & PadRight(Left(sText, 33), 33, " ")
            Else
                ' 025-057 Reserved
                sTmp = sTmp & Space(33)
            End If
        End If
        
        WriteBAILockBoxEntryDetailOverflowRecord = sTmp

    End Function
	''' <summary>
	''' Type 7 record closing a lockbox group with its entry count and sum; date and lockbox come
	''' from the caller because the module fields may already describe the next group.
	''' </summary>
	Public Function WriteBAILockBoxAddendumRecord(ByRef sDate As String, ByRef sLbxNo As String, ByRef iBatchNo As Short) As String
        Dim sTmp As String
        
        nLines = nLines + 1
        sTmp = "7"
        sTmp = sTmp & Right("000" & LTrim(Str(iBatchNo)), 3)
        sTmp = sTmp & "000"
        sTmp = sTmp & Right("0000000" & sLbxNo, 7)
        '  033-038 Effective entry
        sTmp = sTmp & Right(sDate, 6)
        '  039-041 Number of entries
        sTmp = sTmp & PadLeft(Val(CStr(nEntryNumber)), 3, "0")
        '  042-051 Lockbox total
        sTmp = sTmp & PadLeft(CStr(BatchSumAmount), 10, "0")
        
        sTmp = sTmp & Space(47)
        WriteBAILockBoxAddendumRecord = sTmp
        
    End Function
	''' <summary>
	''' Type 8 record with the file entry count and file sum; clearing both afterwards makes each
	''' trailer cover only the group it closes.
	''' </summary>
	Public Function WriteBAILockBoxFileTrailerRecord(ByRef sDate As String, ByRef sLbxNo As String) As String
		Dim sTmp As String
		
		nLines = nLines + 1
		sTmp = "8"
		sTmp = sTmp & "000"
		sTmp = sTmp & "000"
		' 009-015 Lockboxno / testnumber
		sTmp = sTmp & Right("0000000" & sLbxNo, 7)
		sTmp = sTmp & Right(sDate, 6)
        sTmp = sTmp & PadLeft(Val(CStr(nFileEntryNumber)), 4, "0")
        sTmp = sTmp & PadLeft(CStr(nFileSumAmount), 10, "0")
        sTmp = sTmp & Space(46)
        ' Reset filecounters;
        nFileEntryNumber = 0
        nFileSumAmount = 0
        WriteBAILockBoxFileTrailerRecord = sTmp

    End Function
	''' <summary>
	''' Type 9 record; nLines is incremented first so the count includes this record, e.g. header,
	''' 2, 5, one detail, two overflows, 7, 8 and 9 give "000009".
	''' </summary>
	Public Function WriteBAILockBoxFileControlRecord() As String
		Dim sTmp As String
		
		nLines = nLines + 1
		sTmp = "9"
        sTmp = sTmp & PadLeft(CStr(nLines), 6, "0")
		sTmp = sTmp & Space(73)
        WriteBAILockBoxFileControlRecord = sTmp

    End Function
	''' <summary>
	''' Looks through every account of every client in the payment's profile for the lockbox number
	''' stored as ContractNo, returning "0000000" when none is found.
	''' </summary>
	Private Function FindFakeLockboxNo(ByRef oPayment As Payment) As String
		Dim oFilesetup As FileSetup
		Dim oClient As Client
		Dim oaccount As Account
		Dim sLockboxNo As String
		Dim bFound As Boolean
		
		sLockboxNo = ""
		bFound = False
		
		For Each oFilesetup In oPayment.VB_Profile.FileSetups
			For Each oClient In oFilesetup.Clients
				' An account matches when it equals the payment account with the fixed digits
				' removed, trimmed and leading zeros stripped, or when its ConvertedAccount equals
				' the payment account; a match with an empty ContractNo is passed over and the
				' search goes on.
				For Each oaccount In oClient.Accounts
					' Find any substition
                    If oaccount.Account = Trim(RemoveLeadingCharacters(Replace(oPayment.I_Account, "561001100", "", , , CompareMethod.Text), "0")) Then
                        sLockboxNo = oaccount.ContractNo
                        If Len(sLockboxNo) > 0 Then
                            bFound = True
                            Exit For
                        End If
                    ElseIf Not EmptyString(oaccount.ConvertedAccount) And Trim(oaccount.ConvertedAccount) = oPayment.I_Account Then
                        sLockboxNo = oaccount.ContractNo
                        If Len(sLockboxNo) > 0 Then
                            bFound = True
                            Exit For
                        End If
                    End If
                    If bFound Then Exit For
				Next oaccount
				If bFound Then Exit For
			Next oClient
			If bFound Then Exit For
		Next oFilesetup
		
		If Not bFound Then
			' Hardcoded default when no substitution has been entered
			sLockboxNo = "0000000"
		End If
		FindFakeLockboxNo = sLockboxNo
		
	End Function
	''' <summary>
	''' Maps paycode to file type: 661 to 664 belong to BAILockBoxACH, 665 to BAILockBoxMT940 and
	''' 660 to BAILockBox; every other combination returns False. CDbl raises on a non-numeric
	''' PayCode, which the main function's Catch wraps.
	''' </summary>
	Private Function CorrectBAIOutFormat(ByRef oPayment As Payment, ByRef iFiletype As BabelFiles.FileType) As Boolean
		With oPayment
			CorrectBAIOutFormat = False
			If CDbl(.PayCode) > 660 And CDbl(.PayCode) < 665 And iFiletype = BabelFiles.FileType.BAILockBoxACH Then
				CorrectBAIOutFormat = True
			ElseIf CDbl(.PayCode) = 665 And iFiletype = BabelFiles.FileType.BAILockBoxMT940 Then
				CorrectBAIOutFormat = True
			ElseIf CDbl(.PayCode) = 660 And iFiletype = BabelFiles.FileType.BAILockBox Then
				CorrectBAIOutFormat = True
			End If
		End With
	End Function
End Module
