' Manages the bank accounts of client 1 in company 1, reached through valdeNia.DAL, with
' frmAccountDetail as the shared modal editor. Each list item holds one account as a tab-separated
' string of eleven fields, with Account first and Client_ID last, and keeps Account_ID in
' ItemData. cmdShowAccounts_Click fills the editor from the selected item, rewrites the item and
' calls SaveAccountInfo to UPDATE the row. cmdAdd_Click first makes sure a Client row and
' ClientFormat rows exist, then opens an empty editor and calls SaveAccountInfo(True) to INSERT
' the account and append it to the list. The editor instance is reused, so each caller sets its
' field visibility, layout and text before showing it.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Friend Class frmZenmeTro_TBIW_Accounts
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' One editor instance serves both adding and editing; SaveAccountInfo reads its text boxes
	''' after ShowDialog returns, so the dialog must close before saving.
	''' </summary>
	Dim frmAccountDetail As New frmAccountDetail
	''' <summary>
	''' Reassigned for each account row appended in SaveAccountInfo; this initial empty item is not
	''' added to the list.
	''' </summary>
	Dim listitem As New _MyListBoxItem("", 0) ' 31.08.2018 - Added
	
	''' <summary>
	''' Prepares the client and format rows a new account depends on, then collects and inserts the
	''' account. Nothing is added when Filesetup has no rows, and a failed Filesetup query throws.
	''' Company_ID is fixed at 1, and the client created here is Client_ID 1 with ClientNo and Name
	''' TBI1.
	''' </summary>
	Private Sub cmdAdd_Click()
		Dim sMySQL As String = ""
		Dim sSql As String = ""
		Dim oMyDal As valdeNia.DAL = Nothing
		Dim oMySQLDal As valdeNia.DAL = Nothing

		Dim sCompany_ID As String
		Dim iMax As Integer
		Dim sFormatIn As String = ""
		Dim sFormatOut As String = ""

		sCompany_ID = "1"

		Try

		sMySQL = "SELECT * From Filesetup"
		oMyDal = New valdeNia.DAL
		oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB

		If Not oMyDal.ConnectToDB() Then
			Throw New Exception(oMyDal.ErrorMessage)
		End If

		oMyDal.SQL = sMySQL
		If oMyDal.Reader_Execute() Then
			If Not oMyDal.Reader_HasRows Then

				' No FileSetups defined
				MsgBox(LRS(60579), MsgBoxStyle.OkOnly, LRS(60298))

			Else
				' Add Client record
				sMySQL = "SELECT * From Client"
				oMyDal.SQL = sMySQL
				' The Client table is only checked for having any row, so the client insert below
				' runs only when the table is empty.
				If oMyDal.Reader_Execute() Then
					If Not oMyDal.Reader_HasRows Then

						sMySQL = "INSERT INTO Client(Company_ID, Client_ID, ClientNo, Name) VALUES("
						sMySQL = sMySQL & sCompany_ID & ", 1, 'TBI1', 'TBI1')"

						oMyDal.SQL = sMySQL
						If oMyDal.ExecuteNonQuery Then

							' A row count other than one is treated as failure even when the
							' command itself ran.
							If oMyDal.RecordsAffected = 1 Then
								'OK
							Else
								Throw New Exception("Unable to add client!" & vbCrLf & oMyDal.ErrorMessage)
							End If
						Else
							Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
						End If
					End If

					' Create Clientformats
					sMySQL = "SELECT MAX(ClientFormat_ID) AS MAX_ID From ClientFormat"
					oMyDal.SQL = sMySQL
					' iMax becomes the next free ClientFormat_ID: a null MAX on an empty table
					' gives 1, and MAX 7 gives 8. If the query fails or returns no row, iMax keeps
					' its default of 0.
					If oMyDal.Reader_Execute() Then
						If Not oMyDal.Reader_HasRows Then
						Else
							While oMyDal.Reader_ReadRecord
								If oMyDal.Reader_GetString("MAX_ID") = vbNullString Then
									iMax = 1
								Else
									iMax = Val(oMyDal.Reader_GetString("MAX_ID")) + 1
								End If
								Exit While
							End While
						End If
					End If

					' A second connection is used so the ClientFormat lookups and inserts do not
					' replace the Filesetup reader that the loop below is still reading on oMyDal.
					oMySQLDal = New valdeNia.DAL
					oMySQLDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
					If Not oMySQLDal.ConnectToDB() Then
						Throw New Exception(oMySQLDal.ErrorMessage)
					End If

					' Loop through all records in Filessetup (FormatIn)
					sMySQL = "SELECT * From Filesetup"
					oMyDal.SQL = sMySQL
					If oMyDal.Reader_Execute() Then
						While oMyDal.Reader_ReadRecord
							sFormatIn = oMyDal.Reader_GetString("FileSetup_ID")
							sFormatOut = oMyDal.Reader_GetString("FileSetupOut")

							' Do we have a ClientFormat-record for 1, sFormatIn and sFormatOut?
							sSql = "SELECT * From ClientFormat WHERE Client_ID = 1 AND "
							' FileSetup_ID and FileSetupOut are placed unquoted, so the columns
							' are compared as numbers.
							sSql = sSql & "FormatIn =" & sFormatIn & " AND "
							sSql = sSql & "FormatOut = " & sFormatOut
							oMySQLDal.SQL = sSql
							If oMySQLDal.Reader_Execute() Then
								' A format pair counts as present in either direction, (in, out)
								' or the swapped (out, in). A new ClientFormat is written only
								' when both lookups find no row, and it gets -1 in all three KID
								' columns.
								If Not oMySQLDal.Reader_HasRows Then
									' Do we have a ClientFormat-record for 1, sFormatOut and sFormatIn?
									sSql = "SELECT * From ClientFormat WHERE Client_ID = 1 AND "
									sSql = sSql & "FormatOut =" & sFormatIn & " AND "
									sSql = sSql & "FormatIn = " & sFormatOut
									oMySQLDal.SQL = sSql
									If oMySQLDal.Reader_Execute() Then
										If Not oMySQLDal.Reader_HasRows Then
											' No ClientFormats defined, so we have to add it
											sMySQL = "INSERT INTO ClientFormat "
											sMySQL = sMySQL & "(Company_ID, ClientFormat_ID, Client_ID, "
											sMySQL = sMySQL & "FormatIn, FormatOut, KIDStart, KIDLength, "
											sMySQL = sMySQL & "KIDValue) VALUES("
											sMySQL = sMySQL & sCompany_ID & ","
											sMySQL = sMySQL & Str(iMax) & ", "
											sMySQL = sMySQL & "1, "
											sMySQL = sMySQL & sFormatIn & ", "
											sMySQL = sMySQL & sFormatOut & ", "
											sMySQL = sMySQL & "-1, -1, -1)"

											oMySQLDal.SQL = sMySQL
											If oMySQLDal.ExecuteNonQuery Then

												If oMySQLDal.RecordsAffected = 1 Then
													'OK
												Else
													Throw New Exception("Error when Inserting into ClientFormat!" & vbCrLf & oMySQLDal.ErrorMessage)
												End If
											Else
												Throw New Exception(LRSCommon(45002) & vbCrLf & oMySQLDal.ErrorMessage)
											End If

										End If
									End If
								End If
							End If

							' iMax advances for every Filesetup row, inserted or not, so IDs can
							' skip. With MAX 7 and three rows of which only the third is missing,
							' that row gets ID 10.
							iMax = iMax + 1

						End While

						' Show frmRegnskapskode
						With Me.frmAccountDetail
							' Unlike the edit path, the Avtalegiro fields are hidden as well,
							' matching the INSERT in SaveAccountInfo, which has no column for
							' them. The country code pair is moved to fixed twip positions
							' converted to pixels.
							.lblAvtalegiro.Visible = False
							.txtAvtalegiro.Visible = False
							.lblBankGL.Visible = False
							.txtBankGL.Visible = False
							.lblResultGL.Visible = False
							.txtResultGL.Visible = False
							.lblContractNo.Visible = False
							.txtContractNo.Visible = False
							.cmdOCRSettings.Visible = False
							.lblAccountCountryCode.Left = VB6.TwipsToPixelsX(2865)
							.lblAccountCountryCode.Top = VB6.TwipsToPixelsY(3135)
							.txtAccountCountryCode.Left = VB6.TwipsToPixelsX(5265)
							.txtAccountCountryCode.Top = VB6.TwipsToPixelsY(3090)
							.lblAccountCountryCode.Visible = True
							.txtAccountCountryCode.Visible = True

							' Cleared because the shared editor still holds the last account
							' shown; the hidden GL and contract boxes are not cleared and are not
							' inserted.
							.txtAccountCountryCode.Text = vbNullString
							.txtAccountNo.Text = vbNullString
							.txtConverted.Text = vbNullString
							.txtCurrencyCode.Text = vbNullString
							.txtDebitAccountCountryCode.Text = vbNullString
							.txtSWIFTAdr.Text = vbNullString

						End With
						Me.frmAccountDetail.ShowDialog()
						' The new account is written with the values input in frmaccountDetail, or
						' empty when none were input.
						SaveAccountInfo(True)

					End If
				End If
			End If
		Else
			Throw New Exception("Unable to add client! - Error in oMyDal.Reader_Execute()" & vbCrLf & oMyDal.ErrorMessage)
		End If

		Finally
		' Both connections are closed whether the method finishes or throws.
		If Not oMyDal Is Nothing Then
			oMyDal.Close()
			oMyDal = Nothing
		End If
		If Not oMySQLDal Is Nothing Then
			oMySQLDal.Close()
			oMySQLDal = Nothing
		End If
		End Try
	End Sub

	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		' Hides rather than closes, so the form instance and its list survive.
		Me.Hide()
	End Sub
	
	Private Sub lstAccounts_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstAccounts.DoubleClick
		' Double-click reuses the edit path, with the show button as sender.
		cmdShowAccounts_Click(cmdShowAccounts, New System.EventArgs())
	End Sub
	
	Private Sub frmZenmeTro_TBIW_Accounts_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		' Applies the shared form styling first, then the localized captions.
		vb_Utils.FormvbStyle(Me, "dollar.jpg", 400, 60)
		
		FormLRSCaptions(Me)
	End Sub
	
	Private Sub cmdShowAccounts_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShowAccounts.Click
		Dim b As Boolean
		
		' Launch a dialog where Account can be changed
		
		b = (lstAccounts.SelectedIndex > -1)
		' only show if item in list
		If b Then
			' Show frmRegnskapskode
			With Me.frmAccountDetail
				' The Avtalegiro fields stay visible here, unlike when adding. The GL and contract
				' boxes are hidden but still filled below, so their values pass through unchanged
				' when the item is rebuilt.
				.lblBankGL.Visible = False
				.txtBankGL.Visible = False
				.lblResultGL.Visible = False
				.txtResultGL.Visible = False
				.lblContractNo.Visible = False
				.txtContractNo.Visible = False
				.cmdOCRSettings.Visible = False
				.lblAccountCountryCode.Left = VB6.TwipsToPixelsX(2865)
				.lblAccountCountryCode.Top = VB6.TwipsToPixelsY(3135)
				.txtAccountCountryCode.Left = VB6.TwipsToPixelsX(5295)
				.txtAccountCountryCode.Top = VB6.TwipsToPixelsY(3090)
				.lblAccountCountryCode.Visible = True
				.txtAccountCountryCode.Visible = True
				
				' Fields 1 to 10 of the selected item's tab-separated string feed the editor in
				' the order SaveAccountInfo builds them, and Trim strips the padding on the
				' account field. Field 11, Client_ID, is not shown.
				.txtAccountNo.Text = Trim(vb_Utils.xDelim(lstAccounts.Items(lstAccounts.SelectedIndex).itemstring, vbTab, 1, "", "", ""))
				.txtBankGL.Text = Trim(vb_Utils.xDelim(lstAccounts.Items(lstAccounts.SelectedIndex).itemstring, vbTab, 2, "", "", ""))
				.txtResultGL.Text = Trim(vb_Utils.xDelim(lstAccounts.Items(lstAccounts.SelectedIndex).itemstring, vbTab, 3, "", "", ""))
				.txtConverted.Text = Trim(vb_Utils.xDelim(lstAccounts.Items(lstAccounts.SelectedIndex).itemstring, vbTab, 4, "", "", ""))
				.txtContractNo.Text = Trim(vb_Utils.xDelim(lstAccounts.Items(lstAccounts.SelectedIndex).itemstring, vbTab, 5, "", "", ""))
				.txtAvtalegiro.Text = Trim(vb_Utils.xDelim(lstAccounts.Items(lstAccounts.SelectedIndex).itemstring, vbTab, 6, "", "", ""))
				.txtSWIFTAdr.Text = Trim(vb_Utils.xDelim(lstAccounts.Items(lstAccounts.SelectedIndex).itemstring, vbTab, 7, "", "", ""))
				.txtAccountCountryCode.Text = Trim(vb_Utils.xDelim(lstAccounts.Items(lstAccounts.SelectedIndex).itemstring, vbTab, 8, "", "", ""))
				.txtCurrencyCode.Text = Trim(vb_Utils.xDelim(lstAccounts.Items(lstAccounts.SelectedIndex).itemstring, vbTab, 9, "", "", ""))
				.txtDebitAccountCountryCode.Text = Trim(vb_Utils.xDelim(lstAccounts.Items(lstAccounts.SelectedIndex).itemstring, vbTab, 10, "", "", ""))

			End With
			' select all textboxes
			vb_Utils.FormSelectAllTextboxs(Me.frmAccountDetail)
			With Me.frmAccountDetail
				.ShowDialog()
			End With
			
			' When the editor reports no change, neither the list item nor the database is
			' touched.
			If Not Me.frmAccountDetail.AnythingChanged Then
				' do nothing!
			Else
				If Me.frmAccountDetail.AnythingChanged Then
					With Me.frmAccountDetail
						' The right side is evaluated before the assignment, so field 11
						' (Client_ID) is read from the old string and carried over.
						' SaveAccountInfo then reads that Client_ID back from this rebuilt string.
						lstAccounts.Items(lstAccounts.SelectedIndex).itemstring = vb_Utils.PadRight(.txtAccountNo.Text, 100, " ") & vbTab & .txtBankGL.Text & vbTab & .txtResultGL.Text & vbTab & .txtConverted.Text & vbTab & .txtContractNo.Text & vbTab & .txtAvtalegiro.Text & vbTab & Trim(.txtSWIFTAdr.Text) & vbTab & Trim(.txtAccountCountryCode.Text) & vbTab & Trim(.txtCurrencyCode.Text) & vbTab & Trim(.txtDebitAccountCountryCode.Text) & vbTab & Trim(vb_Utils.xDelim(lstAccounts.Items(lstAccounts.SelectedIndex).itemstring, vbTab, 11, "", "", ""))
						SaveAccountInfo(False)   ' Not a new account
					End With
				End If
			End If
		End If
	End Sub
	''' <summary>
	''' Writes the editor's values to the Account table. When bNewAccount is False it runs an UPDATE
	''' of the selected list item, so an item must be selected. Otherwise it INSERTs under the next
	''' Account_ID for client 1 and appends the new row to the list. Each text value is trimmed and
	''' its single quotes doubled before being quoted into the SQL. The connection is opened before
	''' the Try, so a failed connect throws with nothing left open.
	''' </summary>
	Private Sub SaveAccountInfo(Optional bNewAccount As Boolean = False)
		Dim sSQL As String
		Dim sTmp As String
		Dim oMyDal As valdeNia.DAL = Nothing
		Dim NewAccount_ID As Integer
		Dim sMySQL As String

		oMyDal = New valdeNia.DAL
		oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB

		If Not oMyDal.ConnectToDB() Then
			Throw New Exception(oMyDal.ErrorMessage)
		End If

		Try
		With Me.frmAccountDetail
			If Not bNewAccount Then
				sSQL = "UPDATE Account SET "
				sSQL = sSQL & "Account = "
				sTmp = Replace(Trim(.txtAccountNo.Text), "'", "''")
				sSQL = sSQL & "'" & sTmp & "', "
				sSQL = sSQL & "GLAccount = "
				sTmp = Replace(Trim(.txtBankGL.Text), "'", "''")
				sSQL = sSQL & "'" & sTmp & "', "
				sSQL = sSQL & "GLResultsAccount = "
				sTmp = Replace(Trim(.txtResultGL.Text), "'", "''")
				sSQL = sSQL & "'" & sTmp & "', "
				sSQL = sSQL & "ConvertedAccount = "
				sTmp = Replace(Trim(.txtConverted.Text), "'", "''")
				sSQL = sSQL & "'" & sTmp & "', "
				sSQL = sSQL & "ContractNo = "
				sTmp = Replace(Trim(.txtContractNo.Text), "'", "''")
				sSQL = sSQL & "'" & sTmp & "', "
				sSQL = sSQL & "SWIFTAddr = "
				sTmp = Replace(Trim(.txtSWIFTAdr.Text), "'", "''")
				sSQL = sSQL & "'" & sTmp & "', "
				sSQL = sSQL & "AccountCountryCode = "
				sTmp = Replace(Trim(.txtAccountCountryCode.Text), "'", "''")
				sSQL = sSQL & "'" & sTmp & "', "
				sSQL = sSQL & "CurrencyCode = "
				sTmp = Replace(Trim(.txtCurrencyCode.Text), "'", "''")
				sSQL = sSQL & "'" & sTmp & "', "
				sSQL = sSQL & "DebitAccountCountryCode = "
				sTmp = Replace(Trim(.txtDebitAccountCountryCode.Text), "'", "''")
				sSQL = sSQL & "'" & sTmp & "' "
				sSQL = sSQL & "WHERE Company_ID = 1 AND "
				sSQL = sSQL & "Client_ID = " & Trim(vb_Utils.xDelim(lstAccounts.Items(lstAccounts.SelectedIndex).itemstring, vbTab, 11, "", "", "")) & " AND "
				' The row is matched by Company_ID 1, the Client_ID in field 11 of the item, and
				' the Account_ID held in the item's ItemData. The editor's Avtalegiro text is not
				' written.
				sSQL = sSQL & "Account_ID = " & Trim(Str(VB6.GetItemData(lstAccounts, lstAccounts.SelectedIndex)))
			Else
				' *********************************************
				' *** N E W    a c c o u n t ************************
				' *** get MAX Account_ID
				sMySQL = "SELECT MAX(Account_ID) AS MAXAccount_ID FROM Account WHERE Client_ID = 1"
				oMyDal.SQL = sMySQL
				' A null MAX gives 1; otherwise MAX 4 gives Val 4 + 1 = 5, which Str turns into "
				' 5" and CInt back into 5. If the query fails, NewAccount_ID stays 0.
				If oMyDal.Reader_Execute() Then
					oMyDal.Reader_ReadRecord()
					If oMyDal.Reader_GetString("MAXAccount_ID") = vbNullString Then
						NewAccount_ID = 1
					Else
						NewAccount_ID = CInt(Str(Val(oMyDal.Reader_GetString("MAXAccount_ID")) + 1))
					End If
				End If

				' build SQL for new Account
				' Note: not possible to add GLResultsAccount or ContractNo or AvtalegiroID during add
				sSQL = "INSERT INTO ACCOUNT(Company_ID, Client_ID, Account_ID, Account, ConvertedAccount, SwiftAddr, AccountCountryCode, CurrencyCode, DebitAccountCountryCode) VALUES ("
				' Company_ID and Client_ID are both fixed at 1, matching the client used in the
				' MAX lookup above.
				sSQL = sSQL & "1, 1, " & CStr(NewAccount_ID) & ", " & "'" & Replace(Trim(.txtAccountNo.Text), "'", "''") & "', '" & Replace(Trim(.txtConverted.Text), "'", "''") & "', '"
				sSQL = sSQL & Replace(Trim(.txtSWIFTAdr.Text), "'", "''") & "', '" & _
							 Replace(Trim(.txtAccountCountryCode.Text), "'", "''") & "', '" & Replace(Trim(.txtCurrencyCode.Text), "'", "''") & "', '" & Replace(Trim(.txtDebitAccountCountryCode.Text), "'", "''") & "')"

			End If
			oMyDal.SQL = sSQL
			If oMyDal.ExecuteNonQuery Then

				' Both UPDATE and INSERT require exactly one affected row, and the error text
				' mentions inserting in either case.
				If oMyDal.RecordsAffected = 1 Then
					' everything seems OK
				Else
					Throw New Exception("Error inserting into account table" & vbCrLf & oMyDal.ErrorMessage)
				End If
			Else
				Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
			End If

			If bNewAccount Then
				' ----------------------------------------------------------------------------------
				' - needs to add the new account to the listbox
				sMySQL = "SELECT * FROM Account WHERE Account_ID = " & CStr(NewAccount_ID)
				oMyDal.SQL = sMySQL
				If oMyDal.Reader_Execute() Then

					If oMyDal.Reader_HasRows Then
						While oMyDal.Reader_ReadRecord
							' Account_ID is numbered per client; only client 1's row is the new one.
							If oMyDal.Reader_GetString("Client_ID") <> "1" Then Continue While
							' Each row gets a fresh item laid out as cmdShowAccounts_Click reads
							' it: the account padded to width 100, then ten more tab-separated
							' fields ending in Client_ID, with Account_ID as ItemData.
							listitem = New _MyListBoxItem("", 0)
							listitem.ItemString = vb_Utils.PadRight(oMyDal.Reader_GetString("Account"), 100, " ") & vbTab & oMyDal.Reader_GetString("GLAccount") & vbTab & oMyDal.Reader_GetString("GLResultsAccount") & vbTab & oMyDal.Reader_GetString("ConvertedAccount") & vbTab & oMyDal.Reader_GetString("ContractNo") & vbTab & oMyDal.Reader_GetString("AvtaleGiroID") & vbTab & oMyDal.Reader_GetString("SWIFTAddr") & vbTab & oMyDal.Reader_GetString("AccountCountryCode") & vbTab & oMyDal.Reader_GetString("CurrencyCode") & vbTab & oMyDal.Reader_GetString("DebitAccountCountryCode") & vbTab & oMyDal.Reader_GetString("Client_ID")
							listitem.ItemData = CInt(oMyDal.Reader_GetString("Account_ID"))
							lstAccounts.Items.Add(listitem)
						End While
					End If
				End If

			End If

		End With
		Finally

		' Closes the connection on success and on exception alike.
		If oMyDal IsNot Nothing Then
			oMyDal.Close()
			oMyDal = Nothing
		End If
		End Try


	End Sub
End Class
