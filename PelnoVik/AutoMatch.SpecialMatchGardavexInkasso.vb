' Matches one payment against ERP data using the rule picked by sNameOfRule, and reports through
' the return value and the payment's MATCH_ fields whether a match or proposal was set. Every rule
' except GARDAVEX_KONTO first feeds the non-empty patterns of aInvDesc to MATCH_ExtractInvoiceNo.
' It then walks the extracted numbers with MATCH_FirstInvoice and MATCH_NextInvoice, fills BB_
' placeholders in the rule's SQL and reads the rows back. GARDAVEX_GALRATOR opens two DAL
' connections of its own and adds new invoices to the payment, while the other rules run on
' oMyERPDal, which is not declared in this function, and write onto invoices already on the
' payment. Any exception resets the payment, closes the GALRATOR connections and is rethrown.
Option Strict Off
Option Explicit On
Imports valdeNia

Partial Module AutoMatch
	
	''' <summary>
	''' aInvDesc holds description patterns by (iDescriptionType, index); the SAK rules read slot 0
	''' of the chosen type as a "True" flag, and patterns start at index 1. The aKIDDesc columns
	''' used are: 0, the expected KID length; 5 and 6, the Mid start and length used to cut the
	''' number ("-1" in either means no cut); and 7, the check-digit method (10, otherwise 11).
	''' iArrayIndex is handed by reference to oMyERPDal.Reader_Execute. An unknown rule name falls
	''' through the Select Case and returns False.
	''' </summary>
	Private Function SpecialMatch_Gardavex_Inkasso(ByVal oPayment As valdeNia.Payment, ByVal oClient As valdeNia.Client, ByVal aInvDesc(,) As String, ByVal aKIDDesc(,) As String, ByVal sMySQL As String, ByVal iDescriptionType As Integer, ByVal sNameOfRule As String, ByVal bMatchOnSplittedFreetext As Boolean, ByVal lRounding As Long, ByVal iIterations As Integer, ByVal bFreetextSplitted As Boolean, ByVal bUseAdjustments As Boolean, ByVal aAdjustments(,) As String, ByVal sDiscountAccount As String, ByVal lDiscountAccountType As Long, ByVal sDiscountText As String, ByVal sSpecial As String, ByRef iArrayIndex As Integer) As Boolean
		
		' Booleans start as False, so a branch that never assigns bMatchOK reports no full match.
		' For example, the SAK rules with an empty aInvDesc end with bMatchOK and bMatchedBefore
		' both False and return False.
		Dim bMatchedBefore, bMatchOK, bMatchOnSaksNr As Boolean
		Dim iNumberOfArrayEntries As Integer
		Dim sTempMatch_ID, sTempClientNo, sTempClientNo2, sTempCustomerNo, sTempCustomerNo2, sTempFakturaRef, sOldInvoiceNo As String
		' Counts the unique ERP hits for the invoice being collected in the SAK rules, whether or
		' not the name fits; it is reset whenever the invoice index changes.
		Dim iOKForMatch As Integer
		Dim sTempName As String
		' Counts only those unique hits that AddressControl also accepted; a count of exactly 1
		' lets the invoice be marked matched with the name-checked values.
		Dim iFinishedForThisInvoice As Integer
		Dim oMyERPDal2, oMyERPDal3 As valdeNia.DAL
		Dim sSQL As String
		Dim oInvoice As valdeNia.Invoice
		Dim oFreeText As valdeNia.Freetext
		Dim i, i2, lCounter As Long
		Dim sErrorString As String
		Dim aTmpArray() As String
		' Holds the MATCH_InvoiceIndex of the invoice whose hits are being collected; it is -1
		' before the first number, so the first pass does not flush anything.
		Dim iTempInvoiceIndex As Integer
		Dim bCelebAccountOK, bUniqeInvoiceno, bMatchOnName As Boolean
		Dim sTempERPName, sTempERPAddress, sTempERPZip As String
		Dim aSpecialArray(,,) As String
		Dim sSpecial_Galrator As String
		' The company number is fixed at 1 and is used both to read the setup query and as
		' Company_ID on the GALRATOR connections.
		Dim lCompanyNo As Long = 1

		Try

			' This is the default result; each Case overwrites it only on its own success paths,
			' and GARDAVEX_KONTO sets it back to False at its end.
			SpecialMatch_Gardavex_Inkasso = False

			Select Case sNameOfRule

				Case "GARDAVEX_GALRATOR"

					' The ERP query for the Galrator check is read from the company setup. If no
					' row is tagged GALRATOR_SPECIFICATION, sSpecial_Galrator stays empty and the
					' rule does nothing.
					aSpecialArray = GetERPDBInfo(lCompanyNo, 5)
					sSpecial_Galrator = ""
					' Scans the third dimension of the setup array, where slot (0, 4, i) is the
					' tag and (0, 0, i) the query text; the first tagged entry wins.
					For i = 0 To aSpecialArray.GetUpperBound(2)
						If aSpecialArray(0, 4, i) = "GALRATOR_SPECIFICATION" Then
							sSpecial_Galrator = aSpecialArray(0, 0, i)
							Exit For
						End If
					Next i

					' VB's And evaluates both sides, so Array_IsEmpty and EmptyString are both
					' called even when the first test already fails.
					If Not Array_IsEmpty(aInvDesc) And Not EmptyString(sSpecial_Galrator) Then

						i = 0
						' Index 0 is skipped because the SAK rules use that slot as a flag. Each
						' non-empty pattern is applied through MATCH_ExtractInvoiceNo, and the
						' loop below walks the results with MATCH_FirstInvoice and
						' MATCH_NextInvoice.
						For i = 1 To UBound(aInvDesc, 2)
							If Len(aInvDesc(iDescriptionType, i)) > 0 Then
								' The leading-zero count is cleared before each pattern so that a
								' value left over from an earlier pattern does not carry over.
								oPayment.MATCH_NoOfLeadingZeros = 0
								oPayment.MATCH_InvoiceDescription = aInvDesc(iDescriptionType, i)
								oPayment.MATCH_ExtractInvoiceNo()
							End If
						Next i

						' Check every invoicenumber in the paymentline
						oPayment.MATCH_FirstInvoice()
						' Both flags cover every extracted number of the payment.
						bMatchedBefore = False
						bMatchOK = True
						' Makes one pass per extracted number; MATCH_NextInvoice at the end of the
						' body advances even when the query returned nothing.
						For i = 1 To oPayment.MATCH_PossibleNumberOfInvoices

							' A fresh connection is built for every number, and the one from the
							' previous pass is closed first so that only one stays open.
							If Not oMyERPDal2 Is Nothing Then
								oMyERPDal2.Close()
							End If
							oMyERPDal2 = New valdeNia.DAL
							oMyERPDal2.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
							oMyERPDal2.Company_ID = lCompanyNo
							oMyERPDal2.DBProfile_ID = oClient.DBProfile_ID
							' Profile 99 is mapped to profile 1; both branches of this If
							' overwrite the plain assignment just above.
							If oClient.DBProfile_ID = 99 Then
								oMyERPDal2.DBProfile_ID = 1
							Else
								oMyERPDal2.DBProfile_ID = oClient.DBProfile_ID
							End If

							If oMyERPDal2.ConnectToDB() = False Then
								Throw New Exception(oMyERPDal2.ErrorMessage)
							End If
							' The whole query is uppercased before the placeholders are filled.
							' Placeholder spelling therefore does not matter (CompareMethod.Text),
							' but any literal in the query also becomes uppercase. Quotes in the
							' number are doubled, so 12'3 becomes 12''3.
							sSQL = Replace(UCase(sMySQL), "BB_INVOICEIDENTIFIER", Replace(Trim(oPayment.MATCH_InvoiceNumber), "'", "''"), 1, -1, CompareMethod.Text)
							' Here the amount is inserted with Str(), unquoted
							' and unscaled, unlike the SAK and KID rules below.
							sSQL = Replace(sSQL, "BB_Amount", Trim$(Str(oPayment.MON_InvoiceAmount)), 1, -1, CompareMethod.Text)
							' The payer account is trimmed and its quotes doubled before it fills
							' BB_AccountNo.
							sSQL = Replace(sSQL, "BB_AccountNo", Replace(oPayment.E_Account.Trim(), "'", "''"), 1, -1, CompareMethod.Text)

							oMyERPDal2.SQL = sSQL

							' A failed execute here throws nothing; the pass simply moves on to
							' the next number.
							If oMyERPDal2.Reader_Execute() Then
								If oMyERPDal2.Reader_HasRows Then

									' Hit from BackOffice database, now
									' Open up PelnoVik ERP database
									If Not oMyERPDal3 Is Nothing Then
										oMyERPDal3.Close()
									End If
									oMyERPDal3 = New valdeNia.DAL
									oMyERPDal3.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
									oMyERPDal3.Company_ID = lCompanyNo
									oMyERPDal3.DBProfile_ID = oClient.DBProfile_ID
									If oClient.DBProfile_ID = 99 Then
										oMyERPDal3.DBProfile_ID = 1
									Else
										oMyERPDal3.DBProfile_ID = oClient.DBProfile_ID
									End If

									If oMyERPDal3.ConnectToDB() = False Then
										Throw New Exception(oMyERPDal3.ErrorMessage)
									End If

									' Each row of the first query is checked on its own, and its
									' Saksnr, Id and BBRET_AMOUNT columns fill the GALRATOR query.
									While oMyERPDal2.Reader_ReadRecord()

										' This per-row flag stays False when Saksnr is empty, when
										' the query fails or when it returns no rows.
										bCelebAccountOK = False

										If Not EmptyString(oMyERPDal2.Reader_GetString("Saksnr", True)) Then
											' String.Replace is case-sensitive, so the
											' GALRATOR_SPECIFICATION query must contain
											' BB_InvoiceIdentifier, BB_ID and BB_Amount spelled
											' exactly like this.
											sErrorString = sSpecial_Galrator.Replace("BB_InvoiceIdentifier", Replace(oMyERPDal2.Reader_GetString("Saksnr", True), "'", "''"))
											sErrorString = sErrorString.Replace("BB_ID", Replace(oMyERPDal2.Reader_GetString("Id", True), "'", "''"))
											sErrorString = sErrorString.Replace("BB_Amount", Replace(oMyERPDal2.Reader_GetString("BBRET_AMOUNT", True), "'", "''"))

											oMyERPDal3.SQL = sErrorString

											If oMyERPDal3.Reader_Execute() Then
												If oMyERPDal3.Reader_HasRows Then
													bMatchedBefore = True
													bCelebAccountOK = True
													' Only the first row of the GALRATOR result is used,
													' even if more rows came back.
													oMyERPDal3.Reader_ReadRecord()

													' One new invoice is added per confirmed row with
													' MATCH_Original False, so it keeps MATCH_Final True
													' when the original invoices are later unfinalised.
													' CDbl converts the BBRET_Amount text, and
													' non-numeric text throws into the Catch.
													oInvoice = oPayment.Invoices.Add()
													oInvoice.MON_InvoiceAmount = CDbl(oMyERPDal3.Reader_GetString("BBRET_Amount", True))
													oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
													oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
													oInvoice.CustomerNo = oMyERPDal3.Reader_GetString("BBRET_CustomerNo", True)
													oInvoice.InvoiceNo = oMyERPDal3.Reader_GetString("BBRET_InvoiceNo", True)

													oInvoice.MATCH_Final = True
													oInvoice.MATCH_Matched = True
													oInvoice.MATCH_Original = False
													oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.Matched
													oInvoice.MATCH_ID = oMyERPDal3.Reader_GetString("BBRET_MatchID", True)
													oInvoice.StatusCode = "02"
													oInvoice.VB_Profile = oPayment.VB_Profile
												Else
													' No Hit on subnumbers
												End If
											End If
										End If

										' A single unconfirmed row is enough to make the whole
										' payment only partly matched, even if other rows were
										' confirmed.
										If Not bCelebAccountOK Then
											' no hit on subnumbers from BackOffice celeb
											bMatchOK = False

											' Contains is case-sensitive, but oMyERPDal2.SQL holds
											' the uppercased query, so a column written as
											' BBRET_FreeText is still found. Its text is then
											' attached as a freetext to the invoice at Item(1).
											If oMyERPDal2.SQL.Contains("BBRET_FREETEXT") Then
												oFreeText = oPayment.Invoices.Item(1).Freetexts.Add()
												oFreeText.Qualifier = 3 ' Payer reference
												oFreeText.Text = oMyERPDal2.Reader_GetString("BBRET_FreeText", True)
											End If
										End If

									End While

								Else
									' No hit on Gardavex invoicenumber
								End If
							End If

							' The advance comes after the row handling so that each number is
							' visited once, whatever its query returned.
							oPayment.MATCH_NextInvoice()
						Next i

					End If

					' Connections are closed here on the normal path; the Catch does the same on
					' failure.
					If Not oMyERPDal2 Is Nothing Then
						oMyERPDal2.Close()
						oMyERPDal2 = Nothing
					End If
					If Not oMyERPDal3 Is Nothing Then
						oMyERPDal3.Close()
						oMyERPDal3 = Nothing
					End If


					' bMatchedBefore is True when at least one row was confirmed; the original
					' invoices then stop being final, so only the added ones count.
					If bMatchedBefore Then
						' Mark the other invoices in PelnoVik as match = NO - setting Final to FALSE
						For Each oInvoice In oPayment.Invoices
							If oInvoice.MATCH_Original = True Then
								oInvoice.MATCH_Final = False
							End If
						Next oInvoice
						SpecialMatch_Gardavex_Inkasso = True
						' bMatchOK stays True only if every row of every number was confirmed. For
						' example, two rows with one confirmed give PartlyMatched, and the result
						' is still True.
						If bMatchOK Then
							oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
							oPayment.MATCH_HowMatched = "Avstemt Galrator"
						Else
							' Cleared only for a partly matched Galrator payment.
							bCheckMatchingTotals = False
							oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.PartlyMatched
							oPayment.MATCH_HowMatched = "Delavstemt Galrator"
						End If

					Else
						' Do not tick this invoice, clean up in the MATCHING_ functions
						oPayment.MATCH_Reset()
					End If

				' Each extracted number is checked against the KID layouts, cut if needed and
				' looked up; the final decision comes from MATCH_OnInvoiceNo.
				Case "GARDAVEX_KID"


					If Not Array_IsEmpty(aInvDesc) Then
						i = 0
						For i = 1 To UBound(aInvDesc, 2)
							If Len(aInvDesc(iDescriptionType, i)) > 0 Then
								oPayment.MATCH_NoOfLeadingZeros = 0
								oPayment.MATCH_InvoiceDescription = aInvDesc(iDescriptionType, i)
								oPayment.MATCH_ExtractInvoiceNo()
							End If
						Next i

						' Check every invoicenumber in the paymentline
						oPayment.MATCH_FirstInvoice()
						For i = 1 To oPayment.MATCH_PossibleNumberOfInvoices

							' Every layout row whose length equals the number's length is tried,
							' without stopping at the first fit. Once a row has cut the number,
							' later rows are compared against the shorter number.
							For i2 = 0 To UBound(aKIDDesc, 2)
								If Len(oPayment.MATCH_InvoiceNumber) = Val(aKIDDesc(0, i2)) Then
									bMatchOnSaksNr = False
									' Method 10 uses AddCDV10digit and anything else uses
									' AddCDV11digit, each over every character but the last; the
									' number fits when its last character equals the result. For a
									' row of length 9, the first 8 characters are passed and the
									' 9th is compared.
									If Val(aKIDDesc(7, i2)) = 10 Then
										If Right(oPayment.MATCH_InvoiceNumber, 1) = AddCDV10digit(Left(oPayment.MATCH_InvoiceNumber, Val(aKIDDesc(0, i2)) - 1)) Then
											bMatchOnSaksNr = True
										End If
									Else
										If Right(oPayment.MATCH_InvoiceNumber, 1) = AddCDV11digit(Left(oPayment.MATCH_InvoiceNumber, Val(aKIDDesc(0, i2)) - 1)) Then
											bMatchOnSaksNr = True
										End If
									End If

									If bMatchOnSaksNr Then
										' We have found (and removed) the record we sent to Gardavex from the original
										' invoicenumber
										If Not (aKIDDesc(5, i2) = "-1" Or aKIDDesc(6, i2) = "-1") Then
											' The start comes from column 5 and the length from
											' column 6; for example, start 3 and length 5 turn
											' 123456789 into 34567.
											oPayment.MATCH_InvoiceNumber = Mid(oPayment.MATCH_InvoiceNumber, Val(aKIDDesc(5, i2)), Val(aKIDDesc(6, i2)))
										End If

										sSQL = Replace(UCase(sMySQL), "BB_INVOICEIDENTIFIER", Replace(Trim(oPayment.MATCH_InvoiceNumber), "'", "''"), 1, -1, CompareMethod.Text)
										' The amount is divided by 100 and quoted. Str puts a
										' leading space before non-negative numbers, so 12550
										' becomes ' 125.5' in the query.
										sSQL = Replace(sSQL, "BB_Amount", "'" & Str(oPayment.MON_InvoiceAmount / 100) & "'", 1, -1, CompareMethod.Text)

										oMyERPDal.SQL = sSQL

										If oMyERPDal.Reader_Execute(iArrayIndex) Then

											Do While oMyERPDal.Reader_ReadERPRecord()
												' Only a result with Reader_Count 1 is used; any
												' other count leaves the loop with the payment's
												' MATCH_ values unchanged for this number.
												If oMyERPDal.Reader_Count = 1 Then
													' The amount is taken from the invoice that the
													' current number came from, picked by
													' MATCH_InvoiceIndex through Val.
													oPayment.MATCH_InvoiceAmount = oPayment.Invoices.Item(Val(oPayment.MATCH_InvoiceIndex)).MON_InvoiceAmount

													' Each value is copied only when the rule's query
													' names the matching BBRET_ column, looked up
													' case-insensitively in the raw sMySQL.
													If InStr(1, sMySQL, "BBRET_CustomerNo", CompareMethod.Text) > 0 Then
														oPayment.MATCH_InvoiceCustomerNo = oMyERPDal.CustomerNo
													End If
													If InStr(1, sMySQL, "BBRET_ClientNo", CompareMethod.Text) > 0 Then
														oPayment.MATCH_ClientNo = oMyERPDal.ClientNo
													End If
													If InStr(1, sMySQL, "BBRET_MyField", CompareMethod.Text) > 0 Then
														oPayment.MATCH_MyField = oMyERPDal.MyField
													End If
													If InStr(1, sMySQL, "BBRET_Name", CompareMethod.Text) > 0 Then
														oPayment.MATCH_InvoiceERPName = oMyERPDal.Name
													End If
													If InStr(1, sMySQL, "BBRET_MatchID", CompareMethod.Text) > 0 Then
														oPayment.MATCH_InvoiceMatchID = oMyERPDal.MatchID
													End If
													If InStr(1, sMySQL, "BBRET_AKontoID", CompareMethod.Text) > 0 Then
														oPayment.MATCH_InvoiceAKontoID = oMyERPDal.AKontoID
													End If
													If InStr(1, sMySQL, "BBRET_GLID", CompareMethod.Text) > 0 Then
														oPayment.MATCH_InvoiceGLAccount = oMyERPDal.GLID
													End If

												Else
													' More than 1 hit - not unique match
													Exit Do
												End If

											Loop
										Else
											' A failed execute aborts the whole rule; the Catch
											' then resets the payment and rethrows.
											Throw New Exception(LRSCommon(45002) & oMyERPDal.ErrorMessage)
										End If

									End If

								End If

							Next i2
							oPayment.MATCH_NextInvoice()

						Next i

						' The client number is passed to MATCH_OnInvoiceNo only when the query
						' returns BBRET_ClientNo; otherwise an empty string is passed.
						If InStr(1, sMySQL, "BBRET_ClientNo", CompareMethod.Text) > 0 Then
							' ClientNumber may be lost
							SpecialMatch_Gardavex_Inkasso = oPayment.MATCH_OnInvoiceNo(True, oClient.ClientNo, False, lRounding, False)
						Else
							SpecialMatch_Gardavex_Inkasso = oPayment.MATCH_OnInvoiceNo(True, "", False, lRounding, False)
						End If

					End If

					If SpecialMatch_Gardavex_Inkasso Then
						' KID-avstemt
						oPayment.MATCH_HowMatched = "Avstemt på KID"
					End If

					' The reset runs after the result and HowMatched are set, on both success and
					' failure.
					oPayment.MATCH_Reset()
				' SAK and FAKTURAREF share one path. The number is optionally validated as a KID,
				' each extracted number is then looked up by number and amount, and the ERP name
				' and address are checked by AddressControl. Hits are collected per invoice and
				' written out when the invoice changes.
				Case "GARDAVEX_SAK", "GARDAVEX_FAKTURAREF"

					If Not Array_IsEmpty(aInvDesc) Then
						i = 0
						For i = 1 To UBound(aInvDesc, 2)
							If Len(aInvDesc(iDescriptionType, i)) > 0 Then
								oPayment.MATCH_NoOfLeadingZeros = 0
								oPayment.MATCH_InvoiceDescription = aInvDesc(iDescriptionType, i)
								oPayment.MATCH_ExtractInvoiceNo()
							End If
						Next i

						If oPayment.MATCH_PossibleNumberOfInvoices > 0 Then
							' KID validation runs only when slot 0 reads "True" or the payment
							' reports a KID pattern. It checks MATCH_InvoiceNumber as it stands
							' before MATCH_FirstInvoice, and the first fitting layout wins. If no
							' layout fits, nothing is looked up and the rule returns False.
							If aInvDesc(iDescriptionType, 0) = "True" Or oPayment.MATCH_ThisPatternIsKID = "True" Then
								For i2 = 0 To UBound(aKIDDesc, 2)
									bMatchOnSaksNr = False
									If Len(oPayment.MATCH_InvoiceNumber) = Val(aKIDDesc(0, i2)) Then
										If Val(aKIDDesc(7, i2)) = 10 Then
											If Right(oPayment.MATCH_InvoiceNumber, 1) = AddCDV10digit(Left(oPayment.MATCH_InvoiceNumber, Val(aKIDDesc(0, i2)) - 1)) Then
												bMatchOnSaksNr = True
											End If
										Else
											If Right(oPayment.MATCH_InvoiceNumber, 1) = AddCDV11digit(Left(oPayment.MATCH_InvoiceNumber, Val(aKIDDesc(0, i2)) - 1)) Then
												bMatchOnSaksNr = True
											End If
										End If
										If bMatchOnSaksNr Then
											' We have found (and removed) the record we sent to Gardavex from the original
											' invoicenumber
											' Check for special rules for cutting invoiceno
											If Not (aKIDDesc(5, i2) = "-1" Or aKIDDesc(6, i2) = "-1") Then
												' The cut part then goes through
												' RemoveLeadingCharacters with "0"; for example,
												' start 3 and length 5 on 100004567 give 00045
												' before that call.
												oPayment.MATCH_InvoiceNumber = RemoveLeadingCharacters(Mid(oPayment.MATCH_InvoiceNumber, Val(aKIDDesc(5, i2)), Val(aKIDDesc(6, i2))), "0")
											End If
											Exit For

										End If
									End If
								Next i2
							Else
								' The pattern is not a KID, so the number is looked up as it
								' stands.
								bMatchOnSaksNr = True
							End If


							If bMatchOnSaksNr Then
								' We have found a record in Gardavex which is unique for the
								' invoicenumber in this record

								sErrorString = ""
								' Must also check if name is part of Gardavex-invoice, - to be sure....
								If Len(Trim(oPayment.E_Name)) > 0 Then
									' The last word of the payer name is taken, and if it is AS,
									' A/S, ANS, NUF or DA it is dropped and the rest rejoined. For
									' example, "Nord Bygg AS" gives "NORD BYGG", while a name
									' without such a suffix keeps only its last word, uppercased.
									aTmpArray = Split(Trim(oPayment.E_Name), " ")
									sErrorString = UCase(aTmpArray(UBound(aTmpArray, 1)))
									If sErrorString = "AS" Or sErrorString = "A/S" Or sErrorString = "ANS" Or sErrorString = "NUF" Or sErrorString = "DA" Then
										sErrorString = ""
										For lCounter = 0 To UBound(aTmpArray, 1) - 1
											sErrorString = sErrorString & " " & aTmpArray(lCounter)
										Next lCounter
										sErrorString = UCase(Trim(sErrorString))
									End If
								End If

								oPayment.MATCH_FirstInvoice()
								bMatchOK = True
								bMatchedBefore = False
								iTempInvoiceIndex = -1
								Dim bIsTempInvoiceIndexDifferentFromInvoiceIndex As Boolean
								' One pass beyond the number count flushes the hits gathered for
								' the last invoice. With 2 numbers, passes 1 and 2 query and pass
								' 3 only flushes.
								For i = 1 To oPayment.MATCH_PossibleNumberOfInvoices + 1

									' We can not assume that Invoices in the same payment after enlargment are to be set matched both.
									If i > oPayment.MATCH_PossibleNumberOfInvoices Then
										bIsTempInvoiceIndexDifferentFromInvoiceIndex = True
									Else
										' A change of MATCH_InvoiceIndex means the previous
										' invoice's numbers are done; starting at -1 keeps the
										' first pass from flushing.
										If oPayment.MATCH_InvoiceIndex <> iTempInvoiceIndex Then
											If iTempInvoiceIndex <> -1 Then
												bIsTempInvoiceIndexDifferentFromInvoiceIndex = True
											Else
												bIsTempInvoiceIndexDifferentFromInvoiceIndex = False
											End If
										Else
											bIsTempInvoiceIndexDifferentFromInvoiceIndex = False
										End If
									End If

									If bIsTempInvoiceIndexDifferentFromInvoiceIndex Then
										' We have a new invoice with (new) invoicenumber
										' If we have a hit on one before, and the previous invoice had only one payment,
										' - set matched to this one and reset

										' - resett also the temporary values that keep previously matched information;
										If iFinishedForThisInvoice = 1 Then
											' Only one hit on name and amount, set this as matched
											oPayment.Invoices(iTempInvoiceIndex).MATCH_Matched = True
											oPayment.Invoices(iTempInvoiceIndex).MATCH_ID = sTempMatch_ID
											oPayment.Invoices(iTempInvoiceIndex).InvoiceNo = sTempFakturaRef
											oPayment.Invoices(iTempInvoiceIndex).CustomerNo = sTempCustomerNo
											oPayment.Invoices(iTempInvoiceIndex).MATCH_MatchType = valdeNia.BabelFiles.MatchType.Matched
											oPayment.Invoices(iTempInvoiceIndex).MATCH_ERPName = sTempName

											bMatchedBefore = True
										Else
											' Zero or several approved hits mean the payment is no
											' longer fully matched. If there was exactly one
											' unique hit without name approval, the invoice still
											' takes that hit's values as a proposal.
											bMatchOK = False

											If iOKForMatch = 1 Then
												bMatchedBefore = True
												oPayment.Invoices(iTempInvoiceIndex).MATCH_Matched = True
												oPayment.Invoices(iTempInvoiceIndex).MATCH_ID = sTempMatch_ID
												oPayment.Invoices(iTempInvoiceIndex).InvoiceNo = sOldInvoiceNo
												oPayment.Invoices(iTempInvoiceIndex).CustomerNo = sTempCustomerNo2
												oPayment.Invoices(iTempInvoiceIndex).MATCH_MatchType = valdeNia.BabelFiles.MatchType.Matched
												oPayment.Invoices(iTempInvoiceIndex).MATCH_ERPName = sTempName

											Else
												' We do not keep the other invoices hits
											End If

										End If

										' Clears the per-invoice collectors and starts collecting
										' for the new invoice.
										iOKForMatch = 0
										sOldInvoiceNo = ""
										sTempName = ""
										sTempFakturaRef = ""
										sTempCustomerNo = ""
										sTempCustomerNo2 = ""
										iFinishedForThisInvoice = 0
										iTempInvoiceIndex = oPayment.MATCH_InvoiceIndex
									End If

									' The extra flush pass stops here without running a query.
									If i > oPayment.MATCH_PossibleNumberOfInvoices Then
										Exit For
									End If

									' This is recorded on every querying pass so that the next
									' pass can see whether the invoice changed.
									iTempInvoiceIndex = oPayment.MATCH_InvoiceIndex
									' BB-Amount
									' use invoiceamounts, not paymentamounts
									sSQL = Replace(UCase(sMySQL), "BB_INVOICEIDENTIFIER", Replace(Trim(oPayment.MATCH_InvoiceNumber), "'", "''"), 1, -1, CompareMethod.Text)
									sSQL = Replace(sSQL, "BB_Amount", "'" & Str(oPayment.MON_InvoiceAmount / 100) & "'", 1, -1, CompareMethod.Text)

									oMyERPDal.SQL = sSQL

									If oMyERPDal.Reader_Execute(iArrayIndex) Then
										' Each unique row raises iOKForMatch and overwrites the *2
										' values, so when several rows arrive the last one wins.
										Do While oMyERPDal.Reader_ReadERPRecord()
											If oMyERPDal.Reader_Count = 1 Then
												iOKForMatch = iOKForMatch + 1
												sOldInvoiceNo = oMyERPDal.InvoiceNo
												sTempMatch_ID = oMyERPDal.MatchID
												sTempCustomerNo2 = oMyERPDal.CustomerNo

												bUniqeInvoiceno = False
												sTempERPName = ""
												sTempERPAddress = ""
												sTempERPZip = ""
												If InStr(1, sSQL, "BBRET_Name", CompareMethod.Text) > 0 Then
													sTempERPName = oMyERPDal.Name
												End If
												If InStr(1, sSQL, "BBRET_Address", CompareMethod.Text) > 0 Then
													sTempERPAddress = oMyERPDal.Address
												End If
												If InStr(1, sSQL, "BBRET_ZIP", CompareMethod.Text) > 0 Then
													sTempERPZip = oMyERPDal.ZIP
												End If
												' Name, address and ZIP are filled only when the
												' executed query mentions their BBRET_ columns, and
												' empty values are passed otherwise. The ERP name is
												' kept either way for MATCH_ERPName.
												If AddressControl(oPayment, sTempERPName, sTempERPAddress, sTempERPZip, True, True, True, True) Then
													sTempName = Trim(sTempERPName)
													bMatchOnName = True
													bUniqeInvoiceno = True
												Else
													sTempName = Trim(sTempERPName)
												End If
												If bUniqeInvoiceno Then
													sTempFakturaRef = oMyERPDal.InvoiceNo
													sTempCustomerNo = oMyERPDal.CustomerNo
													' Every approved hit raises this counter, so a
													' second approved hit for the same invoice pushes it
													' to 2, which blocks the name-checked match at
													' flush.
													iFinishedForThisInvoice = iFinishedForThisInvoice + 1
													If iNumberOfArrayEntries > 1 Then
														Exit For
													End If
												End If
											Else
												' More than 1 hit - not unique match
												Exit Do
											End If
										Loop
									Else
										' A query failure aborts the rule through the Catch.
										Throw New Exception(LRSCommon(45002) & oMyERPDal.ErrorMessage)
									End If

									oPayment.MATCH_NextInvoice()
								Next i

							End If
						End If
					End If

					' bMatchOK stays True only if every flushed invoice had exactly one approved
					' hit.
					If bMatchOK Then

						oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
						' The SAK and FAKTURAREF rules differ here only in the HowMatched text.
						If UCase(sNameOfRule) = "GARDAVEX_FAKTURAREF" Then
							oPayment.MATCH_HowMatched = "Avst. på fakt.ref. og navn"
						Else
							oPayment.MATCH_HowMatched = "Avst. på saksnr. og navn"
						End If
						SpecialMatch_Gardavex_Inkasso = True
					Else

						' Both sides of this If set the same status and result and differ only
						' slightly in the FAKTURAREF text. A proposal (ManyDistributed) is
						' reported when any invoice got values; otherwise the result is False.
						If oPayment.Invoices.Count > 1 Then
							If bMatchedBefore Then
								oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.ManyDistributed
								If (UCase(sNameOfRule) = "GARDAVEX_FAKTURAREF") Then
									oPayment.MATCH_HowMatched = "Forsl. på fakturaref., ikke navn"
								Else
									oPayment.MATCH_HowMatched = "Forsl. på saksnr., ikke navn"
								End If
								SpecialMatch_Gardavex_Inkasso = True
							Else
								SpecialMatch_Gardavex_Inkasso = False
							End If
						Else
							If bMatchedBefore Then
								oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.ManyDistributed
								If (UCase(sNameOfRule) = "GARDAVEX_FAKTURAREF") Then
									oPayment.MATCH_HowMatched = "Forsl. fakturaref, ikke navn"
								Else
									oPayment.MATCH_HowMatched = "Forsl. på saksnr., ikke navn"
								End If
								SpecialMatch_Gardavex_Inkasso = True
							Else
								SpecialMatch_Gardavex_Inkasso = False
							End If
						End If
					End If
					' The reset runs on every outcome of this rule.
					oPayment.MATCH_Reset()
				' Same flow as GARDAVEX_SAK, but the ERP client number is also carried to the
				' matched invoice.
				Case "GARDAVEX_SAK_NY"

					If Not Array_IsEmpty(aInvDesc) Then
						i = 0
						For i = 1 To UBound(aInvDesc, 2)
							If Len(aInvDesc(iDescriptionType, i)) > 0 Then
								oPayment.MATCH_NoOfLeadingZeros = 0
								oPayment.MATCH_InvoiceDescription = aInvDesc(iDescriptionType, i)
								oPayment.MATCH_ExtractInvoiceNo()
							End If
						Next i

						If oPayment.MATCH_PossibleNumberOfInvoices > 0 Then
							If aInvDesc(iDescriptionType, 0) = "True" Or oPayment.MATCH_ThisPatternIsKID = "True" Then
								For i2 = 0 To UBound(aKIDDesc, 2)
									bMatchOnSaksNr = False
									If Len(oPayment.MATCH_InvoiceNumber) = Val(aKIDDesc(0, i2)) Then
										If Val(aKIDDesc(7, i2)) = 10 Then
											If Right(oPayment.MATCH_InvoiceNumber, 1) = AddCDV10digit(Left(oPayment.MATCH_InvoiceNumber, Val(aKIDDesc(0, i2)) - 1)) Then
												bMatchOnSaksNr = True
											End If
										Else
											If Right(oPayment.MATCH_InvoiceNumber, 1) = AddCDV11digit(Left(oPayment.MATCH_InvoiceNumber, Val(aKIDDesc(0, i2)) - 1)) Then
												bMatchOnSaksNr = True
											End If
										End If
										If bMatchOnSaksNr Then
											' We have found (and removed) the record we sent to Gardavex from the original
											' invoicenumber
											' Check for special rules for cutting invoiceno
											If Not (aKIDDesc(5, i2) = "-1" Or aKIDDesc(6, i2) = "-1") Then
												oPayment.MATCH_InvoiceNumber = RemoveLeadingCharacters(Mid(oPayment.MATCH_InvoiceNumber, Val(aKIDDesc(5, i2)), Val(aKIDDesc(6, i2))), "0")
											End If
											Exit For

										End If
									End If
								Next i2
							Else
								bMatchOnSaksNr = True
							End If


							If bMatchOnSaksNr Then
								' We have found a record in Gardavex which is unique for the
								' invoicenumber in this record

								sErrorString = ""
								' Must also check if name is part of Gardavex-invoice, - to be sure....
								If Len(Trim(oPayment.E_Name)) > 0 Then
									aTmpArray = Split(Trim(oPayment.E_Name), " ")
									sErrorString = UCase(aTmpArray(UBound(aTmpArray, 1)))
									If sErrorString = "AS" Or sErrorString = "A/S" Or sErrorString = "ANS" Or sErrorString = "NUF" Or sErrorString = "DA" Then
										sErrorString = ""
										For lCounter = 0 To UBound(aTmpArray, 1) - 1
											sErrorString = sErrorString & " " & aTmpArray(lCounter)
										Next lCounter
										sErrorString = UCase(Trim(sErrorString))
									End If
								End If

								oPayment.MATCH_FirstInvoice()
								bMatchOK = True
								bMatchedBefore = False
								iTempInvoiceIndex = -1
								Dim bIsTempInvoiceIndexDifferentFromInvoiceIndex As Boolean
								' This is the same collecting loop as in the SAK rule. The flush
								' also writes MATCH_ClientNo: from the approved hit when there was
								' exactly one, otherwise from the last unique hit.
								For i = 1 To oPayment.MATCH_PossibleNumberOfInvoices + 1

									' We can not assume that Invoices in the same payment after enlargment are to be set matched both.
									If i > oPayment.MATCH_PossibleNumberOfInvoices Then
										bIsTempInvoiceIndexDifferentFromInvoiceIndex = True
									Else
										If oPayment.MATCH_InvoiceIndex <> iTempInvoiceIndex Then
											If iTempInvoiceIndex <> -1 Then
												bIsTempInvoiceIndexDifferentFromInvoiceIndex = True
											Else
												bIsTempInvoiceIndexDifferentFromInvoiceIndex = False
											End If
										Else
											bIsTempInvoiceIndexDifferentFromInvoiceIndex = False
										End If
									End If

									If bIsTempInvoiceIndexDifferentFromInvoiceIndex Then
										' We have a new invoice with (new) invoicenumber
										' If we have a hit on one before, and the previous invoice had only one payment,
										' - set matched to this one and reset

										' - resett also the temporary values that keep previously matched information;
										If iFinishedForThisInvoice = 1 Then ' Only one hit on name and amount, set this as matched
											oPayment.Invoices(iTempInvoiceIndex).MATCH_Matched = True
											oPayment.Invoices(iTempInvoiceIndex).MATCH_ID = sTempMatch_ID
											oPayment.Invoices(iTempInvoiceIndex).InvoiceNo = sTempFakturaRef
											oPayment.Invoices(iTempInvoiceIndex).CustomerNo = sTempCustomerNo
											oPayment.Invoices(iTempInvoiceIndex).MATCH_ClientNo = sTempClientNo
											oPayment.Invoices(iTempInvoiceIndex).MATCH_MatchType = valdeNia.BabelFiles.MatchType.Matched
											oPayment.Invoices(iTempInvoiceIndex).MATCH_ERPName = sTempName
											bMatchedBefore = True
										Else
											bMatchOK = False

											If iOKForMatch = 1 Then
												bMatchedBefore = True
												oPayment.Invoices(iTempInvoiceIndex).MATCH_Matched = True
												oPayment.Invoices(iTempInvoiceIndex).MATCH_ID = sTempMatch_ID
												oPayment.Invoices(iTempInvoiceIndex).InvoiceNo = sOldInvoiceNo
												oPayment.Invoices(iTempInvoiceIndex).CustomerNo = sTempCustomerNo2
												oPayment.Invoices(iTempInvoiceIndex).MATCH_ClientNo = sTempClientNo2
												oPayment.Invoices(iTempInvoiceIndex).MATCH_MatchType = valdeNia.BabelFiles.MatchType.Matched
												oPayment.Invoices(iTempInvoiceIndex).MATCH_ERPName = sTempName

											Else
												' We do not keep the other invoices hits
											End If

										End If
										iOKForMatch = 0
										sOldInvoiceNo = ""
										sTempName = ""
										sTempFakturaRef = ""
										sTempCustomerNo = ""
										sTempClientNo = ""
										sTempCustomerNo2 = ""
										sTempClientNo2 = ""
										iFinishedForThisInvoice = 0
										iTempInvoiceIndex = oPayment.MATCH_InvoiceIndex
									End If

									If i > oPayment.MATCH_PossibleNumberOfInvoices Then
										Exit For
									End If

									iTempInvoiceIndex = oPayment.MATCH_InvoiceIndex
									' BB-Amount
									' use invoiceamounts, not paymentamounts
									sSQL = Replace(UCase(sMySQL), "BB_INVOICEIDENTIFIER", Replace(Trim(oPayment.MATCH_InvoiceNumber), "'", "''"), 1, -1, CompareMethod.Text)
									sSQL = Replace(sSQL, "BB_Amount", "'" & Str(oPayment.MON_InvoiceAmount / 100) & "'", 1, -1, CompareMethod.Text)

									oMyERPDal.SQL = sSQL

									If oMyERPDal.Reader_Execute(iArrayIndex) Then
										Do While oMyERPDal.Reader_ReadERPRecord()
											If oMyERPDal.Reader_Count = 1 Then
												iOKForMatch = iOKForMatch + 1
												sOldInvoiceNo = oMyERPDal.InvoiceNo
												sTempMatch_ID = oMyERPDal.MatchID
												sTempCustomerNo2 = oMyERPDal.CustomerNo
												' The client number is saved for the fallback write;
												' the approved hit's copy is saved below in
												' sTempClientNo.
												sTempClientNo2 = oMyERPDal.ClientNo
												bUniqeInvoiceno = False
												sTempERPName = ""
												sTempERPAddress = ""
												sTempERPZip = ""
												If InStr(1, sSQL, "BBRET_Name", CompareMethod.Text) > 0 Then
													sTempERPName = oMyERPDal.Name
												End If
												If InStr(1, sSQL, "BBRET_Address", CompareMethod.Text) > 0 Then
													sTempERPAddress = oMyERPDal.Address
												End If
												If InStr(1, sSQL, "BBRET_ZIP", CompareMethod.Text) > 0 Then
													sTempERPZip = oMyERPDal.ZIP
												End If
												If AddressControl(oPayment, sTempERPName, sTempERPAddress, sTempERPZip, True, True, True, True) Then
													sTempName = Trim(sTempERPName)
													bMatchOnName = True
													bUniqeInvoiceno = True
												Else
													sTempName = Trim(sTempERPName)
												End If

												If bUniqeInvoiceno Then

													sTempFakturaRef = oMyERPDal.InvoiceNo
													sTempCustomerNo = oMyERPDal.CustomerNo
													sTempClientNo = oMyERPDal.ClientNo

													iFinishedForThisInvoice = iFinishedForThisInvoice + 1
													If iNumberOfArrayEntries > 1 Then
														Exit For
													End If
												End If
											Else
												' More than 1 hit - not unique match
												Exit Do
											End If
										Loop
									Else
										Throw New Exception(LRSCommon(45002) & oMyERPDal.ErrorMessage)
									End If

									oPayment.MATCH_NextInvoice()
								Next i

							End If
						End If
					End If

					' Status and result follow the same rules as GARDAVEX_SAK.
					If bMatchOK Then

						oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
						' This case is reached only for GARDAVEX_SAK_NY, so the saksnr text is the
						' one always used here.
						If UCase(sNameOfRule) = "GARDAVEX_FAKTURAREF" Then
							oPayment.MATCH_HowMatched = "Avst. på fakt.ref. og navn"
						Else
							oPayment.MATCH_HowMatched = "Avst. på saksnr. og navn"
						End If
						SpecialMatch_Gardavex_Inkasso = True
					Else

						If oPayment.Invoices.Count > 1 Then
							If bMatchedBefore Then
								oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.ManyDistributed
								If UCase(sNameOfRule) = "GARDAVEX_FAKTURAREF" Then
									oPayment.MATCH_HowMatched = "Forsl. på fakturaref., ikke navn"
								Else
									oPayment.MATCH_HowMatched = "Forsl. på saksnr., ikke navn"
								End If
								SpecialMatch_Gardavex_Inkasso = True
							Else
								SpecialMatch_Gardavex_Inkasso = False
							End If
						Else
							If bMatchedBefore Then
								oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.ManyDistributed
								If UCase(sNameOfRule) = "GARDAVEX_FAKTURAREF" Then
									oPayment.MATCH_HowMatched = "Forsl. fakturaref, ikke navn"
								Else
									oPayment.MATCH_HowMatched = "Forsl. på saksnr., ikke navn"
								End If
								SpecialMatch_Gardavex_Inkasso = True
							Else
								SpecialMatch_Gardavex_Inkasso = False
							End If
						End If
					End If
					oPayment.MATCH_Reset()
				Case "GARDAVEX_KONTO"
					' Runs only on a payment that is not already ManyDistributed, with exactly one
					' invoice and an 11-character account whose 5th character is not 9.
					If Not oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.ManyDistributed Then
						If oPayment.Invoices.Count = 1 Then
							If Len(Trim(oPayment.E_Account)) = 11 Then
								' only Norwegian accounts - but not celeb (no account with 5th digit=9
								If Not Mid(oPayment.E_Account, 5, 1) = "9" Then
									' Unlike the other rules, sMySQL is not uppercased here; the
									' placeholder is still replaced case-insensitively.
									sSQL = Replace(sMySQL, "BB_AccountNo", Replace(Trim(oPayment.E_Account), "'", "''"), 1, -1, CompareMethod.Text)

									oMyERPDal.SQL = sSQL

									If oMyERPDal.Reader_Execute(iArrayIndex) Then

										Do While oMyERPDal.Reader_ReadERPRecord()

											' A single row with both an invoice number and a
											' customer number makes the payment a proposal on its
											' first invoice; empty values leave the payment
											' unchanged.
											If oMyERPDal.Reader_Count = 1 Then
												If Not oMyERPDal.InvoiceNo = "" Then
													If Not oMyERPDal.CustomerNo = "" Then
														oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.ManyDistributed
														oPayment.Invoices.Item(1).MATCH_Matched = True
														oPayment.MATCH_HowMatched = "Forslagsavstemt på konto"
														oPayment.Invoices.Item(1).MATCH_ID = oMyERPDal.MatchID
														oPayment.Invoices.Item(1).InvoiceNo = oMyERPDal.InvoiceNo
														oPayment.Invoices.Item(1).CustomerNo = oMyERPDal.CustomerNo
														oPayment.Invoices.Item(1).MATCH_MatchType = valdeNia.BabelFiles.MatchType.Matched
													End If
												End If

											Else
												'More than one hit - do nothing
												Exit Do
											End If

										Loop
									Else
										Throw New Exception(LRSCommon(45002) & oMyERPDal.ErrorMessage)
									End If
								End If
							End If
						End If
					End If
					' The result is False even when a proposal was just set, so the proposal shows
					' only through MATCH_Matched and MATCH_HowMatched.
					SpecialMatch_Gardavex_Inkasso = False
			End Select


		Catch ex As Exception
			' The payment is reset, and both GALRATOR connections are closed if open, before the
			' error is passed on.
			oPayment.MATCH_Reset()
			If Not oMyERPDal2 Is Nothing Then
				oMyERPDal2.Close()
				oMyERPDal2 = Nothing
			End If
			If Not oMyERPDal3 Is Nothing Then
				oMyERPDal3.Close()
				oMyERPDal3 = Nothing
			End If
			SpecialMatch_Gardavex_Inkasso = False
			' Only the message is kept; the type and stack of the caught exception are not passed
			' on.
			Throw New Exception(ex.Message)
		End Try

	End Function

End Module
