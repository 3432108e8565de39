' Reads several kinds of incoming payment file into this BabelFile. Each reader moves oFile past
' any header and stores file-level values such as account, sender ident and dates in shared fields
' or oCargo. It then keeps adding Batch objects, giving each the file, profile, import format and
' status code. Batch.Import reads records and returns the line it stopped on, which
' sImportLineBuffer passes to the next batch. Option Compare Text makes literal tests such as
' "OrderNo", "VOL1" and ":20:" case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Imports valdeNia.BabelFiles

Partial Public Class BabelFile

	' Noen globale variable


	Private Function ReadOBSADEX_ExcelUtbetaling() As String

		' The first record is read before the loop so that the marker test and the first
		' Batch.Import both see it.
		sImportLineBuffer = ReadExcelRecord(oFile)
		' Builds today's date from the year, month and day parts of Now, so it has no time part.
		dDATE_Production = DateSerial(VB6.Format(Now, "YYYY"), VB6.Format(Now, "MM"), VB6.Format(Now, "DD"))

		' Sjekk om format #BBMANUELL# skal inn! En del av ordningen for å feile filer med feil
		If UCase(Trim(xDelim(sImportLineBuffer, vbTab, 6))) = "#BBMANUELL#" Then
			' A marker in the sixth tab-separated column of the first record changes the import
			' format for every batch created below.
			iImportFormat = BabelFiles.FileType.SybeVel_Registrert
		End If

		Do While True

			Dim bMatch As Boolean = False

			bFileFromBank = True
			sStatusCode = "02"

			' Velger å legge alle transer.fra samme kreditt på samme Batch;
			Dim oBatch As Batch = oBatches.Add("")
			oBatch.objFile = oFile
			oBatch.VB_Profile = oProfile
			oBatch.ImportFormat = iImportFormat
			oBatch.StatusCode = sStatusCode
			sImportLineBuffer = oBatch.Import(sImportLineBuffer)

			' Once the stream is exhausted, the line Import returned is not passed to another
			' batch.
			If oFile.AtEndOfStream = True Then
				Exit Do
			End If
			If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
				Exit Do
			End If
			' next line!
			sImportLineBuffer = ReadExcelRecord(oFile)

		Loop

		Dim bReturnValue As Boolean
		' Both totals are computed for their side effects; the function returns the last buffer,
		' which may be "", "ERROR" or the last record read.
		bReturnValue = AddInvoiceAmountOnBabelFile()

		bReturnValue = AddTransferredAmountOnBabelFile()

		Return sImportLineBuffer
	End Function

	Private Function ReadPayEx_CSV() As Boolean
		Dim oBatch As Batch
		Dim bOK As Boolean
		Dim iCount As Short
		Dim bIsFilFromPayEx As Boolean = False

		'Testing if header seems to be payex CSV
		For iCount = 0 To 100
			' Searches at most 101 records for a header whose first semicolon field is "OrderNo".
			' If none is found, no batch is created, but invoice totals are still added.
			sImportLineBuffer = ReadGenericRecord(oFile) ' OrderNo,Amount,Currency,Ref,Payee,Status,Ref_3,Ref_4,Ref_5,Paid_Date,Batch_Date,Batch_No,Receipt_No,Method,Payout_Ref,Service,Account
			If xDelim(sImportLineBuffer, ";", 1) = "OrderNo" Then
				' Payex File, skip records with batchnumber 12958498
				Do While Not oFile.AtEndOfStream
					sImportLineBuffer = ReadGenericRecord(oFile)
					' Skips records whose twelfth field is 12958498. The first record with another
					' value stays in the buffer as the first input to Batch.Import. If every
					' record is skipped, the file is not imported.
					If xDelim(sImportLineBuffer, ";", 12) <> "12958498" Then
						bIsFilFromPayEx = True
						Exit Do
					End If
				Loop
				Exit For
			End If
		Next iCount

		If bIsFilFromPayEx Then
			Do
				bFileFromBank = True
				sStatusCode = "02"

				bOK = False
				oBatch = oBatches.Add()
				oBatch.objFile = oFile
				oBatch.VB_Profile = oProfile
				oBatch.ImportFormat = iImportFormat
				oBatch.StatusCode = sStatusCode
				sImportLineBuffer = oBatch.Import(sImportLineBuffer)
				' There is no end-of-stream test here, so the loop ends only when Import returns
				' "ERROR" or an empty line.
				If sImportLineBuffer = "ERROR" Or Len(sImportLineBuffer) = 0 Then
					Exit Do
				End If
			Loop
		End If

		'Get invoiceamount from the file
		AddInvoiceAmountOnBabelFile()
	End Function

	Private Function ReadPayPal_EvriTor() As Boolean
		Dim oBatch As Batch
		Dim bOK As Boolean
		Dim iCount As Short
		Dim bIsFileFromPayPal As Boolean

		' 04.08.2023 - jumper over linje 1 til 2
		sImportLineBuffer = ReadGenericRecord(oFile)
		' The first record is discarded; the second stays in the buffer and is the first line
		' given to Batch.Import.
		sImportLineBuffer = ReadGenericRecord(oFile)

		Do
			bFileFromBank = True
			sStatusCode = "02"

			bOK = False
			oBatch = oBatches.Add()
			oBatch.objFile = oFile
			oBatch.VB_Profile = oProfile
			oBatch.ImportFormat = iImportFormat
			oBatch.StatusCode = sStatusCode
			sImportLineBuffer = oBatch.Import(sImportLineBuffer)
			If sImportLineBuffer = "ERROR" Or Len(sImportLineBuffer) = 0 Then
				Exit Do
			End If
		Loop

		'Get invoiceamount from the file
		AddInvoiceAmountOnBabelFile()
	End Function

	Private Function ReadDnBNOR_US_Cynerio() As Boolean
		Dim oBatch As Batch
		Dim bOK As Boolean
		Dim bGL As Boolean = False

		'04.10.2012 - Added Do while
		Do While Not oFile.AtEndOfStream

			sImportLineBuffer = ReadDnBNOR_US_PentaRecord(oFile)

			' A header record must be exactly 85 characters long. Any other length is reported
			' with error 10010-005.
			If Len(sImportLineBuffer) = 85 Then
				'First GL
				sStatusCode = "00"

				' Fixed positions: account in 1-34, sender in 70-79, and a YYMMDD date in 80-85.
				' For example, "230415" becomes 15 April 2023.
				oCargo.I_Account = Trim(Mid(sImportLineBuffer, 1, 34))
				sIDENT_Sender = Trim(Mid(sImportLineBuffer, 70, 10))

				Dim sDate As String = Mid(sImportLineBuffer, 80, 6)
				dDATE_Production = DateSerial(CInt("20" & Left(sDate, 2)), CInt(Mid(sDate, 3, 2)), CInt(Right(sDate, 2)))

				' Reads past the header so that Batch.Import starts on the first transaction.
				sImportLineBuffer = ReadDnBNOR_US_PentaRecord(oFile)
				bGL = True
			Else
				BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-005")
			End If

			'If not EOF then we should expect to find a TX (Transaction;
			If bGL Then
				oBatch = oBatches.Add("")
				oBatch.objFile = oFile
				oBatch.VB_Profile = oProfile
				oBatch.ImportFormat = iImportFormat
				oBatch.StatusCode = sStatusCode
				sImportLineBuffer = oBatch.Import(sImportLineBuffer)
				bOK = True
			End If
		Loop
	End Function

	Private Function Read_MelveNix_UK_Sage() As String

		Dim oBatch As Batch
		Dim bOK As Boolean
		Dim oImportedLine As ImportedLine

		Dim bReturnValue As Boolean
		Dim sResponse As String
		Dim sDay, sMonth, sYear As String

		Do While True
			' The default answer uses unpadded parts of today's date, for example "5.3.2024".
			sResponse = InputBox("Please enter paymentdate (dd.mm.yyyy)", "Paymentdate", Trim(Str(Day(Now))) & "." & Trim(Str(Month(Now))) & "." & Trim(Str(Year(Now))))
			If sResponse = "" Then
				bReturnValue = False
				Exit Do
			Else
				' Exactly two dots are required, found by comparing the length before and after
				' removing them.
				If Len(sResponse) - Len(Replace(sResponse, ".", "")) = 2 Then
					bReturnValue = True
					sDay = Left(sResponse, InStr(sResponse, ".") - 1)
					If Len(sDay) = 1 Then
						sDay = "0" & sDay
					End If
					' Takes two characters after the first dot. For "5.3.2024" this gives "3.", so
					' the dot is dropped and the month becomes "03". The year is the last four
					' characters, which gives DATE_Payment "20240305".
					sMonth = Mid(sResponse, InStr(sResponse, ".") + 1, 2)
					If Right(sMonth, 1) = "." Then
						sMonth = "0" & Left(sMonth, 1)
					End If
					sYear = Right(sResponse, 4)
					If Val(sYear) < 2001 Or Val(sYear) > 2099 Then
						MsgBox("Error in Year - Please try again!")
						bReturnValue = False
					End If
					If Val(sMonth) < 1 Or Val(sMonth) > 12 Then
						MsgBox("Error in Month - Please try again!")
						bReturnValue = False
					End If
					If Val(sDay) < 1 Or Val(sDay) > 31 Then
						MsgBox("Error in Day - Please try again!")
						bReturnValue = False
					End If
					If Val(sMonth) = 4 Or Val(sMonth) = 6 Or Val(sMonth) = 9 Or Val(sMonth) = 11 Then
						If Val(sDay) > 30 Then
							MsgBox("Invalid date - Please try again!")
							bReturnValue = False
						End If
					End If
					' February accepts up to 29 days in any year.
					If Val(sMonth) = 2 Then
						If Val(sDay) > 29 Then
							MsgBox("Error in Day - Please try again!")
							bReturnValue = False
						End If
					End If
				Else
					MsgBox("Error in dateformat!" & vbCrLf & "Please enter in format dd.mm.yyyy" & vbCrLf & "Remember point (.) as separator!")
					bReturnValue = False
				End If
				' The prompt repeats until a date passes every check or the answer is empty, which
				' a cancelled InputBox returns.
				If bReturnValue = True Then
					Exit Do
				End If
			End If
		Loop
		If sResponse = "" Then
			bReturnValue = False

		Else
			oCargo.DATE_Payment = sYear & sMonth & sDay

		End If

		'find the actual VOL1
		sImportLineBuffer = ReadGenericRecord(oFile)
		' If the first record is not VOL1, one more is read. Three more records are then read
		' before the body.
		If Left(sImportLineBuffer, 4) = "VOL1" Then
		Else
			sImportLineBuffer = ReadGenericRecord(oFile)
		End If
		sImportLineBuffer = ReadGenericRecord(oFile)
		sImportLineBuffer = ReadGenericRecord(oFile)
		sImportLineBuffer = ReadGenericRecord(oFile)

		' Post whole file in one large ImportedLines
		oImportedLine = oCargo.ImportedLines.Add
		' The rest of the file goes into one ImportedLine with CR and LF removed, so records exist
		' only as a continuous run of characters.
		oImportedLine.Text = oFile.ReadAll
		oImportedLine.Text = Replace(Replace(oImportedLine.Text, vbLf, ""), vbCr, "")

		' post 100 bytes in sImportLineBuffer 
		sImportLineBuffer = Left(oCargo.ImportedLines(1).Text, 100)
		oCargo.ImportedLines(1).Text = Mid(oCargo.ImportedLines(1).Text, 101)

		' Batches are imported only if a valid date was entered. The loop stops only when Import
		' returns "EOF".
		If bReturnValue = True Then
			Do
				bOK = False
				bFileFromBank = False
				sStatusCode = "00"
				oBatch = oBatches.Add("")
				oBatch.objFile = oFile
				oBatch.VB_Profile = oProfile
				oBatch.ImportFormat = iImportFormat
				oBatch.StatusCode = sStatusCode
				sImportLineBuffer = oBatch.Import(sImportLineBuffer)
				bOK = False
				If sImportLineBuffer = "EOF" Then
					Exit Do
				End If
			Loop
			bReturnValue = AddInvoiceAmountOnBabelFile()
		End If
		' Returns "EOF" after a full import, or the first body record if no date was given.
		Return sImportLineBuffer
	End Function

	Private Function ReadMT101() As Boolean

		Dim oBatch As Batch
		Dim oPayment As Payment
		Dim bOK As Boolean = False
		Dim bFirstTime As Boolean = False
		Dim bIsGL As Boolean
		Dim iLines As Integer = 0
		Dim bReturnValue As Boolean

		sImportLineBuffer = ""
		sImportLineBuffer = ReadGenericRecord(oFile)
		' optional
		If Left(sImportLineBuffer, 1) = "{" Then
			sImportLineBuffer = ReadGenericRecord(oFile)
		End If
		If Left(sImportLineBuffer, 4) <> ":20:" Then
			BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10011")
		End If

		' Loop to import headerinfo;
		Do While Not oFile.AtEndOfStream
			iLines = iLines + 1
			' iLines is shared by both header scans, so together they may read 50 lines before
			' error 10011 is raised.
			If iLines > 50 Then
				BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10011")
			End If
			sImportLineBuffer = ReadGenericRecord(oFile)
			If Left(sImportLineBuffer, 5) = ":50H:" Then
				Exit Do
			End If
		Loop
		' The account follows the :50H: tag; slashes are removed and then CheckForValidCharacters
		' filters it. The next line is stored as the sender ident.
		oCargo.I_Account = Replace(Trim(Mid(sImportLineBuffer, 6)), "/", "")
		oCargo.I_Account = bb_utils.CheckForValidCharacters(oCargo.I_Account, False, True, False, True, "", False, "", False)
		sImportLineBuffer = ReadGenericRecord(oFile)
		sIDENT_Sender = sImportLineBuffer
		' Loop to import startdate, ref. Next must be :52A: in MT101
		Do While Not oFile.AtEndOfStream
			iLines = iLines + 1
			If iLines > 50 Then
				BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10011")
			End If
			sImportLineBuffer = ReadGenericRecord(oFile)
			If Left(sImportLineBuffer, 5) = ":52A:" Then
				Exit Do
			End If
		Loop
		oCargo.BANK_I_SWIFTCode = Trim(Mid(sImportLineBuffer, 6))
		sImportLineBuffer = ReadGenericRecord(oFile)
		' The line after :52A: is taken as YYMMDD from character 5. For example, ":30:240305"
		' becomes "20240305".
		oCargo.DATE_Payment = "20" & Mid(sImportLineBuffer, 5, 6)
		sImportLineBuffer = ReadGenericRecord(oFile)

		Do
			bFileFromBank = False
			sStatusCode = "00"
			' sjekke eller preppe for om linjen er :20: eller :21:
			Select Case Left(sImportLineBuffer, 4)
				Case ":20:"
					bIsGL = True
					bOK = False
				Case ":21R", ":21:"
					bIsGL = False
					bOK = True
				Case Else
					BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-029") 'Error in Transaction id no. on MT101. Currently read:
			End Select
			If bIsGL Then
				' read next line
				sImportLineBuffer = ReadGenericRecord(oFile)
			End If
			If bOK Then
				oBatch = oBatches.Add()
				oBatch.objFile = oFile
				oBatch.VB_Profile = oProfile
				oBatch.ImportFormat = iImportFormat
				oBatch.StatusCode = sStatusCode
				sImportLineBuffer = oBatch.Import(sImportLineBuffer)
				bFirstTime = True
			End If
			' The loop stops at end of stream, on an empty line, or on "ERROR" from Import.
			If oFile.AtEndOfStream Or Len(sImportLineBuffer) = 0 Then
				Exit Do
			End If
			If sImportLineBuffer = "ERROR" Then
				Exit Do
			End If
		Loop While True

		'Get invoiceamount from the file
		bReturnValue = AddInvoiceAmountOnBabelFile()
	End Function
End Class
