' Lets the user list, add, edit and delete the filter rows stored in the Filter table for one file
' setup, with every statement scoped to Company_ID 1 and the caller-supplied iFileSetup_ID.
' Loading opens one shared data-access object, reads the highest existing Filter_ID and fills the
' list box with _MyListBoxItem entries whose ItemData carries each row's Filter_ID. The add,
' update and remove buttons write to the database at once and then mirror the change in the list.
' The show button and a double-click copy the selected row back into the combo, text box and OCR
' check box. The combo order, GetFilterType and the Select Case in cmdShowFilter_Click form one
' mapping between list positions and stored type codes, while SaveFilter writes nothing and only
' confirms and clears the change flag.
Option Strict Off
Option Explicit On

#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Friend Partial Class frmFilter
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Set by add, update and remove, cleared at the end of load and whenever SaveFilter accepts;
    ''' it decides whether closing through Cancel asks the user.
    ''' </summary>
    Private bAnythingChanged As Boolean
    ''' <summary>
    ''' Must be set by the caller before the form loads, because the MAX query, every INSERT, UPDATE
    ''' and DELETE and each filter lookup are restricted to it.
    ''' </summary>
    Public iFileSetup_ID As Short
    ''' <summary>
    ''' Created and connected in frmFilter_Load and shared by every handler, so each call overwrites
    ''' its current SQL text and reader.
    ''' </summary>
    Private oMyDal As valdeNia.DAL = Nothing
    ''' <summary>
    ''' Filter_ID of the list entry last updated, removed or shown, taken from that entry's
    ''' ItemData.
    ''' </summary>
    Private iFilter_ID As Short
    Private iNextFilter_ID As Short
    Dim bDontBotherHandlingKeypress As Boolean
    ''' <summary>
    ''' Replaced with a new instance for every entry added, so no two list entries share one object.
    ''' </summary>
    Private listitem As _MyListBoxItem = New _MyListBoxItem("", 0)

    ''' <summary>
    ''' The button handlers have already written every change, so this only confirms and resets the
    ''' change flag. It returns True when nothing changed or the user accepts, and with bAsk False
    ''' it returns True in every case. The answer is kept as the string form of a Boolean and read
    ''' back with CBool.
    ''' </summary>
    Private Function SaveFilter(Optional ByRef bAsk As Boolean = True) As Boolean
		Dim sMySQL As String
		Dim sMySelect As String
        Dim sErrorString As String
        Dim sLocalErrorString As String
        Dim sMyFilter As String
		Dim iFilterType As Short
		Dim sFilterValue As String
        Dim sFilterType As String
        Dim sGroup_ID As String
        Dim sProfile_ID As String
        Dim bOKToSave As String
        Dim bx As String

        bOKToSave = CStr(True)

        If bAnythingChanged Then
            If bAsk Then
                ' Yes yields True; No keeps bAnythingChanged set and makes the function return
                ' False.
                bOKToSave = CStr(MsgBox(LRS(60455, Nothing, Nothing, Nothing) & " ?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "PelnoVik") = MsgBoxResult.Yes)
            Else
                bOKToSave = CStr(True)
            End If

            If CBool(bOKToSave) Then
                'Code to save the filter was placed within the cmdAddFilter-Click evemt (proc)
            End If

        End If 'If bAnythingChanged Then
        If CBool(bOKToSave) Then
            bAnythingChanged = False
        End If

        SaveFilter = CBool(bOKToSave)

    End Function

    ''' <summary>
    ''' Inserts one filter built from the combo's type and the text box value, and only after the
    ''' row is confirmed does it advance the ID counter and add the list entry. With no combo
    ''' selection or an empty value nothing is inserted, but the show button is still enabled.
    ''' </summary>
    Private Sub cmdAddEasyFilter_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdAddEasyFilter.Click
        Dim iFilterType As System.Int16
        Dim sFilterValue As String = ""
        Dim sFilterType As String = ""
        Dim sMySQL As String = ""

        If cmbFilterSelectField.SelectedIndex > -1 And Len(txtFilterValue.Text) > 0 Then
            ' Kept in memory only, starting from the MAX read at load and raised after each
            ' stored insert. For example, with MAX 4 the first added filter gets Filter_ID 5 and the next
            ' one gets 6.

            sMySQL = "INSERT INTO Filter(Company_ID, Filter_ID, FilterType, FilterValue, Filesetup_ID, IncludeOCR) VALUES("
            sMySQL = sMySQL & "1, " & (iNextFilter_ID + 1).ToString
            sFilterType = GetFilterType(cmbFilterSelectField.SelectedIndex)
            ' Single quotes in the value are doubled so they stay inside the SQL literal, e.g.
            ' O'Neil is written as 'O''Neil'.
            sMySQL = sMySQL & ", '" & sFilterType & "', '" & txtFilterValue.Text.Replace("'", "''") & "', " & iFileSetup_ID.ToString

            If chkIncludeOCR.CheckState = CheckState.Checked Then
                sMySQL = sMySQL & ", True)"
            Else
                sMySQL = sMySQL & ", False)"
            End If

            oMyDal.SQL = sMySQL
            ' A failed execute or any count other than exactly one affected row throws, leaving
            ' the counter and the list untouched.
            If oMyDal.ExecuteNonQuery Then
                If oMyDal.RecordsAffected = 1 Then
                Else
                    Throw New System.Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
                End If
            Else
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
            End If

            ' The counter is a Short, so going past 32767 raises an overflow exception here, after
            ' the row has already been inserted.
            iNextFilter_ID = iNextFilter_ID + 1
            listitem = New _MyListBoxItem("", 0)
            listitem.ItemString = txtFilterValue.Text
            ' ItemData keeps the new Filter_ID so that update, remove and show can find this row
            ' later.
            listitem.ItemData = iNextFilter_ID
            lstFilter.Items.Add(listitem)
            txtFilterValue.Focus()
            cmdRemoveFilter.Enabled = True

            'Find the filter-values, save
            lstFilter.SelectedIndex = 0

            txtFilterValue.Text = ""
            ' Selecting the new last entry raises SelectedIndexChanged, which also enables the
            ' show button.
            lstFilter.SelectedIndex = lstFilter.Items.Count - 1

            bAnythingChanged = True
        End If

        cmdShowFilter.Enabled = True

    End Sub

	''' <summary>
	''' Rewrites the selected filter's type, plus its value and IncludeOCR flag when the text box is
	''' not blank, then refreshes the list entry. The change flag is set before the database call,
	''' so it stays set even if the update throws.
	''' </summary>
	Private Sub cmdUpdateFilter_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdUpdateFilter.Click
		Dim sMySQL As String
		Dim sFilterType As String
        Dim sMyFilter As String
        Dim sFilterValue As String = ""
        Dim iFilterType As Short
        Dim sGroup_ID As String
        Dim sProfile_ID As String
        Dim sFilterTypeNew As String
        Dim sFilterValueNew As String

        sMySQL = ""
        sFilterValueNew = ""
        sFilterTypeNew = ""

        If lstFilter.SelectedIndex < 0 Then
            Exit Sub
        End If

        bAnythingChanged = True
        ' New code for Filter with SP 2004
        iFilter_ID = lstFilter.Items.Item(lstFilter.SelectedIndex).itemdata
        sMySQL = "UPDATE Filter SET "
        sFilterType = GetFilterType(cmbFilterSelectField.SelectedIndex)
        sMySQL = sMySQL & "FilterType = '" & sFilterType
        ' Example: type index 0, value AB, OCR unchecked, setup 3, filter 5 gives UPDATE Filter
        ' SET FilterType = 'REF_BANK', FilterValue = 'AB', IncludeOCR = False WHERE Company_ID = 1
        ' AND FileSetup_ID = 3 AND Filter_ID = 5; with a blank value only FilterType is set.
        If Len(Trim(txtFilterValue.Text)) > 0 Then
            sMySQL = sMySQL & "', FilterValue = '" & txtFilterValue.Text.Replace("'", "''")
            lstFilter.Items.Item(lstFilter.SelectedIndex).itemstring = txtFilterValue.Text
            If chkIncludeOCR.CheckState = CheckState.Checked Then
                sMySQL = sMySQL & "', IncludeOCR = True"
            Else
                sMySQL = sMySQL & "', IncludeOCR = False"
            End If
        Else
            ' Closes the FilterType literal when no value clause follows it.
            sMySQL = sMySQL & "'"
        End If
        sMySQL = sMySQL & " WHERE Company_ID = 1 AND FileSetup_ID = " & iFileSetup_ID.ToString & " AND Filter_ID = " & iFilter_ID.ToString

        oMyDal.SQL = sMySQL
        If oMyDal.ExecuteNonQuery Then
            If oMyDal.RecordsAffected = 1 Then
            Else
                Throw New System.Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
            End If
        Else
            Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
        End If

        lstFilter.Items.Item(lstFilter.SelectedIndex) = txtFilterValue.Text
        VB6.SetItemData(lstFilter, lstFilter.SelectedIndex, iFilter_ID)
        lstFilter.Items.Item(lstFilter.SelectedIndex).itemstring = txtFilterValue.Text
        lstFilter.Items.Item(lstFilter.SelectedIndex).itemdata = iFilter_ID
        ' Only the value box is cleared; the combo and OCR check box keep their settings for the
        ' next edit.
        txtFilterValue.Text = ""

    End Sub

    ''' <summary>
    ''' Double-clicking an entry loads that row into the editing controls, exactly as the show
    ''' button does.
    ''' </summary>
    Private Sub lstfilter_DoubleClick(eventSender As System.Object, eventArgs As System.EventArgs) Handles lstFilter.DoubleClick
        Call cmdShowFilter_Click(cmdShowFilter, New System.EventArgs())
        cmdShowFilter.Enabled = True
    End Sub

    Private Sub lstfilter_SelectedIndexChanged(eventSender As System.Object, eventArgs As System.EventArgs) Handles lstFilter.SelectedIndexChanged
        cmdShowFilter.Enabled = True
    End Sub

    ''' <summary>
    ''' Enter moves focus from the type combo to the value box, and the next handler moves it on to
    ''' the add button, so a filter can be added from the keyboard alone.
    ''' </summary>
    Private Sub cmbFilterSelectField_KeyUp(eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles cmbFilterSelectField.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Return Then
            txtFilterValue.Focus()
        End If

    End Sub
    Private Sub txtFilterValue_KeyUp(eventSender As System.Object, eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtFilterValue.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Return Then
            cmdAddEasyFilter.Focus()
        End If

    End Sub

    ''' <summary>
    ''' The form closes even when the user declines in SaveFilter, because the returned answer is
    ''' not used; rows already written stay in the database.
    ''' </summary>
    Private Sub cmdCancel_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles CmdCancel.Click
        Dim bReturn As Boolean = True

        If bAnythingChanged Then
            bReturn = SaveFilter()
        End If

        Me.Close()

    End Sub

    ''' <summary>
    ''' SaveFilter(False) never asks and returns True, so OK always clears the change flag and
    ''' closes.
    ''' </summary>
    Private Sub cmdOK_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdOK.Click

        If SaveFilter(False) Then
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Deletes the selected filter after a Yes/No confirmation, then removes it from the list and
    ''' selects the first remaining entry.
    ''' </summary>
    Private Sub cmdRemoveFilter_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdRemoveFilter.Click
        Dim sMySQL As String
        Dim sMyFilter As String
        Dim sGroup_ID As String = "1"
        Dim sProfile_ID As String

        If lstFilter.SelectedIndex > -1 Then
            iFilter_ID = VB6.GetItemData(lstFilter, lstFilter.SelectedIndex)
            ' This late-bound itemdata read replaces the value from VB6.GetItemData, so the
            ' _MyListBoxItem's ItemData is what identifies the row.
            iFilter_ID = lstFilter.Items.Item(lstFilter.SelectedIndex).itemdata

            If lstFilter.SelectedIndex > -1 Then
                ' The prompt shows at most the first 100 characters of the entry text, trimmed.
                If MsgBox(LRS(60381, Nothing, Nothing, Nothing) & " " & Trim(VB.Left(lstFilter.Items.Item(lstFilter.SelectedIndex).itemstring, 100)) & "?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "PelnoVik") = MsgBoxResult.Yes Then
                    ' sGroup_ID is fixed at 1, the same Company_ID used by every other statement
                    ' in the form.
                    sMySQL = "DELETE FROM Filter Where Company_ID = " & sGroup_ID & " AND FileSetup_ID = " & iFileSetup_ID.ToString & " AND Filter_ID = " & iFilter_ID.ToString
                    oMyDal.SQL = sMySQL
                    If oMyDal.ExecuteNonQuery Then
                        If oMyDal.RecordsAffected = 1 Then
                        Else
                            Throw New System.Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
                        End If
                    Else
                        Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                    End If
                    ' Removing an entry does not lower iNextFilter_ID, so an ID freed here is not
                    ' handed out again in this session; the next load recomputes it from MAX.
                    lstFilter.Items.RemoveAt(lstFilter.SelectedIndex)
                    bAnythingChanged = True
                    If lstFilter.Items.Count > 0 Then
                        lstFilter.SelectedIndex = 0
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the selected filter's row, copies its type, value and IncludeOCR flag into the editing
    ''' controls, and refreshes the list text from the stored value.
    ''' </summary>
    Private Sub cmdShowFilter_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles cmdShowFilter.Click
        Dim sFilterType As String
        Dim i As Short
        Dim sMyFilter As String
        Dim sFilterValue As String
        Dim iFilterType As Short
        Dim sGroup_ID As String
        Dim sProfile_ID As String

        Dim sMySQL As String = ""

        If lstFilter.SelectedIndex > -1 Then
            iFilter_ID = lstFilter.Items.Item(lstFilter.SelectedIndex).itemdata

            DatabaseUtils.dbGetFilter(oMyDal, iFileSetup_ID, iFilter_ID)

            Do While oMyDal.Reader_ReadRecord
                sFilterType = oMyDal.Reader_GetString("FilterType", True)
                ' Inverse of GetFilterType, so I_NAME selects index 3; an unknown type code leaves
                ' the combo at its current selection.
                Select Case sFilterType
                    Case "REF_BANK"
                        cmbFilterSelectField.SelectedIndex = 0
                    Case "E_ACCOUNT"
                        cmbFilterSelectField.SelectedIndex = 1
                    Case "I_ACCOUNT"
                        cmbFilterSelectField.SelectedIndex = 2
                    Case "I_NAME"
                        cmbFilterSelectField.SelectedIndex = 3
                    Case "PAYCODE"
                        cmbFilterSelectField.SelectedIndex = 4
                    Case "REF_BANK1"
                        cmbFilterSelectField.SelectedIndex = 5
                    Case "REF_BANK2"
                        cmbFilterSelectField.SelectedIndex = 6
                    Case "FREETEXT"
                        cmbFilterSelectField.SelectedIndex = 7
                    Case "EXPORTED"
                        cmbFilterSelectField.SelectedIndex = 8
                    Case "VALUEDATE_MONTH"
                        cmbFilterSelectField.SelectedIndex = 9
                    Case "ALL_ZERO_AMOUNTS"
                        cmbFilterSelectField.SelectedIndex = 10
                    Case "ZERO_AMOUNTS_NOTSTRUCTURED"
                        cmbFilterSelectField.SelectedIndex = 11
                    Case "NEGATIVE AMOUNTS"
                        cmbFilterSelectField.SelectedIndex = 12
                    Case "E_NAME"
                        cmbFilterSelectField.SelectedIndex = 13
                    Case "IBAN_ACCOUNT"
                        cmbFilterSelectField.SelectedIndex = 14
                    Case "SPECIAL"
                        cmbFilterSelectField.SelectedIndex = 15
                    Case Else
                        'Do nothing
                End Select

                txtFilterValue.Text = oMyDal.Reader_GetString("FilterValue", True)
                cmdRemoveFilter.Enabled = True

                ' The returned string becomes a Boolean through late binding, so it must be text
                ' that VB can read as True or False.
                If oMyDal.Reader_GetString("IncludeOCR", True) Then
                    chkIncludeOCR.CheckState = CheckState.Checked
                Else
                    chkIncludeOCR.CheckState = CheckState.Unchecked
                End If
                lstFilter.Items.Item(lstFilter.SelectedIndex).itemstring = txtFilterValue.Text
            Loop
        End If


    End Sub

	
	''' <summary>
	''' Connects, seeds iNextFilter_ID, localizes the form, fills the type combo and then lists the
	''' file setup's filters; it throws if the connection or the MAX query fails.
	''' </summary>
	Private Sub frmFilter_Load(eventSender As System.Object, eventArgs As System.EventArgs) Handles MyBase.Load
		Dim sMySQL As String
		Dim i As Short
        Dim sFilterType As String

        ' Find the last filter_id
        oMyDal = New valdeNia.DAL
        oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
        If Not oMyDal.ConnectToDB() Then
            Throw New System.Exception(oMyDal.ErrorMessage)
        End If

        ' Only the first record is read. When the reader returns no rows the counter starts at 0,
        ' so the first filter added gets ID 1.
        oMyDal.SQL = "SELECT MAX(Filter_ID) AS MaxID FROM Filter WHERE Company_ID = 1 AND Filesetup_ID = " & iFileSetup_ID.ToString
        If oMyDal.Reader_Execute(-1) Then
            If oMyDal.Reader_HasRows Then
                Do While oMyDal.Reader_ReadRecord
                    iNextFilter_ID = CShort(oMyDal.Reader_GetString("MaxID", True))
                    Exit Do
                Loop
            Else
                iNextFilter_ID = 0
            End If
        Else
            Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyDal.ErrorMessage)
        End If

        Call FormvbStyle(Me, "", 400, 110)
        Call FormLRSCaptions(Me)

        DatabaseUtils.dbGetFilter(oMyDal, iFileSetup_ID, 0)
        cmbFilterSelectField.Items.Clear()

        ' The order of these 16 entries must match GetFilterType and the Select Case in
        ' cmdShowFilter_Click, since the selected index alone decides the stored type code.
        cmbFilterSelectField.Items.Add(LRS(60485, Nothing, Nothing, Nothing))
        cmbFilterSelectField.Items.Add(LRS(60486, Nothing, Nothing, Nothing))
        cmbFilterSelectField.Items.Add(LRS(60487, Nothing, Nothing, Nothing))
        cmbFilterSelectField.Items.Add(LRS(60488, Nothing, Nothing, Nothing))
        cmbFilterSelectField.Items.Add(LRS(60489, Nothing, Nothing, Nothing))
        cmbFilterSelectField.Items.Add(LRS(60490, Nothing, Nothing, Nothing))
        cmbFilterSelectField.Items.Add(LRS(60491, Nothing, Nothing, Nothing))
        cmbFilterSelectField.Items.Add(LRS(60492, Nothing, Nothing, Nothing))
        cmbFilterSelectField.Items.Add(LRS(60493, Nothing, Nothing, Nothing))
        cmbFilterSelectField.Items.Add(LRS(60494, Nothing, Nothing, Nothing))
        cmbFilterSelectField.Items.Add(LRS(60608, Nothing, Nothing, Nothing))
        cmbFilterSelectField.Items.Add(LRS(60609, Nothing, Nothing, Nothing))
        cmbFilterSelectField.Items.Add(LRS(60624, Nothing, Nothing, Nothing))
        cmbFilterSelectField.Items.Add(LRS(60678, Nothing, Nothing, Nothing))
        cmbFilterSelectField.Items.Add(LRS(60682, Nothing, Nothing, Nothing))
        ' Removing & keeps the caption's access-key marker out of the combo text.
        cmbFilterSelectField.Items.Add(LRS(60137, Nothing, Nothing, Nothing).Replace("&", ""))  'Special

        ' Starting at index 0 means GetFilterType gets a valid index even before the user picks a
        ' type.
        cmbFilterSelectField.SelectedIndex = 0

        'Load the filter-listbox with all the filters for this payment/profile
        lstFilter.Items.Clear()
        ' A filter ID of 0 lists this file setup's filters. Each row becomes a list entry that
        ' shows FilterValue and is tagged with Filter_ID.
        Call DatabaseUtils.dbGetFilter(oMyDal, iFileSetup_ID, 0)

        Do While oMyDal.Reader_ReadRecord
            listitem = New _MyListBoxItem("", 0)
            listitem.ItemString = oMyDal.Reader_GetString("FilterValue", True)
            listitem.ItemData = CInt(oMyDal.Reader_GetString("Filter_ID", True))
            lstFilter.Items.Add(listitem)
        Loop

        ' Reset last so that filling the controls during load never counts as a change.
        bAnythingChanged = False

    End Sub

    ''' <summary>
    ''' Maps a combo index to the stored FilterType code; index 12 gives "NEGATIVE AMOUNTS", with a
    ''' space. Any index outside 0 to 15, including -1, leaves the result Nothing, which
    ''' concatenates into the SQL as an empty type.
    ''' </summary>
    Private Function GetFilterType(ByVal iID As Integer) As String
        Dim sReturnString As String

        Select Case iID
            Case 0
                sReturnString = "REF_BANK"
            Case 1
                sReturnString = "E_ACCOUNT"
            Case 2
                sReturnString = "I_ACCOUNT"
            Case 3
                sReturnString = "I_NAME"
            Case 4
                sReturnString = "PAYCODE"
            Case 5
                sReturnString = "REF_BANK1"
            Case 6
                sReturnString = "REF_BANK2"
            Case 7
                sReturnString = "FREETEXT"
            Case 8
                sReturnString = "EXPORTED"
            Case 9
                sReturnString = "VALUEDATE_MONTH"
            Case 10
                sReturnString = "ALL_ZERO_AMOUNTS"
            Case 11
                sReturnString = "ZERO_AMOUNTS_NOTSTRUCTURED"
            Case 12
                sReturnString = "NEGATIVE AMOUNTS"
            Case 13
                sReturnString = "E_NAME"
            Case 14
                sReturnString = "IBAN_ACCOUNT"
            Case 15
                sReturnString = "SPECIAL"
        End Select

        GetFilterType = sReturnString

    End Function
End Class
