Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility
Imports System.Text.RegularExpressions
Imports valdeNia.BabelFiles

Partial Module WriteSpecial

	''' <summary>
	''' Writes one line per final matched invoice of each payment that passes the export filter,
	''' then one bank total line per batch, and sets Exported on each written payment. Returns True
	''' only when no exception is raised, since the Catch block rethrows.
	''' </summary>
	Public Function WriteDRADERA_Ax(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String) As Boolean
		' Used for 
		' GARRALIX (Leverandørkreditor og hovedbok)
		' TelnoFen
		' Cyverio Trucks
		Dim oFs As Scripting.FileSystemObject = New Scripting.FileSystemObject
		Dim oFile As Scripting.TextStream
		Dim sLine As String

		Dim oBabelFile As BabelFile
		Dim oBatch As Batch
		Dim oPayment As Payment
		Dim oInvoice As Invoice
		Dim oFreetext As Freetext
		Dim lLastCustomerNo As Long ' to check if we generate more than one customerrecord
		Dim bFoundFirst As Boolean
		Dim bExportoBabelFile As Boolean
		Dim bExportoBatch As Boolean
		Dim bExportoPayment As Boolean
		Dim oFilesetup As valdeNia.FileSetup
		Dim oClient As valdeNia.Client
		Dim oaccount As valdeNia.Account
		Dim sGLAccount As String
		Dim sOldI_Account As String
		Dim sE_Name As String
		Dim sE_Adress1 As String
		Dim sE_Adress2 As String
		Dim sE_Zip As String
		Dim dTotalAmount As Double
		Dim dPaymentDate As Date
		Dim sMessage As String
		Dim sREF_Bank1 As String
		Dim sREF_Bank2 As String
		Dim sREF_EndToEnd As String
		Dim sInvoice_Text As String
		Dim sGARRALIXDeptNo As String
		Dim bExportedBankRecord As Boolean
		Dim iFreetextCounter As Integer
		Dim bIncludeThisPayment As Boolean
		Dim nCounter As Long
		Dim bFoundInvoiceNotOnGL As Boolean
		Dim sGLResultsAccount As String = ""

		Try
			bIncludeThisPayment = False

			sOldI_Account = vbNullString
			sGLAccount = vbNullString
			bExportedBankRecord = False
			bFoundFirst = False
			lLastCustomerNo = 0
			bFoundInvoiceNotOnGL = False

			If oBabelFiles(1).Special = "CYVERIO" Then
				' Sum duplicate glaccounts to one Payment
				Call Cyverio_PrepareExport(oBabelFiles)
			ElseIf oBabelFiles(1).Special = "TELNOFEN" Then
				Call TELNOFEN_PrepareExportRemoveExportedPayments(oBabelFiles)
			End If

			' Mode 8 opens the file for appending and True creates it if missing, so earlier
			' content is kept and the GARRALIX header is added on every call.
			oFile = oFs.OpenTextFile(sFilenameOut, 8, True)

			If oBabelFiles(1).Special = "GARRALIX" Then
				' header
				'1 Kontotype;2 Linjetype;3 Betalingsreferanse;4 Kontonummer;5 Dimensjon 3;
				'6 TransDate;7 Beløp;8 Valuta;9 Valutakurs;10 KID ;11 Tekst ;12 BetalingsNotat ;13 Fornavn ;
				'14 Mellomnavn;15 Etternavn ;16 Adresse1;17 Adresse2;18 Adresse3;19 Postnr;20 Poststed;21 Betalingstype ;
				'22 Kontonummer betaler ;23 Mottakerkonto;24 Bankreferanse
				sLine = "1 Kontotype;2 Linjetype;3 Betalingsreferanse;4 Kontonummer;5 Dimensjon 3;" & _
				"6 TransDate;7 Beløp;8 Valuta;9 Valutakurs;10 KID ;11 Tekst ;12 BetalingsNotat ;13 Fornavn ;" & _
				"14 Mellomnavn;15 Etternavn ;16 Adresse1;17 Adresse2;18 Adresse3;19 Postnr;20 Poststed;21 Betalingstype ;" & _
				"22 Kontonummer betaler ;23 Mottakerkonto;24 Bankreferanse"

				oFile.WriteLine(sLine)

			End If

			For Each oBabelFile In oBabelFiles

				' The same filter is applied to the file, then the batch, then each payment: not
				' yet exported, matching iFormat_ID, and in multi-file mode also matching
				' sI_Account and sOwnRef.
				bExportoBabelFile = False
				' Must check first if we find at least one payment that should be exported
				' If found, do the heading.
				For Each oBatch In oBabelFile.Batches
					For Each oPayment In oBatch.Payments
						' Is the payment to be exported?
						If Not oPayment.Exported Then
							If oPayment.VB_FilenameOut_ID = iFormat_ID Then
								If Not bMultiFiles Then
									bExportoBabelFile = True
								Else
									' Export of each I_Account/OwnRef in separate file
									If oPayment.I_Account = sI_Account Then
										If oPayment.REF_Own = sOwnRef Then
											bExportoBabelFile = True
										End If
									End If
								End If
							End If
						End If
						If bExportoBabelFile Then
							Exit For 'We found a match.
						End If
					Next oPayment
					If bExportoBabelFile Then
						Exit For
					End If
				Next oBatch

				If bExportoBabelFile Then

					For Each oBatch In oBabelFile.Batches
						bExportoBatch = False
						For Each oPayment In oBatch.Payments
							' Is the payment to be exported?
							If Not oPayment.Exported Then
								If oPayment.VB_FilenameOut_ID = iFormat_ID Then
									If Not bMultiFiles Then
										bExportoBatch = True
									Else
										' Export of each I_Account/OwnRef in separate file
										If oPayment.I_Account = sI_Account Then
											If oPayment.REF_Own = sOwnRef Then
												bExportoBatch = True
											End If
										End If
									End If
								End If
							End If
							If bExportoBatch Then
								Exit For
							End If
						Next oPayment
						If bExportoBatch Then
							' Reset per batch so each exported batch gets its own bank record.
							bExportedBankRecord = False
							'NEW Feb 2005
							lLastCustomerNo = lLastCustomerNo + 1

							For Each oPayment In oBatch.Payments
								' Is the payment to be exported?
								bExportoPayment = False

								If Not oPayment.Exported Then
									If oPayment.VB_FilenameOut_ID = iFormat_ID Then
										If Not bMultiFiles Then
											bExportoPayment = True
										Else
											' Export of each I_Account/OwnRef in separate file
											If oPayment.I_Account = sI_Account Then
												If oPayment.REF_Own = sOwnRef Then
													bExportoPayment = True
												End If
											End If
										End If
									End If
								End If

								If bExportoPayment Then
									' Find GL-account
									If oPayment.I_Account <> sOldI_Account Then
										If oPayment.VB_ProfileInUse Then
											bFoundFirst = False
											For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
												For Each oClient In oFilesetup.Clients
													For Each oaccount In oClient.Accounts
														If Trim$(oPayment.I_Account) = Trim$(oaccount.Account) Then
															sGLAccount = Trim$(oaccount.GLAccount)
															sOldI_Account = oPayment.I_Account
															sGLResultsAccount = oaccount.GLResultsAccount.Trim
															bFoundFirst = True
															Exit For
														End If
													Next
													If bFoundFirst Then
														Exit For
													End If
												Next
												If bFoundFirst Then
													Exit For
												End If
											Next
											If bFoundFirst Then
												'70002  NoMatchAccount    *80  string Mottakerskontonr. for utbetalinger som ikke kan matches til en konto hos mottaker. *80, blankt
												sGARRALIXDeptNo = GetNoMatchAccount(oBabelFile.VB_Profile.Company_ID, oClient.Client_ID, "", "", "", "", "", "", "", "", "", "")
											Else
												' An unknown account aborts the whole export; the
												' Catch block wraps this error in a
												' PaymentException.
												Err.Raise(12003, "WritePelnoVik_InnbetalingsFile", LRS(12003, oPayment.I_Account, Nothing, Nothing))
											End If
										End If
									End If
									' AS-address
									sE_Name = oPayment.E_Name
									sE_Adress1 = vbNullString
									sE_Adress2 = vbNullString
									' A lone "-" counts as no second address line, and the payment
									' object itself is cleared too.
									If Trim$(oPayment.E_Adr2) = "-" Then
										oPayment.E_Adr2 = vbNullString
									End If
									' With only one address line, it goes into the second address
									' field and the first stays empty.
									If Len(Trim$(oPayment.E_Adr2)) = 0 Then
										' no adress 2
										sE_Adress2 = oPayment.E_Adr1
									Else
										sE_Adress1 = oPayment.E_Adr1
										sE_Adress2 = oPayment.E_Adr2
									End If
									sE_Zip = oPayment.E_Zip
									dTotalAmount = oPayment.MON_TransferredAmount
									dPaymentDate = StringToDate(oPayment.DATE_Payment)
									sMessage = Trim$(oBatch.REF_Bank)
									' Strips leading asterisks from the batch reference, for
									' example "**12345" becomes "12345". The bound of Len ends the
									' loop even if the text is all asterisks, which leaves it
									' empty.
									For nCounter = 1 To Len(sMessage)
										If Left$(sMessage, 1) = "*" Then
											sMessage = Mid$(sMessage, 2)
										Else
											Exit For
										End If
									Next nCounter
									' A single-payment batch with a non-empty REF_Bank1 takes its
									' bank reference from the batch instead of the payment.
									If oBatch.Payments.Count = 1 And Not EmptyString(oPayment.REF_Bank1) Then
										sLine = sLine & PadLeft(sMessage, 15, " ") ' 1-15, fast lengde
										sREF_Bank1 = oBatch.REF_Bank
									Else
										sLine = sLine & PadLeft(sMessage, 15, " ") ' 1-15, fast lengde
										sREF_Bank1 = oPayment.REF_Bank1
									End If
									sREF_Bank2 = oPayment.REF_Bank2

									sInvoice_Text = vbNullString
									' Collects at most two freetexts with qualifier below 3 from
									' originally matched invoices, joined by a space, and then
									' appends " - " and the payer name.
									iFreetextCounter = 0
									sInvoice_Text = vbNullString
									' First, try to find freetext at invoiceleve
									For Each oInvoice In oPayment.Invoices
										If oInvoice.MATCH_Original Then  '- OK 09.11.06 NB!
											For Each oFreetext In oInvoice.Freetexts
												If oFreetext.Qualifier < 3 Then
													iFreetextCounter = iFreetextCounter + 1
													If iFreetextCounter = 1 Then
														sInvoice_Text = RTrim$(oFreetext.Text)
													ElseIf iFreetextCounter = 2 Then
														sInvoice_Text = sInvoice_Text & " " & RTrim$(oFreetext.Text)
													Else
														Exit For
													End If
												End If
											Next oFreetext
										End If
									Next oInvoice
									sInvoice_Text = sInvoice_Text & " - " & Trim$(oPayment.E_Name)

									For Each oInvoice In oPayment.Invoices
										If Not bFoundInvoiceNotOnGL Then
											If Not (oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL) Then
												If EmptyString(oInvoice.InvoiceNo) Then
													bFoundInvoiceNotOnGL = True
												ElseIf EmptyString(oInvoice.MyField) Then
													bFoundInvoiceNotOnGL = True
												End If
											End If
										End If
									Next oInvoice

									For Each oInvoice In oPayment.Invoices 'NEW
										If oInvoice.MATCH_Final Then
											'09.02.2016 - Non-match invoices now also have MATCH_Final set to true, and must be excluded
											If oInvoice.MON_InvoiceAmount = 0 Then Continue For

											' Cleared per invoice, so when a GL line is skipped
											' for TELNOFEN or GARRALIX, the length check below
											' writes nothing.
											sLine = "" 'changed 28.09.2005
											If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
												' GLtransaction
												' Don't write to file if Telnofen, because all invoices are paid at one time, together with the payment
												' Don't write if GARRALIX because all account transactions are written in Check_If_Payment_Is_Transferred
												If UCase(oBabelFile.Special) <> "TELNOFEN" And UCase(oBabelFile.Special) <> "GARRALIX" Then
													sLine = WriteDRADERA_AxGLRecord(UCase(oBabelFile.Special), oPayment, oInvoice, oClient)
												End If
											Else
												sLine = WriteDRADERA_AxTransaction( _
													UCase(oBabelFile.Special), _
													sE_Name, _
													sE_Adress1, _
													sE_Adress2, _
													sE_Zip, _
													dTotalAmount, _
													dPaymentDate, _
													TransformDnBNORReference(sMessage), _
													sREF_EndToEnd, _
													oPayment.I_Account, _
													oPayment.E_Account, _
													TransformDnBNORReference(sREF_Bank1), _
													TransformDnBNORReference(sREF_Bank2), _
													sInvoice_Text, _
													oPayment.PayCode, _
													oPayment, _
													sGLAccount, _
													sGARRALIXDeptNo, _
													oInvoice, _
													sGLResultsAccount, _
													oBatch.REF_Bank _
												)
											End If
											If Len(sLine) > 0 Then
												oFile.WriteLine(sLine)
											End If
										End If
									Next oInvoice

									' Set only after all invoice lines of the payment are written.
									' On an exception, payments handled earlier stay marked as
									' exported.
									oPayment.Exported = True
								End If 'If bExportoPayment Then
							Next oPayment

							' Only one bank record is written per batch, and none for GARRALIX.
							If Not bExportedBankRecord And oBabelFile.Special <> "GARRALIX" Then
								sLine = WriteDRADERA_AxBankRecord(UCase(oBabelFile.Special), oBatch, oClient, sGLAccount)
								If Not EmptyString(sLine) Then
									oFile.WriteLine(sLine)
								End If
								bExportedBankRecord = True
							End If
						End If
					Next oBatch
				End If
			Next oBabelFile

		Catch ex As Exception

			' oPayment is the payment being processed when the error occurred, or Nothing if the
			' loop had not started.
			Throw New valdeNia.Payment.PaymentException("Function: WriteDRADERA_Ax" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

		Finally

			If Not oFile Is Nothing Then
				oFile.Close()
				oFile = Nothing
			End If
			If Not oFs Is Nothing Then
				oFs = Nothing
			End If

		End Try

		WriteDRADERA_Ax = True

	End Function
	''' <summary>
	''' Builds the bank total line for a batch. Account, dates, currency and pay code come from the
	''' first payment in the batch, whether or not it was exported.
	''' </summary>
	Private Function WriteDRADERA_AxBankRecord(ByVal sSpecial As String, ByVal oBatch As valdeNia.Batch, ByVal oClient As valdeNia.Client, ByVal sGLAccount As String) As String
		Dim sLine As String
		Dim sDate As String
		Dim oPayment As valdeNia.Payment
		Dim oInvoice As valdeNia.Invoice
		Dim nNoOfPostings As Integer = 0
		Dim nSum As Double = 0
		Dim sOur_account As String = ""
		Dim sDATE_Value As String = ""
		Dim sDATE_Payment As String = ""
		Dim sMON_InvoiceCurrency As String = ""
		Dim sPayCode As String = ""

		For Each oPayment In oBatch.Payments
			nNoOfPostings = nNoOfPostings + 1
			If nNoOfPostings = 1 Then
				sOur_account = Trim$(oPayment.I_Account)
				sDATE_Value = oPayment.DATE_Value
				sDATE_Payment = oPayment.DATE_Payment
				sMON_InvoiceCurrency = oPayment.MON_InvoiceCurrency
				sPayCode = oPayment.PayCode
			End If
			' For TELNOFEN, the total is the sum of final, non-GL invoice amounts over all
			' payments. For the others, it is the batch total.
			If sSpecial = "TELNOFEN" Then
				For Each oInvoice In oPayment.Invoices
					If oInvoice.MATCH_Final Then
						If Not (oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL) Then
							nSum = nSum + oInvoice.MON_InvoiceAmount
						End If
					End If
				Next oInvoice
			Else
				nSum = oBatch.MON_InvoiceAmount
			End If
		Next oPayment

		sLine = vbNullString

        ' And binds tighter than Or, so positive totals are always written, negative totals only
        ' for CYVERIO, and a zero total returns an empty string that the caller skips.
        If (nSum > 0 Or nSum < 0 And sSpecial = "CYVERIO") Then
            'Skriver TYPE.
            If sSpecial = "CYVERIO" Then
                ' CYVERIO writes a GL voucher keyed by the GL account; the others write a
                ' supplier voucher keyed by our account.
                sLine = "B;;;" 'GL-bilag
            Else
                sLine = "F;;;" 'Leverandørbilag
            End If
            'Skriver BILAGNR (Journal-ID i AX)
            If sSpecial = "CYVERIO" Then
                sLine = sLine & sGLAccount & ";;"
            Else
                sLine = sLine & sOur_account & ";;"
            End If

            sDate = vbNullString
            ' "19900101" is treated as no date, falling back to the payment date and then to the
            ' current time. Stored YYYYMMDD becomes DD.MM.YYYY.
            If sDATE_Value <> "19900101" Then
                sDate = Right(sDATE_Value, 2) & "." & Mid(sDATE_Value, 5, 2) & "." & Left(sDATE_Value, 4)
            Else
                If sDATE_Payment <> "19900101" Then
                    sDate = Right(sDATE_Payment, 2) & "." & Mid(sDATE_Payment, 5, 2) & "." & Left(sDATE_Payment, 4)
                Else
                    sDate = Format(Now, "dd.MM.yyyy")
                End If
            End If

            sLine = sLine & sDate & ";"
            ' The decimal separator is a point, as the fields are separated by semicolons.
            sLine = sLine & ConvertFromAmountToString(nSum, "", ".") & ";"
            sLine = sLine & sMON_InvoiceCurrency & ";"
            sLine = sLine & "100;;"
            sLine = sLine & sPayCode & ";"
            sLine = sLine & oBatch.REF_Bank 'refbank2
        End If

		WriteDRADERA_AxBankRecord = sLine

	End Function

	''' <summary>
	''' Writes one GL line per invoice matched on GL. The journal ID is the invoice MATCH_ID, and
	''' the date comes from DATE_Payment with no "19900101" fallback.
	''' </summary>
	Private Function WriteDRADERA_AxGLRecord(ByVal sSpecial As String, ByVal oPayment As Payment, ByVal oInvoice As valdeNia.Invoice, ByVal oClient As valdeNia.Client) As String
		Dim sLine As String = Nothing
		Dim sDate As String
		Dim sText As String
		Dim lix As Integer

		'Skriver TYPE.
		sLine = "F;;;"  'Leverandørbilag

		'Skriver BILAGNR (Journal-ID i AX)
		sLine = sLine & oInvoice.MATCH_ID & ";;"

		sDate = Right(oPayment.DATE_Payment, 2) & "." & Mid(oPayment.DATE_Payment, 5, 2) & "." & Left(oPayment.DATE_Payment, 4)
		sLine = sLine & sDate & ";"
		' The sign is reversed, so an invoice of 250 is written as -250.
		sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount * -1, "", ".") & ";"
		sLine = sLine & oPayment.MON_InvoiceCurrency & ";"
		sLine = sLine & "100;;"
		sText = ""
		' Freetexts are joined without a separator, and the result is cut to 60 characters below.
		For lix = 1 To oInvoice.Freetexts.Count
			sText = sText & oInvoice.Freetexts.Item(lix).Text
		Next lix
		sLine = sLine & Left(sText, 60) & ";"
		sLine = sLine & ""

		WriteDRADERA_AxGLRecord = sLine

	End Function

End Module
