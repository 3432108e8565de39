' Shows and switches between the matching rules of the automatic, manual and after groups on this
' form. Each option handler reloads aQueryArray through GetERPDBInfo for its group, refills
' lstMatchingRules with the rule names from slot 4, fills the detail controls for one rule and
' sets which controls are visible. The list's SelectedIndexChanged handler then refills the same
' controls whenever another rule is selected. The handlers share form state: iOldListIndex,
' iOldOptionClicked, bNewRule, bRuleDeleted, iCMBPatternIndex and the re-entry flag
' blstMatchingRules_ClickCalledFromWithin. CheckIfRuleIsChanged is called with the previous index
' before aQueryArray or the list is replaced, so it still sees the data the old index pointed
' into.
Option Strict Off
Option Explicit On
Imports System.IO
Partial Friend Class frmSQLStatements
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies the selected rule from aQueryArray into the detail controls and sets control
    ''' visibility for the active group. The array is read as aQueryArray(iDBProfileID - 1, slot,
    ''' ruleNo), where ruleNo is the list index plus one. Slot 0 holds the SQL text, 1 the type, 2
    ''' the special value, 3 the pattern or summarize value, 4 the name and 5 the ERP index. Slots
    ''' 10 to 14 hold the check box flags.
    ''' </summary>
    Private Sub lstMatchingRules_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstMatchingRules.SelectedIndexChanged
        Dim i As Integer
        Dim bRuleIsChanged As Boolean
        Dim bNewListItem As Boolean
        Dim iIndex As Short
        ' Runs on every selection change, including the nested ones raised while the list is
        ' rebuilt below.
        ResetIntepreted()

        ' WARNING:
        ' This method will fire when elements are added to the List.
        ' Use this feature only if that is what you intended.

        ' Had to do it this way, as the lstMatchingRules_Click wasn't fired when a new rule was
        ' added (the first) from pressing the add button. Don't know why.
        If CDbl(lstMatchingRules.SelectedIndex) <> CDbl(iOldListIndex) Then
            ' The flag is set just before this handler clears and refills the list itself. The
            ' first nested SelectedIndexChanged raised by that rebuild consumes the flag and
            ' returns at once, without touching the detail controls.
            If blstMatchingRules_ClickCalledFromWithin Then
                blstMatchingRules_ClickCalledFromWithin = False
                Exit Sub
            End If

            ' 13.12.2006 - Changed some code on this else routine
            iIndex = -1
            ' bNewRule is set outside this file. While it is set, the list is rebuilt from
            ' aQueryArray so the new rule's name appears in its slot.
            If bNewRule Then
                bNewListItem = True
            End If

            If optAutomatic.Checked Then

                ' The old index is checked only when the previous group was also the automatic
                ' group, because an index from another group would point at the wrong rule.
                If iOldOptionClicked = 1 Then bRuleIsChanged = CheckIfRuleIsChanged(iOldListIndex)
                If bNewListItem Then
                    blstMatchingRules_ClickCalledFromWithin = True
                    ' The selection is saved before Clear resets it to -1, then restored after the
                    ' names are re-added.
                    iIndex = lstMatchingRules.SelectedIndex
                    ' 25.10.05
                    lstMatchingRules.Items.Clear()
                    ' Rule slots run from 1 to UBound(aQueryArray, 3). Slot 0 is never listed, so
                    ' list index k shows slot k + 1.
                    For i = 1 To UBound(aQueryArray, 3)
                        lstMatchingRules.Items.Add(aQueryArray(iDBProfileID - 1, 4, i))
                    Next i
                    lstMatchingRules.SelectedIndex = iIndex
                End If
            ElseIf optManual.Checked Then
                If iOldOptionClicked = 2 Then bRuleIsChanged = CheckIfRuleIsChanged(iOldListIndex)
                If bNewListItem Then
                    blstMatchingRules_ClickCalledFromWithin = True
                    iIndex = lstMatchingRules.SelectedIndex
                    ' 25.10.05
                    lstMatchingRules.Items.Clear()
                    For i = 1 To UBound(aQueryArray, 3)
                        lstMatchingRules.Items.Add(aQueryArray(iDBProfileID - 1, 4, i))
                    Next i
                    lstMatchingRules.SelectedIndex = iIndex
                End If
                ' The icon number is the 1-based rule number: selecting list index 2 looks for
                ' find_3.bmp.
                ShowRulesIcon(CShort(lstMatchingRules.SelectedIndex + 1))

            ElseIf optAfter.Checked Then

                ' In the after group the list is rebuilt before the old rule is checked, which is
                ' the reverse of the automatic and manual branches.
                If bNewListItem Then
                    blstMatchingRules_ClickCalledFromWithin = True
                    iIndex = lstMatchingRules.SelectedIndex
                    ' 25.10.05
                    lstMatchingRules.Items.Clear()
                    For i = 1 To UBound(aQueryArray, 3)
                        lstMatchingRules.Items.Add(aQueryArray(iDBProfileID - 1, 4, i))
                    Next i
                    lstMatchingRules.SelectedIndex = iIndex
                End If
                If iOldOptionClicked = 3 Then bRuleIsChanged = CheckIfRuleIsChanged(iOldListIndex)

            ElseIf iOldOptionClicked = 4 Then
                ' This branch is reached only when none of the three group options is checked and
                ' the last group recorded was 4.
                bRuleIsChanged = CheckIfRuleIsChanged(iOldListIndex)

                ' not used at the moment, afterdisable others, the listbox wasn't disabled,
                ' and the wrong rule was showed if first select the "after" rule,
                ' then #iOldOptionClicked was set to 4 (wrong??)
                ' and then selected the oldlistboxes.
                If bNewListItem Then
                    blstMatchingRules_ClickCalledFromWithin = True
                    iIndex = lstMatchingRules.SelectedIndex
                    ' 25.10.05
                    lstMatchingRules.Items.Clear()
                    For i = 1 To UBound(aQueryArray, 3)
                        lstMatchingRules.Items.Add(aQueryArray(iDBProfileID - 1, 4, i))
                    Next i
                    lstMatchingRules.SelectedIndex = iIndex
                End If
            End If

        End If

        ' Details are filled only for a real selection. After Items.Clear the index is -1, so this
        ' block is skipped, but iOldListIndex is still set to -1 at the end.
        If lstMatchingRules.SelectedIndex > -1 Then
            ' 04.06.2012 - Endret fra iDBProfileID til iDBProfileID - 1
            txtRuleName.Text = aQueryArray(iDBProfileID - 1, 4, lstMatchingRules.SelectedIndex + 1)
            ' The order shown is the 1-based position, so list index 0 shows "1".
            txtRuleOrder.Text = lstMatchingRules.SelectedIndex + 1
            txtRuleSpecial.Text = aQueryArray(iDBProfileID - 1, 2, lstMatchingRules.SelectedIndex + 1)
            txtRuleType.Text = aQueryArray(iDBProfileID - 1, 1, lstMatchingRules.SelectedIndex + 1)
            ' Keeps the type as loaded, so a later edit of txtRuleType can be compared with it.
            sOldTxtRuleType = txtRuleType.Text
            txtRuleERPIndex.Text = aQueryArray(iDBProfileID - 1, 5, lstMatchingRules.SelectedIndex + 1)
            lblWriSQLName.Text = aQueryArray(iDBProfileID - 1, 4, lstMatchingRules.SelectedIndex + 1)
            txtWriSQL.Text = aQueryArray(iDBProfileID - 1, 0, lstMatchingRules.SelectedIndex + 1)
            lblIntSQLname.Text = aQueryArray(iDBProfileID - 1, 4, lstMatchingRules.SelectedIndex + 1)
            txtIntSQL.Text = aQueryArray(iDBProfileID - 1, 0, lstMatchingRules.SelectedIndex + 1)

            If optAutomatic.Checked Then
                chkUseAdjustmentsFinal.Visible = True
                chkUseAdjustments.Visible = True
                chkProposeMatch.Visible = True
                chkIncludeOCR.Visible = True
                chkCustomerNo.Visible = False
                cmbPatterns.Visible = True
                lblPattern.Visible = True

                ' Types 1, 3 and 101 use the pattern combo, provided a pattern list is loaded.
                ' Type 2 uses the summarize text box, and any other type resets the combo.
                If (txtRuleType.Text = "1" Or txtRuleType.Text = "3" Or txtRuleType.Text = "101") And Not Array_IsEmpty(aPatternArray) Then
                    lblPattern.Visible = True
                    cmbPatterns.Visible = True
                    lblSummarize.Visible = False
                    txtSummarize.Visible = False
                    ' Combo item 0 is not a pattern entry. Column i of aPatternArray maps to combo
                    ' item i + 1, so a match in column 0 selects item 1. The first match wins
                    ' because of Exit For.
                    For i = 0 To UBound(aPatternArray, 2)
                        If aPatternArray(0, i) = aQueryArray(iDBProfileID - 1, 3, lstMatchingRules.SelectedIndex + 1) Then
                            cmbPatterns.SelectedIndex = i + 1
                            iCMBPatternIndex = i + 1
                            Exit For
                        End If
                    Next i
                    ' If no pattern column matches the rule's slot 3 value, the combo falls back
                    ' to item 0.
                    If cmbPatterns.SelectedIndex < 0 Then
                        cmbPatterns.SelectedIndex = 0
                    End If
                ElseIf txtRuleType.Text = "2" Then
                    lblPattern.Visible = False
                    cmbPatterns.Visible = False
                    lblSummarize.Visible = True
                    txtSummarize.Visible = True
                    ' For type 2, slot 3 holds the summarize value instead of a pattern key.
                    txtSummarize.Text = aQueryArray(iDBProfileID - 1, 3, lstMatchingRules.SelectedIndex + 1)
                Else
                    cmbPatterns.SelectedIndex = 0
                    iCMBPatternIndex = 0
                End If

            Else
                chkUseAdjustmentsFinal.Visible = False
                chkUseAdjustments.Visible = False
                chkProposeMatch.Visible = False

                ' In validation mode the combo lists fields to validate, and slot 3 is used
                ' directly as the combo index. The combo is repopulated only when the selection
                ' actually moved, so a repeat event for the same rule does not reset it.
                If optValidation.Checked Then
                    cmbPatterns.Visible = True
                    lblPattern.Visible = True
                    If lstMatchingRules.SelectedIndex <> iOldListIndex Then
                        PopulatePatternsWithPossibleFieldsToValidate()
                        cmbPatterns.SelectedIndex = aQueryArray(iDBProfileID - 1, 3, lstMatchingRules.SelectedIndex + 1)
                    End If
                    chkCustomerNo.Visible = False
                Else
                    ' Item 0 is selected only when the combo has items, because setting an index
                    ' on an empty combo would fail.
                    If cmbPatterns.Items.Count > 0 Then
                        cmbPatterns.SelectedIndex = 0
                    End If
                    cmbPatterns.Visible = False
                    lblPattern.Visible = False
                End If

                ' Only the after group shows the rule type and the OCR flag outside automatic
                ' mode.
                If optAfter.Checked Then
                    txtRuleType.Visible = True
                    lblRuleType.Visible = True
                    chkIncludeOCR.Visible = True
                    chkCustomerNo.Visible = False
                Else
                    txtRuleType.Visible = False
                    lblRuleType.Visible = False
                    chkIncludeOCR.Visible = False
                End If

                If optManual.Checked Then
                    chkCustomerNo.Visible = True
                End If
            End If

            ' Flags are stored as the string "True". Any other value, including an empty one,
            ' leaves the box unchecked. The same rule holds for slots 13, 14, 11 and 12 below.
            If aQueryArray(iDBProfileID - 1, 10, lstMatchingRules.SelectedIndex + 1) = "True" Then
                chkUseAdjustments.CheckState = System.Windows.Forms.CheckState.Checked
            Else
                chkUseAdjustments.CheckState = System.Windows.Forms.CheckState.Unchecked
            End If
            ' 03.06.2011 - Added for UseAdjustmentsFinal
            If aQueryArray(iDBProfileID - 1, 13, lstMatchingRules.SelectedIndex + 1) = "True" Then
                chkUseAdjustmentsFinal.CheckState = System.Windows.Forms.CheckState.Checked
            Else
                chkUseAdjustmentsFinal.CheckState = System.Windows.Forms.CheckState.Unchecked
            End If
            ' end of change 03.06.2011 - Added for UseAdjustmentsFinal
            ' Added chkCustomerNo.CheckState, 04.07.2016
            If aQueryArray(iDBProfileID - 1, 14, lstMatchingRules.SelectedIndex + 1) = "True" Then
                chkCustomerNo.CheckState = System.Windows.Forms.CheckState.Checked
            Else
                chkCustomerNo.CheckState = System.Windows.Forms.CheckState.Unchecked
            End If

            If aQueryArray(iDBProfileID - 1, 11, lstMatchingRules.SelectedIndex + 1) = "True" Then
                chkProposeMatch.CheckState = System.Windows.Forms.CheckState.Checked
            Else
                chkProposeMatch.CheckState = System.Windows.Forms.CheckState.Unchecked
            End If
            If aQueryArray(iDBProfileID - 1, 12, lstMatchingRules.SelectedIndex + 1) = "True" Then
                chkIncludeOCR.CheckState = System.Windows.Forms.CheckState.Checked
            Else
                chkIncludeOCR.CheckState = System.Windows.Forms.CheckState.Unchecked
            End If

            ' Once a rule has been shown, the next selection change no longer rebuilds the list.
            bNewRule = False
        End If

        ' Stored for the next call's comparison, and as the index handed to CheckIfRuleIsChanged
        ' when the user moves away.
        iOldListIndex = lstMatchingRules.SelectedIndex

    End Sub
    ''' <summary>
    ''' Loads the after group of rules (group 3 in GetERPDBInfo) and shows one of them. It runs only
    ''' for the option that became checked.
    ''' </summary>
    Private Sub optAfter_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optAfter.CheckedChanged
        Dim iIndex As Short
        Dim i As Integer
        Dim bRuleIsChanged As Boolean
        If eventSender.Checked Then
            ' If the after group was already active and no rule was deleted, the handler points
            ' one past the current list. For example, with 3 rules listed it shows rule 4 after
            ' the reload. Otherwise the rule being left is checked, and the first rule is shown.
            If iOldOptionClicked = 3 And Not bRuleDeleted Then
                iIndex = lstMatchingRules.Items.Count + 1
            Else
                bRuleIsChanged = CheckIfRuleIsChanged(lstMatchingRules.SelectedIndex)
                iIndex = 1
            End If

            iCMBPatternIndex = 0
            ' The array is replaced only after CheckIfRuleIsChanged has used the old one.
            aQueryArray = GetERPDBInfo(oQueryProfile.Company_ID, 3, -1)
            lstMatchingRules.Items.Clear()
            ' The rule icon is shown only in the manual group.
            imgIcon.Visible = False
            cmdIcon.Visible = False
            ' An upper bound of 0 means no rules, since slot 0 is never used. The fields are
            ' blanked and disabled so nothing can be edited against an empty array.
            If UBound(aQueryArray, 3) = 0 Then ' NB! In compare to how Matchingsum is used, where the first array is 0

                txtRuleName.Text = ""
                txtRuleOrder.Text = ""
                txtRuleSpecial.Text = ""
                txtRuleType.Text = ""
                sOldTxtRuleType = ""
                lblWriSQLName.Text = ""
                txtWriSQL.Text = ""
                lblIntSQLname.Text = ""
                txtIntSQL.Text = ""

                chkUseAdjustments.Visible = False
                chkUseAdjustmentsFinal.Visible = False
                chkProposeMatch.Visible = False
                chkCustomerNo.Visible = False
                cmbPatterns.Visible = False
                lblPattern.Visible = False
                lblSummarize.Visible = False
                txtSummarize.Visible = False
                txtRuleType.Visible = True
                lblRuleType.Visible = True
                chkIncludeOCR.Visible = True

                DisableAllTextControls()
            Else
                EnableAllTextControls()
                For i = 1 To UBound(aQueryArray, 3)
                    lstMatchingRules.Items.Add(aQueryArray(iDBProfileID - 1, 4, i))
                Next i
                txtRuleName.Text = aQueryArray(iDBProfileID - 1, 4, iIndex)
                txtRuleOrder.Text = iIndex
                txtRuleSpecial.Text = aQueryArray(iDBProfileID - 1, 2, iIndex)
                txtRuleType.Text = aQueryArray(iDBProfileID - 1, 1, iIndex)
                sOldTxtRuleType = txtRuleType.Text
                txtRuleERPIndex.Text = aQueryArray(iDBProfileID - 1, 5, iIndex)
                lblWriSQLName.Text = aQueryArray(iDBProfileID - 1, 4, iIndex)
                txtWriSQL.Text = aQueryArray(iDBProfileID - 1, 0, iIndex)
                lblIntSQLname.Text = aQueryArray(iDBProfileID - 1, 4, iIndex)
                txtIntSQL.Text = aQueryArray(iDBProfileID - 1, 0, iIndex)

                ' Assigning SelectedIndex raises SelectedIndexChanged, which fills the same detail
                ' controls again for that rule.
                lstMatchingRules.SelectedIndex = iIndex - 1

                chkUseAdjustmentsFinal.Visible = False
                chkUseAdjustments.Visible = False
                chkProposeMatch.Visible = False
                chkCustomerNo.Visible = False
                cmbPatterns.Visible = False
                lblPattern.Visible = False
                lblSummarize.Visible = False
                txtSummarize.Visible = False
                txtRuleType.Visible = True
                lblRuleType.Visible = True
                chkIncludeOCR.Visible = True
                ' 27.05.2013
                If aQueryArray(iDBProfileID - 1, 12, iIndex) = "True" Then
                    chkIncludeOCR.CheckState = System.Windows.Forms.CheckState.Checked
                Else
                    chkIncludeOCR.CheckState = System.Windows.Forms.CheckState.Unchecked
                End If
                ' End 27.05.2013

            End If
            ' Records the active group, so the next option change or selection knows which array
            ' the old index belongs to.
            iOldOptionClicked = 3
            bNewRule = False
        End If
    End Sub
    ''' <summary>
    ''' Loads the automatic group (group 1) and shows one rule, with the pattern or summarize
    ''' controls chosen from the rule type.
    ''' </summary>
    Private Sub optAutomatic_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optAutomatic.CheckedChanged
        Dim bRuleIsChanged As Boolean
        Dim iIndex As Short
        Dim i As Integer
        If eventSender.Checked Then
            iCMBPatternIndex = 0

            ' On the first load aQueryArray is still empty, so there is no earlier rule to check,
            ' and the first rule is shown.
            If Not Array_IsEmpty(aQueryArray) Then
                If iOldOptionClicked = 1 And Not bRuleDeleted Then
                    iIndex = lstMatchingRules.Items.Count + 1
                Else
                    bRuleIsChanged = CheckIfRuleIsChanged(lstMatchingRules.SelectedIndex)
                    iIndex = 1
                End If
            Else
                iIndex = 1
            End If
            aQueryArray = GetERPDBInfo(oQueryProfile.Company_ID, 1, -1)
            lstMatchingRules.Items.Clear()
            imgIcon.Visible = False
            cmdIcon.Visible = False
            ' With no automatic rules, the fields are blanked and every flag is unchecked before
            ' the text controls are disabled.
            If UBound(aQueryArray, 3) = 0 Then ' NB! In compare to how Matchingsum is used, where the first array is 0
                'No PayType specified for this profile
                txtRuleName.Text = ""
                txtRuleOrder.Text = ""
                txtRuleSpecial.Text = ""
                txtRuleType.Text = ""
                sOldTxtRuleType = ""
                lblWriSQLName.Text = ""
                txtWriSQL.Text = ""
                lblIntSQLname.Text = ""
                txtIntSQL.Text = ""
                txtRuleType.Visible = True
                lblRuleType.Visible = True
                chkIncludeOCR.Visible = True
                chkIncludeOCR.CheckState = System.Windows.Forms.CheckState.Unchecked
                chkUseAdjustmentsFinal.Visible = True
                chkUseAdjustments.Visible = True
                chkUseAdjustmentsFinal.CheckState = System.Windows.Forms.CheckState.Unchecked
                chkUseAdjustments.CheckState = System.Windows.Forms.CheckState.Unchecked
                chkProposeMatch.Visible = True
                chkProposeMatch.CheckState = System.Windows.Forms.CheckState.Unchecked
                chkCustomerNo.Visible = False
                DisableAllTextControls()
            Else
                EnableAllTextControls()
                For i = 1 To UBound(aQueryArray, 3)
                    ' Slots with no name are skipped. List positions match array slots only while
                    ' no earlier slot is empty.
                    If Not aQueryArray(iDBProfileID - 1, 4, i) Is Nothing Then
                        lstMatchingRules.Items.Add(aQueryArray(iDBProfileID - 1, 4, i))
                    End If
                Next i
                'XNET - 03.06.2012
                txtRuleName.Text = aQueryArray(iDBProfileID - 1, 4, iIndex)
                txtRuleOrder.Text = iIndex
                ' end change XNET - 03.06.2012
                txtRuleSpecial.Text = aQueryArray(iDBProfileID - 1, 2, iIndex)
                txtRuleType.Text = aQueryArray(iDBProfileID - 1, 1, iIndex)
                sOldTxtRuleType = txtRuleType.Text
                txtRuleERPIndex.Text = aQueryArray(iDBProfileID - 1, 5, iIndex)
                lblWriSQLName.Text = aQueryArray(iDBProfileID - 1, 4, iIndex)
                txtWriSQL.Text = aQueryArray(iDBProfileID - 1, 0, iIndex)
                lblIntSQLname.Text = aQueryArray(iDBProfileID - 1, 4, iIndex)
                txtIntSQL.Text = aQueryArray(iDBProfileID - 1, 0, iIndex)

                chkUseAdjustmentsFinal.Visible = True
                chkUseAdjustments.Visible = True
                chkProposeMatch.Visible = True
                ' Val turns the stored type into a number, so " 2" and "2" both count as the
                ' summarize type.
                If Val(aQueryArray(iDBProfileID - 1, 1, iIndex)) = 2 Then
                    cmbPatterns.Visible = False
                    lblPattern.Visible = False
                    lblSummarize.Visible = True
                    txtSummarize.Visible = True
                    txtSummarize.Text = aQueryArray(iDBProfileID - 1, 3, iIndex)
                Else
                    cmbPatterns.Visible = True
                    lblPattern.Visible = True
                    ' XNET - 30.10.2010
                    lblPattern.Text = LRS(60319, Nothing, Nothing, Nothing) '"&Suggest pattern for match of these accounts:"
                    ' END XNET - 30.10.2010
                    If Not Array_IsEmpty(aPatternArray) Then
                        ' There is no Exit For here, so if several pattern columns match, the last
                        ' one sets the combo and iCMBPatternIndex.
                        For i = 0 To UBound(aPatternArray, 2)
                            If aPatternArray(0, i) = aQueryArray(iDBProfileID - 1, 3, iIndex) Then
                                cmbPatterns.SelectedIndex = i + 1
                                iCMBPatternIndex = i + 1
                            End If
                        Next i
                    Else
                        cmbPatterns.SelectedIndex = 0
                    End If
                End If
                txtRuleType.Visible = True
                lblRuleType.Visible = True
                chkIncludeOCR.Visible = True
                If aQueryArray(iDBProfileID - 1, 10, iIndex) = "True" Then
                    chkUseAdjustments.CheckState = System.Windows.Forms.CheckState.Checked
                Else
                    chkUseAdjustments.CheckState = System.Windows.Forms.CheckState.Unchecked
                End If
                ' 03.06.2011 - Added for UseAdjustmentsFinal
                If aQueryArray(iDBProfileID - 1, 13, iIndex) = "True" Then
                    chkUseAdjustmentsFinal.CheckState = System.Windows.Forms.CheckState.Checked
                Else
                    chkUseAdjustmentsFinal.CheckState = System.Windows.Forms.CheckState.Unchecked
                End If
                ' End of change 03.06.2011 - Added for UseAdjustmentsFinal

                ' Added chkCustomerNo.CheckState, 04.07.2016
                If aQueryArray(iDBProfileID - 1, 14, iIndex) = "True" Then
                    chkCustomerNo.CheckState = System.Windows.Forms.CheckState.Checked
                Else
                    chkCustomerNo.CheckState = System.Windows.Forms.CheckState.Unchecked
                End If

                If aQueryArray(iDBProfileID - 1, 11, iIndex) = "True" Then
                    chkProposeMatch.CheckState = System.Windows.Forms.CheckState.Checked
                Else
                    chkProposeMatch.CheckState = System.Windows.Forms.CheckState.Unchecked
                End If
                If aQueryArray(iDBProfileID - 1, 12, iIndex) = "True" Then
                    chkIncludeOCR.CheckState = System.Windows.Forms.CheckState.Checked
                Else
                    chkIncludeOCR.CheckState = System.Windows.Forms.CheckState.Unchecked
                End If

                ' Selects only if the list has that many items. For example, iIndex 4 with 3
                ' listed rules leaves the selection unchanged.
                If lstMatchingRules.Items.Count > iIndex - 1 Then
                    lstMatchingRules.SelectedIndex = iIndex - 1
                End If
            End If
            ' Marks the automatic group as active for later option changes and selection events.
            iOldOptionClicked = 1
            bNewRule = False
        End If
    End Sub
    ''' <summary>
    ''' Loads the manual group (group 2) and shows its rules with the rule icon. Most detail check
    ''' boxes and the pattern controls are hidden.
    ''' </summary>
    Private Sub optManual_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optManual.CheckedChanged
        Dim i As Integer
        Dim iIndex As Short
        Dim bRuleIsChanged As Boolean

        ' WARNING:
        ' This method will fire when elements are added to the List.
        ' Use this feature only if that is what you intended.

        If eventSender.Checked Then
            ' As in the other groups, staying in the same group without a deletion targets
            ' position Count + 1. The icon is looked up before the list is cleared, so it uses the
            ' old list's count or selection.
            If iOldOptionClicked = 2 And Not bRuleDeleted Then
                iIndex = lstMatchingRules.Items.Count + 1
                ShowRulesIcon(lstMatchingRules.Items.Count + 1)
            Else
                bRuleIsChanged = CheckIfRuleIsChanged(lstMatchingRules.SelectedIndex)
                iIndex = 1
                ShowRulesIcon(lstMatchingRules.SelectedIndex)
            End If
            iCMBPatternIndex = 0
            aQueryArray = GetERPDBInfo(oQueryProfile.Company_ID, 2, -1)
            lstMatchingRules.Items.Clear()
            ' Only the manual group shows the icon controls.
            imgIcon.Visible = True
            cmdIcon.Visible = True
            ' An upper bound of 0 means the manual group has no rules. The fields are cleared and
            ' disabled.
            If UBound(aQueryArray, 3) = 0 Then ' NB! In compare to how Matchingsum is used, where the first array is 0

                txtRuleName.Text = ""
                txtRuleOrder.Text = ""
                txtRuleSpecial.Text = ""
                txtRuleType.Text = ""
                sOldTxtRuleType = ""
                lblWriSQLName.Text = ""
                txtWriSQL.Text = ""
                lblIntSQLname.Text = ""
                txtIntSQL.Text = ""

                DisableAllTextControls()
            Else
                EnableAllTextControls()
                For i = 1 To UBound(aQueryArray, 3)
                    If Not aQueryArray(iDBProfileID - 1, 4, i) Is Nothing Then
                        lstMatchingRules.Items.Add(aQueryArray(iDBProfileID - 1, 4, i))
                    End If
                Next i
                ' Forces the list to repaint after the bulk add.
                lstMatchingRules.Refresh()

                'XNET - 03.06.2012
                txtRuleName.Text = aQueryArray(iDBProfileID - 1, 4, iIndex)
                txtRuleOrder.Text = i
                ' end change XNET - 03.06.2012
                txtRuleSpecial.Text = aQueryArray(iDBProfileID - 1, 2, iIndex)
                txtRuleType.Text = aQueryArray(iDBProfileID - 1, 1, iIndex)
                sOldTxtRuleType = txtRuleType.Text
                txtRuleERPIndex.Text = aQueryArray(iDBProfileID - 1, 5, iIndex)
                lblWriSQLName.Text = aQueryArray(iDBProfileID - 1, 4, iIndex)
                txtWriSQL.Text = aQueryArray(iDBProfileID - 1, 0, iIndex)
                lblIntSQLname.Text = aQueryArray(iDBProfileID - 1, 4, iIndex)
                txtIntSQL.Text = aQueryArray(iDBProfileID - 1, 0, iIndex)
                chkUseAdjustmentsFinal.Visible = False
                chkUseAdjustments.Visible = False
                chkProposeMatch.Visible = False
                chkCustomerNo.Visible = False
                cmbPatterns.Visible = False
                lblPattern.Visible = False
                lblSummarize.Visible = False
                txtSummarize.Visible = False
                ' Manual rules show no rule type or OCR flag.
                txtRuleType.Visible = False
                lblRuleType.Visible = False
                chkIncludeOCR.Visible = False
                ' Selecting the rule raises SelectedIndexChanged, which in manual mode also calls
                ' ShowRulesIcon for that rule.
                lstMatchingRules.SelectedIndex = iIndex - 1
            End If
            iOldOptionClicked = 2
            bNewRule = False
        End If
        ' Runs whether the option was checked or unchecked, so focus also moves to the list when
        ' manual mode is left.
        lstMatchingRules.Focus()
    End Sub
	
	''' <summary>
	''' Shows find_&lt;n&gt;.bmp for rule number n in imgIcon, or hides imgIcon when no such file
	''' exists. At run time the file is looked for in the application folder, otherwise in a fixed
	''' graphics folder.
	''' </summary>
	Private Sub ShowRulesIcon(ByRef iIndex As Short)
		'UPGRADE_NOTE: Dir has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEC0AE652CE"'
		Dim sFilename As String
		
		' Errors jump to the handler below, so a missing or unreadable bitmap never stops the
		' caller.
		On Error GoTo ErrorShowRulesIcon
		' RunTime decides between the installed folder and the development graphics folder.
		If vb_Utils.RunTime() Then
            sFilename = My.Application.Info.DirectoryPath
        Else
			sFilename = "c:\projects\pelnovik\graphics"
		End If
		'UPGRADE_WARNING: Dir has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEC0AE652CE"'
		sFilename = sFilename & "\find_" & Trim(Str(iIndex)) & ".bmp"
		'UPGRADE_WARNING: Dir has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEC0AE652CE"'
		If Len(Dir(sFilename, FileAttribute.Normal)) > 0 Then
			
            ' The bitmap is built from an in-memory copy of the bytes, so the Image does not keep
            ' the file open.
            imgIcon.Image = System.Drawing.Image.FromStream(New MemoryStream(System.IO.File.ReadAllBytes(sFilename)))
            imgIcon.Visible = True
		Else
			imgIcon.Visible = False
		End If
		Exit Sub
		
ErrorShowRulesIcon: 
		' Only error numbers 481 and 5 produce a message naming the file. Any other error ends the
		' sub silently, and imgIcon keeps its previous state.
		If Err.Number = 481 Or Err.Number = 5 Then
			MsgBox(LRS(60643, sFilename, Nothing, Nothing), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "PelnoVik")
		End If
		
	End Sub
End Class
