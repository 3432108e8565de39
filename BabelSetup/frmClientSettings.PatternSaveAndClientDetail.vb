' Checks that a typed account or client number is not already in use, saves the selected pattern
' group with its patterns, loads a client's stored settings into the client detail dialog and its
' ISO 20022 dialog, fills the database-profile list, opens the client dialog and adds accounts to
' the account list. Every database step goes through the shared oMyDal object: SQL is assigned,
' then Reader_Execute or ExecuteNonQuery runs it, and rows are read with Reader_ReadRecord and
' Reader_GetString. The methods share form state such as iClient_ID, iDBProfile_ID,
' iPatternGroup_ID, bPatternChanged, sClientNo and sClientName. Several rules depend on each
' other: the profile ID 99 that FillDBProfiles adds is the ID SavePattern refuses to insert under,
' ValidateAccount compares against the 100-character padding that cmdAddEasyAccount_Click stores,
' and FillClientDetail resets the change tracking that cmdShowClient_Click later reads.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports valdeNia

Partial Friend Class frmClientSettings
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
#End Region

    ''' <summary>
    ''' Returns True only when the account number is found neither in the database (company 1, under
    ''' any client) nor in lstAccounts. Any match shows a message naming the owning client and
    ''' returns False. Numbers of three characters or fewer after trimming skip both checks and come
    ''' back False, because bReturnValue starts as False. A failed query throws with the data
    ''' layer's error text.
    ''' </summary>
    Private Function ValidateAccount(ByRef sAccountNo As String) As Boolean

        Dim sSQL As String
        Dim sCompNo As String
        Dim i As Short
        Dim bReturnValue As Boolean

        'Check if the account exists in db, if found msg with ClientNo
        sCompNo = "1"

        If Len(Trim(sAccountNo)) > 3 Then
            sSQL = "SELECT Account, ClientNo, Name FROM Account A, Client C WHERE A.Company_ID = "
            ' Doubling single quotes stops an apostrophe in the typed account from ending the SQL
            ' string literal. The join to Client supplies the client number and name shown in the
            ' message.
            sSQL = sSQL & sCompNo & " AND Account = '" & Replace(sAccountNo, "'", "''") & "' AND A.Company_ID = C.Company_ID AND A.Client_ID = C.Client_ID"

            oMyDal.SQL = sSQL

            If oMyDal.Reader_Execute() Then
                If oMyDal.Reader_HasRows Then
                    ' Exit Function leaves with the function's implicit return value, which is
                    ' still False, so the first matching row decides the result. The account text
                    ' is selected and focused so the user can type over it.
                    Do While oMyDal.Reader_ReadRecord
                        MsgBox(LRS(60379, oMyDal.Reader_GetString("ClientNo") & " " & oMyDal.Reader_GetString("Name")), MsgBoxStyle.Information)

                        bDontBotherHandlingKeypress = True
                        bReturnValue = False
                        txtAccountNo.SelectionStart = 0
                        txtAccountNo.SelectionLength = Len(txtAccountNo.Text)
                        txtAccountNo.Focus()
                        Exit Function
                    Loop
                Else
                    'Check if the account exists in listbox, if found msg with ClientNo
                    bReturnValue = True
                    ' Each item's first 100 characters, trimmed, are compared with the input after
                    ' dots and spaces are removed, which matches the padded form
                    ' cmdAddEasyAccount_Click stores. For example, "1234.56 78901" is compared as
                    ' "12345678901". A hit means the account is already listed for the current
                    ' client, so the message uses sClientNo and sClientName rather than database
                    ' values.
                    For i = 0 To lstAccounts.Items.Count - 1
                        If Trim(Microsoft.VisualBasic.Left(lstAccounts.Items(i).itemstring, 100)) = Replace(Replace(sAccountNo, ".", ""), " ", "") Then
                            bReturnValue = False
                            MsgBox(LRS(60379, sClientNo & " " & sClientName), MsgBoxStyle.Information)

                            bDontBotherHandlingKeypress = True
                            Exit For
                        End If
                    Next i
                End If
            Else
                ' A failed query throws instead of returning False, so a database error can be
                ' told apart from a duplicate account.
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        End If  'If Len(Trim(sAccountNo)) > 3 Then

        Return bReturnValue

    End Function
    ''' <summary>
    ''' Returns True only when no client with this number exists for company 1. When one does, its
    ''' name is shown, the text in both the number and name boxes is selected, focus returns to the
    ''' number box, and the function exits with its default False. Unlike ValidateAccount there is
    ''' no minimum length, so an empty number is queried as well.
    ''' </summary>
    Private Function ValidateClient(ByRef sClientNo As String) As Boolean

        Dim sSQL As String
        Dim sCompNo As String
        Dim i As Short
        Dim bReturnValue As Boolean


        'Check if the client exists in db, if found msg with Name
        sCompNo = "1"
        sSQL = "SELECT ClientNo, Name FROM Client "
        sSQL = sSQL & "WHERE Company_ID = " & sCompNo & " AND "

        sSQL = sSQL & "ClientNo = '" & Replace(sClientNo, "'", "''") & "'"

        oMyDal.SQL = sSQL

        If oMyDal.Reader_Execute() Then
            If oMyDal.Reader_HasRows Then
                Do While oMyDal.Reader_ReadRecord
                    MsgBox(LRS(60380, oMyDal.Reader_GetString("Name")), MsgBoxStyle.Information)

                    bDontBotherHandlingKeypress = True
                    bReturnValue = False
                    txtClientNo.SelectionStart = 0
                    txtClientNo.SelectionLength = Len(txtClientNo.Text)
                    txtClientName.SelectionStart = 0
                    txtClientName.SelectionLength = Len(txtClientName.Text)
                    txtClientNo.Focus()
                    Exit Function
                Loop
            Else
                bReturnValue = True
            End If
        Else
            ' A failed query throws rather than returning False, so callers must catch it to tell
            ' a database error from an existing client.
            Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
        End If

        Return bReturnValue

    End Function
    ''' <summary>
    ''' Writes the group selected in lstPatternGroup and every entry of frmPatterns.lstPatterns, but
    ''' only when bPatternChanged is set; otherwise it returns True without touching the database.
    ''' Passing bAsk as False skips the Yes/No prompt. New rows get IDs from MAX+1 queries, and
    ''' those IDs are written back into the list items' item data, so saving the same entries again
    ''' runs UPDATEs instead of INSERTs. Any insert or update that does not affect exactly one row
    ''' throws.
    ''' </summary>
    Private Function SavePattern(Optional ByRef bAsk As Boolean = True) As Boolean

        Dim sSQL As String
        Dim sCompNo As String
        Dim i As Short
        Dim iCurrentPatternGroup_ID As Short
        Dim iPattern_ID As Short
        Dim bSave As Boolean

        sCompNo = "1"

        SavePattern = True

        'If anything is changed since we last saved the pattern, save it when we move from the list.
        If bPatternChanged Then
            'If DBProfile_ID < 1 don't save
            If iDBProfile_ID < 1 Then
                ' A DBProfile_ID below 1 stops the save; only the warning is shown and no SQL
                ' runs.
                MsgBox(LRS(60417), MsgBoxStyle.Exclamation)
                SavePattern = False
            Else
                If bAsk Then
                    ' The prompt names the selected pattern group, so a group must be selected
                    ' whenever bPatternChanged is set. MsgBox returns 6 for Yes, and any other
                    ' answer leaves bSave False.
                    i = MsgBox(LRS(60364) & " " & lstPatternGroup.Items(lstPatternGroup.SelectedIndex).itemstring & " ?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "PelnoVik")
                    If i = 6 Then  ' Yes
                        bSave = True
                    Else
                        bSave = False
                    End If
                Else
                    bSave = True
                End If
                If bSave Then

                    'Have to get a new PatternGroup_ID
                    If iPatternGroup_ID = 0 Then
                        'Have to find a new ID instead of the highest
                        sSQL = "SELECT MAX(PatternGroup_ID) AS MaxID FROM PatternGroup "
                        ' The new group ID is one above the highest ID for this company and
                        ' profile, so existing groups 1, 2 and 5 give 6. The fallback of 1 applies
                        ' when the reader returns no row.
                        sSQL = sSQL & "WHERE Company_ID = " & sCompNo & " AND "
                        sSQL = sSQL & "DBProfile_ID = " & iDBProfile_ID.ToString

                        oMyDal.SQL = sSQL

                        If oMyDal.Reader_Execute() Then
                            If oMyDal.Reader_HasRows Then
                                Do While oMyDal.Reader_ReadRecord
                                    ' Get next free PatternGroup_ID
                                    iCurrentPatternGroup_ID = CShort(oMyDal.Reader_GetString("MaxID")) + 1
                                Loop
                            Else
                                iCurrentPatternGroup_ID = 1
                            End If
                        Else
                            Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                        End If

                        sSQL = "INSERT INTO PatternGroup(Company_ID, DBProfile_ID, PatternGroup_ID, Name) VALUES("
                        sSQL = sSQL & sCompNo & ", " & iDBProfile_ID.ToString & ", "
                        sSQL = sSQL & iCurrentPatternGroup_ID.ToString & ", '" & Replace(Trim(lstPatternGroup.Items(lstPatternGroup.SelectedIndex).itemstring), "'", "''") & "' "
                        sSQL = sSQL & ")"

                        oMyDal.SQL = sSQL

                        ' ID 99 is the "all profiles" entry that FillDBProfiles adds, so the
                        ' INSERT is skipped and a message is shown. The lines below still clear
                        ' bPatternChanged and store the computed ID in the list item and in
                        ' iPatternGroup_ID, so a later save of this group takes the UPDATE path.
                        If iDBProfile_ID <> 99 Then
                            If oMyDal.ExecuteNonQuery Then
                                If oMyDal.RecordsAffected = 1 Then
                                    'OK
                                Else
                                    Throw New Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
                                End If
                            Else
                                Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
                            End If
                        Else
                            ' trying to insert Patterns at the same level as AutoMatch and Sign
                            MsgBox("To add 'Patterns', Select one dbProfile, not All")
                        End If

                        bPatternChanged = False

                        ' add to Listbox, holding the ID:
                        If lstPatternGroup.SelectedIndex > -1 Then
                            ' The group entry's item data holds its database ID, which is how the
                            ' group is recognised as already stored.
                            lstPatternGroup.Items(lstPatternGroup.SelectedIndex).itemdata = iCurrentPatternGroup_ID
                        End If
                        ' A non-zero iPatternGroup_ID sends the next save of this group into the
                        ' UPDATE branch.
                        iPatternGroup_ID = iCurrentPatternGroup_ID

                    Else
                        'Set the current PatternGroup_ID to iPatternGroup_ID
                        iCurrentPatternGroup_ID = iPatternGroup_ID

                        'Update the patternname for the patterngroup
                        sSQL = "UPDATE PatternGroup SET Name = '" & Replace(Trim(lstPatternGroup.Items(lstPatternGroup.SelectedIndex).itemstring), "'", "''") & "' "
                        sSQL = sSQL & "WHERE Company_ID = " & sCompNo & " AND "
                        sSQL = sSQL & "DBProfile_ID = " & iDBProfile_ID.ToString & " AND "
                        sSQL = sSQL & "PatternGroup_ID = " & iCurrentPatternGroup_ID.ToString

                        oMyDal.SQL = sSQL

                        If oMyDal.ExecuteNonQuery Then
                            If oMyDal.RecordsAffected = 1 Then
                                'OK
                            Else
                                Throw New Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
                            End If
                        Else
                            Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
                        End If
                    End If

                    'Save all patterns for this patterngroup
                    ' find all itemdata <> 0 and update
                    ' find all itemdata = 0 and insert
                    For i = 0 To frmPatterns.lstPatterns.Items.Count - 1
                        ' Item data 0 marks a pattern not yet stored; non-zero item data is its
                        ' Pattern_ID.
                        If frmPatterns.lstPatterns.Items(i).itemdata = 0 Then
                            sCompNo = "1"
                            ' Pattern IDs are drawn from the whole company, not per profile or
                            ' group. The MAX query runs again for each new entry, so it sees the
                            ' row inserted on the previous pass: with a highest ID of 41, two new
                            ' entries become 42 and 43.
                            sSQL = "SELECT MAX(Pattern_ID) AS MaxID FROM Pattern WHERE Company_ID=" & sCompNo
                            oMyDal.SQL = sSQL

                            If oMyDal.Reader_Execute() Then
                                If oMyDal.Reader_HasRows Then
                                    Do While oMyDal.Reader_ReadRecord
                                        ' Get next free Pattern_ID
                                        iPattern_ID = CShort(oMyDal.Reader_GetString("MaxID")) + 1
                                    Loop
                                Else
                                    iPattern_ID = 1
                                End If
                            Else
                                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                            End If

                            'Only save real patterns, not the ones containing criterias
                            If Not (Microsoft.VisualBasic.Left(frmPatterns.lstPatterns.Items(i).itemstring, 1) = "<" And Microsoft.VisualBasic.Right(frmPatterns.lstPatterns.Items(i).itemstring, 1) = ">") Then

                                'Insert new patterns
                                sSQL = "INSERT INTO Pattern "
                                sSQL = sSQL & "(Company_ID, DBProfile_ID, Client_ID, PatternGroup_ID, Pattern_ID, Description, KID "
                                sSQL = sSQL & ") VALUES("
                                sSQL = sSQL & sCompNo & ", "
                                sSQL = sSQL & iDBProfile_ID.ToString & ", "
                                sSQL = sSQL & iClient_ID.ToString & ", "
                                sSQL = sSQL & iCurrentPatternGroup_ID.ToString & ", "
                                sSQL = sSQL & iPattern_ID.ToString & ", "
                                sSQL = sSQL & "'" & Replace(frmPatterns.lstPatterns.Items(i).itemstring, "'", "''") & "', "

                                ' The item's check state is written into KID as a literal True or
                                ' False.
                                If frmPatterns.lstPatterns.GetItemChecked(i) Then
                                    sSQL = sSQL & "True"
                                Else
                                    sSQL = sSQL & "False"
                                End If

                                sSQL = sSQL & ") "

                                ' Storing the ID in item data turns the next save of this entry
                                ' into an UPDATE instead of another INSERT.
                                frmPatterns.lstPatterns.Items(i).itemdata = iPattern_ID

                                iPattern_ID = iPattern_ID + 1

                                oMyDal.SQL = sSQL

                                If oMyDal.ExecuteNonQuery Then
                                    If oMyDal.RecordsAffected = 1 Then
                                        'OK
                                    Else
                                        Throw New Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
                                    End If
                                Else
                                    Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
                                End If
                            End If

                        Else
                            ' The UPDATE matches on client and current group as well as
                            ' Pattern_ID, so the row must still belong to iClient_ID and this
                            ' group to count as the single affected row.
                            iPattern_ID = CShort(frmPatterns.lstPatterns.Items(i).itemdata)

                            sSQL = "UPDATE Pattern SET "

                            sSQL = sSQL & "Description = "
                            sSQL = sSQL & "'" & Replace(frmPatterns.lstPatterns.Items(i).itemstring, "'", "''") & "', "

                            sSQL = sSQL & "KID = "


                            If frmPatterns.lstPatterns.GetItemChecked(i) Then
                                sSQL = sSQL & "True "
                            Else
                                sSQL = sSQL & "False "
                            End If


                            sSQL = sSQL & "WHERE Company_ID = " & sCompNo & " AND "
                            sSQL = sSQL & "DBProfile_ID = " & iDBProfile_ID.ToString & " AND "
                            sSQL = sSQL & "Client_ID = " & iClient_ID.ToString & " AND "
                            sSQL = sSQL & "PatternGroup_ID = " & iCurrentPatternGroup_ID.ToString & " AND "
                            sSQL = sSQL & "Pattern_ID = " & iPattern_ID.ToString

                            oMyDal.SQL = sSQL

                            If oMyDal.ExecuteNonQuery Then
                                If oMyDal.RecordsAffected = 1 Then
                                    'OK
                                Else
                                    Throw New Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
                                End If
                            Else
                                Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
                            End If

                        End If
                    Next i

                End If
                SavePattern = True
            End If
            ' The flag is cleared whenever changes were pending, including when the user answered
            ' No or the profile was rejected. Later calls therefore do not ask again until
            ' something sets bPatternChanged anew.
            bPatternChanged = False
            SavePattern = True
        End If

    End Function

    ''' <summary>
    ''' Loads the client iClient_ID into frmClientDetail and its ISO 20022 flags into
    ''' frmClientDetailISO20022, or fills defaults when iClient_ID is 0 or less. Only one row is
    ''' read after dbGetClients. If no row comes back, the dialog keeps whatever it showed before.
    ''' </summary>
    Private Sub FillClientDetail()
        Dim frmT As frmClientDetail

        ' frmT refers to the default instance of frmClientDetail, the same instance
        ' cmdShowClient_Click shows.
        frmT = frmClientDetail

        Call DatabaseUtils.dbGetClients(oMyDal, iClient_ID)

        With frmT
            If iClient_ID > 0 Then
                If oMyDal.Reader_ReadRecord Then
                    .txtClientNo.Text = oMyDal.Reader_GetString("ClientNo")
                    .txtClientName.Text = oMyDal.Reader_GetString("Name")
                    .txtCompanyNo.Text = oMyDal.Reader_GetString("CompNo")
                    .txtDivision.Text = oMyDal.Reader_GetString("Division")
                    .txtMsgId_Variable.Text = oMyDal.Reader_GetString("MsgID_Variable")
                    .txtHistoryDeleteDays.Text = oMyDal.Reader_GetString("HistoryDelDays")

                    .lstValidationLevel.Items.Clear()
                    ' The three levels are rebuilt on each load so that indexes 0 to 2 exist
                    ' before SelectedIndex is set.
                    .lstValidationLevel.Items.Insert(0, (LRS(60635)))
                    .lstValidationLevel.Items.Insert(1, (LRS(60636)))
                    .lstValidationLevel.Items.Insert(2, (LRS(60637)))
                    ' The stored level is halved to get an index: 0 gives 0, 2 gives 1 and 4 gives
                    ' 2. CInt rounds halves to even, so 1 gives 0 and 3 gives 2.
                    .lstValidationLevel.SelectedIndex = CInt(Val((oMyDal.Reader_GetString("ValidationLevel"))) / 2)

                    .txtSocialSecurityNo.Text = oMyDal.Reader_GetString("SocialSecurityNo")

                    ' Each flag column is read as a string and converted with CBool, which accepts
                    ' "True" or "False" and numeric text, where any non-zero value is True.
                    If CBool(oMyDal.Reader_GetString("UseStateBankText")) Then
                        .chkUseStateBankText.Checked = True
                    Else
                        .chkUseStateBankText.Checked = False
                    End If
                    If CBool(oMyDal.Reader_GetString("SEPASingle")) Then
                        .chkSEPASingle.Checked = True
                    Else
                        .chkSEPASingle.Checked = False
                    End If
                    If CBool(oMyDal.Reader_GetString("SavePaymentData")) Then
                        .chkSavePaymentData.Checked = True
                    Else
                        .chkSavePaymentData.Checked = False
                    End If
                    If CBool(oMyDal.Reader_GetString("EndToEndRefFromPelnoVik")) Then
                        .chkEndToEndRefFromPelnoVik.Checked = True
                    Else
                        .chkEndToEndRefFromPelnoVik.Checked = False
                    End If

                    ' These settings appear on the separate ISO 20022 dialog rather than on frmT,
                    ' so that dialog's checkboxes are set directly.
                    If CBool(oMyDal.Reader_GetString("AdjustForSchemaValidation")) Then
                        frmClientDetailISO20022.chkAdjustToSchema.Checked = True
                    Else
                        frmClientDetailISO20022.chkAdjustToSchema.Checked = False
                    End If
                    If CBool(oMyDal.Reader_GetString("AdjustForSchemaValidation")) Then
                        frmClientDetailISO20022.chkAdjustToSchema.Checked = True
                    Else
                        frmClientDetailISO20022.chkAdjustToSchema.Checked = False
                    End If
                    If CBool(oMyDal.Reader_GetString("AdjustToBBANNorway")) Then
                        frmClientDetailISO20022.chkIBANToBBANNorway.Checked = True
                    Else
                        frmClientDetailISO20022.chkIBANToBBANNorway.Checked = False
                    End If
                    If CBool(oMyDal.Reader_GetString("AdjustToBBANSweden")) Then
                        frmClientDetailISO20022.chkIBANTOBBANSweden.Checked = True
                    Else
                        frmClientDetailISO20022.chkIBANTOBBANSweden.Checked = False
                    End If
                    If CBool(oMyDal.Reader_GetString("AdjustToBBANDenmark")) Then
                        frmClientDetailISO20022.chkIBANToBBANDenmark.Checked = True
                    Else
                        frmClientDetailISO20022.chkIBANToBBANDenmark.Checked = False
                    End If
                    If CBool(oMyDal.Reader_GetString("UseDifferentInvoiceAndPaymentCurrency")) Then
                        frmClientDetailISO20022.chkAllowDifferenceInCurrency.Checked = True
                    Else
                        frmClientDetailISO20022.chkAllowDifferenceInCurrency.Checked = False
                    End If

                    If CBool(oMyDal.Reader_GetString("ISOSplitOCR")) Then
                        frmClientDetailISO20022.chkISOSplitOCR.Checked = True
                    Else
                        frmClientDetailISO20022.chkISOSplitOCR.Checked = False
                    End If
                    If CBool(oMyDal.Reader_GetString("ISOSplitOCRWithCredits")) Then
                        frmClientDetailISO20022.chkISOSplitOCRWithCredits.Checked = True
                    Else
                        frmClientDetailISO20022.chkISOSplitOCRWithCredits.Checked = False
                    End If
                    If CBool(oMyDal.Reader_GetString("ISOSRedoFreetextToStruct")) Then
                        frmClientDetailISO20022.chkISOSRedoFreetextToStruct.Checked = True
                    Else
                        frmClientDetailISO20022.chkISOSRedoFreetextToStruct.Checked = False
                    End If
                    If CBool(oMyDal.Reader_GetString("ISODoNotGroup")) Then
                        frmClientDetailISO20022.chkISODoNotGroup.Checked = True
                    Else
                        frmClientDetailISO20022.chkISODoNotGroup.Checked = False
                    End If
                    If CBool(oMyDal.Reader_GetString("ISORemoveBICInSEPA")) Then
                        frmClientDetailISO20022.chkISORemoveBICInSEPA.Checked = True
                    Else
                        frmClientDetailISO20022.chkISORemoveBICInSEPA.Checked = False
                    End If
                    If CBool(oMyDal.Reader_GetString("ISOUseTransferCurrency")) Then
                        frmClientDetailISO20022.chkUseTransferCurrency.Checked = True
                    Else
                        frmClientDetailISO20022.chkUseTransferCurrency.Checked = False
                    End If
                    If CBool(oMyDal.Reader_GetString("ISOAdjustOverdueDates")) Then
                        frmClientDetailISO20022.chkAdjustOverdueDates.Checked = True
                    Else
                        frmClientDetailISO20022.chkAdjustOverdueDates.Checked = False
                    End If

                    .txtVoucherNo.Text = oMyDal.Reader_GetString("VoucherNo")
                    .txtVoucherType.Text = oMyDal.Reader_GetString("VoucherType")
                    .txtVoucherNo2.Text = oMyDal.Reader_GetString("VoucherNo2")
                    .txtVoucherType2.Text = oMyDal.Reader_GetString("VoucherType2")

                    ' The group list is filled before the stored ClientGroup is placed in the
                    ' combo text.
                    FillClientGroups()
                    .cmbClientGroup.Text = oMyDal.Reader_GetString("ClientGroup")

                    ' Values 0, 1 and 2 select one of the three voucher-number options; any other
                    ' value falls back to OptDontUse.
                    Select Case CInt(oMyDal.Reader_GetString("HowToAddVoucherNo"))
                        Case 0
                            .OptDontUse.Checked = True
                        Case 1
                            .optGetVNoERP.Checked = True
                        Case 2
                            .optGetVNoBB.Checked = True
                        Case Else
                            .OptDontUse.Checked = True
                    End Select

                    If CBool(oMyDal.Reader_GetString("AddVoucherNoBeforeOCR")) Then
                        .chkAddOnOcr.CheckState = System.Windows.Forms.CheckState.Checked
                    Else
                        .chkAddOnOcr.CheckState = System.Windows.Forms.CheckState.Unchecked
                    End If
                    If CBool(oMyDal.Reader_GetString("AddCounterToVoucherNo")) Then
                        .chkAddVoucherCounter.CheckState = System.Windows.Forms.CheckState.Checked
                    Else
                        .chkAddVoucherCounter.CheckState = System.Windows.Forms.CheckState.Unchecked
                    End If

                    ' An empty BB_Year or BB_Period shows the current year or month instead. Str
                    ' puts a leading space before positive numbers, which Trim removes.
                    If oMyDal.Reader_GetString("BB_Year") <> "" Then
                        .txtBB_Year.Text = oMyDal.Reader_GetString("BB_Year")
                    Else
                        .txtBB_Year.Text = Trim(Str(Year(Date.Today)))
                    End If


                    If oMyDal.Reader_GetString("BB_Period") <> "" Then
                        .txtBB_Period.Text = oMyDal.Reader_GetString("BB_Period")
                    Else
                        .txtBB_Period.Text = Trim(Str(Month(Date.Today)))
                    End If

                End If
            Else
                ' A client ID of 0 or less means a new client. It takes the number and name typed
                ' on this form, 90 history days, the first validation level, and SavePaymentData
                ' and EndToEndRefFromPelnoVik switched on. The ISO 20022 dialog is not touched in
                ' this branch.
                .txtClientNo.Text = txtClientNo.Text
                .txtClientName.Text = txtClientName.Text
                .txtCompanyNo.Text = ""
                .txtDivision.Text = ""
                .txtMsgId_Variable.Text = ""
                .txtHistoryDeleteDays.Text = "90"

                .lstValidationLevel.Items.Clear()
                .lstValidationLevel.Items.Insert(0, (LRS(60635)))
                .lstValidationLevel.Items.Insert(1, (LRS(60636)))
                .lstValidationLevel.Items.Insert(2, (LRS(60637)))
                .lstValidationLevel.SelectedIndex = 0

                .chkUseStateBankText.Checked = False
                .chkSEPASingle.Checked = False

                .chkSavePaymentData.Checked = True
                .chkEndToEndRefFromPelnoVik.Checked = True

                .txtVoucherNo.Text = ""
                .txtVoucherType.Text = ""
                .txtVoucherNo2.Text = ""
                .txtVoucherType2.Text = ""

                .OptDontUse.Checked = True

                .chkAddOnOcr.CheckState = System.Windows.Forms.CheckState.Unchecked
                .chkAddVoucherCounter.CheckState = System.Windows.Forms.CheckState.Unchecked
                .txtBB_Year.Text = Trim(CStr(Year(Date.Today)))
                .txtBB_Period.Text = Trim(Str(Month(Date.Today)))

            End If
            ' Clearing the change tracking after loading means the values just filled in are not
            ' reported by AnythingChanged as user edits.
            .ResetAnythingChanged()
        End With

    End Sub
    ''' <summary>
    ''' Rebuilds cmbdbProfiles from dbGetDBProfiles, with each item carrying its DBProfile_ID as
    ''' item data.
    ''' </summary>
    Private Sub FillDBProfiles()
        Call DatabaseUtils.dbGetDBProfiles(oMyDal)
        cmbdbProfiles.Items.Clear()
        Do While oMyDal.Reader_ReadRecord
            cmbdbProfiles.Items.Add(New _MyListBoxItem(oMyDal.Reader_GetString("Name"), CInt(oMyDal.Reader_GetString("DBProfile_ID"))))
        Loop
        ' The extra entry with ID 99 stands for all profiles and is added only when more than one
        ' real profile was listed. SavePattern refuses to insert a pattern group under that ID.
        If cmbdbProfiles.Items.Count > 1 Then
            cmbdbProfiles.Items.Add(New _MyListBoxItem(LRS(60627), 99)) ' for all dbProfiles
        End If

    End Sub
    ''' <summary>
    ''' Opens frmClientDetail for the selected client after handing it the ISO 20022 dialog. Nothing
    ''' is written to the database here. When the dialog reports changes, only the list entry, its
    ''' item data and the cached sClientNo and sClientName are refreshed.
    ''' </summary>
    Private Sub cmdShowClient_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShowClient.Click
        Dim iOldClientID As String
        If lstClients.SelectedIndex > -1 Then

            ' The ID is held as a string while the dialog is open and converted back with CShort
            ' afterwards, so iClient_ID and the list item data carry the ID held before the dialog
            ' opened.
            iOldClientID = CStr(iClient_ID)

            frmClientDetail.PassfrmISO20022(frmClientDetailISO20022)


            ' Style 1 shows the dialog modally with this form as owner, so the lines after it run
            ' only once the dialog closes.
            VB6.ShowForm(frmClientDetail, 1, Me)

            If frmClientDetail.AnythingChanged() Then
                ' 13.05.2013 DO NOT UPDATE / INSERT TILL USER HAS PRESSED SAVE
                lstClients.Items(lstClients.SelectedIndex).itemstring = frmClientDetail.txtClientNo.Text & vbTab & frmClientDetail.txtClientName.Text
                iClient_ID = CShort(iOldClientID)
                lstClients.Items(lstClients.SelectedIndex).itemdata = iClient_ID
                ' update sClientNo and sClientName;
                sClientNo = frmClientDetail.txtClientNo.Text
                sClientName = frmClientDetail.txtClientName.Text

            End If


        End If


    End Sub
    ''' <summary>
    ''' Adds the typed account to the top of lstAccounts when a client is selected, the box is not
    ''' blank, and ValidateAccount finds the account neither in the database nor in the list.
    ''' Because ValidateAccount returns False for three characters or fewer, such entries are
    ''' dropped without a message.
    ''' </summary>
    Private Sub cmdAddEasyAccount_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddEasyAccount.Click
        Dim sAccount As String

        ' gets a text checks if exists in another Easy facility for another client and inserts
        If ClientSelected() And Len(Trim(txtAccountNo.Text)) > 0 Then
            sAccount = Trim(txtAccountNo.Text)

            If ValidateAccount(sAccount) Then

                'OK - insert new account
                lstAccounts.Items.Insert(0, New _MyListBoxItem(PadRight(Replace(Replace(txtAccountNo.Text, ".", ""), " ", ""), 100, " ") & vbTab & " " & vbTab & " " & vbTab & " " & vbTab & " " & vbTab & " " & vbTab & " " & vbTab & " " & vbTab & " " & vbTab & " ", 0))
                txtAccountNo.Text = ""
                txtAccountNo.SelectionStart = 0

                cmdRemoveAccount.Enabled = True
                ' Selecting the new top item keeps the remove button's target on a real entry.
                lstAccounts.SelectedIndex = 0 'Set focus on the first item
                txtAccountNo.Focus()
                ' Flags the client as changed and not yet saved.
                bAnythingChanged = True
                bClientSavedAlready = False

            End If

        End If


    End Sub
End Class
