' Rewrites a tree of files, batches, payments and invoices in place: it moves check-digit
' references from freetext into Unique_Id, sets pay type and splits batches by currency, reformats
' receiver accounts, changes pay codes, flags matched items for special reports, and copies client
' numbers from the file setup. The functions do not depend on each other. Each returns True when
' its loops finish and False when a runtime error reaches its error label. Changes made before the
' error are kept. Option Strict Off allows the late-bound calls on the Object-typed file setup.
Option Strict Off
Option Explicit On

Imports valdeNia
Imports valdeNia.BabelFiles

Partial Module TreatSpecial
    'Variables which are valid for the whole Module

	Public Function TreatKiwi(ByRef oBabelFiles As BabelFiles) As Boolean

		Dim sFreeText As String
		Dim bContinue As Boolean
		' added 17.05.2019
		Dim bFoundAmount As Boolean
		Dim bFoundNegative As Boolean


		On Error GoTo err_TreatKiwi

		For Each oBabelFile In oBabelFiles
			For Each oBatch In oBabelFile.Batches

				For Each oPayment In oBatch.Payments

					bFoundAmount = False
					bFoundNegative = False
					' Reset per payment. Only payments with at least one negative invoice get the
					' freetext rewrite below.
					bContinue = True
					For Each oInvoice In oPayment.Invoices
						If oInvoice.MON_InvoiceAmount < 0 Then
							bFoundNegative = True
						End If
					Next oInvoice

					If bFoundNegative Then
						For Each oInvoice In oPayment.Invoices
							If oInvoice.MON_InvoiceAmount < 0 Then
								' All freetext lines of the invoice are joined and then trimmed. A
								' reference split across lines is therefore tested as one string.
								sFreeText = ""
								For Each oFreeText In oInvoice.Freetexts
									sFreeText = sFreeText & oFreeText.Text
								Next oFreeText
								sFreeText = Trim$(sFreeText)
								' Strings of 8 characters or fewer are never treated as
								' references.
								If Len(sFreeText) > 8 Then
									If vbIsNumeric(sFreeText, "0123456789-") Then
										' A value that passes either the modulus-10 or the
										' modulus-11 check is accepted as a structured reference.
										If IsModulus10(sFreeText) Or vb_Utils.IsModulus11(sFreeText) Then
											oInvoice.Unique_Id = sFreeText
											' Slett freetext
											Do While oInvoice.Freetexts.Count > 0
												' The collection is 1-based. Removing item 1 until
												' Count is 0 empties it without index shifting.
												oInvoice.Freetexts.Remove(1)
											Loop
										End If
									End If
								End If
							End If
						Next oInvoice
					End If

				Next oPayment
			Next oBatch
		Next oBabelFile

		' Also reached when no invoice is negative. In that case nothing is changed.
		TreatKiwi = True
		Exit Function

err_TreatKiwi:

		TreatKiwi = False

	End Function

	Public Function TreatValdalor_SE_NO(ByRef oBabelFiles As BabelFiles, ByRef oProfile As Profile) As Boolean
		Dim sI_Account As String
		Dim sOldI_Account As String
		Dim sLandCode As String
		Dim lPaymentsCount As Short
		Dim lCounter As Short
		Dim oOrgBatch As valdeNia.Batch
		Dim oNewBatch As valdeNia.Batch
		Dim bFoundNO As Boolean
		Dim bFoundOther As Boolean

		On Error GoTo err_TreatValdalor_SE_NO
		sOldI_Account = ""
		sI_Account = ""
		For Each oBabelFile In oBabelFiles
			For Each oBatch In oBabelFile.Batches
				For Each oPayment In oBatch.Payments

					'Find I_Account of the payment
					If sOldI_Account <> Trim$(oPayment.I_Account) Then
						sOldI_Account = Trim$(oPayment.I_Account)
						sI_Account = ""
						' sI_Account is passed in empty so that only this lookup can fill it with
						' the account's SWIFT address.
						FindAccSWIFTAddr(oPayment.I_Account, oProfile, oPayment.VB_FilenameOut_ID, sI_Account, True, "", "")

						' Sets Landcode of the account
						sLandCode = Mid$(sI_Account, 5, 2)
					End If
					'Added 25.01.2016:
					If sLandCode = "NO" And oPayment.MON_InvoiceCurrency = "NOK" Then
						' These flags collect over every file. The split below runs only when
						' NOK-on-NO payments and other payments both occur somewhere in the set.
						bFoundNO = True
						' 07.12.2018
						If Not EmptyString(oPayment.BANK_SWIFTCode) Then
							' Characters 5–6 of a BIC are its country code. When a SWIFT code is
							' present, it alone decides whether PayType becomes "D".
							If Mid$(oPayment.BANK_SWIFTCode, 5, 2) = "NO" Then
								oPayment.PayType = "D"
							End If
						Else
							' With no SWIFT code, either a bank country or a receiver country of
							' "NO" sets PayType to "D". A non-NO value leaves PayType as it was.
							If Not EmptyString(oPayment.BANK_CountryCode) Then
								If oPayment.BANK_CountryCode = "NO" Then
									oPayment.PayType = "D"
								End If
							End If
							If Not EmptyString(oPayment.E_CountryCode) Then
								If oPayment.E_CountryCode = "NO" Then
									oPayment.PayType = "D"
								End If
							End If
						End If
					Else
						bFoundOther = True
					End If '25.01.2016

				Next oPayment
			Next oBatch
		Next oBabelFile

		' new 07.12.2018
		If bFoundNO And bFoundOther Then
			' split batches on currency
			For Each oBabelFile In oBabelFiles
				oOrgBatch = oBabelFile.Batches.Item(1)
				oNewBatch = New valdeNia.Batch
				' The split works only on Batches.Item(1): its copy is added last to the collection and
				' then addressed by the last index. Item(1) keeps only NOK payments and the copy only
				' non-NOK payments.
				CopyBatchObject(oOrgBatch, oNewBatch)
				oNewBatch = oBabelFile.Batches.VB_AddWithObject(oNewBatch)


				lPaymentsCount = oBabelFile.Batches.Item(1).Payments.Count
				' Counts down because Remove shifts later items one index lower. Counting up would
				' skip the item after each removal.
				For lCounter = lPaymentsCount To 1 Step -1
					' Only NOK to 1, only norwegian payments
					oPayment = oBabelFile.Batches.Item(1).Payments.Item(lCounter)
					If oPayment.MON_InvoiceCurrency <> "NOK" Then
						oBabelFile.Batches.Item(1).Payments.Remove(lCounter)
					End If
				Next lCounter
				' The copy was added last, so Batches.Count addresses it. It starts with every
				' payment of the original and keeps only the non-NOK ones.
				lPaymentsCount = oBabelFile.Batches.Item(oBabelFile.Batches.Count).Payments.Count
				For lCounter = lPaymentsCount To 1 Step -1
					' Not NOK to 2, only foreign payments
					oPayment = oBabelFile.Batches.Item(oBabelFile.Batches.Count).Payments.Item(lCounter)
					If oPayment.MON_InvoiceCurrency = "NOK" Then
						oBabelFile.Batches.Item(oBabelFile.Batches.Count).Payments.Remove(lCounter)
					End If
				Next lCounter

			Next oBabelFile
		End If

		TreatValdalor_SE_NO = True

		Exit Function

err_TreatValdalor_SE_NO:

		TreatValdalor_SE_NO = False

	End Function

	Public Function TreatValdalor_SE_SE(ByRef oBabelFiles As BabelFiles, ByRef oProfile As Profile) As Boolean
		Dim sI_Account As String
		Dim sOldI_Account As String
		Dim sLandCode As String
		Dim sE_NewAccountno As String

		On Error GoTo err_TreatValdalor_SE_SE

		sOldI_Account = ""
		sI_Account = ""
		For Each oBabelFile In oBabelFiles
			For Each oBatch In oBabelFile.Batches
				For Each oPayment In oBatch.Payments
					'Find I_Account of the payment
					If sOldI_Account <> Trim$(oPayment.I_Account) Then
						sOldI_Account = Trim$(oPayment.I_Account)
						sI_Account = ""
						FindAccSWIFTAddr(oPayment.I_Account, oProfile, oPayment.VB_FilenameOut_ID, sI_Account, True, "", "")
						' Sets Landcode of the account
						sLandCode = Mid$(sI_Account, 5, 2)
					End If

					'Added 25.01.2016:
					If sLandCode = "SE" And oPayment.MON_InvoiceCurrency = "SEK" Then

						' Characters 5–12 must be zeros. Otherwise the user is asked, and Yes
						' exits with the default result False, leaving the remaining payments
						' unchanged.
						If Mid$(oPayment.E_Account, 5, 8) <> "00000000" Then
							If MsgBox("Mulig feil i BG-konto " & oPayment.E_Account & vbCrLf & "Vil du avslutte?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "PelnoVik") = MsgBoxResult.Yes Then
								Exit Function
							End If
						End If
						'09.01.2018 - Code changed, but not verified in production
						sE_NewAccountno = Right$(oPayment.E_Account, 4)
						If Left$(sE_NewAccountno, 1) = "0" Then
							sE_NewAccountno = Mid$(sE_NewAccountno, 2)
						End If
						oPayment.E_Account = Left$(oPayment.E_Account, 4) & sE_NewAccountno


						' A 7-character account takes the dash after 3 characters. Any other
						' length takes it after 4. The right-hand part is always the last 4
						' characters.
						If Len(oPayment.E_Account) = 7 Then
							oPayment.E_Account = Left$(oPayment.E_Account, 3) & "-" & Right$(oPayment.E_Account, 4)
						Else
							oPayment.E_Account = Left$(oPayment.E_Account, 4) & "-" & Right$(oPayment.E_Account, 4)
						End If

					End If
				Next oPayment
			Next oBatch
		Next oBabelFile

		TreatValdalor_SE_SE = True

		Exit Function

err_TreatValdalor_SE_SE:

		TreatValdalor_SE_SE = False

	End Function
	Public Function TreatValdalor_SE_KID(ByRef oBabelFiles As BabelFiles, ByRef oProfile As Profile) As Boolean
		Dim bToSpecialKID As Boolean

		On Error GoTo err_TreatValdalor_SE_KID

		For Each oBabelFile In oBabelFiles
			For Each oBatch In oBabelFile.Batches
				For Each oPayment In oBatch.Payments
					' Starts True for each payment. One invoice without one of the three accepted
					' prefixes is enough to change the payment's code.
					bToSpecialKID = True
					If oPayment.PayCode = "510" Then
						For Each oInvoice In oPayment.Invoices
							If Left$(oInvoice.Unique_Id, 4) <> "6768" And Left$(oInvoice.Unique_Id, 4) <> "6782" And Left$(oInvoice.Unique_Id, 4) <> "7373" Then
								bToSpecialKID = False
								' Add the Unique_ID in Freetext
								oFreeText = oInvoice.Freetexts.Add("")
								oFreeText.Text = oInvoice.Unique_Id
							End If
						Next oInvoice
						If Not bToSpecialKID Then
							oPayment.PayCode = "610"
						End If

					End If

				Next oPayment
			Next oBatch
		Next oBabelFile

		TreatValdalor_SE_KID = True

		Exit Function

err_TreatValdalor_SE_KID:

		TreatValdalor_SE_KID = False
	End Function


	Public Function TreatZenritixSpecialReport95011(ByRef oBabelFiles As BabelFiles) As Boolean

		On Error GoTo TreatZenritixSpecialReport95011_Err

		For Each oBabelFile In oBabelFiles
			For Each oBatch In oBabelFile.Batches
				For Each oPayment In oBatch.Payments
					' Unlike the two report functions below, this one does not clear
					' ToSpecialReport first. Flags set by an earlier run remain.
					If oPayment.MATCH_Matched = MatchStatus.Matched Then
						For Each oInvoice In oPayment.Invoices
							' Only final matches of MATCH_MatchType 2 whose MATCH_ID starts with
							' one of the two five-digit prefixes are flagged.
							If oInvoice.MATCH_MatchType = 2 Then 'Added this one 29.03.2019
								If oInvoice.MATCH_Final Then
									' Special export of invoices vouched to account numbers 95011/15100
									If Left$(oInvoice.MATCH_ID, 5) = "95011" Or Left$(oInvoice.MATCH_ID, 5) = "15100" Then
										oPayment.ToSpecialReport = True
										oInvoice.ToSpecialReport = True
									End If
								End If
							End If
						Next oInvoice
					End If
				Next oPayment
			Next oBatch
		Next oBabelFile

		TreatZenritixSpecialReport95011 = True

		Exit Function

TreatZenritixSpecialReport95011_Err:

		TreatZenritixSpecialReport95011 = False


	End Function
	'-------------------------------------------------------------------------------------------------------------
	Public Function TreatZenritixSpecialReportInvoiceLen10(ByRef oBabelFiles As BabelFiles) As Boolean


		On Error GoTo TreatZenritixSpecialReportInvoiceLen10_Err

		For Each oBabelFile In oBabelFiles
			For Each oBatch In oBabelFile.Batches
				For Each oPayment In oBatch.Payments
					' All flags are cleared first, so after this run only payments and invoices
					' that meet the length-10 rule are marked.
					oPayment.ToSpecialReport = False
					For Each oInvoice In oPayment.Invoices
						oInvoice.ToSpecialReport = False
					Next oInvoice
					If oPayment.MATCH_Matched = MatchStatus.Matched Then
						For Each oInvoice In oPayment.Invoices
							If oInvoice.MATCH_Final Then
								If Len(oInvoice.InvoiceNo) = 10 Then
									oPayment.ToSpecialReport = True
									oInvoice.ToSpecialReport = True
								End If
							End If
						Next oInvoice
					End If
				Next oPayment
			Next oBatch
		Next oBabelFile

		TreatZenritixSpecialReportInvoiceLen10 = True

		Exit Function

TreatZenritixSpecialReportInvoiceLen10_Err:

		TreatZenritixSpecialReportInvoiceLen10 = False


	End Function
	'-------------------------------------------------------------------------------------------------------------
	Public Function TreatZenritixSpecialReportInvoice020(ByRef oBabelFiles As BabelFiles) As Boolean


		On Error GoTo TreatZenritixSpecialReportInvoice020_Err

		For Each oBabelFile In oBabelFiles
			For Each oBatch In oBabelFile.Batches
				For Each oPayment In oBatch.Payments
					oPayment.ToSpecialReport = False
					For Each oInvoice In oPayment.Invoices
						oInvoice.ToSpecialReport = False
					Next oInvoice
					If oPayment.MATCH_Matched = MatchStatus.Matched Then
						For Each oInvoice In oPayment.Invoices
							If oInvoice.MATCH_Final Then
								' The prefix test uses the untrimmed InvoiceNo. Leading spaces
								' therefore prevent a match.
								If Left$(oInvoice.InvoiceNo, 3) = "020" Or Left$(oInvoice.InvoiceNo, 3) = "021" _
									Or Left$(oInvoice.InvoiceNo, 3) = "750" Then
									oPayment.ToSpecialReport = True
									oInvoice.ToSpecialReport = True
								End If
								' The second rule flags 9-character numbers whose fourth character
								' is "4". For example, "123456789" is flagged. Both rules can
								' apply to the same invoice.
								If Len(Trim$(oInvoice.InvoiceNo)) = 9 And Mid$(oInvoice.InvoiceNo, 4, 1) = "4" Then
									oPayment.ToSpecialReport = True
									oInvoice.ToSpecialReport = True
								End If
							End If
						Next oInvoice
					End If
				Next oPayment
			Next oBatch
		Next oBabelFile

		TreatZenritixSpecialReportInvoice020 = True

		Exit Function

TreatZenritixSpecialReportInvoice020_Err:

		TreatZenritixSpecialReportInvoice020 = False


	End Function
	'-------------------------------------------------------------------------------------------------------------

	Public Function TreatAddClientNo(ByRef oBabelFiles As BabelFiles, ByRef iFileSetup_ID As Short) As Boolean

		' Getting ClientNo from enrollment based on accountno
		Dim sOldI_Account As String
		Dim sClientNo As String
		Dim oFilesetup As Object
		Dim bClientFound As Boolean

		On Error GoTo err_TreatAddclientNo

		oFilesetup = oBabelFiles.VB_Profile.FileSetups(iFileSetup_ID)
		' A setup with no clients leaves every payment untouched and still returns True.
		If oFilesetup.Clients.Count > 0 Then
			For Each oBabelFile In oBabelFiles
				For Each oBatch In oBabelFile.Batches
					For Each oPayment In oBatch.Payments
						' The client search runs only when I_Account differs from the previous
						' payment's. Consecutive payments on one account reuse sClientNo.
						If sOldI_Account <> oPayment.I_Account Then
							sOldI_Account = oPayment.I_Account
							sClientNo = sOldI_Account
							bClientFound = False
							sClientNo = ""
							oFilesetup = oBabelFiles.VB_Profile.FileSetups(iFileSetup_ID)
							For Each oClient In oFilesetup.Clients
								For Each oaccount In oClient.Accounts
									' The account must match exactly, without trimming. The first
									' client owning the account wins, and both loops stop there.
									If sOldI_Account = oaccount.Account Then
										sClientNo = oClient.ClientNo
										bClientFound = True
										Exit For
									End If
								Next
								If bClientFound Then
									Exit For
								End If
							Next
						End If

						' If no client owns the account, VB_ClientNo keeps whatever value it
						' already had.
						If Not EmptyString(sClientNo) Then
							oPayment.VB_ClientNo = sClientNo
						End If
					Next
				Next
			Next
			TreatAddClientNo = True
		Else
			TreatAddClientNo = True
		End If

		Exit Function

err_TreatAddclientNo:

		TreatAddClientNo = False

	End Function

	Public Function TreatAddSpecificClientNo(ByRef oBabelFiles As BabelFiles, ByRef iFileSetup_ID As Short, ByRef sClientNo As String, ByRef sAccountNo As String) As Boolean

		On Error GoTo err_TreatAddSpecificclientNo

		' The clients check only decides whether the loop runs. sClientNo is not checked against
		' the setup's clients.
		If oBabelFiles.VB_Profile.FileSetups(iFileSetup_ID).Clients.Count > 0 Then
			For Each oBabelFile In oBabelFiles
				For Each oBatch In oBabelFile.Batches
					For Each oPayment In oBatch.Payments
						' Exact, untrimmed comparison. Every payment on that account in all files
						' gets the given client number.
						If sAccountNo = oPayment.I_Account Then
							If Not EmptyString(sClientNo) Then
								oPayment.VB_ClientNo = sClientNo
							End If

						End If
					Next
				Next
			Next
			TreatAddSpecificClientNo = True
		Else
			TreatAddSpecificClientNo = True
		End If

		Exit Function

err_TreatAddSpecificclientNo:

		TreatAddSpecificClientNo = False

	End Function

End Module
