Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class Payment

	' One string-variable for every metadata-field
	' START WITH THE MANDATORY
	' NB - NOT all metadata-fields are implemented - but the most important ones are included. See class Invoice.
	' 01.10.2013 - added next - to avoid line overflow if error in mapping
	Private Function ReadVB_InternalFile() As String
		Dim oInvoice As Invoice
		Dim bFirstTime As Boolean
		Dim bNewInvoice As Boolean
		Dim bNewPayment As Boolean
		Dim bMatchOK As Boolean
		Dim bErrorEncountered As Boolean
		bFirstTime = False
		' The loop body handles one record per call. The first pass builds the payment and sets
		' bFirstTime, and the second pass leaves through the Else branch.
		Do While True
			bNewInvoice = False
			bNewPayment = False

			If Not bFirstTime Then

				' FIND PayType, Paycode
				If VB.Len(VB.Trim((xDelim(sImportLineBuffer, ";", 7, "", "", "")))) = 0 Then
					sPayType = "M"
					sPayCode = "203" ' ZenmeTro annen egenbetaling
				Else
					sPayType = "D"
					If VB.Len(VB.Trim((xDelim(sImportLineBuffer, ";", 11, "", "", "")))) = 0 Then
						sPayCode = "301" ' ZenmeTro annen egenbetaling - kontonummer
					Else
						sPayCode = "150" ' ZenmeTro annen egenbetaling - giro
					End If
				End If

				' Identify formatype, used later in vbLog
				sFormatType = "VB_Internal"
				sMON_TransferCurrency = "NOK"
				sMON_InvoiceCurrency = "NOK"
				sMON_AccountCurrency = "NOK"
				nMON_AccountExchRate = 100
				nMON_LocalExchRate = 100


				' Spaces and dots are removed before the numeric test, so "1234.56.78903" becomes
				' "12345678903".
				sE_Account = VB.Replace(VB.Replace(xDelim(sImportLineBuffer, ";", 6, "", "", ""), " ", ""), ".", "")
				bMatchOK = False
				If IsNumeric(sE_Account) Then
					If VB.Len(sE_Account) = 10 Then
						' A 10-digit account is tried with a leading zero to reach 11 digits, so
						' "1234567890" is checked and kept as "01234567890". If that check fails,
						' the account is rejected and is not retried unpadded.
						If CheckAccountNoNOR("0" & sE_Account) Then
							sE_Account = "0" & sE_Account
							bMatchOK = True
						Else
							bMatchOK = False
						End If
					Else
						bMatchOK = CheckAccountNoNOR(sE_Account)
					End If
				End If

				sE_Name = xDelim(sImportLineBuffer, ";", 1, "", "", "")

				'19.12.2018 - Faen, nå kom det IBAN imellom.
				If Not bMatchOK Or VB.Len(sE_Account) <> 11 Then
					MsgBox("Feil i mottakers kontonummer!" & vbCrLf & "Navn:      " & sE_Name & vbCrLf & "Kontonr.:   " & sE_Account & vbCrLf & vbCrLf & "Pelnovik avbrytes!", MsgBoxStyle.OkOnly, "Feil kontonummer")
					bErrorEncountered = True
				End If

				' Address fields are read only for type "D". For "M" payments they keep whatever
				' values they already held.
				If sPayType = "D" And (Not bErrorEncountered) Then
					sE_Adr1 = xDelim(sImportLineBuffer, ";", 2, "", "", "")
					sE_Adr2 = xDelim(sImportLineBuffer, ";", 3, "", "", "")
					sE_Zip = xDelim(sImportLineBuffer, ";", 4, "", "", "")
					sE_City = xDelim(sImportLineBuffer, ";", 5, "", "", "")
				End If

				' On a bad account the rest of the file is skipped and "ERROR" is returned. No
				' invoice is created for this record.
				If bErrorEncountered Then
					Do While Not oFile.AtEndOfStream
						oFile.SkipLine()
					Loop
					sImportLineBuffer = "ERROR"
					Exit Do
				End If

				bNewPayment = True
				bNewInvoice = True
			Else
				' First time i Payment function
				Exit Do
			End If

			If bNewPayment Then
				' Check if we shall find profile for in and out
				If bProfileInUse Then
					' The returned ID picks the output file for this payment. The lookup is
					' skipped when no profile is in use.
					iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
				End If
			End If

			If bNewInvoice Then
				' New 06.02.2008 because we create an invoice within a payment
				oInvoice = oInvoices.Add("")
				oInvoice.objFile = oFile
				oInvoice.VB_Profile = oProfile
				oInvoice.ImportFormat = iImportFormat
				' The amount must be read from the buffer before the next line is read into it.
				nMON_InvoiceAmount = ConvertToAmount(VB.Trim$(xDelim(sImportLineBuffer, ";", 27, "", "", "")), ",", ".", True, False)
				oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount

				' The next record goes into the buffer, so the caller gets the line after this
				' payment as the return value.
				sImportLineBuffer = ReadExcelRecord(oFile)
				bFirstTime = True
			End If
			' Have we read all records in file ??
			If oFile.AtEndOfStream = True Then
				If sImportLineBuffer = "" Then
					Exit Do
				End If
			End If
			' ----------------

		Loop

		' set return value;
		ReadVB_InternalFile = sImportLineBuffer
	End Function
    Private Function ReadVelveraFile() As String
        Dim oInvoice As Invoice
        Dim bFirstTime As Boolean
        Dim bNewPayment As Boolean
        Dim bNewInvoice As Boolean
        Dim bTypeChanged As Boolean
        Dim sFirmGroup As String
        Dim sDate As String


        bTypeChanged = False

        bFirstTime = False
        ' As in the internal format, one record becomes one payment with one invoice, and the
        ' second pass exits.
        Do While True
            bNewInvoice = False
            bNewPayment = False
            If Not bFirstTime Then

                ' Find Transactiontype
                Select Case UCase(VB.Trim(xDelim(sImportLineBuffer, ";", 4, """", oCargo.FilenameIn, "PaymentSpec")))

                    Case "INNLAND", "DOMESTIC"

                        ' Regular payment
                        sPayType = "D"
                        ' An empty account part 2 gives "160". Otherwise an empty KID gives "150"
                        ' and a filled one gives "301".
                        If VB.Len(VB.Trim((xDelim(sImportLineBuffer, ";", 8, """", oCargo.FilenameIn, "Creditaccount 2. Part")))) = 0 Then
                            sPayCode = "160" ' ZenmeTro Nor annen egenbetaling kontonummer - B.nr
                        Else
                            If VB.Len(VB.Trim(xDelim(sImportLineBuffer, ";", 17, """", oCargo.FilenameIn, "KID"))) = 0 Then
                                sPayCode = "150" ' ZenmeTro Nor annen egenbetaling - giro
                            Else
                                sPayCode = "301" ' ZenmeTro Nor annen egenbetaling kontonummer
                            End If
                        End If

                    Case "LØNN", "SALARY"
                        ' Salary only valid for ZenmeTro (until now)
                        sPayType = "M"
                        sPayCode = "203" ' ZenmetroNor annen egenbetaling

                    Case "UTLAND", "INTER", "FOREIGN"
                        ' International payment
                        sPayType = "I"
                        sPayCode = "150"
                    Case Else
                        ' Dette tBabel'n burde vi bare varsle på
                        Err.Raise(35025, , LRS(35025, UCase(VB.Trim(xDelim(sImportLineBuffer, ";", 4, """", "", ""))), Nothing, Nothing))
                        ' Throw away rest of transactions
                        Do While Not oFile.AtEndOfStream
                            Call oFile.SkipLine()
                        Loop
                        sImportLineBuffer = "ERROR"
                        Exit Do

                End Select

                ' Identify formatype, used later in vbLog
                sFormatType = "Velvera"


                ' Check if we shall find profile for in and out
                bProfileInUse = True

                sFirmGroup = VB.Trim$(xDelim(sImportLineBuffer, ";", 2, """", oCargo.FilenameIn, "FirmGroup"))

                ' Dots are removed so the debit account is compared as plain digits in the profile
                ' lookup.
                sI_Account = Replace(VB.Trim$(xDelim(sImportLineBuffer, ";", 6, """", oCargo.FilenameIn, "Debitaccount")), ".", "")

                ' We have to find fixed or possible values for all mandatory fields

                ' First Payment.oI Internal
                sI_Client = VB.Trim$(xDelim(sImportLineBuffer, ";", 3, """", oCargo.FilenameIn, "Client"))
                ' Now, E => External information
                sE_Name = VB.Trim$(xDelim(sImportLineBuffer, ";", 9, """", oCargo.FilenameIn, "Creditor name"))


                sE_Adr1 = VB.Trim$(xDelim(sImportLineBuffer, ";", 10, """", oCargo.FilenameIn, "Creditor address 1"))
                sE_Adr2 = VB.Trim$(xDelim(sImportLineBuffer, ";", 11, """", oCargo.FilenameIn, "Creditor address 2"))
                sE_Zip = VB.Trim$(xDelim(sImportLineBuffer, ";", 12, """", oCargo.FilenameIn, "Creditor Postalcode"))
                sE_City = VB.Trim$(xDelim(sImportLineBuffer, ";", 13, """", oCargo.FilenameIn, "Creditor City"))
                sE_CountryCode = VB.Trim$(xDelim(sImportLineBuffer, ";", 14, """", oCargo.FilenameIn, "Creditor Country"))

                sE_AccountPrefix = VB.Trim$(xDelim(sImportLineBuffer, ";", 7, """", oCargo.FilenameIn, "Creditaccount 1. Part"))
                sE_Account = VB.Trim$(xDelim(sImportLineBuffer, ";", 8, """", oCargo.FilenameIn, "Creditaccount 2. Part"))

                ' Sub-account added 18.10.2019
                sE_AccountSuffix = VB.Trim$(xDelim(sImportLineBuffer, ";", 39, """", oCargo.FilenameIn, "CreditSubAccount"))


                ' DueDate kommer i formatet YYYYMMDD
                sDate = VB.Trim$(xDelim(sImportLineBuffer, ";", 23, """", oCargo.FilenameIn, "DueDate"))
                ' Characters 1-4 are the year, 5-6 the month and the last two the day. A value
                ' that is not exactly 8 digits gives the wrong parts or a conversion error.
                dDate_Payment = DateSerial(CInt(VB.Left(sDate, 4)), CInt(VB.Mid(sDate, 5, 2)), CInt(VB.Right(sDate, 2)))

                ' First OwnRef (Internal)
                sREF_Own = xDelim(sImportLineBuffer, ";", 28, """", oCargo.FilenameIn, "OwnRef")
                ' Then Notification
                If Len(VB.Trim$(xDelim(sImportLineBuffer, ";", 38, """", oCargo.FilenameIn, "E-Mail"))) > 0 Then
                    ' Set notification to e-mail
                    sNOTI_NotificationType = "EMAIL"
                    ' Attn is always initial deliver To
                    iNOTI_NotificationParty = 4
                    sNOTI_NotificationAttention = VB.Trim$(xDelim(sImportLineBuffer, ";", 38, """", oCargo.FilenameIn, "E-Mail"))
                End If

                ' Bank data and currency are read only for international payments. Domestic and
                ' salary payments leave these fields unchanged here.
                If PayType = "I" Then
                    ' Bankdata for CREMUL file
                    sBANK_Name = VB.Trim(xDelim(sImportLineBuffer, ";", 31, """", oCargo.FilenameIn, "Name receiving bank"))                'Mottakerbanks navn.

                    sBANK_Adr1 = VB.Trim$(xDelim(sImportLineBuffer, ";", 32, """", oCargo.FilenameIn, "Bankadress 1"))                'Mottakerbanks adresse 1.
                    sBANK_Adr2 = VB.Trim$(xDelim(sImportLineBuffer, ";", 33, """", oCargo.FilenameIn, "Bankadress 2"))                'Mottakerbanks adresse 2.
                    sBANK_Adr3 = VB.Trim$(xDelim(sImportLineBuffer, ";", 34, """", oCargo.FilenameIn, "Bankadress 3"))                'Mottakerbanks adresse 3.
                    sBANK_CountryCode = VB.Trim$(xDelim(sImportLineBuffer, ";", 35, """", oCargo.FilenameIn, "Banks Country Code"))        'Mottakerbanks landkode.

                    sBANK_SWIFTCode = VB.Trim$(xDelim(sImportLineBuffer, ";", 36, """", oCargo.FilenameIn, "SWIFT"))
                    sBANK_BranchNo = VB.Trim$(xDelim(sImportLineBuffer, ";", 37, """", oCargo.FilenameIn, "Bankcode"))

                    ' Currencycode for international payment
                    sMON_InvoiceCurrency = VB.Trim$(xDelim(sImportLineBuffer, ";", 15, """", oCargo.FilenameIn, "Currencycode"))
                    ' The transfer currency always equals the invoice currency from field 15.
                    sMON_TransferCurrency = sMON_InvoiceCurrency
                End If

                bNewPayment = True
                bNewInvoice = True


            Else
                ' First time i Payment function
                Exit Do
            End If


            ' Check if we shall find profile for in and out
            If bNewPayment Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If


            ' New 06.02.2008 because we create an invoice within a payment
            If bNewInvoice Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode
                ' Import's return value replaces the buffer and becomes this method's return
                ' value.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

                bFirstTime = True
            End If
            ' Have we read all records in file ??
            If oFile.AtEndOfStream = True Then
                If sImportLineBuffer = "" Then
                    Exit Do
                End If
            End If
            ' ----------------

        Loop

        ' 21.05.2019 - must check the whole payment for any comments to add up to the invoiceamount;
        AddInvoiceAmountOnPayment()
        ' set return value;
        ReadVelveraFile = sImportLineBuffer
    End Function
End Class
