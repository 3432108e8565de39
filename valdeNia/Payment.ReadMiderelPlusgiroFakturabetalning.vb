' Parses one payment from a fixed-width Plusgiro invoice-payment file, one line at a time, by the
' record type in column 1. Each line's fields are stored in the Payment fields shared through the
' partial class, and amounts and texts go onto an Invoice. When the cargo PayType is "I", a second
' set of record layouts is used. Parsing stops at a record that starts another batch or payment,
' or at end of file. The line that stopped it is returned so the caller can go on from there.
Option Compare Text
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports System.Windows.Forms
Imports System.globalization

Partial Public Class Payment

	'****************************** Variables used only in Import **********************

	'************************************************************************************

	' Used in import

	Private Function ReadMiderel_SE_Plusgiro_FakturabetalningService() As String

		Dim oInvoice As Invoice
		Dim oFreetext As Freetext
		Dim bDetailInPreviousLine As Boolean = False
		Dim bThisLineIsDetail As Boolean
		Dim bLastLineContainedDetail As Boolean
		Dim bAddPayment As Boolean = True
		Dim bBatchHeaderRegistered As Boolean = False
		Dim bThisLineIsDetailPMode As Boolean
		Dim sDate As String

		' Only a recognised detail record reads the next line. A stop record leaves itself in
		' sImportLineBuffer for the caller.
		Do While True

			bThisLineIsDetail = False
			bLastLineContainedDetail = False
			bThisLineIsDetailPMode = False

			' Option Compare Text makes this test case-insensitive, so "i" also selects the second
			' layout. The same holds for the "J" and "0" flag tests below.
			If oCargo.PayType <> "I" Then
				Select Case Left$(sImportLineBuffer, 1)
					Case "1" 'Skal vi 2 ? Avalisten
						Exit Do
					Case "3"
						bThisLineIsDetail = True
						bLastLineContainedDetail = False
					Case "4"
						' A 4-record that comes after a 5- or 6-record belongs to the next
						' payment. The loop stops and leaves that line unread.
						If bBatchHeaderRegistered Then
							Exit Do
						Else
							bThisLineIsDetail = True
							bLastLineContainedDetail = True
							'
							' The 4-record is REF_Own, not REF_Bank1 as earlier
							' We need to find the payment, and add the the REF_Own
							' If we haven't' read a Payment-object, then make a new one, due
							'  to equal structure as the invoice-payment
							sREF_Own = Mid$(sImportLineBuffer, 2, 30)
							' A new invoice is made only when the collection is empty. With one or
							' more invoices, the reference and text are set on the variable as it
							' stands.
							If oInvoices.Count = 0 Then
								oInvoice = oInvoices.Add()
								oInvoice.StatusCode = oCargo.StatusCode
							End If
							oInvoice.REF_Own = sREF_Own

							' New 20.04.2010
							If Not vb_Utils.EmptyString(Mid$(sImportLineBuffer, 31 + 1, 40)) Then
								oFreetext = oInvoice.Freetexts.Add()
								oFreetext.Text = Trim$(Mid$(sImportLineBuffer, 31 + 1, 40))
							End If

						End If
					' Both 5 and 6 fill the payment with the same field layout. After either one,
					' a later 4-record ends the payment.
					Case "5", "6" 'Skal vi 2 ? Avalisten
						sPayType = "D"
						sPayCode = "150"
						bThisLineIsDetail = True
						bThisLineIsDetailPMode = True
						bBatchHeaderRegistered = True
						bLastLineContainedDetail = True
						sI_Account = oCargo.I_Account
						' The account is columns 5-14. Free text starts at column 15, and later
						' fields are at fixed offsets written as "column + 1".
						sE_Account = Trim$(Mid$(sImportLineBuffer, 5, 10))
						If oInvoices.Count = 0 Then
							oInvoice = oInvoices.Add()
						End If
						oInvoice.StatusCode = oCargo.StatusCode
						'13.04.2009
						If Not vb_Utils.EmptyString(Mid$(sImportLineBuffer, 14 + 1, 27)) Then
							oFreetext = oInvoice.Freetexts.Add()
							oFreetext.Text = Trim$(Mid$(sImportLineBuffer, 14 + 1, 27))
						End If
						' Columns 42-52 are read with Val. For example, "00000012500" gives 12500.
						' On a 6-record it becomes -12500, and the transferred amount takes the
						' same sign.
						nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 41 + 1, 11))
						If Left$(sImportLineBuffer, 1) = "6" Then
							nMON_InvoiceAmount = nMON_InvoiceAmount * (-1)
						End If
						nMON_TransferredAmount = nMON_InvoiceAmount
						oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
						oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
						sDate = Mid$(sImportLineBuffer, 52 + 1, 6)
						' A six-digit YYMMDD value gets "20" in front. For example, "100413" gives
						' DateSerial(2010, 4, 13). The value date is always equal to the payment
						' date.
						dDate_Payment = DateSerial(CInt("20" & Left$(sDate, 2)), CInt(Mid$(sDate, 3, 2)), CInt(Right$(sDate, 2)))
						dDATE_Value = dDate_Payment
						sREF_Bank1 = Trim$(Mid$(sImportLineBuffer, 58 + 1, 16))

						' A blank three-character currency field falls back to SEK. The transfer
						' currency then copies the invoice currency.
						sMON_InvoiceCurrency = Mid$(sImportLineBuffer, 74 + 1, 3)
						If vb_Utils.EmptyString(sMON_InvoiceCurrency) Then
							sMON_InvoiceCurrency = "SEK"
						End If
						sMON_TransferCurrency = sMON_InvoiceCurrency
						If Mid$(sImportLineBuffer, 77 + 1, 1) = "J" Then
							bPriority = True
						End If
						' Column 78 is the field also tested for "J" above. On a 6-record, a "0"
						' there sets status 110 and marks the payment as cancelled.
						If Left$(sImportLineBuffer, 1) = "6" Then
							If Mid$(sImportLineBuffer, 77 + 1, 1) = "0" Then
								sStatusCode = "110"
								bCancel = True
							End If
						End If

					Case "8"
						'Skal vi 2 ? Avalisten
						Exit Do
					' An unknown record type is reported with code 10010-007. bThisLineIsDetail
					' stays False, so this branch does not replace the buffer.
					Case Else
						BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007", "", "", "", 0)
				End Select
			Else
				' In the "I" layout, record 2 also ends the payment, together with 1 and 8.
				Select Case Left$(sImportLineBuffer, 1)
					Case "1", "2" 'Skal vi 2 ? Avalisten
						Exit Do
					Case "3"
						' The bank name is in columns 2-34 and the address line in columns 45-66.
						sBANK_Name = Trim$(Mid$(sImportLineBuffer, 1 + 1, 33))
						sE_Adr1 = Trim$(Mid$(sImportLineBuffer, 44 + 1, 22))
						bThisLineIsDetail = True
						bLastLineContainedDetail = False
					Case "4"
						' This is the same rule as the other layout: a 4-record after 5 or 6
						' starts the next payment. Before that, it gives two 33-character text
						' lines and a 13-character own reference.
						If bBatchHeaderRegistered Then
							Exit Do
						Else
							If oInvoices.Count = 0 Then
								oInvoice = oInvoices.Add()
							End If
							oInvoice.StatusCode = oCargo.StatusCode
							If Not vb_Utils.EmptyString(Mid$(sImportLineBuffer, 1 + 1, 33)) Then
								oFreetext = oInvoice.Freetexts.Add()
								oFreetext.Text = Trim$(Mid$(sImportLineBuffer, 1 + 1, 33))
							End If
							If Not vb_Utils.EmptyString(Mid$(sImportLineBuffer, 34 + 1, 33)) Then
								oFreetext = oInvoice.Freetexts.Add()
								oFreetext.Text = Trim$(Mid$(sImportLineBuffer, 34 + 1, 33))
							End If
							sREF_Own = Trim$(Mid$(sImportLineBuffer, 67 + 1, 13))
							oInvoice.REF_Own = sREF_Own
							bThisLineIsDetail = True
							bLastLineContainedDetail = True
						End If
					' The payee name and account come from the cargo, not the line. The currency
					' is also taken from the cargo's MONCurrency.
					Case "5"
						sPayType = "I"
						sPayCode = "150"
						sI_Account = oCargo.I_Account
						sE_Name = oCargo.E_Name

						If oInvoices.Count = 0 Then
							oInvoice = oInvoices.Add()
						End If
						oInvoice.StatusCode = oCargo.StatusCode
						If Not vb_Utils.EmptyString(Mid$(sImportLineBuffer, 1 + 1, 33)) Then
							oFreetext = oInvoice.Freetexts.Add()
							oFreetext.Text = Trim$(Mid$(sImportLineBuffer, 1 + 1, 33))
						End If
						nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 34 + 1, 11))
						nMON_TransferredAmount = nMON_InvoiceAmount
						' Columns 46-60 hold a 15-character local amount. It is kept apart from
						' the 11-character invoice amount in columns 35-45.
						nMON_LocalAmount = Val(Mid$(sImportLineBuffer, 45 + 1, 15))
						oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
						oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
						sMON_InvoiceCurrency = oCargo.MONCurrency
						' This date field is seven characters long. The year comes from the first
						' two, the month from characters 3-4, and the day from the last two.
						sDate = Mid$(sImportLineBuffer, 71 + 1, 7)
						dDate_Payment = DateSerial(CInt("20" & Left$(sDate, 2)), CInt(Mid$(sDate, 3, 2)), CInt(Right$(sDate, 2)))
						dDATE_Value = dDate_Payment

						bThisLineIsDetail = True
						bLastLineContainedDetail = False
						bBatchHeaderRegistered = True
						bThisLineIsDetailPMode = True

					' The layout is the same as the 5-record. A "0" in column 78 also sets status
					' 110 and cancels the payment.
					Case "6"
						sPayType = "I"
						sPayCode = "150"
						sI_Account = oCargo.I_Account
						sE_Name = oCargo.E_Name

						If oInvoices.Count = 0 Then
							oInvoice = oInvoices.Add()
						End If
						oInvoice.StatusCode = oCargo.StatusCode
						If Not vb_Utils.EmptyString(Mid$(sImportLineBuffer, 1 + 1, 33)) Then
							oFreetext = oInvoice.Freetexts.Add()
							oFreetext.Text = Trim$(Mid$(sImportLineBuffer, 1 + 1, 33))
						End If
						nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 34 + 1, 11))
						nMON_TransferredAmount = nMON_InvoiceAmount
						nMON_LocalAmount = Val(Mid$(sImportLineBuffer, 45 + 1, 15))
						oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
						oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
						sMON_InvoiceCurrency = oCargo.MONCurrency
						sDate = Mid$(sImportLineBuffer, 71 + 1, 7)
						dDate_Payment = DateSerial(CInt("20" & Left$(sDate, 2)), CInt(Mid$(sDate, 3, 2)), CInt(Right$(sDate, 2)))
						dDATE_Value = dDate_Payment

						If Mid$(sImportLineBuffer, 77 + 1, 1) = "0" Then
							sStatusCode = "110" ' 6.8.2002 Set avbrutet i C3
							bCancel = True
						End If

						bThisLineIsDetail = True
						bLastLineContainedDetail = False
						bBatchHeaderRegistered = True
						bThisLineIsDetailPMode = True

					' Record 7 only moves the reader on to the next line.
					Case "7"
						bThisLineIsDetail = True
						bLastLineContainedDetail = False
					Case "8"
						'Skal vi 2 ? Avalisten
						Exit Do
					Case Else
						BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007", "", "", "", 0)

				End Select


			End If

			' The end-of-stream test comes before the account lookup and the read. Because of
			' this, the last line of the file triggers neither.
			If oFile.AtEndOfStream Then
				Exit Do
			End If
			' Only 5- and 6-records run the profile lookup. It uses the account and own reference
			' collected so far.
			If bThisLineIsDetailPMode Then
				If bProfileInUse Then
					iFilenameOut_ID = resource.CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
				End If
			End If

			If bThisLineIsDetail Then
				sImportLineBuffer = ReadRecords.ReadReadMiderel_SE_FakturabetalningService(oFile)
			End If

		Loop
		' nMON_InvoiceAmount is set to zero just before AddInvoiceAmountOnPayment is called.
		nMON_InvoiceAmount = 0
		AddInvoiceAmountOnPayment()

		' The buffer still holds the record that ended the loop, or the last line when the file
		' has run out.
		ReadMiderel_SE_Plusgiro_FakturabetalningService = sImportLineBuffer

	End Function
End Class
