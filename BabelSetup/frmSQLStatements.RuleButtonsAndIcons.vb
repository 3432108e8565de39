' Runs the rule list's buttons and icons on the SQL statements form: deleting, saving, testing and
' creating matching rules, editing a rule's stored description, picking its icon and moving it up
' or down the list. Rule data sits in ERPQuery and ERPQueryLine rows keyed by Company_ID,
' DBProfile_ID and ERPQuery_ID, reached through the shared oMyBBDal, while oQuery saves, tests and
' reorders rules. After a change, the checked option button picks which rule group code is
' refetched into aQueryArray and whose CheckedChanged handler is rerun. A rule's icon is a file
' find_N.bmp, N being its 1-based list position, so reordering renames these files. bNewRule is
' set by New Rule and passed to SaveMatchingRule.
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports Scripting
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.Sql
Imports System.Security
Imports System.Object


Partial Friend Class frmSQLStatements
#Disable Warning BC40000 ' Type or member is obsolete
    Inherits System.Windows.Forms.Form
#Enable Warning BC40000 ' Type or member is obsolete

    ''' <summary>
    ''' WithEvents lets Handles clauses on this partial class bind event handlers to these controls.
    ''' </summary>
    Public WithEvents cmdWriInterpreted As System.Windows.Forms.Button
    Public WithEvents txtIntSQL As System.Windows.Forms.RichTextBox
    Public WithEvents cmdReplace As System.Windows.Forms.Button
    Public WithEvents chkUseAdjustments As System.Windows.Forms.CheckBox
    Public WithEvents chkCustomerNo As System.Windows.Forms.CheckBox


    Private Sub cmbPatterns_SelectedIndexChanged(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmbPatterns.SelectedIndexChanged

        ' Kept in a form field so other code can read the chosen pattern without touching the
        ' combo; it becomes -1 when the selection is cleared.
        iCMBPatternIndex = cmbPatterns.SelectedIndex

    End Sub
    Private Sub cmdDeleteRule_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdDeleteRule.Click
        Dim iAnswer As Short
        Dim sSQL As String

        ' Nothing is deleted unless the user answers Yes; any other answer goes to the delete
        ' branch.
        iAnswer = MsgBox(LRS(60426, Nothing, Nothing, Nothing), MsgBoxStyle.YesNo + MsgBoxStyle.Question, LRS(60427, Nothing, Nothing, Nothing))

        If iAnswer = MsgBoxResult.No Then
            ' do nothing
        Else
            ' Delete the Query lines from the ERPQueryLine
            sSQL = "DELETE FROM ERPQueryLine "
            sSQL = sSQL & " WHERE Company_ID = " & oQueryProfile.Company_ID.ToString
            sSQL = sSQL & " AND DBProfile_ID = " & iDBProfileID.ToString
            sSQL = sSQL & " AND ERPQuery_ID = " & Val(txtRuleERPIndex.Text).ToString

            oMyBBDal.SQL = sSQL

            If oMyBBDal.ExecuteNonQuery Then
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyBBDal.ErrorMessage)

            End If

            ' Delete the Query from the ERPQuery
            sSQL = "DELETE FROM ERPQuery "
            sSQL = sSQL & " WHERE Company_ID = " & oQueryProfile.Company_ID.ToString
            sSQL = sSQL & " AND DBProfile_ID = " & iDBProfileID.ToString
            sSQL = sSQL & " AND ERPQuery_ID = " & Val(txtRuleERPIndex.Text).ToString

            oMyBBDal.SQL = sSQL

            If oMyBBDal.ExecuteNonQuery Then
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyBBDal.ErrorMessage)

            End If

            ' Lets pending window messages run before the result is checked.
            System.Windows.Forms.Application.DoEvents()

            ' RecordsAffected now belongs to the header DELETE, so a rule whose ERPQuery row was
            ' already gone gives the error message even if some query lines were removed.
            If oMyBBDal.RecordsAffected < 1 Then
                MsgBox(LRS(60411, Nothing, Nothing, Nothing) & vbCrLf & oMyBBDal.ErrorMessage, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRS(60406, Nothing, Nothing, Nothing))
            Else
                ' All OK, record was deleted from database
                ' Update the array with the QuerieRule setups
                bRuleDeleted = True
                If optAutomatic.Checked Then
                    ' The group code follows the checked option: automatic 1, manual 2, after 3,
                    ' and any other option falls to 4.
                    aQueryArray = GetERPDBInfo(oQueryProfile.Company_ID, 1, -1)
                    optAutomatic_CheckedChanged(optAutomatic, New System.EventArgs())

                ElseIf optManual.Checked Then
                    aQueryArray = GetERPDBInfo(oQueryProfile.Company_ID, 2, -1)
                    optManual_CheckedChanged(optManual, New System.EventArgs())

                ElseIf optAfter.Checked Then
                    aQueryArray = GetERPDBInfo(oQueryProfile.Company_ID, 3, -1)
                    optAfter_CheckedChanged(optAfter, New System.EventArgs())

                Else
                    aQueryArray = GetERPDBInfo(oQueryProfile.Company_ID, 4, -1)
                    optValidation_CheckedChanged(optValidation, New System.EventArgs())

                End If
                bRuleDeleted = False
            End If
        End If

    End Sub
    Private Sub cmdIcon_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdIcon.Click
        On Error GoTo ErrorCheck
        Dim oFso As New Scripting.FileSystemObject
        Dim iFilenameNo As Short
        Dim sPath As String
        Dim sTargetPath As String
        Dim sFilename As String

        ' Find index into array
        iFilenameNo = lstMatchingRules.SelectedIndex + 1

        ' When running as the built program, the Graphics folder and target are taken from the
        ' executable's folder, otherwise from the current working directory.
        If vb_Utils.RunTime() Then
            sPath = My.Application.Info.DirectoryPath & "\Graphics"
            sTargetPath = My.Application.Info.DirectoryPath
        Else
            sPath = My.Computer.FileSystem.CurrentDirectory & "\Graphics"
            sTargetPath = My.Computer.FileSystem.CurrentDirectory
        End If

        sFilename = BrowseForFilesOrFolders(sPath, Me, LRS(60010, Nothing, Nothing, Nothing), True)

        If Not EmptyString(sFilename) Then
            ' Copy it to the PelnoVik-folder with the right name
            oFso.CopyFile(sFilename, sTargetPath & "\find_" & Trim(Str(iFilenameNo)) & ".bmp", True) 'overwrite if it exists
            oFso = Nothing

            ' Show the picture;
            imgIcon.Image = System.Drawing.Bitmap.FromStream(New System.IO.MemoryStream(System.IO.File.ReadAllBytes(sTargetPath & "\find_" & Trim(Str(iFilenameNo)) & ".bmp")))
            imgIcon.Visible = True
        End If
        oFso = Nothing
        Exit Sub

' On Error jumps here from any failure in browsing, copying or loading the picture.
ErrorCheck:
        ' Error 481 gets its own message; any other error shows its description.
        If Err.Number = 481 Then
            MsgBox(LRS(60643, sFilename, Nothing, Nothing), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "PelnoVik")
        Else
            MsgBox(Err.Description, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "PelnoVik")
        End If
        oFso = Nothing

    End Sub
    Private Sub cmdIntSave_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdIntSave.Click
        Dim bReturnValue As Boolean
        bReturnValue = False
        ' Save result decides everything below; when SaveMatchingRule fails nothing is refreshed
        ' and bNewRule stays set, so a retry saves it as new again.
        If oQuery.SaveMatchingRule(bNewRule) Then
            bReturnValue = True
        End If
        If bReturnValue Then
            ' A new rule reruns the checked option's handler to rebuild the list; an edited rule
            ' only refetches aQueryArray, leaving the list and its selection as they are.
            If bNewRule Then
                If optAutomatic.Checked Then
                    optAutomatic_CheckedChanged(optAutomatic, New System.EventArgs())

                ElseIf optManual.Checked Then
                    optManual_CheckedChanged(optManual, New System.EventArgs())

                ElseIf optAfter.Checked Then
                    optAfter_CheckedChanged(optAfter, New System.EventArgs())

                Else
                    optValidation_CheckedChanged(optValidation, New System.EventArgs())

                End If
            Else
                If optAutomatic.Checked Then
                    aQueryArray = GetERPDBInfo(oQueryProfile.Company_ID, 1, -1)
                ElseIf optManual.Checked Then
                    aQueryArray = GetERPDBInfo(oQueryProfile.Company_ID, 2, -1)
                ElseIf optAfter.Checked Then
                    aQueryArray = GetERPDBInfo(oQueryProfile.Company_ID, 3, -1)
                Else
                    aQueryArray = GetERPDBInfo(oQueryProfile.Company_ID, 4, -1)
                End If

            End If
            bNewRule = False
        End If

    End Sub
    Private Sub cmdIntTest_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdIntTest.Click
        Dim bReturnValue As Boolean

        ' Runs the rule currently loaded in oQuery.
        bReturnValue = oQuery.RunTheQuery()

    End Sub
    Private Sub cmdNewRule_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdNewRule.Click

        ' Reset all fields, let user define a new rule
        lstMatchingRules.SelectedIndex = -1
        txtRuleName.Text = ""
        txtRuleOrder.Text = ""
        txtRuleSpecial.Text = ""
        txtRuleType.Text = ""
        ' sOldTxtRuleType is cleared together with txtRuleType so both start empty for the new
        ' rule.
        sOldTxtRuleType = ""
        txtRuleERPIndex.Text = ""
        lblWriSQLName.Text = ""
        txtWriSQL.Text = ""
        lblIntSQLname.Text = ""
        txtIntSQL.Text = ""
        ' Setting SelectedIndex to 0 on an empty ComboBox would throw, so the pattern is reset
        ' only when items exist.
        If cmbPatterns.Items.Count > 0 Then
            cmbPatterns.SelectedIndex = 0
        End If
        lblSummarize.Visible = False
        txtSummarize.Visible = False
        chkIncludeOCR.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkProposeMatch.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkUseAdjustmentsFinal.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkUseAdjustments.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkCustomerNo.CheckState = System.Windows.Forms.CheckState.Unchecked
        chkCustomerNo.CheckState = System.Windows.Forms.CheckState.Unchecked
        EnableAllTextControls()
        txtRuleName.Focus()
        ' Marks the next save as a new rule; cmdIntSave and cmdWriSave clear it after a successful
        ' save.
        bNewRule = True

    End Sub
    Private Sub cmdWriDescription_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdWriDescription.Click
        Dim oFrmSQL As New frmSQLDescription
        Dim iNoOfDescriptions As Integer
        Dim sQueryDescription As String
        Dim sSQL As String

        iNoOfDescriptions = 0
        sQueryDescription = ""

        ' A description is stored on the ERPQuery row, so the rule must be saved and have an
        ' ERPQuery_ID first; otherwise an information message is shown and nothing else happens.
        If EmptyString(txtRuleERPIndex.Text) Then
            MsgBox("Vennligst lagre regelen før du lager beskrivelse", MsgBoxStyle.Information, "Beskrivelse")
            Exit Sub
        End If

        ' Find existing description
        sSQL = "SELECT SQLDescription FROM ERPQuery "
        sSQL = sSQL & "WHERE Company_ID = " & oQueryProfile.Company_ID.ToString
        sSQL = sSQL & " AND DBProfile_ID = " & iDBProfileID.ToString
        sSQL = sSQL & " AND ERPQuery_ID = " & Val(txtRuleERPIndex.Text).ToString

        oMyBBDal.SQL = sSQL

        If oMyBBDal.Reader_Execute(-1) Then
            ' Rows are counted so the text is only prefilled when exactly one ERPQuery row
            ' matches; with zero or several rows the dialog opens empty.
            Do While oMyBBDal.Reader_ReadRecord
                sQueryDescription = oMyBBDal.Reader_GetString("SQLDescription", True)
                ' Stored text goes through RetrieveIllegalCharactersInString on load, while text
                ' being saved goes through ReplaceIllegalCharactersInString before it is placed
                ' between quotes.
                sQueryDescription = RetrieveIllegalCharactersInString(sQueryDescription)
                iNoOfDescriptions = iNoOfDescriptions + 1
            Loop
        Else
            Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyBBDal.ErrorMessage)
        End If

        If iNoOfDescriptions = 1 Then
            ' Set return values
            oFrmSQL.txtDescription.Text = Trim(sQueryDescription)
        End If

        ' Shown modally with this form as owner, so the code below runs only after the dialog
        ' closes.
        VB6.ShowForm(oFrmSQL, VB6.FormShowConstants.Modal, Me)

        ' Save any changes;
        If oFrmSQL.AnythingChanged() Then

            ' Save new description
            sSQL = "UPDATE ERPQuery "
            sSQL = sSQL & "SET SQLDescription = '" & ReplaceIllegalCharactersInString(oFrmSQL.txtDescription.Text, False) & "'"
            sSQL = sSQL & " WHERE Company_ID = " & oQueryProfile.Company_ID.ToString
            sSQL = sSQL & " AND DBProfile_ID = " & iDBProfileID.ToString
            sSQL = sSQL & " AND ERPQuery_ID = " & Val(txtRuleERPIndex.Text).ToString

            oMyBBDal.SQL = sSQL

            If oMyBBDal.ExecuteNonQuery Then
                ' The UPDATE must change exactly one row; zero or more than one throws with the
                ' DAL's error message.
                If oMyBBDal.RecordsAffected = 1 Then
                Else
                    Throw New Exception("No records affected" & vbCrLf & oMyBBDal.ErrorMessage)
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyBBDal.ErrorMessage)

            End If
        End If

    End Sub
    Private Sub cmdWriSave_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdWriSave.Click
        Dim bReturnValue As Boolean
        bReturnValue = False
        ' As in cmdIntSave, but with a fifth group: optOther reruns its own handler, and an edited
        ' rule in that group is refetched with code 5.
        If oQuery.SaveMatchingRule(bNewRule) Then
            bReturnValue = True
        End If
        If bReturnValue Then
            If bNewRule Then
                bNewRule = False
                If optAutomatic.Checked Then
                    optAutomatic_CheckedChanged(optAutomatic, New System.EventArgs())

                ElseIf optManual.Checked Then
                    optManual_CheckedChanged(optManual, New System.EventArgs())

                ElseIf optAfter.Checked Then
                    optAfter_CheckedChanged(optAfter, New System.EventArgs())

                ElseIf optValidation.Checked Then
                    optValidation_CheckedChanged(optValidation, New System.EventArgs())

                Else
                    optOther_CheckedChanged(optOther, New System.EventArgs())

                End If
            Else
                If optAutomatic.Checked Then
                    aQueryArray = GetERPDBInfo(oQueryProfile.Company_ID, 1, -1)
                ElseIf optManual.Checked Then
                    aQueryArray = GetERPDBInfo(oQueryProfile.Company_ID, 2, -1)
                ElseIf optAfter.Checked Then
                    aQueryArray = GetERPDBInfo(oQueryProfile.Company_ID, 3, -1)
                ElseIf optValidation.Checked Then
                    aQueryArray = GetERPDBInfo(oQueryProfile.Company_ID, 4, -1)
                Else
                    aQueryArray = GetERPDBInfo(oQueryProfile.Company_ID, 5, -1)
                End If
            End If
            bNewRule = False
        End If

    End Sub
    Private Sub cmdWriTest_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdWriTest.Click
        Dim bReturnValue As Boolean

        bReturnValue = oQuery.RunTheQuery()

    End Sub
    Private Sub frmSQLStatements_FormClosing(eventSender As System.Object, eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        ' The changed-rule check runs only when the user closes a visible form, not on closes from
        ' code or from the system.
        If UnloadMode = System.Windows.Forms.CloseReason.UserClosing And Me.Visible Then
            Dim bRuleChanged As Boolean
            bRuleChanged = CheckIfRuleIsChanged(lstMatchingRules.SelectedIndex)

        End If
        ' The Cancel value read at the start is written back, so this handler alone does not stop
        ' the close.
        eventArgs.Cancel = Cancel
    End Sub
    Private Sub frmSQLStatements_FormClosed(eventSender As System.Object, eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' clear the database-password
        sPWD = ""
        bConnected = False

        ' oQuery and oQueryProfile stay set: under Mono a modal form's Close raises FormClosed at
        ' once, also when End is clicked while a save's DoEvents runs, and the save's handler reads
        ' them after it. oMyBBDal can be Nothing here, so Close is called only when it exists.
        If Not oMyBBDal Is Nothing Then
            oMyBBDal.Close()
            oMyBBDal = Nothing
        End If

    End Sub
    Private Sub imgArrowDown_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles imgArrowDown.Click
        Dim iOldIndex, iNewIndex As Short

        ' Moving down needs a selected row that is not the last one.
        If lstMatchingRules.SelectedIndex > -1 And lstMatchingRules.SelectedIndex < lstMatchingRules.Items.Count - 1 Then
            ' Example: with the first of three rows selected, SelectedIndex 0 gives iOldIndex 1
            ' and iNewIndex 2, UpdateQorder(False, 2) is sent, icons 1 and 2 swap, and row 1 is
            ' selected afterwards.
            iOldIndex = lstMatchingRules.SelectedIndex + 1
            iNewIndex = iOldIndex + 1
            oQuery.UpdateQorder(False, iOldIndex + 1)
        Else
            ' On the last row, or with no row selected, no reorder is sent, and iOldIndex keeps the
            ' current row selected.
            iOldIndex = lstMatchingRules.SelectedIndex
            iNewIndex = lstMatchingRules.Items.Count - 1
        End If
        If optAutomatic.Checked Then
            iOldOptionClicked = 2
            optAutomatic_CheckedChanged(optAutomatic, New System.EventArgs())
        ElseIf optManual.Checked Then
            iOldOptionClicked = 1
            ' In the move branch iNewIndex is always iOldIndex + 1, so the icons of the two
            ' swapped rules are renamed; only the manual group is given this rename.
            If iNewIndex = iOldIndex + 1 Then
                IconRename(iOldIndex, iNewIndex)
            End If
            optManual_CheckedChanged(optManual, New System.EventArgs())
        ElseIf optAfter.Checked Then
            iOldOptionClicked = 1
            optAfter_CheckedChanged(optAfter, New System.EventArgs())
        ElseIf optValidation.Checked Then
            iOldOptionClicked = 1
            optValidation_CheckedChanged(optValidation, New System.EventArgs())
        Else
            iOldOptionClicked = 1
            optOther_CheckedChanged(optOther, New System.EventArgs())
        End If

        ' iOldIndex here is 1-based, so as a 0-based list index it picks the row just below the
        ' one clicked, which is where the moved rule now sits.
        lstMatchingRules.SelectedIndex = iOldIndex
    End Sub
    ''' <summary>
    ''' Swaps icon files find_&lt;old&gt;.bmp and find_&lt;new&gt;.bmp, using find_&lt;new&gt;.bbt
    ''' as a temporary name. Example IconRename(1, 2): find_2.bmp moves to find_2.bbt, find_1.bmp
    ''' moves to find_2.bmp, then find_2.bbt becomes find_1.bmp. If only one of the two files
    ''' exists, it just moves to the other number. Any exception is swallowed, which can leave a
    ''' half-done swap.
    ''' </summary>
    Public Sub IconRename(ByRef iOldIndex As Short, ByRef iNewIndex As Short)
        Dim sPath As String

        ' As the built program the icons are looked up in the executable's folder, otherwise in a
        ' fixed folder.
        If vb_Utils.RunTime() Then
            sPath = My.Application.Info.DirectoryPath
        Else
            sPath = "c:\projects\pelnovik\graphics"
        End If
        Try
            If Len(Dir(sPath & "\find_" & Trim(Str(iNewIndex)) & ".bmp")) > 0 Then
                ' Move current imagefile to a .bbt file ("To be Temporary")
                If Len(Dir(sPath & "\find_" & Trim(Str(iNewIndex)) & ".bbt")) > 0 Then
                    Kill(sPath & "\find_" & Trim(Str(iNewIndex)) & ".bbt")
                End If
                Dim oFSo As New Scripting.FileSystemObject
                oFSo.MoveFile(sPath & "\find_" & Trim(Str(iNewIndex)) & ".bmp", sPath & "\find_" & Trim(Str(iNewIndex)) & ".bbt")
                oFSo = Nothing
            End If

            ' Move the other picturefile to the newIndex
            If Len(Dir(sPath & "\find_" & Trim(Str(iOldIndex)) & ".bmp")) > 0 Then
                Dim oFSo As New Scripting.FileSystemObject
                oFSo.MoveFile(sPath & "\find_" & Trim(Str(iOldIndex)) & ".bmp", sPath & "\find_" & Trim(Str(iNewIndex)) & ".bmp")
                oFSo = Nothing
            End If

            ' Move the 2nd one to correct filename
            If Len(Dir(sPath & "\find_" & Trim(Str(iNewIndex)) & ".bbt")) > 0 Then
                Dim oFSo As New Scripting.FileSystemObject
                oFSo.MoveFile(sPath & "\find_" & Trim(Str(iNewIndex)) & ".bbt", sPath & "\find_" & Trim(Str(iOldIndex)) & ".bmp")
                oFSo = Nothing
            End If
        Catch ex As Exception
            ' NOTHING !
        End Try
    End Sub
    Private Sub imgArrowUp_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles imgArrowUp.Click
        Dim iFormerIndex As Short
        ' Moving up needs a selection below the first row; SelectedIndex s sends
        ' UpdateQorder(True, s), the 1-based number of the row above.
        If lstMatchingRules.SelectedIndex > 0 Then
            iFormerIndex = lstMatchingRules.SelectedIndex - 1
            oQuery.UpdateQorder(True, iFormerIndex + 1)
        End If
        If optAutomatic.Checked Then
            iOldOptionClicked = 2
            optAutomatic_CheckedChanged(optAutomatic, New System.EventArgs())
        ElseIf optManual.Checked Then
            iOldOptionClicked = 1
            ' Example: SelectedIndex 2 gives iFormerIndex 1 and IconRename(3, 2), swapping the
            ' icons of the third and second rules.
            If lstMatchingRules.SelectedIndex > 0 Then
                IconRename(iFormerIndex + 2, iFormerIndex + 1)
            End If
            optManual_CheckedChanged(optManual, New System.EventArgs())
        ElseIf optAfter.Checked Then
            iOldOptionClicked = 1
            optAfter_CheckedChanged(optAfter, New System.EventArgs())
        ElseIf optValidation.Checked Then
            iOldOptionClicked = 1
            optValidation_CheckedChanged(optValidation, New System.EventArgs())
        Else
            iOldOptionClicked = 1
            optOther_CheckedChanged(optOther, New System.EventArgs())
        End If

        ' Selects the row above, where the moved rule now is; with nothing moved iFormerIndex
        ' keeps its default 0, so the first row is selected.
        lstMatchingRules.SelectedIndex = iFormerIndex

    End Sub

End Class
