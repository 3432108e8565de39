' Each reader in this part of Batch turns the import file into Payment objects in oPayments. The
' current line is held in sImportLineBuffer. Payment.Import takes that line, reads the lines
' belonging to its payment from oFile, and returns the next line it did not use. The reader then
' decides what to do with that line. A loop ends on a trailer record, on "ERROR", or at end of
' stream with an empty buffer. AddInvoiceAmountOnBatch then runs, and the leftover line goes back
' to the caller. Option Compare Text makes every Select Case code match regardless of case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports valdeNia.BabelFiles

Partial Public Class Batch

#Region "Private variable declarations"
	' XNET 13.06.2012
	' Bruker ikke Files lengre ??? - BrukerListOfFiles
	' XNET 13.06.2012
	' XNET 3.09.2012; 15.01.2013
	' XNET 11.05.2015
#End Region
	
	Private Function ReadRTVFile2() As String


		'Read the RTV from BBS


		' Type of RTV File ?
		' ------------------
		' ******************


		Dim FirstRecord As Boolean
		Dim RecordSelected As Boolean
		Dim SaveLine As Boolean
		Dim sDate As String
		Dim sYear As String

		Dim oPayment As Payment

		sFormatType = "RTV2" ' Default format (BBS calls it RTV II)

		FirstRecord = False

		Do While True

			' The record type is columns 18 to 23. "0000  " and 000008 to 000011 each start a
			' payment. "0002  " and "0008  " are skipped by reading past them. "0003  " ends the
			' batch. Anything else raises error 27004.
			Select Case Mid(sImportLineBuffer, 18, 6)
				Case "0000  ", "000008", "000009", "000010", "000011"
					' The "0000  " record carries only month and day, in columns 8 to 11, so the
					' year comes from the clock. A run in January takes last year: run in January
					' 2024 on a record with "1228" and you get "20231228".
					If Mid(sImportLineBuffer, 18, 6) = "0000  " Then
						If Trim(Str(CDbl(VB6.Format(Now, "MM")))) = "1" Then
							sYear = Trim(Str(Val(VB6.Format(Now, "YYYY")) - 1))
							sDate = sYear & Mid(sImportLineBuffer, 8, 2) & Mid(sImportLineBuffer, 10, 2)
						Else
							sYear = VB6.Format(Now, "YYYY")
							sDate = sYear & Mid(sImportLineBuffer, 8, 2) & Mid(sImportLineBuffer, 10, 2)
						End If
					Else
						' The other start records hold a yymmdd date in columns 22 to 27, and "20"
						' is put in front of it. For example, "240315" becomes "20240315".
						sDate = "20" & Mid(sImportLineBuffer, 22, 2) & Mid(sImportLineBuffer, 24, 2) & Mid(sImportLineBuffer, 26, 2)
					End If
					RecordSelected = True
					SaveLine = False
				Case "0002  ", "0008  "
					' FirstRecord is True only right after Payment.Import. Reading past a line
					' resets it, so just one 0002/0008 line may follow a payment. A second one in
					' a row raises 27004.
					If FirstRecord Then
						SaveLine = True
						RecordSelected = False
					Else
						Err.Raise(27004, "ReadRTVFile2", "Uventet record i fil." & vbCrLf & "Linje lest:     " & sImportLineBuffer & vbCrLf & vbCrLf & "Pelnovik avbrytes!")
					End If
				Case "0003  "
					Exit Do
				Case Else
					Err.Raise(27004, "ReadRTVFile2", "Uventet record i fil." & vbCrLf & "Linje lest:     " & sImportLineBuffer & vbCrLf & vbCrLf & "Pelnovik avbrytes!")
			End Select

			If sImportLineBuffer = "ERROR" Then
				Exit Do
			End If

			If SaveLine Then
				' Read a record and save last record
				sImportLineBuffer = ReadGenericRecord(oFile, False)
				FirstRecord = False
			End If

			' At end of stream, a line still in the buffer is classified on the next pass. Only an
			' empty or "ERROR" buffer stops the loop here.
			If oFile.AtEndOfStream Then
				If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then ' Important so that oPayments.Count <> 1 !
					Exit Do
				End If
			End If

			' The new payment gets the batch's file, profile, format and status. Import consumes
			' its lines, and the line it returns is classified on the next pass.
			If RecordSelected Then
				oPayment = oPayments.Add("")
				oPayment.objFile = oFile
				oPayment.VB_Profile = oProfile
				oPayment.ImportFormat = iImportFormat
				oPayment.StatusCode = sStatusCode
				sImportLineBuffer = oPayment.Import(sImportLineBuffer)
				FirstRecord = True
				SaveLine = False
			End If

		Loop

		' Returns the line that ended the loop, normally the trailer, so the caller goes on from
		' it.
		ReadRTVFile2 = sImportLineBuffer

		AddInvoiceAmountOnBatch()

	End Function

	' Anvender dette nå for BBS Statat og for BBS Kartlegg
	Private Function ReadRTVFileAltInn() As String


        Dim FirstRecord As Boolean
		Dim RecordSelected As Boolean
        Dim SaveLine As Boolean
        Dim bFetchNext As Boolean
		Dim oPayment As Payment

		sFormatType = "RTVAltInn"

		FirstRecord = False

		Do While True

			' Records are keyed on their first character. E starts a payment, D may follow a
			' payment only, A is skipped anywhere, and T ends the batch.
			Select Case Mid(sImportLineBuffer, 1, 1)
				Case "E"
					RecordSelected = True
					SaveLine = False
				Case "D"
					If FirstRecord Then
						SaveLine = True
						RecordSelected = False
					Else
						Err.Raise(27004, "ReadRTVFileAltInn", "Uventet record i fil." & vbCrLf & "Linje lest:     " & sImportLineBuffer & vbCrLf & vbCrLf & "Pelnovik avbrytes!")
					End If
                ' An A line is skipped without the FirstRecord check. Because the skip resets
                ' FirstRecord, a D coming right after an A raises 27004.
                Case "A" ' 15.09.2021
                    SaveLine = True
                    RecordSelected = False
				Case "T"
					Exit Do
				Case Else
					Err.Raise(27004, "ReadRTVFile2", "Uventet record i fil." & vbCrLf & "Linje lest:     " & sImportLineBuffer & vbCrLf & vbCrLf & "Pelnovik avbrytes!")
			End Select

			If sImportLineBuffer = "ERROR" Then
				Exit Do
			End If

			If SaveLine Then
				' Read a record and save last record
				sImportLineBuffer = ReadGenericRecord(oFile, False)
				FirstRecord = False
			End If

			If oFile.AtEndOfStream Then
				If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then ' Important so that oPayments.Count <> 1 !
					Exit Do
				End If
			End If

			If RecordSelected Then
				oPayment = oPayments.Add("")
				oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
				oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
				FirstRecord = True
				SaveLine = False
			End If

		Loop

		ReadRTVFileAltInn = sImportLineBuffer

        bFetchNext = AddInvoiceAmountOnBatch()


    End Function
	Private Function ReadSeaTruck() As String

		Dim FirstRecord As Boolean
		Dim oPayment As Payment

		sFormatType = "SeaTruck"

		FirstRecord = False

		' There is no record-type check, so every line Import hands back begins a new payment.
		Do While True

			oPayment = oPayments.Add("")
			oPayment.objFile = oFile
			oPayment.VB_Profile = oProfile

			' The account is the 23rd comma field, with quotes as the text qualifier, after
			' hyphens and dots are removed. For example, "1234.56-78901" becomes "12345678901". It
			' is set before Import runs.
			oPayment.I_Account = Trim(Replace(Replace(xDelim(sImportLineBuffer, ",", 23, """", "", ""), "-", ""), ".", ""))

			oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
			FirstRecord = True
            ' The result is assigned on every pass, so the function returns the last buffer seen.
            ReadSeaTruck = sImportLineBuffer
            If sImportLineBuffer = "ERROR" Then 'Major error. Exit immediately
                Exit Do
            End If

            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then ' Important so that oPayments.Count <> 1 !
                    Exit Do
                End If
            End If

        Loop

        AddInvoiceAmountOnBatch()

    End Function

	Private Function ReadMiderelUnitel() As String
        'Read MiderelUnitel from Uganda. CSV file.
        Dim FirstRecord As Boolean

        Dim oPayment As Payment
        sFormatType = "MiderelUnitel"

        FirstRecord = False

        Do While True
            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile

            ' The account is the 36th and 37th comma fields joined together, each trimmed.
            oPayment.I_Account = Trim(xDelim(sImportLineBuffer, ",", 36, """", "", "")) & Trim(xDelim(sImportLineBuffer, ",", 37, """", "", ""))

            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            FirstRecord = True
            ReadMiderelUnitel = sImportLineBuffer
            If sImportLineBuffer = "ERROR" Then 'Major error. Exit immediately
                Exit Do
            End If

            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then ' Important so that oPayments.Count <> 1 !
                    Exit Do
                End If
            End If

        Loop

        AddInvoiceAmountOnBatch()

    End Function
	Private Function ReadShipNet() As String
        'Read ShipNet (Norway)
		Dim FirstRecord As Boolean
		Dim oPayment As Payment

		sFormatType = "ShipNet"

		FirstRecord = False

		Do While True

			' These batch-level fields come from semicolon fields 2, 3 and 6 of each payment's
			' first line. Each pass overwrites them, so the batch keeps the values from the last
			' payment.
			sI_EnterpriseNo = Trim(xDelim(sImportLineBuffer, ";", 2, "", "", ""))
			sI_Branch = Trim(xDelim(sImportLineBuffer, ";", 3, "", "", ""))
			sREF_Own = Trim(xDelim(sImportLineBuffer, ";", 6, "", "", ""))

			oPayment = oPayments.Add("")
			oPayment.objFile = oFile
			oPayment.VB_Profile = oProfile

			oPayment.ImportFormat = iImportFormat
			sImportLineBuffer = oPayment.Import(sImportLineBuffer)
			FirstRecord = True
			ReadShipNet = sImportLineBuffer
			If sImportLineBuffer = "ERROR" Then 'Major error. Exit immediately
				Exit Do
			End If

			If oFile.AtEndOfStream Then
				If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then ' Important so that oPayments.Count <> 1 !
					Exit Do
				End If
			End If

		Loop

		AddInvoiceAmountOnBatch()

	End Function


    Private Function ReadCitiDirectUSFlatFile() As String
        Dim sType As String 'Type of item
        ' XNET 17.01.2013
        'Read CITIDirect, flat file from USA
        Dim FirstRecord As Boolean
        Dim oPayment As Payment

        sFormatType = "CitiDirect US Flat File"

        FirstRecord = False

        Do While True

            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat

            sType = ""
            ' Field 3 of the '#'-delimited line picks the payment method.
            Select Case xDelim(sImportLineBuffer, "#", 3, "", "", "")
                Case "ACH"
                    sType = "ACH Credit"
                    oPayment.PaymentMethod = BabelFiles.PaymentMethod.ACH_Credit

                Case "ACHI"
                    sType = "ACH Debit"
                    oPayment.PaymentMethod = BabelFiles.PaymentMethod.ACH_Debit

                Case "BKT"
                    sType = "Book Transfer"
                    oPayment.PaymentMethod = BabelFiles.PaymentMethod.Book_Transfer

                Case "DDCWI"
                    sType = "Drawdown Chargewire"
                    oPayment.PaymentMethod = BabelFiles.PaymentMethod.Drawdown_Chargewire

                Case "FT"
                    sType = "Funds Transfer"
                    oPayment.PaymentMethod = BabelFiles.PaymentMethod.Funds_Transfer

            End Select
            ' An unmatched code with an empty field 23 is taken as a preformatted book/funds
            ' transfer. Otherwise it is labelled "Unknown".
            If sType = "" Then
                If Len(xDelim(sImportLineBuffer, "#", 23, "", "", "")) = 0 Then
                    sType = "PreFormat Book and Funds"
                    oPayment.PaymentMethod = BabelFiles.PaymentMethod.Book_and_Funds_Transfer_PreFormat
                Else
                    sType = "Unknown"
                End If
            End If

            ' Every method except the preformatted one, including "Unknown", is reported through
            ' BabelImportError with code 10037-022 and the type label.
            If oPayment.PaymentMethod <> BabelFiles.PaymentMethod.Book_and_Funds_Transfer_PreFormat Then
                BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10037-022", sType, "", "", 0)
            End If

            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            ' This loop stops as soon as the stream is exhausted after an Import. Otherwise the
            ' line Import returned is replaced by a freshly read record, so each payment starts
            ' from a new line.
            If oFile.AtEndOfStream = True Then
                Exit Do
            End If
            sImportLineBuffer = ReadCitiDirectUSFlatFileRecord(oFile)
        Loop

        AddInvoiceAmountOnBatch()
        ' Unlike the other readers, the result is assigned after the invoice amounts are added.
        ReadCitiDirectUSFlatFile = sImportLineBuffer
        Exit Function

    End Function


End Class
