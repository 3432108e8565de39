' Handles the form's rule editor: choosing a rule category, loading and showing that category's
' rules, spotting unsaved edits, and editing or searching the SQL text. The owner must call the
' setters first, because Load calls oQuery and the category handlers read
' oQueryProfile.Company_ID, iDBProfileID and sColumnsToEnterData. Each category switch reloads
' aQueryArray through bb_utils.GetERPDBInfo, fills lstMatchingRules from rows 1 to UBound, and
' copies one row into the editing controls. CheckIfRuleIsChanged compares those controls with the
' same row before a switch and may save through oQuery. iOldOptionClicked, bNewRule and
' bRuleDeleted carry state between these steps.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class frmSQLStatements
	Inherits System.Windows.Forms.Form

    Private Sub optOther_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optOther.CheckedChanged
        ' CheckedChanged fires for the button being unchecked as well as the one being checked, so
        ' all work is limited to the newly checked button; Checked is read late-bound under Option
        ' Strict Off.
        If eventSender.Checked Then

            ' Any runtime error in the switch goes to the handler at the end, which raises it
            ' again under this handler's source name.
            On Error GoTo optOther_Click_Error

            'Check if the rule has been changed
            Dim bRuleHasBeenChanged As Boolean

            Dim iSaveIndex As Integer
            Dim i As Short
            ' When Other was already the active category and nothing was deleted, i is one past
            ' the rules listed before the reload. For example, with 3 rules listed, i = 4, so row
            ' 4 of the fresh array is shown and list index 3 is selected. Otherwise the selected
            ' rule is checked for edits, which may prompt and save, and display starts at row 1.
            If iOldOptionClicked = 5 And bRuleDeleted = False Then
                i = lstMatchingRules.Items.Count + 1
            Else
                bRuleHasBeenChanged = CheckIfRuleIsChanged(lstMatchingRules.SelectedIndex)
                i = 1
            End If

            ' Reloads aQueryArray for category 5, the same value the handler stores in
            ' iOldOptionClicked at the end.
            aQueryArray = bb_utils.GetERPDBInfo(oQueryProfile.Company_ID, 5, -1)

            lstMatchingRules.Items.Clear()
            imgIcon.Visible = False
            cmdIcon.Visible = False

            ' Row 0 is never listed, so a third-dimension bound of 0, or no name in row 0, means
            ' the category has no rules to show: every field is blanked and the editors are
            ' disabled.
            If UBound(aQueryArray, 3) = 0 Or aQueryArray(iDBProfileID - 1, 4, 0) Is Nothing Then
                txtRuleName.Text = ""
                txtRuleOrder.Text = ""
                txtRuleSpecial.Text = ""
                txtRuleType.Text = ""
                ' Clearing sOldTxtRuleType makes the next rule-type text count as a change in
                ' txtRuleType_TextChanged.
                sOldTxtRuleType = ""
                lblWriSQLName.Text = ""
                txtWriSQL.Text = ""
                lblIntSQLname.Text = ""
                txtIntSQL.Text = ""

                chkUseAdjustmentsFinal.Visible = False
                chkUseAdjustments.Visible = False
                chkProposeMatch.Visible = False
                chkCustomerNo.Visible = False
                cmbPatterns.Visible = False
                lblPattern.Visible = False
                lblSummarize.Visible = False
                txtSummarize.Visible = False

                txtRuleType.Visible = False
                lblRuleType.Visible = False
                chkIncludeOCR.Visible = False

                Call DisableAllTextControls()
            Else

                Call EnableAllTextControls()

                ' Rules sit in rows 1 to UBound, so list index = row - 1. This offset is why the
                ' selection below is i - 1 and why CheckIfRuleIsChanged reads row iListIndex + 1.
                For iSaveIndex = 1 To UBound(aQueryArray, 3)
                    lstMatchingRules.Items.Add((aQueryArray(iDBProfileID - 1, 4, iSaveIndex)))
                Next iSaveIndex

                ' Columns used for a rule row: 4 name, 2 special, 5 ERP index, 0 SQL text, 3
                ' pattern index or summarize text, 1 rule type, and 10 to 14 flags stored as
                ' "True"/"False". Both SQL boxes receive the raw column 0 text.
                txtRuleName.Text = aQueryArray(iDBProfileID - 1, 4, i)
                ' The order box shows i, the row being displayed, not the loop counter, which ends
                ' at UBound + 1.
                txtRuleOrder.Text = CStr(i)
                txtRuleSpecial.Text = aQueryArray(iDBProfileID - 1, 2, i)
                txtRuleERPIndex.Text = aQueryArray(iDBProfileID - 1, 5, i)
                lblWriSQLName.Text = aQueryArray(iDBProfileID - 1, 4, i)
                txtWriSQL.Text = aQueryArray(iDBProfileID - 1, 0, i)
                lblIntSQLname.Text = aQueryArray(iDBProfileID - 1, 4, i)
                txtIntSQL.Text = aQueryArray(iDBProfileID - 1, 0, i)

                chkUseAdjustmentsFinal.Visible = False
                chkUseAdjustments.Visible = False
                chkProposeMatch.Visible = False
                chkCustomerNo.Visible = False
                cmbPatterns.Visible = False
                lblPattern.Visible = False
                lblSummarize.Visible = False
                txtSummarize.Visible = False

                txtRuleType.Visible = False
                lblRuleType.Visible = False
                chkIncludeOCR.Visible = False

                ' Selects the shown row in the list, converting the 1-based row i to a 0-based
                ' list index.
                lstMatchingRules.SelectedIndex = i - 1

            End If
            ' Remembering category 5 sends the next click on this option down the Count + 1 path,
            ' and GetMatchType then returns 5.
            iOldOptionClicked = 5
            ' Clearing bNewRule stops CheckIfRuleIsChanged from treating the displayed rule as
            ' unsaved and new.
            bNewRule = False


            On Error GoTo 0
            Exit Sub

optOther_Click_Error:

            ' Keeps the original error number and description but replaces the source with the
            ' handler name.
            Err.Raise(Err.Number, "optOther_Click", Err.Description)

        End If
    End Sub
    ''' <summary>
    ''' Mirrors optOther_CheckedChanged for category 4, except that the pattern combo stays visible
    ''' and is filled with the fields that can be validated.
    ''' </summary>
    Private Sub optValidation_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optValidation.CheckedChanged
        If eventSender.Checked Then

            On Error GoTo optValidation_Click_Error

            'Check if the rule has been changed
            Dim bRuleHasBeenChanged As Boolean

            Dim iSaveIndex As Integer
            Dim i As Short
            ' Same Count + 1 row choice as the Other handler, keyed on category 4 instead of 5.
            If iOldOptionClicked = 4 And bRuleDeleted = False Then
                i = lstMatchingRules.Items.Count + 1
            Else
                bRuleHasBeenChanged = CheckIfRuleIsChanged(lstMatchingRules.SelectedIndex)
                i = 1
            End If

            aQueryArray = bb_utils.GetERPDBInfo(oQueryProfile.Company_ID, 4, -1)

            lstMatchingRules.Items.Clear()
            imgIcon.Visible = False
            cmdIcon.Visible = False

            If UBound(aQueryArray, 3) = 0 Or aQueryArray(iDBProfileID - 1, 4, 0) Is Nothing Then
                txtRuleName.Text = ""
                txtRuleOrder.Text = ""
                txtRuleSpecial.Text = ""
                txtRuleType.Text = ""
                sOldTxtRuleType = ""
                lblWriSQLName.Text = ""
                txtWriSQL.Text = ""
                lblIntSQLname.Text = ""
                txtIntSQL.Text = ""

                chkUseAdjustmentsFinal.Visible = False
                chkUseAdjustments.Visible = False
                chkProposeMatch.Visible = False
                chkCustomerNo.Visible = False
                cmbPatterns.Visible = True
                lblPattern.Visible = True

                ' Even with no rules, the combo is rebuilt so that it matches the current
                ' sColumnsToEnterData.
                Call PopulatePatternsWithPossibleFieldsToValidate()

                lblSummarize.Visible = False
                txtSummarize.Visible = False

                txtRuleType.Visible = False
                lblRuleType.Visible = False
                chkIncludeOCR.Visible = False

                Call DisableAllTextControls()
            Else

                Call EnableAllTextControls()

                For iSaveIndex = 1 To UBound(aQueryArray, 3)
                    lstMatchingRules.Items.Add(aQueryArray(iDBProfileID - 1, 4, iSaveIndex))
                Next iSaveIndex

                txtRuleName.Text = aQueryArray(iDBProfileID - 1, 4, i)
                txtRuleOrder.Text = CStr(i)
                txtRuleSpecial.Text = aQueryArray(iDBProfileID - 1, 2, i)
                txtRuleERPIndex.Text = aQueryArray(iDBProfileID - 1, 5, i)
                lblWriSQLName.Text = aQueryArray(iDBProfileID - 1, 4, i)
                txtWriSQL.Text = aQueryArray(iDBProfileID - 1, 0, i)
                lblIntSQLname.Text = aQueryArray(iDBProfileID - 1, 4, i)
                txtIntSQL.Text = aQueryArray(iDBProfileID - 1, 0, i)

                chkUseAdjustmentsFinal.Visible = False
                chkUseAdjustments.Visible = False
                chkProposeMatch.Visible = False
                chkCustomerNo.Visible = False
                cmbPatterns.Visible = True
                lblPattern.Visible = True
                ' The pattern label caption comes from resource text 60465 and is set only when
                ' rules exist.
                lblPattern.Text = LRS(60465, Nothing, Nothing, Nothing)

                Call PopulatePatternsWithPossibleFieldsToValidate()
                ' Column 3 holds an index into the rebuilt combo. With sColumnsToEnterData =
                ' "1010" the items are blank, text 41011, placeholder 60467, text 41002,
                ' placeholder 60467, so a stored 3 selects the 41002 entry. The combo must be
                ' populated before this line, or the index is out of range.
                cmbPatterns.SelectedIndex = CInt(aQueryArray(iDBProfileID - 1, 3, i))

                lblSummarize.Visible = False
                txtSummarize.Visible = False

                txtRuleType.Visible = False
                lblRuleType.Visible = False
                chkIncludeOCR.Visible = False

                ' The row is selected only after the combo index is set, so both reflect row i.
                lstMatchingRules.SelectedIndex = i - 1

            End If
            ' Category 4 is what GetMatchType reports after this switch.
            iOldOptionClicked = 4
            bNewRule = False


            On Error GoTo 0
            Exit Sub

optValidation_Click_Error:

            Err.Raise(Err.Number, "optValidation_Click", Err.Description)

        End If
    End Sub

    Private Sub Tabstrip1_ClickEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim bAlwaysTrue As Boolean
    End Sub
    ''' <summary>
    ''' bInitMode is True from the start of setup and is reset only on the last line, so it stays
    ''' True if the load throws part-way.
    ''' </summary>
    Private Sub frmSQLStatements_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        bInitMode = True

        Dim Dummy As String
        Dim i As Integer
        Dim k As Integer

        Dim iTop As Integer
        Dim iWidth As Integer

        i = 0
        k = 0
        ' The form is placed at the top-left and sized to the full screen width and the screen
        ' height less 500 twips. At 15 twips per pixel, a 1080-pixel screen gives 16200 - 500 =
        ' 15700 twips, about 1046 pixels.
        iTop = VB6.PixelsToTwipsY(Screen.PrimaryScreen.Bounds.Height) - 500
        iWidth = VB6.PixelsToTwipsX(Screen.PrimaryScreen.Bounds.Width)
        Me.Top = VB6.TwipsToPixelsY(i)
        Me.Left = VB6.TwipsToPixelsX(k)
        Me.Height = VB6.TwipsToPixelsY(iTop)
        Me.Width = VB6.TwipsToPixelsX(iWidth)

        'Used in SwapLRS
        sPWD = ""
        'Fill the LRS-array with captions and set some properties
        FormLRSCaptions(Me)

        Dummy = ""
        Call vb_Utils.FormvbStyle(Me, "dollar.jpg", 500, 110)

        mintCurFrame = 0
        bNewRule = False
        bRuleDeleted = False

        ' This flag is used when moving back and forth in the table instead of clicking on the Rule-order
        blstMatchingRules_ClickCalledFromWithin = False

        ' Fixed twip positions for the summarize label and box, which txtRuleType_TextChanged
        ' shows in place of the pattern controls for rule type 2.
        lblSummarize.Left = VB6.TwipsToPixelsX(1490)
        lblSummarize.Top = VB6.TwipsToPixelsY(2160)
        txtSummarize.Left = VB6.TwipsToPixelsX(3170)
        txtSummarize.Top = VB6.TwipsToPixelsY(2120)

        'Connect to our Access ERP-db
        oMyBBDal = New valdeNia.DAL
        ' A failed connection throws with the DAL's own message, which aborts the load.
        oMyBBDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
        If Not oMyBBDal.ConnectToDB() Then
            Throw New Exception(oMyBBDal.ErrorMessage)
        End If

        optAfter.BringToFront()
        optOther.BringToFront()

        ' oQuery must already be set through SetQuery, because it is used here during load.
        oQuery.RTB_Color(txtWriSQL, True)

        bInitMode = False

    End Sub
    ''' <summary>
    ''' Stores the query object used for saving, SQL interpretation and colouring. The result is
    ''' True on success; on an error the handler raises error 1 to the caller, so False is never
    ''' returned.
    ''' </summary>
    Friend Function SetQuery(ByRef oObj As Query) As Boolean

        On Error GoTo SetQuery_Err

        oQuery = oObj

        SetQuery = True

        Exit Function

SetQuery_Err:
        Err.Raise(1, , "Can't set the Query-object in the SQLStatement-form. Errormessage: " & vbCrLf & Err.Description)

        SetQuery = False


    End Function
    ''' <summary>
    ''' Rebuilds the pattern combo with a blank item at index 0 and then column 1 of each pattern
    ''' row. Pattern row k therefore sits at combo index k + 1, and an empty array leaves only the
    ''' blank item.
    ''' </summary>
    Friend Function SetPatternArray(ByRef aPatterns As String(,)) As Boolean
        Dim lCounter As Long

        lCounter = 0

        aPatternArray = aPatterns
        Me.cmbPatterns.Items.Clear()
        Me.cmbPatterns.Items.Add("")
        If Not vb_Utils.Array_IsEmpty(aPatternArray) Then
            For lCounter = 0 To UBound(aPatternArray, 2)
                Me.cmbPatterns.Items.Add(aPatternArray(1, lCounter))
            Next lCounter
        End If

    End Function
    ''' <summary>
    ''' Stores the flag string read by PopulatePatternsWithPossibleFieldsToValidate: one character
    ''' per field position, where "1" means that field is offered.
    ''' </summary>
    Friend Function SetColumnsToEnterData(ByRef s As String) As Boolean

        Me.sColumnsToEnterData = s

    End Function
    ''' <summary>
    ''' The profile's Company_ID is passed on every category reload, so this must be called before
    ''' any option handler runs. An error raises error 1 to the caller.
    ''' </summary>
    Friend Function SetProfile(ByRef oObj As valdeNia.Profile) As Boolean

        On Error GoTo SetProfile_Err

        oQueryProfile = oObj

        Exit Function

SetProfile_Err:
        Err.Raise(1, , "Can't set the Profile-object in the SQLStatement-form. Errormessage: " & vbCrLf & Err.Description)

        SetProfile = False

    End Function
    ''' <summary>
    ''' Returns the pattern index last stored in iCMBPatternIndex; in this code it is reset to 0
    ''' when an automatic rule's type changes to anything other than 2.
    ''' </summary>
    Friend Function GetPatternIndex() As Short

        GetPatternIndex = iCMBPatternIndex

    End Function
    Friend Function IsConnected() As Boolean

        IsConnected = bConnected

    End Function
    ''' <summary>
    ''' Selecting the whole text on entry lets typing replace the current parameter value.
    ''' </summary>
    Private Sub txtParaAccount_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtParaAccount.Enter

        'Mark all content in textbox
        txtParaAccount.SelectionStart = 0
        txtParaAccount.SelectionLength = Len(txtParaAccount.Text)

    End Sub
    ''' <summary>
    ''' Leaving any parameter box refreshes the interpreted SQL through the query object, so the
    ''' interpreted view follows each edited value. The other txtPara boxes below repeat this pair.
    ''' </summary>
    Private Sub txtParaAccount_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtParaAccount.Leave

        Call oQuery.UpdateSQLInterpreted()

    End Sub
    Private Sub txtParaAmount_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtParaAmount.Enter

        'Mark all content in textbox
        txtParaAmount.SelectionStart = 0
        txtParaAmount.SelectionLength = Len(txtParaAmount.Text)

    End Sub
    Private Sub txtParaAmount_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtParaAmount.Leave

        Call oQuery.UpdateSQLInterpreted()

    End Sub
    Private Sub txtParaClient_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtParaClient.Enter

        'Mark all content in textbox
        txtParaClient.SelectionStart = 0
        txtParaClient.SelectionLength = Len(txtParaClient.Text)

    End Sub
    Private Sub txtParaClient_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtParaClient.Leave

        Call oQuery.UpdateSQLInterpreted()

    End Sub

    Private Sub txtParaCustomer_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtParaCustomer.Enter

        'Mark all content in textbox
        txtParaCustomer.SelectionStart = 0
        txtParaCustomer.SelectionLength = Len(txtParaCustomer.Text)

    End Sub
    Private Sub txtParaCustomer_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtParaCustomer.Leave

        Call oQuery.UpdateSQLInterpreted()

    End Sub
    Private Sub txtParaName_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtParaName.Enter

        'Mark all content in textbox
        txtParaName.SelectionStart = 0
        txtParaName.SelectionLength = Len(txtParaName.Text)

    End Sub
    Private Sub txtParaName_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtParaName.Leave

        Call oQuery.UpdateSQLInterpreted()

    End Sub
    Private Sub txtParaInvoice_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtParaInvoice.Enter

        'Mark all content in textbox
        txtParaInvoice.SelectionStart = 0
        txtParaInvoice.SelectionLength = Len(txtParaInvoice.Text)

    End Sub
    Private Sub txtParaInvoice_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtParaInvoice.Leave

        Call oQuery.UpdateSQLInterpreted()

    End Sub
    Private Sub txtRuleType_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtRuleType.TextChanged

        ' Only automatic rules switch between the pattern and summarize controls; for every other
        ' category the summarize pair and the pattern label are hidden.
        If optAutomatic.Checked Then

            ' If it is an automatic rule , we must decide the RuleType:
            '   1.  From an excel-file
            '   2.  Adjust
            ' This is a comboselect and when the user selects something, -
            '       here is the code handling the fields to cover:
            '       If 2. Adjust :
            '       - Fyll ut lblSummarize og txtSummarieSMeldinga
            '       - Gjer cmbPatterns usynleg
            If sOldTxtRuleType <> txtRuleType.Text Then
                ' Recording the text before acting makes repeated TextChanged events carrying the
                ' same text do nothing.
                sOldTxtRuleType = txtRuleType.Text
                'To make sure this is only done once for each click, the signal comes many times of it
                Select Case Trim(txtRuleType.Text)

                    ' Because the value is trimmed, " 2" also selects the Adjust layout; any other
                    ' text, including empty, falls to Case Else.
                    Case "2"   '- Adjust

                        lblSummarize.Visible = True
                        txtSummarize.Visible = True
                        lblPattern.Visible = False
                        cmbPatterns.Visible = False

                    Case Else       ' - From Excel says the user

                        lblSummarize.Visible = False
                        txtSummarize.Visible = False
                        lblPattern.Visible = True
                        cmbPatterns.Visible = True
                        ' The guard avoids setting index 0 on an empty combo, which would throw.
                        If cmbPatterns.Items.Count > 0 Then
                            cmbPatterns.SelectedIndex = 0
                        End If
                        ' Resets the value that GetPatternIndex hands back.
                        iCMBPatternIndex = 0


                End Select
            End If

        Else

            ' not automatic rule
            lblSummarize.Visible = False
            txtSummarize.Visible = False
            lblPattern.Visible = False
            ' Outside automatic rules the combo stays visible only for Validation, while its label
            ' is hidden here in every case.
            If optValidation.Checked Then
                cmbPatterns.Visible = True
            Else
                cmbPatterns.Visible = False
            End If

        End If

    End Sub

    Private Sub txtWriSQL_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtWriSQL.Enter

        ' Selects the whole SQL text on entry.
        txtWriSQL.SelectionStart = 0
        txtWriSQL.SelectionLength = Len(txtWriSQL.Text)

    End Sub

    Private Sub txtWriSQL_KeyDown(sender As Object, e As KeyEventArgs) Handles txtWriSQL.KeyDown
        ' Only Backspace and Delete raise ReColor here; typed characters do not set it in this
        ' handler.
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ReColor = True
        End If

    End Sub
    Friend Function SetQueryArray(ByRef aArray() As String) As Boolean
        aQueryArray = VB6.CopyArray(aArray)
    End Function
    ''' <summary>
    ''' iDBProfileID is 1-based: every array read uses iDBProfileID - 1, so profile 1 reads slice 0.
    ''' </summary>
    Friend Function SetiDBProfileID(ByRef i As Short) As Boolean
        iDBProfileID = i
    End Function
    Friend Function GetMatchType() As Short
        ' iOldOptionClicked can have the following values
        ' 1 = Automatic match
        ' 2 = Manual
        ' 3 = After Manual-match
        ' 4 = Validation
        ' 5 = Other
        GetMatchType = iOldOptionClicked
    End Function
    ''' <summary>
    ''' Decides whether the rule at list index iListIndex must be treated as changed, in this order:
    ''' new rule, True; nothing selected, False; deleted rule, True; otherwise each control is
    ''' compared with row iListIndex + 1. When the result is True the user is asked whether to save,
    ''' the array is reloaded, and the save result is returned. No and Cancel both return False.
    ''' </summary>
    Private Function CheckIfRuleIsChanged(ByRef iListIndex As Short) As Boolean
        Dim bRuleHasBeenChanged As Boolean

        On Error GoTo CheckIfRuleIsChanged_Err

        ' First some checks to avoid a giant If-statement in the end
        ' Set defaults ;
        CheckIfRuleIsChanged = False

        If bNewRule = True Then
            CheckIfRuleIsChanged = True
        Else
            If iListIndex = -1 Then
                ' No rule marked
                CheckIfRuleIsChanged = False
            Else
                If bRuleDeleted = True Then
                    CheckIfRuleIsChanged = True
                Else


                    ' Then we have a rule - check if it is changed:
                    'Unfortunately, we can't exit fast when a change is detected, we have to check all
                    ' in order to set all of them to Dirty (resave)
                    ' This could be a lot more effective by utilising arrays, but for the time being 
                    '  we just do the job lightning fast anyway

                    If txtRuleName.Text <> aQueryArray(iDBProfileID - 1, 4, iListIndex + 1) Then
                        CheckIfRuleIsChanged = True
                    End If
                    ' The order box must equal the list position. At list index 2, "3" counts as
                    ' unchanged and "1" as changed. Non-numeric text makes CDbl raise, which ends
                    ' in the error handler returning False.
                    If CDbl(txtRuleOrder.Text) <> iListIndex + 1 Then
                        CheckIfRuleIsChanged = True
                    End If
                    If txtRuleSpecial.Text <> aQueryArray(iDBProfileID - 1, 2, iListIndex + 1) Then
                        CheckIfRuleIsChanged = True
                    End If
                    If txtRuleType.Text <> aQueryArray(iDBProfileID - 1, 1, iListIndex + 1) Then
                        CheckIfRuleIsChanged = True
                    End If
                    ' Column 3 holds either the pattern index or the summarize text, so only the
                    ' control that is visible is compared with it.
                    If cmbPatterns.Visible Then
                        If cmbPatterns.SelectedIndex <> CDbl(aQueryArray(iDBProfileID - 1, 3, iListIndex + 1)) Then
                            CheckIfRuleIsChanged = True
                        End If
                    End If
                    If txtSummarize.Visible Then
                        If txtSummarize.Text <> aQueryArray(iDBProfileID - 1, 3, iListIndex + 1) Then
                            CheckIfRuleIsChanged = True
                        End If
                    End If
                    ' Flags are stored as the strings "True"/"False" and are compared one way for
                    ' each check state. A stored value that is neither, such as empty, never marks
                    ' a change.
                    If chkUseAdjustments.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                        If aQueryArray(iDBProfileID - 1, 10, iListIndex + 1) = "True" Then
                            CheckIfRuleIsChanged = True
                        End If
                    Else
                        If aQueryArray(iDBProfileID - 1, 10, iListIndex + 1) = "False" Then
                            CheckIfRuleIsChanged = True
                        End If
                    End If
                    If chkUseAdjustmentsFinal.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                        If aQueryArray(iDBProfileID - 1, 13, iListIndex + 1) = "True" Then
                            CheckIfRuleIsChanged = True
                        End If
                    Else
                        If aQueryArray(iDBProfileID - 1, 13, iListIndex + 1) = "False" Then
                            CheckIfRuleIsChanged = True
                        End If
                    End If
                    If chkCustomerNo.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                        If aQueryArray(iDBProfileID - 1, 14, iListIndex + 1) = "True" Then
                            CheckIfRuleIsChanged = True
                        End If
                    Else
                        If aQueryArray(iDBProfileID - 1, 14, iListIndex + 1) = "False" Then
                            CheckIfRuleIsChanged = True
                        End If
                    End If


                    If chkProposeMatch.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                        If aQueryArray(iDBProfileID - 1, 11, iListIndex + 1) = "True" Then
                            CheckIfRuleIsChanged = True
                        End If
                    Else
                        If aQueryArray(iDBProfileID - 1, 11, iListIndex + 1) = "False" Then
                            CheckIfRuleIsChanged = True
                        End If
                    End If
                    If chkIncludeOCR.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                        If aQueryArray(iDBProfileID - 1, 12, iListIndex + 1) = "True" Then
                            CheckIfRuleIsChanged = True
                        End If
                    Else
                        If aQueryArray(iDBProfileID - 1, 12, iListIndex + 1) = "False" Then
                            CheckIfRuleIsChanged = True
                        End If
                    End If

                    'Added 24.02.06
                    If txtWriSQL.Text <> aQueryArray(iDBProfileID - 1, 0, iListIndex + 1) Then
                        CheckIfRuleIsChanged = True
                    End If

                End If
            End If
        End If

        If CheckIfRuleIsChanged Then
            Dim MyButton As Short
            ' A deleted rule skips the prompt as if Yes were chosen. Nothing is saved for it, but
            ' the array is still reloaded so the deletion is reflected.
            If bRuleDeleted Then
                MyButton = MsgBoxResult.Yes
            Else
                MyButton = MsgBox(LRS(60683, Nothing, Nothing, Nothing) & lblWriSQLName.Text, MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, "PelnoVik")
            End If

            Select Case MyButton
                Case MsgBoxResult.Yes

                    If bRuleDeleted = False Then
                        bRuleHasBeenChanged = oQuery.SaveMatchingRule(bNewRule)
                    End If

                    'update amq-array
                    If optAutomatic.Checked Then
                        aQueryArray = bb_utils.GetERPDBInfo(oQueryProfile.Company_ID, 1, -1)
                    ElseIf optManual.Checked Then
                        aQueryArray = bb_utils.GetERPDBInfo(oQueryProfile.Company_ID, 2, -1)
                    ElseIf optAfter.Checked Then
                        aQueryArray = bb_utils.GetERPDBInfo(oQueryProfile.Company_ID, 3, -1)
                    Else
                        aQueryArray = bb_utils.GetERPDBInfo(oQueryProfile.Company_ID, 4, -1)
                    End If

                    ' Returns what SaveMatchingRule reported rather than True, so a failed save
                    ' yields False; for a deleted rule bRuleHasBeenChanged is never assigned and
                    ' the result is False.
                    CheckIfRuleIsChanged = bRuleHasBeenChanged
                Case MsgBoxResult.No
                    CheckIfRuleIsChanged = False
                Case MsgBoxResult.Cancel
                    CheckIfRuleIsChanged = False
            End Select
        End If

        On Error GoTo 0
        Exit Function

CheckIfRuleIsChanged_Err:

        ' Any runtime error, such as a bad order value or a row outside the array, yields False
        ' with no message shown.
        CheckIfRuleIsChanged = False

    End Function

    ''' <summary>
    ''' Rebuilds the combo as a blank item followed by one entry per flag position. A "1" at
    ''' positions 1 to 12 adds that field's resource text and at 15 adds "MyField". A "1" at 13, 14
    ''' or above 15 adds nothing, which shifts later entries down by one. Any other character adds
    ''' placeholder text 60467. An empty flag string leaves only the blank item.
    ''' </summary>
    Public Sub PopulatePatternsWithPossibleFieldsToValidate()
        Dim i As Short
        Me.cmbPatterns.Items.Clear()
        Me.cmbPatterns.Items.Add("")
        For i = 1 To Len(sColumnsToEnterData)
            If Mid(sColumnsToEnterData, i, 1) = "1" Then
                Select Case i
                    Case 1
                        Me.cmbPatterns.Items.Add(vb_Utils.LRSCommon(41011, Nothing, Nothing, Nothing)) 'Kundenr
                    Case 2
                        Me.cmbPatterns.Items.Add(vb_Utils.LRSCommon(41001, Nothing, Nothing, Nothing)) 'Kundenavn
                    Case 3
                        Me.cmbPatterns.Items.Add(vb_Utils.LRSCommon(41002, Nothing, Nothing, Nothing)) 'Oppdrag
                    Case 4
                        Me.cmbPatterns.Items.Add(vb_Utils.LRSCommon(41003, Nothing, Nothing, Nothing)) 'Avdeling
                    Case 5
                        Me.cmbPatterns.Items.Add(vb_Utils.LRSCommon(41004, Nothing, Nothing, Nothing)) 'Prosjekt
                    Case 6
                        Me.cmbPatterns.Items.Add(vb_Utils.LRSCommon(41005, Nothing, Nothing, Nothing)) 'Produksjonsnr
                    Case 7
                        Me.cmbPatterns.Items.Add(vb_Utils.LRSCommon(41006, Nothing, Nothing, Nothing)) 'Dato
                    Case 8
                        Me.cmbPatterns.Items.Add(vb_Utils.LRSCommon(41007, Nothing, Nothing, Nothing)) 'Beløp
                    Case 9
                        Me.cmbPatterns.Items.Add(vb_Utils.LRSCommon(41008, Nothing, Nothing, Nothing)) 'Fakturanr
                    Case 10
                        Me.cmbPatterns.Items.Add(vb_Utils.LRSCommon(41009, Nothing, Nothing, Nothing)) 'Kontonr
                    Case 11
                        Me.cmbPatterns.Items.Add(vb_Utils.LRSCommon(41012, Nothing, Nothing, Nothing)) 'ourdocno
                    Case 12
                        Me.cmbPatterns.Items.Add(vb_Utils.LRSCommon(41010, Nothing, Nothing, Nothing)) 'Egendefinert
                    Case 15
                        Me.cmbPatterns.Items.Add("MyField")

                End Select
            Else
                Me.cmbPatterns.Items.Add(LRS(60467, Nothing, Nothing, Nothing))
            End If
        Next i

    End Sub
    ''' <summary>
    ''' Used when a category has no rules, so that nothing can be edited against an empty row.
    ''' </summary>
    Public Sub DisableAllTextControls()

        Me.txtRuleName.Enabled = False
        Me.txtRuleOrder.Enabled = False
        Me.txtRuleSpecial.Enabled = False
        Me.txtRuleType.Enabled = False
        Me.txtWriSQL.Enabled = False
        Me.txtIntSQL.Enabled = False
        Me.txtRuleType.Enabled = False
        Me.cmbPatterns.Enabled = False
        Me.chkIncludeOCR.Enabled = False
        Me.chkUseAdjustmentsFinal.Enabled = False
        Me.chkUseAdjustments.Enabled = False
        Me.chkProposeMatch.Enabled = False
        Me.chkCustomerNo.Enabled = False

    End Sub
    ''' <summary>
    ''' Re-enables the same controls before a category's rules are shown.
    ''' </summary>
    Public Sub EnableAllTextControls()

        Me.txtRuleName.Enabled = True
        Me.txtRuleOrder.Enabled = True
        Me.txtRuleSpecial.Enabled = True
        Me.txtRuleType.Enabled = True
        Me.txtWriSQL.Enabled = True
        Me.txtIntSQL.Enabled = True
        Me.txtRuleType.Enabled = True
        Me.cmbPatterns.Enabled = True
        Me.chkIncludeOCR.Enabled = True
        Me.chkUseAdjustmentsFinal.Enabled = True
        Me.chkUseAdjustments.Enabled = True
        Me.chkProposeMatch.Enabled = True
        Me.chkCustomerNo.Enabled = True

    End Sub

    Private Sub cmdEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEnd.Click

        Me.Close()

    End Sub
    Private Sub cmdWriInterpreted_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWriInterpreted.Click

        ' Toggles between the raw SQL box and the interpreted box, so that only one of them is
        ' visible and enabled at a time. bInterpretedDispay records which one is showing, and the
        ' button caption takes text 60228 in raw mode and 60227 in interpreted mode.
        If bInterpretedDispay Then
            ' Write and edit original, raw String
            txtIntSQL.Visible = False
            txtIntSQL.Enabled = False
            txtWriSQL.Enabled = True
            txtWriSQL.Visible = True
            cmdWriInterpreted.Text = LRS(60228, Nothing, Nothing, Nothing)
            bInterpretedDispay = False
        Else
            ' Display translated SQL (with valid values)
            Call oQuery.UpdateSQLInterpreted()
            txtIntSQL.Enabled = True
            txtIntSQL.Visible = True
            txtWriSQL.Enabled = False
            txtWriSQL.Visible = False
            cmdWriInterpreted.Text = LRS(60227, Nothing, Nothing, Nothing)
            bInterpretedDispay = True
        End If

    End Sub
    ''' <summary>
    ''' Forces raw mode with the same settings as the first branch of cmdWriInterpreted_Click.
    ''' </summary>
    Private Sub ResetIntepreted()

        txtIntSQL.Visible = False
        txtIntSQL.Enabled = False
        txtWriSQL.Enabled = True
        txtWriSQL.Visible = True
        cmdWriInterpreted.Text = LRS(60228, Nothing, Nothing, Nothing)
        bInterpretedDispay = False

    End Sub
    Private Sub cmdReplace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReplace.Click

        ' The dialog starts with the last search and replace strings, which the form keeps between
        ' uses.
        Dim oSeekReplace As New frmSeekReplace

        oSeekReplace.txtSeekFor.Text = sSeekFor
        oSeekReplace.txtReplaceWith.Text = sReplaceWith

        oSeekReplace.ShowDialog()

        ' Search settings are stored and replaced only when the dialog closes with OK.
        If oSeekReplace.DialogResult = Windows.Forms.DialogResult.OK Then

            sSeekFor = oSeekReplace.txtSeekFor.Text
            sReplaceWith = oSeekReplace.txtReplaceWith.Text

            ' Matching ignores case, so "select" matches "SELECT". The interpreted box is changed
            ' only when the raw text contains a match. An empty search string is found at position
            ' 1 but replaces nothing.
            If InStr(txtWriSQL.Text, sSeekFor, CompareMethod.Text) > 0 Then
                txtWriSQL.Text = Replace(txtWriSQL.Text, sSeekFor, sReplaceWith, , , CompareMethod.Text)
                txtIntSQL.Text = Replace(txtIntSQL.Text, sSeekFor, sReplaceWith, , , CompareMethod.Text)
            Else
                MsgBox(LRS(60642, Nothing, Nothing, Nothing), MsgBoxStyle.Information, "PelnoVik")
            End If

        End If

    End Sub
End Class
