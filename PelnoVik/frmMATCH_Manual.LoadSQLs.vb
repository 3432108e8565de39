' LoadSQLs prepares the manual-matching form for a bank account. It finds the client for the
' account, loads that client's quick-posting accounts and KID descriptions, and reopens the ERP
' data connections when the client's database profile changes. It then renames, enables or hides
' the search menu entries and toolbar buttons from the query table aQueryArray. The form fields
' sOldAccountNo, sOldClientNo and iOldDBProfileID remember the previous call, so each stage reruns
' only when its key changes. oBabelFiles must hold at least one file, and aQueryArray must be
' filled before the call.
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports valdeNia

Partial Friend Class frmMATCH_Manual
	Inherits System.Windows.Forms.Form

	'The following array is used to hold information of the seek functions to run. The name of the seek
	' in textformat is located in the array aQueryArray(x,4)

	'Constants for corresponding menu entries and toolbar button

	Public Function LoadSQLs(ByRef sAccount As String) As Boolean
		Dim iCounter As Integer
		Dim sUID As String
		Dim sPWD As String
		Dim bReturnValue As Boolean = True
		Dim sClientNo As String
		Dim bUseERP As Boolean
		Dim bLoginOK As Boolean
		Dim sMySQL As String

		' The whole reload runs only when the account differs from the previous call. Calling
		' again with the same account returns True and changes nothing.
		If sOldAccountNo <> sAccount Then
			sOldAccountNo = sAccount
			' The client is looked up from the profile, the first file's setup ID, the file name
			' and the file number, so only item 1 of oBabelFiles matters here.
			oClient = Start.FindClient(oBabelFiles.VB_Profile, oBabelFiles.Item(1).VB_FileSetupID, sOldAccountNo, oBabelFiles.Item(1).FilenameIn, oBabelFiles.Item(1).VB_FilenameInNo, False)
			If Not oClient Is Nothing Then
				' Clearing sOldClientNo for client 901 forces the client-level reload on every
				' change of account, even when the client number stays the same.
				If sSpecial = "VISMA_COLLECTORS" And oClient.ClientNo = "901" Then
					sOldClientNo = ""
				End If
				' Client data reloads only when the client number changes. Two accounts of the
				' same client therefore share the quick-posting accounts, the KID descriptions and
				' the ERP connections.
				If sOldClientNo <> oClient.ClientNo Then
					sClientNo = oClient.ClientNo
					sOldClientNo = sClientNo
					' This first lookup (flag True) only supplies the observation account and
					' type, taken from rows 1 and 2 of column 0. An empty result raises error
					' 15704.
					aQuickPostingAccounts = bb_utils.GetQuickPostingAccounts(1, CShort(oClient.Client_ID), True)
					If Not vb_Utils.Array_IsEmpty(aQuickPostingAccounts) Then
						sObservationAccount = aQuickPostingAccounts(1, 0)
						sObservationType = aQuickPostingAccounts(2, 0)
					Else
						Err.Raise(15704, "LoadSQLs", lrs_BBExe.LRS(15704))
					End If
					' The array is fetched again with the flag False, and this result replaces the
					' one used for the observation account.
					aQuickPostingAccounts = bb_utils.GetQuickPostingAccounts(1, CShort(oClient.Client_ID), False)
					aKIDDesc = AutoMatch.FindKIDDescription(1, oClient, CInt(oClient.Client_ID), sAccount)

					If sSpecial = "VISMA_COLLECTORS" Then
						' This connection is created once and kept for the life of the form. Later
						' client changes reuse it instead of reconnecting.
						If oERPDal Is Nothing Then
							oERPDal = New valdeNia.DAL
							oERPDal.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
							oERPDal.TypeOfMatching = valdeNia.DAL.MatchingType.Manual
							If Not vb_Utils.EmptyString(sUID) Then
								oERPDal.UserID = sUID
							End If
							If Not vb_Utils.EmptyString(sPWD) Then
								oERPDal.Password = sPWD
							End If
							If Not vb_Utils.EmptyString(sClientNo) Then
								oERPDal.ERPClientNo = sClientNo
							End If
							oERPDal.Company_ID = oBabelFiles.VB_Profile.Company_ID
							oERPDal.DBProfile_ID = oClient.DBProfile_ID
							' A failed connection raises 24125 with the DAL's own message, so the
							' caller sees the database error text.
							If Not oERPDal.ConnectToDB() Then
								Err.Raise(24125, "LoadSQLs", oERPDal.ErrorMessage)
							End If
						End If
						sVismaCollectorsPossibleClients = bb_utils.VISMA_CollectorsRetriveClients(oERPDal, oClient, sAccount, oBabelFiles.VB_Profile.Company_ID.ToString)
					End If

					' The ERP connections are rebuilt only when the database profile changes.
					' Every existing connection, including the SISMO one, is closed and released
					' first, so none stays open against the previous profile.
					If iOldDBProfileID <> oClient.DBProfile_ID Then
						iOldDBProfileID = oClient.DBProfile_ID
						If Not oERPDal1 Is Nothing Then
							oERPDal1.Close()
							oERPDal1 = Nothing
						End If
						If Not oERPDal2 Is Nothing Then
							oERPDal2.Close()
							oERPDal2 = Nothing
						End If
						If Not oERPDal3 Is Nothing Then
							oERPDal3.Close()
							oERPDal3 = Nothing
						End If
						If Not oERPDal4 Is Nothing Then
							oERPDal4.Close()
							oERPDal4 = Nothing
						End If
						If Not oERPDal5 Is Nothing Then
							oERPDal5.Close()
							oERPDal5 = Nothing
						End If
						If Not oSISMODal Is Nothing Then
							oSISMODal.Close()
							oSISMODal = Nothing
						End If

						bUseERP = False
						' Each first-dimension row of aQueryArray describes one ERP source. The
						' Exit For stops the loop when it reaches index 4, so only rows 0 to 3 are
						' processed.
						For iERPArrayIndex = 0 To UBound(aQueryArray, 1)
							bUseERP = False
							If iERPArrayIndex > 3 Then
								Exit For
							End If
							' A row is used when its profile ID, stored as text in column 3 of
							' slot 0, equals the client's profile. Profile 99 matches every row.
							If oClient.DBProfile_ID = Val(aQueryArray(iERPArrayIndex, 3, 0)) Or oClient.DBProfile_ID = 99 Then
								bUseERP = True
							End If
							If bUseERP Then
								' The credentials are cleared for each row, so one row's login
								' never carries over to the next connection.
								sUID = ""
								sPWD = ""
								' The row's SQL, user and password sit in columns 0, 1 and 2 of
								' slot 0. When a login is needed, the stored user and password are
								' used to seed the login form.
								If bb_utils.HaveToShowLoginForm(aQueryArray(iERPArrayIndex, 0, 0), aQueryArray(iERPArrayIndex, 1, 0), aQueryArray(iERPArrayIndex, 2, 0)) Then
									sUID = aQueryArray(iERPArrayIndex, 1, 0)
									sPWD = aQueryArray(iERPArrayIndex, 2, 0)
									bLoginOK = AutoMatch.ShowLoginForm(sUID, sPWD)
								End If

								' The row index picks which connection field is filled: row 0 goes
								' to oERPDal1, row 1 to oERPDal2, and so on. Empty credentials or
								' client number leave the DAL's own values unchanged.
								If iERPArrayIndex = 0 Then
									oERPDal1 = New valdeNia.DAL
									oERPDal1.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
									oERPDal1.TypeOfMatching = valdeNia.DAL.MatchingType.Manual
									If Not vb_Utils.EmptyString(sUID) Then
										oERPDal1.UserID = sUID
									End If
									If Not vb_Utils.EmptyString(sPWD) Then
										oERPDal1.Password = sPWD
									End If
									If Not vb_Utils.EmptyString(sClientNo) Then
										oERPDal1.ERPClientNo = sClientNo
									End If
									oERPDal1.Company_ID = oBabelFiles.VB_Profile.Company_ID
									' With profile 99 each connection gets a fixed profile number
									' instead of the client's. For example, row 2 gives oERPDal3
									' the profile 3.
									If oClient.DBProfile_ID = 99 Then
										oERPDal1.DBProfile_ID = 1
									Else
										oERPDal1.DBProfile_ID = oClient.DBProfile_ID
									End If
									If Not oERPDal1.ConnectToDB() Then
										Err.Raise(24125, "LoadSQLs", oERPDal1.ErrorMessage)
									End If
								ElseIf iERPArrayIndex = 1 Then
									oERPDal2 = New valdeNia.DAL
									oERPDal2.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
									oERPDal2.TypeOfMatching = valdeNia.DAL.MatchingType.Manual
									If Not vb_Utils.EmptyString(sUID) Then
										oERPDal2.UserID = sUID
									End If
									If Not vb_Utils.EmptyString(sPWD) Then
										oERPDal2.Password = sPWD
									End If
									If Not vb_Utils.EmptyString(sClientNo) Then
										oERPDal2.ERPClientNo = sClientNo
									End If
									oERPDal2.Company_ID = oBabelFiles.VB_Profile.Company_ID
									If oClient.DBProfile_ID = 99 Then
										oERPDal2.DBProfile_ID = 2
									Else
										oERPDal2.DBProfile_ID = oClient.DBProfile_ID
									End If
									If Not oERPDal2.ConnectToDB() Then
										Err.Raise(24125, "LoadSQLs", oERPDal2.ErrorMessage)
									End If
								ElseIf iERPArrayIndex = 2 Then
									oERPDal3 = New valdeNia.DAL
									oERPDal3.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
									oERPDal3.TypeOfMatching = valdeNia.DAL.MatchingType.Manual
									If Not vb_Utils.EmptyString(sUID) Then
										oERPDal3.UserID = sUID
									End If
									If Not vb_Utils.EmptyString(sPWD) Then
										oERPDal3.Password = sPWD
									End If
									If Not vb_Utils.EmptyString(sClientNo) Then
										oERPDal3.ERPClientNo = sClientNo
									End If
									oERPDal3.Company_ID = oBabelFiles.VB_Profile.Company_ID
									If oClient.DBProfile_ID = 99 Then
										oERPDal3.DBProfile_ID = 3
									Else
										oERPDal3.DBProfile_ID = oClient.DBProfile_ID
									End If
									If Not oERPDal3.ConnectToDB() Then
										Err.Raise(24125, "LoadSQLs", oERPDal3.ErrorMessage)
									End If
								ElseIf iERPArrayIndex = 3 Then
									oERPDal4 = New valdeNia.DAL
									oERPDal4.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
									oERPDal4.TypeOfMatching = valdeNia.DAL.MatchingType.Manual
									If Not vb_Utils.EmptyString(sUID) Then
										oERPDal4.UserID = sUID
									End If
									If Not vb_Utils.EmptyString(sPWD) Then
										oERPDal4.Password = sPWD
									End If
									If Not vb_Utils.EmptyString(sClientNo) Then
										oERPDal4.ERPClientNo = sClientNo
									End If
									oERPDal4.Company_ID = oBabelFiles.VB_Profile.Company_ID
									If oClient.DBProfile_ID = 99 Then
										oERPDal4.DBProfile_ID = 4
									Else
										oERPDal4.DBProfile_ID = oClient.DBProfile_ID
									End If
									If Not oERPDal4.ConnectToDB() Then
										Err.Raise(24125, "LoadSQLs", oERPDal4.ErrorMessage)
									End If
								ElseIf iERPArrayIndex = 4 Then
									oERPDal5 = New valdeNia.DAL
									oERPDal5.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
									oERPDal5.TypeOfMatching = valdeNia.DAL.MatchingType.Manual
									If Not vb_Utils.EmptyString(sUID) Then
										oERPDal5.UserID = sUID
									End If
									If Not vb_Utils.EmptyString(sPWD) Then
										oERPDal5.Password = sPWD
									End If
									If Not vb_Utils.EmptyString(sClientNo) Then
										oERPDal5.ERPClientNo = sClientNo
									End If
									oERPDal5.Company_ID = oBabelFiles.VB_Profile.Company_ID
									If oClient.DBProfile_ID = 99 Then
										oERPDal5.DBProfile_ID = 4
									Else
										oERPDal5.DBProfile_ID = oClient.DBProfile_ID
									End If
									If Not oERPDal5.ConnectToDB() Then
										Err.Raise(24125, "LoadSQLs", oERPDal5.ErrorMessage)
									End If
								End If

								' For SISMO at run time, the set-code combo is refilled from the
								' behandling_type table through oERPDal1, shown as "id - name".
								' Outside run time two fixed entries are added. Because this sits
								' inside the row loop, it runs once for each matching row.
								If sSpecial = "SISMO" Then
									If vb_Utils.RunTime() Then
										sMySQL = "SELECT behandling_type_id, navn FROM behandling_type order by behandling_type_id ASC"
										oERPDal1.SQL = sMySQL
										If oERPDal1.Reader_Execute(-1) Then
											cmbSISMOSetCode.Items.Clear()
											Do While oERPDal1.Reader_ReadRecord()
												cmbSISMOSetCode.Items.Add(oERPDal1.Reader_GetString("behandling_type_id", True) & " - " & oERPDal1.Reader_GetString("navn", True))
											Loop
										Else
											' A failed query raises 45002 with the DAL message,
											' and the combo keeps the items it had before the
											' query ran.
											Err.Raise(45002, , oERPDal1.ErrorMessage)
										End If
										cmbSISMOSetCode.SelectedIndex = 0
									Else
										cmbSISMOSetCode.Items.Add("00 - KID")
										cmbSISMOSetCode.Items.Add("01 - Ikke KID")
										cmbSISMOSetCode.SelectedIndex = 0
									End If
								End If

								' Search names come from column 4 of the row. Slot 1 names the
								' amount search, slot 2 the account search, slot 3 the invoice
								' search and slots 4 to 10 the free searches.
								sNameSeekAmount = aQueryArray(iERPArrayIndex, 4, 1)
								sNameSeekAccount = aQueryArray(iERPArrayIndex, 4, 2)
								sNameSeekInvoice = aQueryArray(iERPArrayIndex, 4, 3)
								sNameSeekFree1 = aQueryArray(iERPArrayIndex, 4, 4)
								sNameSeekFree2 = aQueryArray(iERPArrayIndex, 4, 5)
								' Slots 6 to 10 are read only when the third dimension is large
								' enough. Otherwise sNameSeekFree3 to 7 keep whatever values they
								' already held.
								If UBound(aQueryArray, 3) > 5 Then
									sNameSeekFree3 = aQueryArray(iERPArrayIndex, 4, 6)
								End If
								If UBound(aQueryArray, 3) > 6 Then
									sNameSeekFree4 = aQueryArray(iERPArrayIndex, 4, 7)
								End If
								If UBound(aQueryArray, 3) > 7 Then
									sNameSeekFree5 = aQueryArray(iERPArrayIndex, 4, 8)
								End If
								If UBound(aQueryArray, 3) > 8 Then
									sNameSeekFree6 = aQueryArray(iERPArrayIndex, 4, 9)
								End If
								If UBound(aQueryArray, 3) > 9 Then
									sNameSeekFree7 = aQueryArray(iERPArrayIndex, 4, 10)
								End If

								' Every slot is scanned. A column-1 value of 8 marks the SQL that
								' checks whether a payment is still open in the ERP system, and 9
								' marks the retrieve-all SQL. When several slots carry the same
								' code, the last one wins.
								If bERPSQLExist Then
									For iCounter = 0 To UBound(aQueryArray, 3)
										If Val(aQueryArray(iERPArrayIndex, 1, iCounter)) = 8 Then
											sCheckERPSQL = aQueryArray(iERPArrayIndex, 0, iCounter)
										End If
										If Val(aQueryArray(iERPArrayIndex, 1, iCounter)) = 9 Then
											sRetrieveAllFromERPSQL = aQueryArray(iERPArrayIndex, 0, iCounter)
										End If
									Next iCounter
									' Checking open payments needs the check SQL, so a missing one
									' with the check switched on stops loading with error 1.
									If vb_Utils.EmptyString(sCheckERPSQL) And bCheckIfPaymentIsOpenInERP Then
										Err.Raise(1, "LoadSQLs", "PelnoVik is not able to find a SQL " & vbCrLf & "that checks if the payment in PelnoVik also is open in the ERP-system.")
									End If
								End If

								' The menu text and the matching toolbar tooltip use the same
								' name, so both always show the same label.
								mnuFindAmount.Text = sNameSeekAmount
								mnuFindCustomer.Text = sNameSeekAccount
								mnuFindInvoice.Text = sNameSeekInvoice
								mnuSeekFree1.Text = sNameSeekFree1
								mnuSeekFree2.Text = sNameSeekFree2
								mnuSeekFree3.Text = sNameSeekFree3
								mnuSeekFree4.Text = sNameSeekFree4
								mnuSeekFree5.Text = sNameSeekFree5
								mnuSeekFree6.Text = sNameSeekFree6
								mnuSeekFree7.Text = sNameSeekFree7
								ToolbarMatchManual.Items(BtnFindAmount).ToolTipText = sNameSeekAmount
								ToolbarMatchManual.Items(BtnFindAccount).ToolTipText = sNameSeekAccount
								ToolbarMatchManual.Items(BtnFindInvoice).ToolTipText = sNameSeekInvoice
								ToolbarMatchManual.Items(BtnSeekFree1).ToolTipText = sNameSeekFree1
								ToolbarMatchManual.Items(BtnSeekFree2).ToolTipText = sNameSeekFree2
								ToolbarMatchManual.Items(BtnSeekFree3).ToolTipText = sNameSeekFree3
								ToolbarMatchManual.Items(BtnSeekFree4).ToolTipText = sNameSeekFree4
								ToolbarMatchManual.Items(BtnSeekFree5).ToolTipText = sNameSeekFree5
								ToolbarMatchManual.Items(BtnSeekFree6).ToolTipText = sNameSeekFree6
								ToolbarMatchManual.Items(BtnSeekFree7).ToolTipText = sNameSeekFree7

								' A search is offered only when its slot holds SQL text in column
								' 0. For amount, account and invoice the toolbar button is enabled
								' or disabled. The free searches show or hide their button
								' instead.
								If Len(aQueryArray(iERPArrayIndex, 0, 1)) > 0 Then
									ToolbarMatchManual.Items(BtnFindAmount).Enabled = True
									mnuFindAmount.Enabled = True
								Else
									ToolbarMatchManual.Items(BtnFindAmount).Enabled = False
									mnuFindAmount.Enabled = False
									' Once a menu entry is hidden here, it is never made visible
									' again by this method, even if a later row has SQL for it.
									mnuFindAmount.Visible = False
								End If
								If Len(aQueryArray(iERPArrayIndex, 0, 2)) > 0 Then
									ToolbarMatchManual.Items(BtnFindAccount).Enabled = True
									mnuFindCustomer.Enabled = True
								Else
									ToolbarMatchManual.Items(BtnFindAccount).Enabled = False
									mnuFindCustomer.Enabled = False
									mnuFindCustomer.Visible = False
								End If
								If Len(aQueryArray(iERPArrayIndex, 0, 3)) > 0 Then
									ToolbarMatchManual.Items(BtnFindInvoice).Enabled = True
									mnuFindInvoice.Enabled = True
								Else
									ToolbarMatchManual.Items(BtnFindInvoice).Enabled = False
									mnuFindInvoice.Enabled = False
									mnuFindInvoice.Visible = False
								End If
								If Len(aQueryArray(iERPArrayIndex, 0, 4)) > 0 Then
									ToolbarMatchManual.Items(BtnSeekFree1).Visible = True
									mnuSeekFree1.Enabled = True
								Else
									ToolbarMatchManual.Items(BtnSeekFree1).Visible = False
									mnuSeekFree1.Enabled = False
									mnuSeekFree1.Visible = False
								End If
								If Len(aQueryArray(iERPArrayIndex, 0, 5)) > 0 Then
									ToolbarMatchManual.Items(BtnSeekFree2).Visible = True
									mnuSeekFree2.Enabled = True
								Else
									ToolbarMatchManual.Items(BtnSeekFree2).Visible = False
									mnuSeekFree2.Enabled = False
									mnuSeekFree2.Visible = False
								End If
								If UBound(aQueryArray, 3) > 5 Then
									If Len(aQueryArray(iERPArrayIndex, 0, 6)) > 0 Then
										ToolbarMatchManual.Items(BtnSeekFree3).Visible = True
										mnuSeekFree3.Enabled = True
									Else
										ToolbarMatchManual.Items(BtnSeekFree3).Visible = False
										mnuSeekFree3.Enabled = False
										mnuSeekFree3.Visible = False
									End If
								End If
								' For free searches 4 to 7, the entries are hidden only when the
								' third dimension is too small. An empty SQL inside the range
								' leaves the earlier enabled and visible state as it was.
								If UBound(aQueryArray, 3) > 6 Then
									If Len(aQueryArray(iERPArrayIndex, 0, 7)) > 0 Then
										ToolbarMatchManual.Items(BtnSeekFree4).Visible = True
										mnuSeekFree4.Enabled = True
									End If
								Else
									ToolbarMatchManual.Items(BtnSeekFree4).Visible = False
									mnuSeekFree4.Enabled = False
									mnuSeekFree4.Visible = False
								End If
								If UBound(aQueryArray, 3) > 7 Then
									If Len(aQueryArray(iERPArrayIndex, 0, 8)) > 0 Then
										ToolbarMatchManual.Items(BtnSeekFree5).Visible = True
										mnuSeekFree5.Enabled = True
									End If
								Else
									ToolbarMatchManual.Items(BtnSeekFree5).Visible = False
									mnuSeekFree5.Enabled = False
									mnuSeekFree5.Visible = False
								End If
								If UBound(aQueryArray, 3) > 8 Then
									If Len(aQueryArray(iERPArrayIndex, 0, 9)) > 0 Then
										ToolbarMatchManual.Items(BtnSeekFree6).Visible = True
										mnuSeekFree6.Enabled = True
									End If
								Else
									ToolbarMatchManual.Items(BtnSeekFree6).Visible = False
									mnuSeekFree6.Enabled = False
									mnuSeekFree6.Visible = False
								End If
								If UBound(aQueryArray, 3) > 9 Then
									If Len(aQueryArray(iERPArrayIndex, 0, 10)) > 0 Then
										ToolbarMatchManual.Items(BtnSeekFree7).Visible = True
										mnuSeekFree7.Enabled = True
									End If
								Else
									ToolbarMatchManual.Items(BtnSeekFree7).Visible = False
									mnuSeekFree7.Enabled = False
									mnuSeekFree7.Visible = False
								End If
							End If
						Next iERPArrayIndex
						' After Exit For the index is 4 and after a full loop it is UBound plus 1.
						' Subtracting 1 leaves the last row visited in the form field: for example
						' 3 after Exit For, or 2 when UBound is 2.
						iERPArrayIndex = iERPArrayIndex - 1
					End If
				End If
			Else
				' When no client is found the user gets a message and False is returned.
				' sOldAccountNo has already been updated, though, so a repeat call with the same
				' account returns True without looking again.
				MsgBox(lrs_BBExe.LRS(19702, sAccount), MsgBoxStyle.Information)
				bReturnValue = False
			End If
		End If

		' False comes only from a missing client. All other failures are raised as errors, not
		' returned.
		Return bReturnValue

	End Function

End Class
