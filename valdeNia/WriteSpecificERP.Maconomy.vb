' Turns the payments held in BabelFile objects into tab-separated Maconomy import text: a general
' journal and a separate customer bank-account list, both appended to their output files.
' WriteMaconomy walks files, batches and payments and keeps those for the requested client, or all
' payments when bMultiFiles is off. It writes the header rows once, then for each batch one bank
' ledger line followed by one line per final invoice, built by the three private builders. Amounts
' arrive in hundredths and leave as numbers with a comma decimal separator, with the bank line
' positive and the invoice lines negated. Payments are flagged Exported as they are written, and
' profile accounts found for an I_Account are reused until the account changes.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.IO
Imports valdeNia.DataLayer
Partial Module WriteSpecificERP

	''' <summary>
	''' Appends journal lines for the selected payments to sFilenameOut. With bMultiFiles on, only
	''' payments whose VB_ClientNo equals sClientNo or is empty are taken. With OCRonly, payments
	''' whose PayCode is not OCR are skipped. sI_Account is overwritten with the I_Account of the
	''' last payment whose profile accounts were looked up.
	''' </summary>
	Function WriteMaconomy(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByVal iVB_FilenameInNo As Integer, ByVal sSpecial As String, ByVal eTypeOfRecords As BabelFiles.TypeofRecords) As Boolean
		Dim oFs As Scripting.FileSystemObject
		Dim oFile As Scripting.TextStream
		Dim oBabelFile As BabelFile
		Dim oBatch As Batch
		Dim oPayment As Payment
		Dim oInvoice As Invoice
		Dim oFreeText As Freetext
		Dim sLine As String
		Dim bx As Short
		Dim sInvoiceText As String
		Dim oFilesetup As FileSetup
		Dim oClient As Client
		Dim oaccount As Account
		Dim bFoundPayment As Boolean
		Dim bExportoBabel As Boolean
		Dim bx7 As Boolean
		Dim bGLBankRecordMade As Boolean
		Dim nSeqNoTotal As Double
		'UPGRADE_WARNING: Dim has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEC3998A5DF"'
		Dim nMON_AmountSet As Double
		Dim bFoundSequence As Boolean
		Dim sGLAccount As String
		Dim sGLResultsAccount As String
		Dim sVoucherNo As String
		Dim sVoucherPrefix As String
		Dim iVoucherDigits As Short
		Dim sInvoiceFreetext As String
		' Holds the I_Account of the last successful profile lookup. The lookup runs again only
		' when a payment's I_Account differs from it; otherwise the earlier GL accounts and client
		' are reused.
		Dim sLastIAccount As String = ""
		Dim sCompanyNo As String
		Dim bSetPayCodeKeep As Boolean
		Dim nSequenceNoTotal As Double
		Dim bGLForInterestSet As Boolean = False
		'UPGRADE_WARNING: Dim has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEC3998A5DF"'
		Dim dGLForInterestAmount As Double = 0
		' Limits the header rows to one set per call, even when several BabelFiles qualify. A
		' later call appending to the same file writes them again.
		Dim bDocumentAdded As Boolean = False
		'UPGRADE_WARNING: Dim has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEC3998A5DF"'
		Dim dBatchAmount As Double
		Dim oPayment2 As Payment

		Try

			bx7 = False
			bGLBankRecordMade = False
			bSetPayCodeKeep = True
			sLastIAccount = ""
			oFs = New Scripting.FileSystemObject

			' Opens the file in append mode and creates it if it is absent; format 0 writes ASCII
			' text, and earlier content is kept.
			oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, 0)

			For Each oBabelFile In oBabelFiles

				' This first pass only decides whether the BabelFile holds at least one payment
				' for the client, and it stops at the first hit. It ignores Exported and the OCR
				' filter, so headers can be written even when no journal line follows.
				bExportoBabel = False
				For Each oBatch In oBabelFile.Batches
					For Each oPayment In oBatch.Payments
						If Not bMultiFiles Then
							bExportoBabel = True
						Else
							If Len(oPayment.VB_ClientNo) > 0 Then
								If oPayment.VB_ClientNo = sClientNo Then
									bExportoBabel = True
								End If
							Else
								bExportoBabel = True
							End If
						End If
						If bExportoBabel Then Exit For
					Next oPayment
					If bExportoBabel Then Exit For
				Next oBatch

				If bExportoBabel Then
					If Not bDocumentAdded Then
						' Header rows: a format row naming the JOURNAL columns, the journal row
						' with the client number as company, and the format row for the
						' GENERALJOURNAL lines. The trailing tabs give the first two rows the same
						' twelve columns as the third.
						sLine = "JOURNAL:Format" & vbTab & "JournalNumber" & vbTab & "CompanyNumber" & vbTab & "TransactionNumberSeries" & _
								vbTab & "ToBePosted" & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab

						oFile.WriteLine(sLine)

						sLine = "JOURNAL" & vbTab & "#KEEP" & vbTab & sClientNo & vbTab & "General Ledger" & vbTab & "0" & _
								vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab

						oFile.WriteLine(sLine)

						sLine = "GENERALJOURNAL:Format" & vbTab & "JournalNumber" & vbTab & "LineNumber" & vbTab & "EntryDate" & vbTab & _
								"EntryText" & vbTab & "TypeOfEntry" & vbTab & "AccountNumber" & vbTab & "JobNumber" & vbTab & "Currency" & _
								vbTab & "AmountCurrency" & vbTab & "InvoiceNumber" & vbTab & "ReconcileVendorInvoiceNumber"
						oFile.WriteLine(sLine)
						bDocumentAdded = True
					End If

					nSeqNoTotal = 0
					For Each oBatch In oBabelFile.Batches

						' Scans the whole batch for a payment belonging to the client; batches
						' without one are skipped for writing.
						bFoundPayment = False
						For Each oPayment In oBatch.Payments
							If Not bMultiFiles Then
								bFoundPayment = True
							Else
								If Len(oPayment.VB_ClientNo) > 0 Then
									If oPayment.VB_ClientNo = sClientNo Then
										bFoundPayment = True
									End If
								Else
									bFoundPayment = True
								End If
							End If
						Next oPayment
						If bFoundPayment Then

							' Reset for each batch so that every batch gets its own bank line
							' ahead of its invoice lines.
							bGLBankRecordMade = False
							dBatchAmount = 0

							For Each oPayment In oBatch.Payments

								' A payment is written only if it belongs to the client, is not
								' already Exported and passes the OCRonly filter. Each later test
								' can only clear the flag.
								bx7 = False
								If Not bMultiFiles Then
									bx7 = True
								Else
									If Len(oPayment.VB_ClientNo) > 0 Then
										If oPayment.VB_ClientNo = sClientNo Then
											bx7 = True
										End If
									Else
										bx7 = True
									End If
								End If
								If oPayment.Exported Then
									bx7 = False
								End If
								If eTypeOfRecords = BabelFiles.TypeofRecords.OCRonly And Not IsOCR(oPayment.PayCode) Then
									bx7 = False
								End If

								If bx7 Then

									If oPayment.I_Account <> sLastIAccount Then
										If oPayment.VB_ProfileInUse Then
											sI_Account = oPayment.I_Account
											bFoundSequence = False
											' Searches every FileSetup, Client and Account of the
											' profile for the payment's I_Account. The chain of
											' Exit For statements leaves oClient on the matching
											' client, which the line builders and the voucher step
											' below receive.
											For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
												For Each oClient In oFilesetup.Clients
													For Each oaccount In oClient.Accounts
														If sI_Account = oaccount.Account Then
															sCompanyNo = oClient.CompNo
															sGLAccount = Trim(oaccount.GLAccount)
															sGLResultsAccount = Trim(oaccount.GLResultsAccount)
															sLastIAccount = oPayment.I_Account
															bFoundSequence = True
															Exit For
														End If
													Next oaccount
													If bFoundSequence Then
														Exit For
													End If
												Next oClient
												If bFoundSequence Then
													Exit For
												End If
											Next oFilesetup
										End If
									End If

									' If I_Account changed but the payment has no profile in use,
									' bFoundSequence keeps its previous value. An earlier success
									' then reuses the old accounts, and no success at all raises
									' 12003.
									If Not bFoundSequence Then
										Err.Raise(12003, "WriteMaconomy", LRS(12003))
									End If

									bGLForInterestSet = True
									' ****************************************
									' Bank posting
									If Not bGLBankRecordMade Then 'Write only one Bankrecord per batch
										dGLForInterestAmount = 0
										' The sum covers every payment in the batch that this call
										' exports and that is not yet marked Exported. The current
										' payment is included because it is flagged only after its
										' invoice lines are written.
										For Each oPayment2 In oBatch.Payments
											' Repeats the client, Exported and OCRonly tests used
											' for bx7, so the bank total covers exactly the
											' payments whose lines follow. For example, payments
											' of 10000 and 5050 hundredths give a bank amount of
											' 150,5.
											If Not oPayment2.Exported AndAlso (Not bMultiFiles OrElse Len(oPayment2.VB_ClientNo) = 0 OrElse oPayment2.VB_ClientNo = sClientNo) AndAlso Not (eTypeOfRecords = BabelFiles.TypeofRecords.OCRonly AndAlso Not IsOCR(oPayment2.PayCode)) Then
												dGLForInterestAmount = dGLForInterestAmount + oPayment2.MON_InvoiceAmount
											End If
										Next
										'Write one only GL record for each batch
										sLine = WriteMaconomy_GLBankRecord(oBatch, oPayment, "", oClient, sGLAccount, sSpecial, "B", dGLForInterestAmount)
										' The bank line takes its entry date and currency from the
										' first qualifying payment of the batch, and sGLAccount
										' from the profile as its ledger account.
										oFile.WriteLine(sLine)
										bGLBankRecordMade = True
									End If

									' ****************************************

									bx = 0
									' Collects at most two free-text lines in total from invoices
									' marked MATCH_Original and joins them with a space. bx counts
									' across all such invoices, so any third line ends the
									' collection. The result is then prefixed with the payer's
									' E_Account and E_Name.
									sInvoiceFreetext = "" 'Reset Freetext
									' Sjekke om vi har moveringsmeldinger på faktura
									For Each oInvoice In oPayment.Invoices
										If oInvoice.MATCH_Original Then
											For Each oFreeText In oInvoice.Freetexts
												bx = CShort(bx + 1)
												If bx = 1 Then
													sInvoiceFreetext = RTrim(oFreeText.Text)
												ElseIf bx = 2 Then
													sInvoiceFreetext = sInvoiceFreetext & " " & RTrim(oFreeText.Text)
												Else
													Exit For
												End If
											Next oFreeText
										End If
									Next oInvoice
									' Legger på kontonr først på evt. fritekst
									sInvoiceFreetext = oPayment.E_Account.Trim & " " & Trim(oPayment.E_Name) & " " & sInvoiceFreetext

									' **********************************
									' Customer posting (Customer and GL (resultat))

									For Each oInvoice In oPayment.Invoices
										' Only final invoices with a non-zero amount become lines.
										' A payment with none is still marked Exported and still
										' counts in the bank total.
										If oInvoice.MATCH_Final And oInvoice.MON_InvoiceAmount <> 0 Then

											' Put freetext with qualifier above 2 in front of the text
											sInvoiceText = sInvoiceFreetext
											' Each free-text line with a qualifier above 2 is
											' placed in front of the text, so with two such lines
											' the later one ends up first.
											For Each oFreeText In oInvoice.Freetexts
												If oFreeText.Qualifier > 2 Then
													sInvoiceText = RTrim(oFreeText.Text) & " " & sInvoiceText
												End If
											Next oFreeText

											' Only invoices matched on GL get a plain ledger line.
											' Matched-on-invoice, open-invoice, other match types
											' and unmatched invoices all go through the customer
											' builder.
											If oInvoice.MATCH_Matched Then
												If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
													sLine = WriteMaconomy_CustomerRecord(oPayment, oInvoice, oClient, sInvoiceText, sSpecial, sGLResultsAccount, nMON_AmountSet)
												ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice Then
													sLine = WriteMaconomy_CustomerRecord(oPayment, oInvoice, oClient, sInvoiceText, sSpecial, sGLResultsAccount, nMON_AmountSet)
												ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
													sLine = WriteMaconomy_GLRecord(oPayment, oInvoice, oClient, sInvoiceText, sSpecial)
												Else
													sLine = WriteMaconomy_CustomerRecord(oPayment, oInvoice, oClient, sInvoiceText, sSpecial, sGLResultsAccount, nMON_AmountSet)
												End If
											Else
												sLine = WriteMaconomy_CustomerRecord(oPayment, oInvoice, oClient, sInvoiceText, sSpecial, sGLResultsAccount, nMON_AmountSet)
											End If
											oFile.WriteLine(sLine)
										End If
									Next oInvoice
									' Flagged only after the invoice lines are written, which
									' keeps the payment inside the bank total computed above and
									' stops later calls from exporting it again.
									oPayment.Exported = True
								End If
							Next oPayment

						End If  ' endif batch contains payment to export

						' New 20.08.2018
						If oBatch.VB_ProfileInUse Then
							' Profile bookkeeping runs after every batch, whether or not it had
							' lines to write. The FileSetup chosen by iFormat_ID decides how
							' sequence state is stored, and any sequence type other than
							' per-filesetup or per-client raises error 12002.
							Select Case oBatch.VB_Profile.FileSetups(iFormat_ID).SeqnoType
								Case BabelFiles.SeqnoType.PerFilesetup
									nSequenceNoTotal = oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal
									oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = nSequenceNoTotal
									oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
									oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.SeqNoChange
								Case BabelFiles.SeqnoType.PerClient
									sVoucherNo = sVoucherPrefix & PadLeft(Trim(Str(nSequenceNoTotal)), iVoucherDigits, "0")
									' oClient is the client from the last profile lookup and is
									' Nothing if no lookup has run during this call.
									If Not oClient Is Nothing Then
										oClient.VoucherNo = sVoucherNo
										oClient.Status = Profile.CollectionStatus.Changed
									End If
									oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
									oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.ChangeUnder
								Case Else
									Err.Raise(12002, "WriteMaconomy", LRS(12002, "Maconomy", sFilenameOut))

							End Select
						End If
					Next oBatch
				End If 'bExportoBabel
			Next oBabelFile

		Catch ex As Exception
			' Rethrows the error unchanged. The Finally block still closes the file, so lines
			' written before the error remain in it.
			Throw

		Finally
			'Close the output file
			If Not oFile Is Nothing Then
				oFile.Close()
				'UPGRADE_NOTE: Object oFile may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
				oFile = Nothing
			End If
			If Not oFs Is Nothing Then
				'UPGRADE_NOTE: Object oFs may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
				oFs = Nothing
			End If
		End Try

		' Reached only when no exception occurred, so the function never returns False.
		WriteMaconomy = True

	End Function
	''' <summary>
	''' Builds one tab-separated GENERALJOURNAL line of type G. With sType "B" the entry text is the
	''' batch's REF_Bank cut to 30 characters; otherwise it is sFreetext cut to 256. The amount is
	''' dBatchAmount in hundredths and keeps its sign. oClient and sSpecial are not read.
	''' </summary>
	Private Function WriteMaconomy_GLBankRecord(ByRef oBatch As Batch, ByRef oPayment As Payment, ByRef sFreetext As String, ByRef oClient As Client, ByRef sGLAccount As String, ByRef sSpecial As String, ByVal sType As String, ByVal dBatchAmount As Double) As String
		' Writes to interim file in GL Write format
		' if sType = "B" Then Bank-ledgerpost
		' else customer ledger post
		Dim sTmp As String
        Dim sSeparator As String = vbTab
        sTmp = ""

        sTmp = sTmp & "GENERALJOURNAL" & sSeparator
        ' JournalNumber and LineNumber both carry #KEEP, the same token the JOURNAL header row
        ' puts in its JournalNumber column.
        sTmp = sTmp & "#KEEP" & sSeparator
        sTmp = sTmp & "#KEEP" & sSeparator
        ' EntryDate is DATE_Payment converted by StringToDate and written as day.month.four-digit
        ' year.
        sTmp = sTmp & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & sSeparator ' EntryDate
        If sType = "B" Then
            sTmp = sTmp & Left(oBatch.REF_Bank, 30).Trim & sSeparator
        Else
            sTmp = sTmp & Left(sFreetext, 256).Trim & sSeparator
        End If
        sTmp = sTmp & "G" & sSeparator   ' G=Ledger
        sTmp = sTmp & sGLAccount & sSeparator
        sTmp = sTmp & sSeparator 'Jobnumber, not used in Maconomy GLWrite
        sTmp = sTmp & oPayment.MON_InvoiceCurrency & sSeparator
        ' Divides hundredths by 100 and rounds to two decimals, then turns the number into text
        ' with any period replaced by a comma. 123456 becomes 1234,56, and trailing zeros are not
        ' padded, so 150000 gives 1500 and 123450 gives 1234,5.
        sTmp = sTmp & Replace(Math.Round((dBatchAmount / 100), 2), ".", ",") & sSeparator
        sTmp = sTmp & sSeparator 'Invoicenumber, not used in Maconomy GLWrite

        '----------------------------------------------------------------------
        WriteMaconomy_GLBankRecord = sTmp
        '----------------------------------------------------------------------

	End Function
	''' <summary>
	''' Builds the ledger line for an invoice matched on GL. The account column is the invoice's
	''' MATCH_ID and the amount is the invoice amount negated, so 25000 hundredths becomes -250,
	''' opposite in sign to the bank line. oClient and sSpecial are not read.
	''' </summary>
	Private Function WriteMaconomy_GLRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef sSpecial As String) As String
		' Writes to interim file in GL Write format
		' Only GL-postings, no customer ledger, so no KID
		Dim sTmp As String
        Dim sSeparator As String = vbTab

        sTmp = ""
        sTmp = sTmp & "GENERALJOURNAL" & sSeparator
        sTmp = sTmp & "#KEEP" & sSeparator ' JournalNumber
        sTmp = sTmp & "#KEEP" & sSeparator ' BLANK, LineNumber
        sTmp = sTmp & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & sSeparator ' EntryDate
        sTmp = sTmp & Left(sFreetext, 256).Trim & sSeparator
        sTmp = sTmp & "G" & sSeparator   ' G=Ledger
        sTmp = sTmp & oInvoice.MATCH_ID & sSeparator
        sTmp = sTmp & sSeparator 'Jobnumber, not used in Maconomy GLWrite
        sTmp = sTmp & oPayment.MON_InvoiceCurrency & sSeparator
        sTmp = sTmp & Replace(Math.Round((oInvoice.MON_InvoiceAmount / -100), 2), ".", ",") & sSeparator
        sTmp = sTmp & sSeparator 'Invoicenumber, not used in Maconomy GLWrite

        '----------------------------------------------------------------------
        WriteMaconomy_GLRecord = sTmp
        '----------------------------------------------------------------------

	End Function

	''' <summary>
	''' Builds a customer line of type R. OCR payments take account and text from the invoice's
	''' Unique_Id; other payments take MATCH_ID or CustomerNo depending on whether the invoice is
	''' matched. sGLResultsAccount and nMON_AgioAmount are not read.
	''' </summary>
	Private Function WriteMaconomy_CustomerRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef sSpecial As String, ByVal sGLResultsAccount As String, ByRef nMON_AgioAmount As Double) As String
		' Writes to interim file
		' ONLY customer ledger postings
		Dim sTemp As String

        Dim sSeparator As String = vbTab

        sTemp = ""

        sTemp = sTemp & "GENERALJOURNAL" & sSeparator
        sTemp = sTemp & "#KEEP" & sSeparator ' JournalNumber 
        sTemp = sTemp & "#KEEP" & sSeparator ' BLANK, LineNumber
        sTemp = sTemp & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & sSeparator ' EntryDate

        ' OCR amounts pass through Abs before the negation, so they are never written as positive
        ' whatever the stored sign. Non-OCR amounts keep the negated stored sign.
        If IsOCR(oPayment.PayCode) Then
            ' A 16-character Unique_Id is split by position: characters 2–7 give the customer
            ' number and 8–15 the invoice number. For example, characters 2–7 of "001234" give
            ' account 1234 once the leading zeros are removed.
            If Len(oInvoice.Unique_Id) = 16 Then
                'KID is OK
                'We put Kundenr in Entrytext, Fakturanr in Text, to ensure a little posting-help when we experience problems
                sTemp = sTemp & "Kunde: " & Mid(oInvoice.Unique_Id, 2, 6) & " Faktura: " & Mid(oInvoice.Unique_Id, 8, 8) & " KID: " & oInvoice.Unique_Id & sSeparator  ' EntryText
                sTemp = sTemp & "R" & sSeparator ' TypeOfEntry, Recieveble Customer
                sTemp = sTemp & RemoveLeadingCharacters(Trim(Mid(oInvoice.Unique_Id, 2, 6)), "0") & sSeparator ' AccountNumber. Removing possible leading zeros;
                sTemp = sTemp & sSeparator ' JobNumber
                sTemp = sTemp & oPayment.MON_InvoiceCurrency & sSeparator ' Currency, for instance "NOK"
                sTemp = sTemp & Replace(Math.Round(((System.Math.Abs(oInvoice.MON_InvoiceAmount)) / -100), 2), ".", ",") & sSeparator ' AmountCurrency, amount in current currency (not amount argument in pmtgroup) 
                sTemp = sTemp & sSeparator ' InvoiceNumber
            Else
                'Not correct KID
                sTemp = sTemp & " Faktura: " & Mid(oInvoice.Unique_Id, 1, 8) & " KID: " & oInvoice.Unique_Id & sSeparator  ' EntryText
                sTemp = sTemp & "R" & sSeparator ' TypeOfEntry, Recieveble Customer
                ' With any other length the account column gets 0, and the first eight characters
                ' of Unique_Id fill the InvoiceNumber column instead.
                sTemp = sTemp & "0" & sSeparator ' AccountNumber
                sTemp = sTemp & sSeparator ' JobNumber
                sTemp = sTemp & oPayment.MON_InvoiceCurrency & sSeparator ' Currency, for instance "NOK"
                sTemp = sTemp & Replace(Math.Round(((System.Math.Abs(oInvoice.MON_InvoiceAmount)) / -100), 2), ".", ",") & sSeparator ' AmountCurrency, amount in current currency (not amount argument in pmtgroup) 
                sTemp = sTemp & Left(oInvoice.Unique_Id, 8) & sSeparator 'InvoiceNumber
            End If
        Else
            ' When MATCH_ID equals 999999 it is left out of the entry text; otherwise it leads the
            ' text. The result is cut to 256 characters and trimmed.
            If oInvoice.MATCH_ID = "999999" Then
                sTemp = sTemp & Left(sFreetext, 256).Trim & sSeparator  ' EntryText
            Else
                sTemp = sTemp & Left(oInvoice.MATCH_ID & " " & sFreetext, 256).Trim & sSeparator  ' EntryText
            End If
            sTemp = sTemp & "R" & sSeparator ' TypeOfEntry, Recieveble Customer
            ' Unmatched invoices use MATCH_ID as the customer account; matched ones use
            ' CustomerNo.
            If oInvoice.MATCH_Matched = False Then
                sTemp = sTemp & Trim(oInvoice.MATCH_ID) & sSeparator ' AccountNumber
            Else
                sTemp = sTemp & Trim(oInvoice.CustomerNo) & sSeparator ' AccountNumber
            End If
            sTemp = sTemp & sSeparator ' JobNumber
            sTemp = sTemp & oPayment.MON_InvoiceCurrency & sSeparator ' Currency, for instance "NOK"
            sTemp = sTemp & Replace(Math.Round((oInvoice.MON_InvoiceAmount / -100), 2), ".", ",") & sSeparator ' AmountCurrency, amount in current currency (not amount argument in pmtgroup) 
            If oInvoice.MATCH_Matched Then
                ' For matched invoices, MATCH_ID goes into InvoiceNumber only when it starts with
                ' 104; otherwise that column stays empty.
                If Left(oInvoice.MATCH_ID, 3) <> "104" Then
                    sTemp = sTemp & sSeparator 'Invoicenumber, not used in Maconomy GLWrite
                Else
                    sTemp = sTemp & oInvoice.MATCH_ID & sSeparator 'Invoicenumber
                End If
            Else
                sTemp = sTemp & sSeparator 'Invoicenumber, not used in Maconomy GLWrite
            End If
        End If

		'----------------------------------------------------------------------
		WriteMaconomy_CustomerRecord = sTemp
		'----------------------------------------------------------------------

	End Function
    ''' <summary>
    ''' Appends CompanyCustomer rows that pair a customer number with the payer's E_Account, using
    ''' the same client selection as WriteMaconomy. It neither reads nor sets Exported and has no
    ''' OCR filter, so running it does not change which payments the journal export writes.
    ''' </summary>
    Function WriteMaconomyBankAccountsFile(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByVal sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByVal iVB_FilenameInNo As Integer, ByVal sSpecial As String) As Boolean

        'This file will be imported into Customer as bank accounts.

        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim bFoundPayment As Boolean
        Dim bExportoBabel As Boolean
        Dim bExportThisPayment As Boolean
        Dim bExportOnlyOCR As Boolean = False
        Dim bHeadingSet As Boolean = False
        Dim bFoundAccount As Boolean
        Dim bAddedThisLine As Boolean
        Dim sLine As String

        Try

            bAddedThisLine = False

            sSeparator = vbTab

            'Prepare interim file for writing
            '--------------------------------
            If Path.GetExtension(sFilenameOut) <> "" Then
                ' A name with an extension gets _CustomerBankAccounts inserted before it, so
                ' out.txt becomes out_CustomerBankAccounts.txt. A name without an extension is
                ' used as given.
                sFilenameOut = Path.Combine(Path.GetDirectoryName(sFilenameOut), Path.GetFileNameWithoutExtension(sFilenameOut) & "_CustomerBankAccounts" & Path.GetExtension(sFilenameOut))
            End If
            oFs = New Scripting.FileSystemObject
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, 0)

            For Each oBabelFile In oBabelFiles
                bExportoBabel = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If Not bMultiFiles Then
                            bExportoBabel = True
                        Else
                            If Len(oPayment.VB_ClientNo) > 0 Then
                                If oPayment.VB_ClientNo = sClientNo Then
                                    bExportoBabel = True
                                End If
                            Else
                                bExportoBabel = True
                            End If
                        End If
                        If bExportoBabel Then Exit For
                    Next oPayment
                    If bExportoBabel Then Exit For
                Next oBatch
                If bExportoBabel Then

                    ' HEADING
                    If Not bHeadingSet Then
                        ' The heading row is written once per call, before the first BabelFile
                        ' that has payments for the client.
                        sLine = "CompanyCustomer:Format" & vbTab & "CustomerNumber" & vbTab & "SettlingCompany" & vbTab & "BankAccount"
                        oFile.WriteLine(sLine)
                        bHeadingSet = True
                    End If

                    For Each oBatch In oBabelFile.Batches
                        bFoundPayment = False
                        For Each oPayment In oBatch.Payments
                            If Not bMultiFiles Then
                                bFoundPayment = True
                            Else
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bFoundPayment = True
                                    End If
                                Else
                                    bFoundPayment = True
                                End If
                            End If
                        Next oPayment
                        If bFoundPayment Then
                            'Loop on erstelle "Payment lines"
                            '--------------------------------
                            For Each oPayment In oBatch.Payments
                                bExportThisPayment = False
                                If Not bMultiFiles Then
                                    bExportThisPayment = True
                                Else
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportThisPayment = True
                                        End If
                                    Else
                                        bExportThisPayment = True
                                    End If
                                End If

                                If bExportThisPayment Then
                                    bAddedThisLine = True
                                    ' Writes at most one row per payment, taken from its first
                                    ' final, non-zero invoice that is matched on invoice; payments
                                    ' with no such invoice give no row. sClientNo fills the
                                    ' SettlingCompany column.
                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_Final And oInvoice.MON_InvoiceAmount <> 0 Then
                                            If oInvoice.MATCH_Matched Then
                                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                                    sLine = "CompanyCustomer" & sSeparator & oInvoice.CustomerNo & sSeparator & sClientNo & sSeparator & oPayment.E_Account
                                                    oFile.WriteLine(sLine)
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    Next oInvoice
                                End If
                            Next oPayment

                        End If
                    Next oBatch
                End If 'bExportoBabel
            Next oBabelFile

        Catch ex As Exception
            Throw

        Finally
            'Close the output file
            If Not oFile Is Nothing Then
                oFile.Close()
                'UPGRADE_NOTE: Object oFile may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                'UPGRADE_NOTE: Object oFs may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                oFs = Nothing
            End If
        End Try

        ' Set only after the Try completes; errors are rethrown once the file has been closed.
        WriteMaconomyBankAccountsFile = True

    End Function

End Module
