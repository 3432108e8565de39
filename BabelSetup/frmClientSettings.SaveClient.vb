' Saves the client being edited on this settings form, together with its linked profiles, accounts
' and difference accounts, by building SQL text and running it through oMyDal. It first collects
' change flags from the detail sub-forms and refuses to save an existing client that has no
' profile or no account. For a client with no ID yet, it checks that the client number is free and
' inserts a skeleton Client row. Then, in a fixed order, it updates the Client row, adds and
' removes ClientFormat links, inserts, updates and deletes Account and MATCH_DiffAccounts rows,
' and ends with SavePattern, whose result is returned. The shared form state bClientSavedAlready,
' bAnythingChanged, iClient_ID and the list items' itemdata carry progress between calls, and a
' statement that fails to run raises an exception instead of returning False.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class frmClientSettings
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' bAsk is ByRef, so the caller also sees it forced to False when a client with no ID is saved.
	''' When it is True, a Yes/No question is asked before anything is written.
	''' </summary>
	Private Function SaveClient(Optional ByRef bAsk As Boolean = False) As Boolean
		Dim sCompanyNo As String
		Dim nFileSetupID As Short
		Dim lFormatOut As Short
		Dim sTmp As String
		Dim bSaveingOK As Boolean
		Dim bAnswer As Boolean
		Dim iID As Short
		Dim iFormatID As Short
		Dim iAccountID As Short
		Dim bNewClient As Boolean
		Dim i As Short
		Dim bNewClientSaved As Boolean = False
		Dim sMySQL As String = ""
		Dim bClientChanged, bClientProfileChanged, bClientAutoBookChanged, bClientNotificationsChanged As Boolean
		Dim bDiffAccountsChanged, bAccountDetailChanged As Boolean
		
		bNewClient = Not bClientSavedAlready
		
		If bNewClient Then
			
			' The detail form's flag is not reset here because the UPDATE builder below reads it
			' again to decide whether the detail columns are written, and it resets the flag
			' there.
			bClientChanged = frmClientDetail.AnythingChanged()
			If bClientChanged Then
				bAnythingChanged = True
				' The number and name are copied only when the detail form changed, so otherwise
				' sClientNo and sClientName keep the values they already had.
				sClientNo = frmClientDetail.txtClientNo.Text
				sClientName = frmClientDetail.txtClientName.Text
			End If
			
			bClientProfileChanged = Me.frmClientProfiles.AnythingChanged()
			If bClientProfileChanged Then
				bAnythingChanged = True
			End If
			
			'XNET 18.04.2017 - Added next 4 IFs
			bClientAutoBookChanged = frmClientAutoBook.AnythingChanged()
			' Nothing later reads the auto-book or notification flags, so they are cleared as soon
			' as they have been folded into bAnythingChanged.
			If bClientAutoBookChanged Then
				bAnythingChanged = True
				frmClientAutoBook.ResetAnythingChanged()
			End If
			bClientNotificationsChanged = frmClientNotifications.AnythingChanged()
			If bClientNotificationsChanged Then
				bAnythingChanged = True
				frmClientNotifications.ResetAnythingChanged()
			End If
			' The difference-account flag is also cleared at once, since the diff-account lists
			' are written below whatever it says.
			bDiffAccountsChanged = frmDiffAccountDetail.AnythingChanged()
			If bDiffAccountsChanged Then
				bAnythingChanged = True
				'XNET 05.06.2013
				frmDiffAccountDetail.ResetAnythingChanged()
				
				'XNET 04.09.2013
				cmdShowMatchDiff.Enabled = True
			End If
			
			'XNET 28.01.2014
			bAccountDetailChanged = frmAccountDetail.AnythingChanged()
			If bAccountDetailChanged Then
				bAnythingChanged = True
			End If
			
			
			
			'XNET 02.02.2013
			'XNET 01.11.2011
			'1.)We have to check if there are no profiles or accounts
			' OR whether something has been changed. If no changes we would not need to
			' save anything
			If bAnythingChanged And (lstProfiles.Items.Count = 0 Or lstAccounts.Items.Count = 0) And iClient_ID <> 0 Then
				'XNET 02.02.2013
				If lstProfiles.Items.Count = 0 Then
					' Reached only for a client that already has an ID, has pending changes and
					' has an empty profile or account list. A client with iClient_ID = 0 is never
					' blocked here. If both lists are empty, the profile message is the one shown.
					MsgBox(LRS(60496), MsgBoxStyle.Exclamation) 'Den må tilordnes minst en profile til klienten...
				Else
					MsgBox(LRS(60600), MsgBoxStyle.Exclamation) 'Den må tilordnes minst en konto til klienten...
				End If
				' Nothing is written, but bAnythingChanged is still cleared at the end, so a
				' repeated call without new edits passes this check.
				SaveClient = False
			Else
				
				SaveClient = True
				bSaveingOK = True
				' Every statement in this method is limited to company 1.
				sCompanyNo = "1"
				
				' The uniqueness check runs only for a client not yet in the table, which is when
				' the number would become a new row.
				If bAnythingChanged And iClient_ID = 0 Then
					' check that the number is really unique
					sMySQL = "SELECT ClientNo FROM Client " & "WHERE Company_ID = " & sCompanyNo & "And ClientNo = '" & SqlText(sClientNo) & "'"
					
					oMyDal.SQL = sMySQL
					
					If oMyDal.Reader_Execute() Then
						If oMyDal.Reader_HasRows Then
							' Any returned row means the number is taken. One message is shown and
							' the loop stops after the first row.
							Do While oMyDal.Reader_ReadRecord()
								MsgBox(Trim(sClientNo) & " - " & LRS(60375), MsgBoxStyle.Exclamation) '" - Klientnummer er allerede i bruk - rett opp!"
								bSaveingOK = False
								Exit Do
							Loop
						End If
					Else
						Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
					End If
					
					' A client being created is saved without the confirmation question.
					bAsk = False
					
				End If
				
				' if bSaveingOK and bNotChanged then no need to do anything
				If bSaveingOK Then
					
					If bAnythingChanged Then
						
						If bAsk Then
							bAnswer = (MsgBox(LRS(60343) & " " & sClientNo & " " & sClientName & " ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "PelnoVik") = MsgBoxResult.Yes)
						Else
							bAnswer = True ' assume that we saved - but not saved if something failed in the settings
						End If
						
						If bAnswer Then
							
							' A client without an ID first gets a skeleton row, because every
							' later statement addresses the client by Client_ID.
							If iClient_ID = 0 Then
								' Get a new Client_ID
								sMySQL = "SELECT MAX(Client_ID) AS NewID FROM Client WHERE Company_ID = " & sCompanyNo
								
								oMyDal.SQL = sMySQL
								
								If oMyDal.Reader_Execute() Then
									If oMyDal.Reader_HasRows Then
										Do While oMyDal.Reader_ReadRecord()
											' With Option Strict Off the string is converted for
											' the addition, so a MAX of "7" gives a new Client_ID
											' of 8. Client IDs are numbered across company 1.
											iClient_ID = oMyDal.Reader_GetString("NewID") + 1
										Loop
									Else
										' Used only when the reader returns no row at all.
										iClient_ID = 1
									End If
								Else
									Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
								End If
								
								' A blank name is replaced by "-" so the inserted row has a
								' non-empty Name.
								If EmptyString(sClientName) Then '18.01.2011 New do - We must finish this record!
									sClientName = "-"
								End If
								' Only the key, number, name and an empty VoucherType are
								' inserted. The UPDATE below fills the remaining columns in the
								' same call.
								sMySQL = "INSERT INTO Client(Company_ID, Client_ID, ClientNo, Name, VoucherType) VALUES("
								sMySQL = sMySQL & sCompanyNo & ", " & iClient_ID.ToString & ", '" & SqlText(sClientNo) & "', '" & SqlText(sClientName) & "', ''" 'XNET - 04.06.2010, added VoucherType = ''
								sMySQL = sMySQL & ")"
								oMyDal.SQL = sMySQL
								
								If oMyDal.ExecuteNonQuery Then
									' Exactly one inserted row counts as success. Any other count
									' throws.
									If oMyDal.RecordsAffected = 1 Then
									Else
										Throw New Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
									End If
								Else
									Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
								End If
								
								bNewClientSaved = True
							End If
							
							'Save the client unconditionally
							'XNET 05-06-2013
							With Me.frmClientDetail
								' Each fragment appended below ends with a comma so the next one
								' can follow. ClientGroup comes last without a comma, then the
								' WHERE clause. When the detail form reports no change, only
								' DBProfile_ID and ClientGroup are set.
								sMySQL = "UPDATE Client SET "
								
								'XNET 05.06.2013
								If .AnythingChanged Then
									'XNET 09.10.2011 Added UpDate ResetAnyThingChanged
									.ResetAnythingChanged()
									
									' City and CountryCode are always written as empty strings
									' whenever this block runs.
									sMySQL = sMySQL & "ClientNo = '" & SqlText(sClientNo)
									sMySQL = sMySQL & "', Name= '" & SqlText(sClientName)
									sMySQL = sMySQL & "', City = '"
									sMySQL = sMySQL & "', CountryCode = '"
									sMySQL = sMySQL & "', CompNo = '" & SqlText(Trim(.txtCompanyNo.Text))
									sMySQL = sMySQL & "', Division = '" & SqlText(Trim(.txtDivision.Text)) & "', "
									sMySQL = sMySQL & "MsgID_Variable = '" & SqlText(Trim(.txtMsgId_Variable.Text)) & "', "
									' CLng needs numeric text. An empty or non-numeric entry
									' throws before this UPDATE is sent, after the skeleton row
									' may already have been inserted.
									sMySQL = sMySQL & "HistoryDelDays = " & CLng(Trim(.txtHistoryDeleteDays.Text)).ToString & ", "
									
									'XNET 02.02.2023 - Added Validationlevel
									If .lstValidationLevel.SelectedIndex = 0 Then
										' The list position is mapped to the stored level:
										' position 0 gives 0, position 1 gives 2, position 2 gives
										' 4, and no selection (-1) or any other position gives 0.
										sMySQL = sMySQL & "ValidationLevel = 0, "
									ElseIf .lstValidationLevel.SelectedIndex = 1 Then
										sMySQL = sMySQL & "ValidationLevel = 2, "
									ElseIf .lstValidationLevel.SelectedIndex = 2 Then
										sMySQL = sMySQL & "ValidationLevel = 4, "
									Else
										sMySQL = sMySQL & "ValidationLevel = 0, "
									End If
									
									'29.12.2015 - Added SocialSecurityNo
									sMySQL = sMySQL & "SocialSecurityNo = '" & SqlText(Trim(.txtSocialSecurityNo.Text)) & "', "
									
									'09.02.2009
									If .chkUseStateBankText.CheckState = System.Windows.Forms.CheckState.Checked Then
										' Check boxes are written as the literals True and False.
										' An indeterminate state counts as False.
										sMySQL = sMySQL & "UseStateBankText = True, "
									Else
										sMySQL = sMySQL & "UseStateBankText = False, "
									End If
									
									'08.10.2013
									If .chkSEPASingle.CheckState = System.Windows.Forms.CheckState.Checked Then
										sMySQL = sMySQL & "SEPASingle = True, "
									Else
										sMySQL = sMySQL & "SEPASingle = False, "
									End If
									
									'29.07.2019
									If .chkSavePaymentData.CheckState = System.Windows.Forms.CheckState.Checked Then
										sMySQL = sMySQL & "SavePaymentData = True, "
									Else
										sMySQL = sMySQL & "SavePaymentData = False, "
									End If
									'XNET 27.02.2019
									If .chkEndToEndRefFromPelnoVik.CheckState = System.Windows.Forms.CheckState.Checked Then
										sMySQL = sMySQL & "EndToEndRefFromPelnoVik = True, "
									Else
										sMySQL = sMySQL & "EndToEndRefFromPelnoVik = False, "
									End If
									
									'22.09.2014
									If Me.frmClientDetailISO20022.chkAdjustToSchema.CheckState = System.Windows.Forms.CheckState.Checked Then
										' These ISO 20022 check boxes belong to another sub-form
										' but are read only inside this block, so they are saved
										' only when the main detail form reports a change.
										sMySQL = sMySQL & "AdjustForSchemaValidation = True, "
									Else
										sMySQL = sMySQL & "AdjustForSchemaValidation = False, "
									End If
									
									'23.03.2017
									If Me.frmClientDetailISO20022.chkIBANToBBANNorway.CheckState = System.Windows.Forms.CheckState.Checked Then
										sMySQL = sMySQL & "AdjustToBBANNorway = True, "
									Else
										sMySQL = sMySQL & "AdjustToBBANNorway = False, "
									End If
									'17.04.2023
									If Me.frmClientDetailISO20022.chkIBANTOBBANSweden.CheckState = System.Windows.Forms.CheckState.Checked Then
										sMySQL = sMySQL & "AdjustToBBANSweden = True, "
									Else
										sMySQL = sMySQL & "AdjustToBBANSweden = False, "
									End If
									
									If Me.frmClientDetailISO20022.chkIBANToBBANDenmark.CheckState = System.Windows.Forms.CheckState.Checked Then
										sMySQL = sMySQL & "AdjustToBBANDenmark = True, "
									Else
										sMySQL = sMySQL & "AdjustToBBANDenmark = False, "
									End If
									
									'20.08.2020
									If Me.frmClientDetailISO20022.chkAllowDifferenceInCurrency.CheckState = System.Windows.Forms.CheckState.Checked Then
										sMySQL = sMySQL & "UseDifferentInvoiceAndPaymentCurrency = True, "
									Else
										sMySQL = sMySQL & "UseDifferentInvoiceAndPaymentCurrency = False, "
									End If
									
									'03.07.2013
									If Me.frmClientDetailISO20022.chkISOSplitOCR.CheckState = System.Windows.Forms.CheckState.Checked Then
										sMySQL = sMySQL & "ISOSplitOCR = True, "
									Else
										sMySQL = sMySQL & "ISOSplitOCR = False, "
									End If
									'03.07.2013
									If Me.frmClientDetailISO20022.chkISOSplitOCRWithCredits.CheckState = System.Windows.Forms.CheckState.Checked Then
										sMySQL = sMySQL & "ISOSplitOCRWithCredits = True, "
									Else
										sMySQL = sMySQL & "ISOSplitOCRWithCredits = False, "
									End If
									
									'10.12.2015
									If Me.frmClientDetailISO20022.chkISOSRedoFreetextToStruct.CheckState = System.Windows.Forms.CheckState.Checked Then
										sMySQL = sMySQL & "ISOSRedoFreetextToStruct = True, "
									Else
										sMySQL = sMySQL & "ISOSRedoFreetextToStruct = False, "
									End If
									
									'03.07.2013
									If Me.frmClientDetailISO20022.chkISODoNotGroup.CheckState = System.Windows.Forms.CheckState.Checked Then
										sMySQL = sMySQL & "ISODoNotGroup = True, "
									Else
										sMySQL = sMySQL & "ISODoNotGroup = False, "
									End If
									
									'XNET - 01.03.2011
									If Me.frmClientDetailISO20022.chkISORemoveBICInSEPA.CheckState = System.Windows.Forms.CheckState.Checked Then
										sMySQL = sMySQL & "ISORemoveBICInSEPA = True, "
									Else
										'XNET 27.03.2012
										sMySQL = sMySQL & "ISORemoveBICInSEPA = False, "
									End If
									
									'04.03.2016
									If Me.frmClientDetailISO20022.chkUseTransferCurrency.CheckState = System.Windows.Forms.CheckState.Checked Then
										sMySQL = sMySQL & "ISOUseTransferCurrency = True, "
									Else
										sMySQL = sMySQL & "ISOUseTransferCurrency = False, "
									End If
									
									'11.11.2016
									If Me.frmClientDetailISO20022.chkAdjustOverdueDates.CheckState = System.Windows.Forms.CheckState.Checked Then
										sMySQL = sMySQL & "ISOAdjustOverdueDates = True, "
									Else
										sMySQL = sMySQL & "ISOAdjustOverdueDates = False, "
									End If
									
									' The voucher numbers and types are trimmed text. The closing
									' comma after VoucherType2 lets the next column follow.
									sMySQL = sMySQL & "VoucherNo = '" & SqlText(Trim(.txtVoucherNo.Text)) & "'"
									sMySQL = sMySQL & ", VoucherType = '" & SqlText(Trim(.txtVoucherType.Text)) & "'"
									sMySQL = sMySQL & ", VoucherNo2 = '" & SqlText(Trim(.txtVoucherNo2.Text)) & "'"
									sMySQL = sMySQL & ", VoucherType2 = '" & SqlText(Trim(.txtVoucherType2.Text)) & "', "
									
									'XNET 08.04.2011
									If .optGetVNoBB.Checked Then
										' The first option stores 2 and the ERP option stores 1.
										' If neither is checked, 0 is stored.
										sMySQL = sMySQL & " HowToAddVoucherNo = 2, "
									ElseIf .optGetVNoERP.Checked Then 'ERP
										sMySQL = sMySQL & " HowToAddVoucherNo = 1, "
									Else 'All
										sMySQL = sMySQL & " HowToAddVoucherNo = 0, "
									End If
									
									'31.03.2011
									If .chkAddOnOcr.CheckState = System.Windows.Forms.CheckState.Checked Then
										sMySQL = sMySQL & "AddVoucherNoBeforeOCR = True, "
									Else
										sMySQL = sMySQL & "AddVoucherNoBeforeOCR = False, "
									End If
									If .chkAddVoucherCounter.CheckState = System.Windows.Forms.CheckState.Checked Then
										sMySQL = sMySQL & "AddCounterToVoucherNo = True, "
									Else
										sMySQL = sMySQL & "AddCounterToVoucherNo = False, "
									End If
									
									If EmptyString(.txtBB_Year.Text) Then
										' An empty year is filled with the current four-digit year
										' and written back to the text box, so the form shows the
										' value that was saved.
										.txtBB_Year.Text = VB6.Format(Now, "YYYY")
									End If
									
									sMySQL = sMySQL & " BB_Year = " & CLng(Trim(.txtBB_Year.Text)).ToString & ","
									If EmptyString(.txtBB_Period.Text) Then
										' An empty period becomes the two-digit current month.
										' CLng then stores it as a number, so "03" is saved as 3.
										.txtBB_Period.Text = VB6.Format(Now, "MM")
									End If
									sMySQL = sMySQL & " BB_Period = " & CLng(Trim(.txtBB_Period.Text)).ToString & ","
								End If
								
								' This is written on every save, even when the detail form is
								' unchanged. The selected item's itemdata is the profile ID, and
								' no selection stores 0.
								If cmbdbProfiles.SelectedIndex > -1 Then 'XNET 23.03.2011
									sMySQL = sMySQL & "DBProfile_ID = " & Trim(Str(cmbdbProfiles.Items.Item(cmbdbProfiles.SelectedIndex).itemdata)) & ","
								Else
									sMySQL = sMySQL & "DBProfile_ID = 0,"
								End If
								
								
								' A selected entry and typed text both store the trimmed combo
								' text. Only an empty box stores ''.
								If Me.frmClientDetail.cmbClientGroup.SelectedIndex > -1 Then
									sMySQL = sMySQL & "ClientGroup = '" & SqlText(Trim(Me.frmClientDetail.cmbClientGroup.Text)) & "'"
								Else
									'New code 27.04.2012 - If not selected, but something typed in, then we will use the typed value.
									If Me.frmClientDetail.cmbClientGroup.Text.Length > 0 Then
										sMySQL = sMySQL & "ClientGroup = '" & SqlText(Trim(Me.frmClientDetail.cmbClientGroup.Text)) & "'"
									Else
										sMySQL = sMySQL & "ClientGroup = ''"
									End If
								End If
								
								
								' Str gives a leading space for a positive ID, for example " 12",
								' which the SQL parser ignores.
								sMySQL = sMySQL & " WHERE Company_ID = " & sCompanyNo & " AND Client_ID ="
								sMySQL = sMySQL & Str(iClient_ID)
								
							End With
							
							oMyDal.SQL = sMySQL
							
							If oMyDal.ExecuteNonQuery Then
								' The Client row must match exactly once. Otherwise the save stops
								' here, before any profile or account is touched.
								If oMyDal.RecordsAffected = 1 Then
								Else
									Throw New Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
								End If
							Else
								Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
							End If
							
							' ClientFormat - Profiles
							For i = 0 To lstProfiles.Items.Count - 1
								' A positive itemdata marks a profile that is already linked, so
								' only items with itemdata of 0 or less are inserted.
								If lstProfiles.Items.Item(i).itemdata > 0 Then
									' profile already connected
									i = i
								Else
									
									' 04.07.07: Avoid using FilesetupID for profiles,
									' instead !!!
									' use itemstring - chop off the Shortname which is sure to be unique
									sTmp = CStr(lstProfiles.Items.Item(i).itemstring)
									
									' Keeps the trimmed text before the last "(", so "ABC (some
									' text)" becomes "ABC", which is looked up as the Shortname.
									' Text with no "(" makes InStrRev return 0, and Left with
									' length -1 throws an ArgumentException.
									sTmp = VB.Left(sTmp, InStrRev(sTmp, "(") - 1)
									sTmp = Trim(sTmp)
									
									' get the new FormatOUT, which will be FormatIN in ClientFormat
									sMySQL = "SELECT Filesetup_ID, FileSetupOut FROM Filesetup " & "WHERE Company_ID = " & sCompanyNo & " AND Shortname = '" & SqlText(sTmp) & "'"
									oMyDal.SQL = sMySQL
									
									If oMyDal.Reader_Execute() Then
										If oMyDal.Reader_HasRows Then
											Do While oMyDal.Reader_ReadRecord()
												' The profile's own Filesetup_ID becomes FormatIn
												' and its FileSetupOut becomes FormatOut of the
												' link. If several rows match, the last one read is
												' used.
												nFileSetupID = CShort(oMyDal.Reader_GetString("Filesetup_ID"))
												lFormatOut = CShort(oMyDal.Reader_GetString("FileSetupOut"))
											Loop
										Else
											' A profile name with no Filesetup row stops the save
											' with a message that contains the name.
											Throw New Exception(LRS(60603, sTmp))
										End If
									Else
										Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
									End If
									
									
									' ClientFormat
									sMySQL = "SELECT MAX(ClientFormat_ID) AS MaxID " & "FROM ClientFormat WHERE Company_ID = " & sCompanyNo
									' Get a new ID
									oMyDal.SQL = sMySQL
									
									If oMyDal.Reader_Execute() Then
										If oMyDal.Reader_HasRows Then
											Do While oMyDal.Reader_ReadRecord()
												' IDs are taken as MAX + 1 across the whole company
												' for each new link, so two new links after a MAX of
												' 20 get 21 and 22.
												iFormatID = CShort(oMyDal.Reader_GetString("MaxID")) + 1
											Loop
										Else
											iFormatID = 1
										End If
									Else
										Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
									End If
									
									sMySQL = "INSERT INTO ClientFormat "
									sMySQL = sMySQL & "(Company_ID, ClientFormat_ID, Client_ID, "
									sMySQL = sMySQL & "FormatIn, FormatOut, KIDStart, KIDLength, "
									sMySQL = sMySQL & "KIDValue) VALUES("
									sMySQL = sMySQL & sCompanyNo & ", "
									sMySQL = sMySQL & iFormatID.ToString & ", "
									sMySQL = sMySQL & iClient_ID.ToString & ", "
									sMySQL = sMySQL & nFileSetupID.ToString & ", "
									sMySQL = sMySQL & lFormatOut.ToString
									' -1 is stored in all three KID columns of a new link.
									sMySQL = sMySQL & ", -1, -1, -1)"
									
									oMyDal.SQL = sMySQL
									
									If oMyDal.ExecuteNonQuery Then
										If oMyDal.RecordsAffected = 1 Then
										Else
											Throw New Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
										End If
									Else
										Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
									End If
									
								End If
							Next i
							
							
							' Deletions run only when the profile form reports a change.
							If Me.frmClientProfiles.AnythingChanged() Then
								' Remove Profiles disconnected
								With Me.frmClientProfiles.lstPossible
									For i = 0 To .Items.Count - 1
										' Each lstPossible item whose itemdata is set is removed
										' by FormatIn equal to that itemdata for this client, and
										' exactly one row must be deleted.
										If .Items.Item(i).itemdata <> vbNullString Then
											' this profile has been disconnected
											sMySQL = "DELETE FROM ClientFormat WHERE Company_ID = " & sCompanyNo & " AND "
											sMySQL = sMySQL & "FormatIn = " & Str(.Items.Item(i).itemdata) & " AND " & "Client_ID = " & iClient_ID.ToString
											oMyDal.SQL = sMySQL
											
											If oMyDal.ExecuteNonQuery Then
												If oMyDal.RecordsAffected = 1 Then
												Else
													Throw New Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
												End If
											Else
												Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
											End If
										End If
									Next i
								End With
							End If
							' Cleared whether or not deletions ran, so the next save does not
							' delete the same links again.
							Me.frmClientProfiles.ResetAnythingChanged()
							
							iAccountID = 0
							
							' Account IDs are numbered per client, unlike the company-wide
							' ClientFormat and diff-account IDs.
							sMySQL = "SELECT MAX(Account_ID) AS MaxID " & "FROM Account WHERE Company_ID = " & sCompanyNo & " AND Client_ID = " & iClient_ID.ToString
							
							oMyDal.SQL = sMySQL
							
							If oMyDal.Reader_Execute() Then
								If oMyDal.Reader_HasRows Then
									Do While oMyDal.Reader_ReadRecord()
										' New accounts are numbered from this maximum: with a MAX
										' of 3, two new accounts get 4 and 5.
										iAccountID = CShort(oMyDal.Reader_GetString("MaxID"))
									Loop
								Else
									iAccountID = 0
								End If
							Else
								Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
							End If
							
							For i = 0 To lstAccounts.Items.Count - 1
								' An itemdata of 0 marks an account not yet in the table. Any
								' other value is its Account_ID.
								If lstAccounts.Items.Item(i).itemdata = 0 Then
									' New account - not yet saved
									iAccountID = iAccountID + 1
									
									sMySQL = "INSERT INTO Account "
									sMySQL = sMySQL & "(Company_ID, Client_ID, Account_ID, "
									sMySQL = sMySQL & "Account, GLAccount, GLResultsAccount, "
									sMySQL = sMySQL & "ConvertedAccount, ContractNo, AvtalegiroID, SWIFTAddr, CurrencyCode, DebitAccountCountryCode) VALUES("
									sMySQL = sMySQL & sCompanyNo & ", "
									sMySQL = sMySQL & iClient_ID.ToString & ", "
									sMySQL = sMySQL & iAccountID.ToString & ", "
									' Each account's columns come from xDelim over the item's
									' tab-separated itemstring, using positions 1 to 7, then 9 and
									' 10. Position 8 is not written. After the insert, the new ID
									' is stored in itemdata so the next save updates this row
									' instead.
									sTmp = Trim(xDelim(lstAccounts.Items.Item(i).itemstring, vbTab, 1))
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "', "
									sTmp = Trim(xDelim(lstAccounts.Items.Item(i).itemstring, vbTab, 2))
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "', "
									sTmp = Trim(xDelim(lstAccounts.Items.Item(i).itemstring, vbTab, 3))
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "', "
									sTmp = Trim(xDelim(lstAccounts.Items.Item(i).itemstring, vbTab, 4))
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "', "
									sTmp = Trim(xDelim(lstAccounts.Items.Item(i).itemstring, vbTab, 5))
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "', " '21.01.2008
									sTmp = Trim(xDelim(lstAccounts.Items.Item(i).itemstring, vbTab, 6))
									'XNET 20-06-2012 ADDED
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "',"
									sTmp = Trim(xDelim(lstAccounts.Items.Item(i).itemstring, vbTab, 7))
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "',"
									
									'XNET 28.01.2014
									sTmp = Trim(xDelim(lstAccounts.Items.Item(i).itemstring, vbTab, 9))
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "', "
									
									'XNET 24.01.2023
									sTmp = Trim(xDelim(lstAccounts.Items.Item(i).itemstring, vbTab, 10))
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "') "
									
									oMyDal.SQL = sMySQL
									
									If oMyDal.ExecuteNonQuery Then
										If oMyDal.RecordsAffected = 1 Then
										Else
											Throw New Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
										End If
									Else
										Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
									End If
									
									' put ID into listitem
									lstAccounts.Items.Item(i).itemdata = iAccountID
									
								Else
									' Old account - has ben changed after being loaded
									iAccountID = CShort(lstAccounts.Items.Item(i).itemdata)
									
									' Every account with an ID is rewritten on each save, whether
									' or not it was edited, and it must match exactly one row.
									sMySQL = "UPDATE Account SET "
									sMySQL = sMySQL & "Account = "
									sTmp = Trim(xDelim(lstAccounts.Items.Item(i).itemstring, vbTab, 1))
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "', "
									
									sMySQL = sMySQL & "GLAccount = "
									sTmp = Trim(xDelim(lstAccounts.Items.Item(i).itemstring, vbTab, 2))
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "', "
									
									sMySQL = sMySQL & "GLResultsAccount = "
									sTmp = Trim(xDelim(lstAccounts.Items.Item(i).itemstring, vbTab, 3))
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "', "
									
									' XNET 08.03.2010 - ConvertedAccount
									sMySQL = sMySQL & "ConvertedAccount = "
									sTmp = Trim(xDelim(lstAccounts.Items.Item(i).itemstring, vbTab, 4))
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "', "
									
									'XNET - 24.08.2011 - ContractNo
									sMySQL = sMySQL & "ContractNo = "
									sTmp = Trim(xDelim(lstAccounts.Items.Item(i).itemstring, vbTab, 5))
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "', "
									
									sMySQL = sMySQL & "AvtalegiroID = "
									sTmp = Trim(xDelim(lstAccounts.Items.Item(i).itemstring, vbTab, 6))
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "', "
									
									sMySQL = sMySQL & "SWIFTAddr = "
									sTmp = Trim(xDelim(lstAccounts.Items.Item(i).itemstring, vbTab, 7))
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "', "
									
									' XNET - 07.01.2015
									sMySQL = sMySQL & "CurrencyCode = "
									sTmp = Trim(xDelim(lstAccounts.Items.Item(i).itemstring, vbTab, 9))
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "', "
									
									sMySQL = sMySQL & "DebitAccountCountryCode="
									sTmp = Trim(xDelim(lstAccounts.Items.Item(i).itemstring, vbTab, 10))
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "' "
									
									sMySQL = sMySQL & "WHERE Company_ID = " & sCompanyNo & " AND "
									sMySQL = sMySQL & "Client_ID = " & iClient_ID.ToString & " AND "
									sMySQL = sMySQL & "Account_ID = " & iAccountID.ToString
									
									oMyDal.SQL = sMySQL
									
									If oMyDal.ExecuteNonQuery Then
										If oMyDal.RecordsAffected = 1 Then
										Else
											Throw New Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
										End If
									Else
										Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
									End If
								End If
								
							Next i
							
							' delete any accounts that is removed
							If Not Array_IsEmpty(aAccountsDeleted) Then
								'XNET - 26.06.2013
								For i = 0 To UBound(aAccountsDeleted)
									' Entries of 0 or less are ignored, so only accounts that had
									' an ID are deleted, each of which must remove exactly one
									' row.
									iAccountID = aAccountsDeleted(i)
									If iAccountID > 0 Then
										sMySQL = "DELETE FROM Account "
										sMySQL = sMySQL & "WHERE Company_ID = " & sCompanyNo & " AND "
										sMySQL = sMySQL & "Client_ID = " & iClient_ID.ToString & " AND "
										sMySQL = sMySQL & "Account_ID = " & iAccountID.ToString
										oMyDal.SQL = sMySQL
										
										If oMyDal.ExecuteNonQuery Then
											If oMyDal.RecordsAffected = 1 Then
											Else
												Throw New Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
											End If
										Else
											Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
										End If
									End If
								Next i
							End If
							
							' Cleared only after all account inserts, updates and deletes
							' succeeded.
							frmAccountDetail.ResetAnythingChanged()
							
							'Save Diff Accounts here.
							iID = 0 'This is the Match_DiffAccount_ID
							sCompanyNo = "1"
							' iFormatID is reused here as the next DiffAccount_ID, which is
							' numbered across the whole company.
							sMySQL = "SELECT MAX(DiffAccount_ID) AS MaxID " & "FROM MATCH_DiffAccounts " & "WHERE Company_ID = " & sCompanyNo
							oMyDal.SQL = sMySQL
							
							If oMyDal.Reader_Execute() Then
								If oMyDal.Reader_HasRows Then
									Do While oMyDal.Reader_ReadRecord()
										iFormatID = CShort(oMyDal.Reader_GetString("MaxID")) + 1
									Loop
								Else
									'Must(!) start with 1
									iFormatID = 1
								End If
							Else
								Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
							End If
							
							
							For i = 0 To lstDiffAccounts.Items.Count - 1
								
								' As with accounts, an itemdata of 0 marks a row to insert.
								If lstDiffAccounts.Items.Item(i).itemdata = 0 Then
									' New account - not yet saved
									sMySQL = "INSERT INTO MATCH_DiffAccounts "
									sMySQL = sMySQL & "(Company_ID, Client_ID, DiffAccount_ID, "
									sMySQL = sMySQL & "Name, Pattern, Type, Txt, [Function], VATCode, CurrencyCode) VALUES("
									sMySQL = sMySQL & sCompanyNo & ", "
									sMySQL = sMySQL & iClient_ID.ToString & ", "
									sMySQL = sMySQL & iFormatID.ToString & ", "
									' The name is trimmed and cut to 30 characters, so a
									' 35-character name keeps its first 30.
									sTmp = VB.Left(Trim(xDelim(lstDiffAccounts.Items.Item(i).itemstring, vbTab, 1)), 30)
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "', "
									sTmp = xDelim(lstDiffAccounts.Items.Item(i).itemstring, vbTab, 2)
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "', "
									' Position 4 goes to the numeric Type column through CLng, and
									' position 3 goes to Txt, so the positions do not follow the
									' column order. Positions 2, 3 and 6 are stored untrimmed.
									sTmp = xDelim(lstDiffAccounts.Items.Item(i).itemstring, vbTab, 4)
									sMySQL = sMySQL & CLng(Trim(sTmp)).ToString & ", "
									sTmp = xDelim(lstDiffAccounts.Items.Item(i).itemstring, vbTab, 3)
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "',"
									sTmp = xDelim(lstDiffAccounts.Items.Item(i).itemstring, vbTab, 5)
									sMySQL = sMySQL & "'" & SqlText(Trim(sTmp)) & "', "
									sTmp = xDelim(lstDiffAccounts.Items.Item(i).itemstring, vbTab, 6)
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "', "
									sTmp = xDelim(lstDiffAccounts.Items.Item(i).itemstring, vbTab, 7)
									sMySQL = sMySQL & "'" & SqlText(Trim(sTmp)) & "')"
									
									oMyDal.SQL = sMySQL
									
									If oMyDal.ExecuteNonQuery Then
										If oMyDal.RecordsAffected = 1 Then
										Else
											Throw New Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
										End If
									Else
										Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
									End If
									
									' Update that all Match_Diff with Match_Diff_AccountID = 0 should be =  iFormatID
									sMySQL = "UPDATE MATCH_Diff "
									' MATCH_Diff rows of the company still at 0 are pointed to the
									' new ID. Because this runs after each insert, when two diff
									' accounts are added in one save, all such rows go to the
									' first one.
									sMySQL = sMySQL & "SET Match_DiffAccountID = " & iFormatID.ToString
									sMySQL = sMySQL & " WHERE Match_DiffAccountID = 0 AND Company_ID = "
									sMySQL = sMySQL & sCompanyNo
									oMyDal.SQL = sMySQL
									
									If oMyDal.ExecuteNonQuery Then
										' Any number of updated rows, including none, is accepted
										' here.
										If oMyDal.RecordsAffected = 1 Then
										Else
											'No check here, there may be no match_diff rows
										End If
									Else
										Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
									End If
									
									' Each further insert in the same save gets the next ID.
									iFormatID = iFormatID + 1
								Else
									' Old account - has ben changed after being loaded
									iID = CShort(lstDiffAccounts.Items.Item(i).itemdata)
									
									' Every existing diff account is rewritten with the same
									' position-to-column mapping as the insert, keyed by the ID in
									' its itemdata.
									sMySQL = "UPDATE MATCH_DiffAccounts SET "
									sMySQL = sMySQL & "Name = "
									sTmp = VB.Left(Trim(xDelim(lstDiffAccounts.Items.Item(i).itemstring, vbTab, 1)), 30)
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "', "
									
									sMySQL = sMySQL & "Pattern = "
									sTmp = xDelim(lstDiffAccounts.Items.Item(i).itemstring, vbTab, 2)
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "', "
									
									sMySQL = sMySQL & "Type = "
									sTmp = xDelim(lstDiffAccounts.Items.Item(i).itemstring, vbTab, 4)
									sMySQL = sMySQL & CLng(Trim(sTmp)).ToString & ", "
									
									sMySQL = sMySQL & "Txt = "
									sTmp = xDelim(lstDiffAccounts.Items.Item(i).itemstring, vbTab, 3)
									sMySQL = sMySQL & "'" & SqlText(sTmp) & "', "
									
									sMySQL = sMySQL & "[Function] = "
									sTmp = xDelim(lstDiffAccounts.Items.Item(i).itemstring, vbTab, 5)
									sMySQL = sMySQL & "'" & SqlText(Trim(sTmp)) & "', "
									
									sTmp = xDelim(lstDiffAccounts.Items.Item(i).itemstring, vbTab, 6)
									sMySQL = sMySQL & "VATCode = '" & SqlText(sTmp) & "',"
									
									sTmp = xDelim(lstDiffAccounts.Items.Item(i).itemstring, vbTab, 7)
									sMySQL = sMySQL & "CurrencyCode = '" & SqlText(sTmp) & "'"
									
									sMySQL = sMySQL & "WHERE Company_ID = " & sCompanyNo & " AND "
									sMySQL = sMySQL & "Client_ID = " & iClient_ID.ToString & " AND "
									sMySQL = sMySQL & "DiffAccount_ID = " & iID.ToString
									
									oMyDal.SQL = sMySQL
									
									If oMyDal.ExecuteNonQuery Then
										If oMyDal.RecordsAffected = 1 Then
										Else
											Throw New Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
										End If
									Else
										Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
									End If
								End If
							Next i
							
							' Must delete any Diff Accounts that are deleted
							'XNET - 16.09.2013
							If Not Array_IsEmpty(aDiffAccountsDeleted) Then
								For i = 0 To UBound(aDiffAccountsDeleted)
									' The MATCH_Diff rows that refer to this ID are removed first,
									' in any number, and then the account row itself, which must
									' be exactly one.
									iID = aDiffAccountsDeleted(i)
									
									' need to update any Match_Diff before deleting
									'10.11.2008
									sMySQL = "DELETE FROM MATCH_Diff "
									sMySQL = sMySQL & "WHERE Company_ID = " & sCompanyNo & " AND "
									sMySQL = sMySQL & "MATCH_DiffAccountID = " & iID.ToString
									oMyDal.SQL = sMySQL
									
									If oMyDal.ExecuteNonQuery Then
									Else
										Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
									End If
									
									sMySQL = "DELETE FROM MATCH_DiffAccounts "
									sMySQL = sMySQL & "WHERE Company_ID = " & sCompanyNo & " AND "
									sMySQL = sMySQL & "Client_ID = " & iClient_ID.ToString & " AND "
									sMySQL = sMySQL & "DiffAccount_ID = " & iID.ToString
									oMyDal.SQL = sMySQL
									
									
									If oMyDal.ExecuteNonQuery Then
										If oMyDal.RecordsAffected = 1 Then
										Else
											Throw New Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
										End If
									Else
										Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
									End If
								Next i
							End If
							
							SaveClient = SavePattern(False)
							
						End If
						
					Else
						' nothing changed - OK
					End If
					
					' Set when the number check passed, even if the user answered No or nothing
					' had changed.
					bClientSavedAlready = True
				Else
					' Reached only when the client number was found to be in use.
					SaveClient = False
				End If
			End If
		Else
			' The client was saved earlier in this session, so nothing is checked or written.
			SaveClient = True
		End If
		
		' reset flag that data has changed
		bAnythingChanged = False
		
		' The first item of lstClients receives the newly inserted Client_ID.
		If bNewClientSaved Then
			bNewClientSaved = False
			' reset /set client name to changed name
			' SELECTED CLIENT
			lstClients.Items.Item(0).itemdata = iClient_ID
		End If
		
	End Function
	
	''' <summary>
	''' For example, Smith's is returned as Smith''s.
	''' </summary>
	Private Function SqlText(ByVal sValue As String) As String
		' doubles single quotes so the value stays inside its SQL string literal
		Return Replace(sValue, "'", "''")
	End Function
End Class
