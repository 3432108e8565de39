' Handles three buttons on the client settings form: removing the selected client and its related
' database rows, and editing the selected account or diff account in a modal detail dialog.
' Removal runs a fixed sequence of DELETE statements through the shared oMyDal object, all scoped
' by iClient_ID. The first failing statement throws, so the statements after it are not run. The
' account and diff account lists keep each entry as a tab-delimited itemstring with fixed field
' positions, and the code that fills a dialog and the code that rebuilds the string afterwards
' must agree on those positions.
Option Strict Off
Option Explicit On
Partial Friend Class frmClientSettings
	Inherits System.Windows.Forms.Form
#Disable Warning IDE1006 ' Navnestilsovertredelse
#Enable Warning IDE1006 ' Navnestilsovertredelse


    Private Sub cmdRemoveClient_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemoveClient.Click
		Dim sMySQL As String
		Dim sCompany_ID As String
        Dim iRemovedIndex As Integer
		Dim aAccountArray() As String

        ' Nothing happens unless ClientSelected reports a selection. The confirmation text is a
        ' localized string followed by the selected entry's display text.
        If ClientSelected() = True Then
            If MsgBox(LRS(60020, Nothing, Nothing, Nothing) & " " & lstClients.Items.Item(lstClients.SelectedIndex).itemstring & " ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "PelnoVik") = MsgBoxResult.Yes Then

                ' Every DELETE below is scoped to company "1" and to the current iClient_ID.
                sCompany_ID = "1"
                ' Delete Client;
                sMySQL = "DELETE FROM Client WHERE Company_ID = " & sCompany_ID & " AND "
                sMySQL = sMySQL & "Client_ID = " & iClient_ID.ToString
                'UPGRADE_WARNING: Couldn't resolve default property of object oMyDal.SQL. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oMyDal.SQL = sMySQL
                If oMyDal.ExecuteNonQuery Then

                    ' The Client delete must affect exactly one row. Zero rows, or more than one,
                    ' throws with the data layer's error text, and no dependent tables are
                    ' touched.
                    If oMyDal.RecordsAffected = 1 Then
                    Else
                        Throw New Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
                    End If
                Else
                    ' A False result from ExecuteNonQuery means the statement itself failed, which
                    ' is reported with a localized message.
                    Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                End If

                ' Delete ClientFormat
                sMySQL = "DELETE FROM ClientFormat WHERE Company_ID = " & sCompany_ID & " AND "
                sMySQL = sMySQL & "Client_ID = " & iClient_ID.ToString
                'UPGRADE_WARNING: Couldn't resolve default property of object oMyDal.SQL. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oMyDal.SQL = sMySQL
                ' For the dependent tables, any row count is accepted, including zero. Only a
                ' failed statement throws.
                If oMyDal.ExecuteNonQuery Then
                Else
                    Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                End If
                ' Delete UserDefinedClientFormats
                sMySQL = "DELETE FROM Pattern WHERE Company_ID = " & sCompany_ID & " AND "
                ' Str puts a leading space before a non-negative number (Str(5) gives " 5"), which
                ' the SQL text tolerates.
                sMySQL = sMySQL & "Client_ID = " & Str(iClient_ID)
                'UPGRADE_WARNING: Couldn't resolve default property of object oMyDal.SQL. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oMyDal.SQL = sMySQL
                If oMyDal.ExecuteNonQuery Then
                Else
                    Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                End If
                ' Delete MATCH_Diff
                sMySQL = "DELETE FROM MATCH_Diff WHERE Company_ID = " & sCompany_ID & " AND MATCH_DiffAccountID " & _
                    "IN (SELECT DiffAccount_ID FROM MATCH_DiffAccounts A WHERE A.Client_ID = " & Str(iClient_ID) & _
                    " AND A.Company_ID = " & sCompany_ID & ")"
                'UPGRADE_WARNING: Couldn't resolve default property of object oMyDal.SQL. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oMyDal.SQL = sMySQL
                ' MATCH_Diff rows are found through the client's rows in MATCH_DiffAccounts, so
                ' this must run before those rows are deleted. In the reverse order the subquery
                ' would match nothing and these rows would remain.
                If oMyDal.ExecuteNonQuery Then
                Else
                    Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                End If
                ' Delete Match_DiffAccounts;
                sMySQL = "DELETE FROM Match_DiffAccounts WHERE Company_ID = " & sCompany_ID & " AND "
                sMySQL = sMySQL & "Client_ID = " & iClient_ID.ToString
                oMyDal.SQL = sMySQL
                If oMyDal.ExecuteNonQuery Then
                Else
                    Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                End If

                'Clear form
                txtClientNo.Text = ""
                txtClientName.Text = ""
                ' The change flag is cleared after the client fields are emptied.
                bAnythingChanged = False
                'Delete from list
                iRemovedIndex = lstClients.SelectedIndex
                ' The index is captured before removal so the neighbouring entry can be selected.
                ' Example with 5 entries: removing index 2 leaves 4 entries, and index 2 (the
                ' former next entry) is selected. Removing index 4 leaves 4 entries; 4 is not less
                ' than 4, so index 3 is selected. Removing the only entry leaves nothing selected.
                lstClients.Items.RemoveAt(iRemovedIndex)
                If iRemovedIndex < lstClients.Items.Count Then
                    lstClients.SelectedIndex = iRemovedIndex
                ElseIf iRemovedIndex > 0 Then
                    lstClients.SelectedIndex = iRemovedIndex - 1

                End If

            End If
            ' Runs whether or not the user confirmed the removal.
            bAnythingChanged = False
            lstClients.Focus()

        End If

    End Sub

    Private Sub cmdShowAccounts_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShowAccounts.Click
        ' Show clientsaccount - information in separate form
        Dim sAccount_ID As String = ""

        ' Does nothing when no account is selected.
        If lstAccounts.SelectedIndex > -1 Then

            ' Fields 1 to 10 of the itemstring map to the dialog's text boxes; xDelim takes the
            ' Nth tab-separated field. Trim removes the padding that pads the account number to
            ' 100 characters.
            frmAccountDetail.txtAccountNo.Text = Trim(xDelim(lstAccounts.Items.Item(lstAccounts.SelectedIndex).itemstring, vbTab, 1, "", "", ""))
            frmAccountDetail.txtBankGL.Text = Trim(xDelim(lstAccounts.Items.Item(lstAccounts.SelectedIndex).itemstring, vbTab, 2, "", "", ""))
            frmAccountDetail.txtResultGL.Text = Trim(xDelim(lstAccounts.Items.Item(lstAccounts.SelectedIndex).itemstring, vbTab, 3, "", "", ""))
            frmAccountDetail.txtConverted.Text = Trim(xDelim(lstAccounts.Items.Item(lstAccounts.SelectedIndex).itemstring, vbTab, 4, "", "", ""))
            frmAccountDetail.txtContractNo.Text = Trim(xDelim(lstAccounts.Items.Item(lstAccounts.SelectedIndex).itemstring, vbTab, 5, "", "", ""))
            frmAccountDetail.txtAvtalegiro.Text = Trim(xDelim(lstAccounts.Items.Item(lstAccounts.SelectedIndex).itemstring, vbTab, 6, "", "", ""))
            frmAccountDetail.txtSWIFTAdr.Text = Trim(xDelim(lstAccounts.Items.Item(lstAccounts.SelectedIndex).itemstring, vbTab, 7, "", "", ""))
            frmAccountDetail.txtAccountCountryCode.Text = Trim(xDelim(lstAccounts.Items.Item(lstAccounts.SelectedIndex).itemstring, vbTab, 8, "", "", ""))
            frmAccountDetail.txtCurrencyCode.Text = Trim(xDelim(lstAccounts.Items.Item(lstAccounts.SelectedIndex).itemstring, vbTab, 9, "", "", ""))
            frmAccountDetail.txtDebitAccountCountryCode.Text = Trim(xDelim(lstAccounts.Items.Item(lstAccounts.SelectedIndex).itemstring, vbTab, 10, "", "", ""))
            ' The dialog receives the account ID held in itemdata, together with the current
            ' client ID.
            frmAccountDetail.SetAccount_ID(lstAccounts.Items(lstAccounts.SelectedIndex).itemdata)
            ' 13.02.2018
            frmAccountDetail.SetClient_ID(iClient_ID)

            ' ShowDialog is modal, so the change check below runs only after the dialog closes.
            frmAccountDetail.ShowDialog()

            If frmAccountDetail.AnythingChanged() Then

                With frmAccountDetail

                    ' itemdata is saved before the item is rewritten and then assigned back
                    ' unchanged.
                    sAccount_ID = lstAccounts.Items.Item(lstAccounts.SelectedIndex).itemdata
                    ' Rebuilds the entry. Dots and spaces are stripped from the account number,
                    ' which is then padded to 100 characters; for example "1234.56.78901" becomes
                    ' "12345678901" followed by spaces. Fields 2 to 10 come from the dialog. Field
                    ' 11 is not edited by the dialog, so it is copied from the old string, which
                    ' is read before the assignment replaces it.
                    lstAccounts.Items.Item(lstAccounts.SelectedIndex).itemstring = PadRight(Replace(Replace(.txtAccountNo.Text, ".", ""), " ", ""), 100, " ") & vbTab & .txtBankGL.Text & vbTab & .txtResultGL.Text & vbTab & .txtConverted.Text & vbTab & .txtContractNo.Text & vbTab & .txtAvtalegiro.Text & vbTab & Trim(.txtSWIFTAdr.Text) & vbTab & Trim(.txtAccountCountryCode.Text) & vbTab & Trim(.txtCurrencyCode.Text) & vbTab & Trim(.txtDebitAccountCountryCode.Text) & vbTab & Trim(xDelim(lstAccounts.Items.Item(lstAccounts.SelectedIndex).itemstring, vbTab, 11, "", "", ""))
                    lstAccounts.Items.Item(lstAccounts.SelectedIndex).itemdata = sAccount_ID

                End With
            End If

        End If

    End Sub

    Private Sub cmdShowDiffAccounts_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShowDiffAccounts.Click
        ' Show clientsDiffAccount - information in separate form
        Dim iSelected As Short
        Dim sTmp As String

        If lstDiffAccounts.SelectedIndex > -1 Then

            ' The selected index is held as a Short for the item lookups below.
            iSelected = CShort(lstDiffAccounts.SelectedIndex)

            frmDiffAccountDetail.txtDiffAccountName.Text = Trim(xDelim(lstDiffAccounts.Items.Item(iSelected).itemstring, vbTab, 1, "", "", ""))
            ' Unlike the name, the pattern is passed to the dialog untrimmed.
            frmDiffAccountDetail.txtDiffPattern.Text = xDelim(lstDiffAccounts.Items.Item(iSelected).itemstring, vbTab, 2, "", "", "")

            ' Field 4 stores the diff type 1-based, while the combo box index is 0-based; for
            ' example " 3" selects index 2. The combo box is set only when the field value is at
            ' least 1, otherwise it keeps its current selection.
            If Val(CStr(xDelim(lstDiffAccounts.Items.Item(iSelected).itemstring, vbTab, 4, "", "", "") - 1)) > -1 Then
                frmDiffAccountDetail.cmbDiffType.SelectedIndex = CInt(Val(xDelim(lstDiffAccounts.Items.Item(iSelected).itemstring, vbTab, 4, "", "", "")) - 1)
            End If

            ' Field 5 holds "NOMATCH", "CASHDISCOUNT" or nothing, and each check box is set from
            ' its own marker.
            frmDiffAccountDetail.chkUnmatchedAccount.CheckState = IIf(xDelim(lstDiffAccounts.Items.Item(iSelected).itemstring, vbTab, 5, "", "", "") = "NOMATCH", System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
            frmDiffAccountDetail.chkCashDiscountAccount.CheckState = IIf(xDelim(lstDiffAccounts.Items.Item(iSelected).itemstring, vbTab, 5, "", "", "") = "CASHDISCOUNT", System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)

            sTmp = xDelim(lstDiffAccounts.Items.Item(iSelected).itemstring, vbTab, 3, "", "", "")

            ' Changed 01.02.06
            frmDiffAccountDetail.txtDiffText.Text = xDelim(lstDiffAccounts.Items.Item(iSelected).itemstring, vbTab, 3, "", "", "")
            ' Field 6 holds the VAT code and field 7 the currency code.
            frmDiffAccountDetail.txtVATCode.Text = xDelim(lstDiffAccounts.Items.Item(iSelected).itemstring, vbTab, 6, "", "", "")
            frmDiffAccountDetail.txtCurrencyCode.Text = xDelim(lstDiffAccounts.Items.Item(iSelected).itemstring, vbTab, 7, "", "", "")

            ' 13.02.2018
            frmDiffAccountDetail.SetDiffAccount_ID(lstDiffAccounts.Items(lstDiffAccounts.SelectedIndex).itemdata)
            ' The dialog receives the diff account ID from itemdata, together with the current
            ' client ID.
            frmDiffAccountDetail.SetClient_ID(iClient_ID)

            frmDiffAccountDetail.ShowDialog()

            ' The entry is rewritten only when the dialog reports a change.
            If frmDiffAccountDetail.AnythingChanged() Then

                With frmDiffAccountDetail

                    iSelected = CShort(lstDiffAccounts.SelectedIndex)

                    ' Writes fields 1 to 4 with a trailing tab so that field 5 can be appended
                    ' next. The name is padded to 100 characters. The combo index is converted
                    ' back to 1-based with Str, so index 2 is stored as " 3", which Val reads back
                    ' as 3.
                    lstDiffAccounts.Items.Item(iSelected).itemstring = PadRight(.txtDiffAccountName.Text, 100, " ") & vbTab & Trim(.txtDiffPattern.Text) & vbTab & Trim(.txtDiffText.Text) & vbTab & Str(.cmbDiffType.SelectedIndex + 1) & vbTab

                    ' Only one marker fits in field 5. If both boxes are checked, NOMATCH takes
                    ' precedence.
                    If .chkUnmatchedAccount.CheckState = System.Windows.Forms.CheckState.Checked Then
                        'UPGRADE_WARNING: Couldn't resolve default property of object lstDiffAccounts.Items().itemstring. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        lstDiffAccounts.Items(iSelected).itemstring = lstDiffAccounts.Items(iSelected).itemstring & "NOMATCH"
                    ElseIf .chkCashDiscountAccount.CheckState = System.Windows.Forms.CheckState.Checked Then
                        'UPGRADE_WARNING: Couldn't resolve default property of object lstDiffAccounts.Items().itemstring. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        lstDiffAccounts.Items(iSelected).itemstring = lstDiffAccounts.Items(iSelected).itemstring & "CASHDISCOUNT"
                    Else
                        ' With neither box checked, field 5 stays empty but keeps its position.
                        lstDiffAccounts.Items(iSelected).itemstring = lstDiffAccounts.Items(iSelected).itemstring & ""
                    End If

                    ' Appends fields 6 and 7, keeping the layout that the fill code above reads.
                    lstDiffAccounts.Items(iSelected).itemstring = lstDiffAccounts.Items(iSelected).itemstring & vbTab & Trim(.txtVATCode.Text)
                    lstDiffAccounts.Items(iSelected).itemstring = lstDiffAccounts.Items(iSelected).itemstring & vbTab & Trim(.txtCurrencyCode.Text)

                End With
            End If

        End If

    End Sub
End Class
