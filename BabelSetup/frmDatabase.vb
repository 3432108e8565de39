' Lets the user pick, create, test and save database connection profiles for one company. Before
' showing the form, the caller passes in the profile array through SetDBProfileArray and the
' company through SetCompanyID. After the form hides, the caller reads PressedButton. Picking an
' item in cmbDatabase fills the fields from the matching array row, while cmdNew switches to
' new-profile mode through bNewDBProfile. OK and Use both call CheckForChangesAndSave, which
' compares the fields with the array and writes an INSERT or UPDATE to DB_Profile through DAL. For
' a new profile it also seeds six ERPQuery rows, then reloads the array and rebuilds the combo.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports valdeNia
Friend Class frmDatabase
	Inherits System.Windows.Forms.Form
	Private iButtonPressed As Short '-1 if cancel, 1 if OK
	''' <summary>
	''' Profile table indexed as (row, field, 0). The fields read here are 0 connection string, 1
	''' user ID, 2 password, 4 name, 9 provider index and 10 database type index.
	''' </summary>
	Private aDBProfileArray(,,) As String
	''' <summary>
	''' Stays False until the first SelectedIndexChanged event. That first event only sets this
	''' flag, so it never fills fields or shows the warning.
	''' </summary>
	Private bFormStateVisible As Boolean
	''' <summary>
	''' The cmbDatabase index saved when the combo loses focus. An UPDATE uses it as DBProfile_ID
	''' when SelectedIndex reads -1 because the user has typed into the combo.
	''' </summary>
	Private iCMBDatabase_SelectedIndex As Integer = -1
	''' <summary>
	''' True from cmdNew until a successful save or a new selection. While it is set, the change
	''' check always reports a change and the save becomes an INSERT.
	''' </summary>
	Private bNewDBProfile As Boolean
    ''' <summary>
    ''' Company key used in every DB_Profile and ERPQuery VALUES list and WHERE clause.
    ''' </summary>
    Private lCompanyID As Integer

    Private Sub cmbDatabase_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbDatabase.SelectedIndexChanged

        bNewDBProfile = False
        ' Item 0 is the "Choose a Connection" placeholder, so the array row is SelectedIndex - 1.
        ' For example, SelectedIndex 3 reads row 2. Option Strict Off lets the stored string
        ' indexes be assigned to SelectedIndex.
        If cmbDatabase.SelectedIndex > 0 And bFormStateVisible Then
            lblConnectionString.Visible = True
            lblUserID.Visible = True
            lblPassword.Visible = True
            txtPassword.Visible = True
            txtConnectionString.Visible = True
            txtUserID.Visible = True
            cmbProvider.Visible = True
            cmbDatabaseType.Visible = True
            cmdOK.Enabled = True
            cmdTest.Visible = True
            cmdUse.Enabled = True
            lblTestConnection.Visible = True
            cmbProvider.SelectedIndex = aDBProfileArray(cmbDatabase.SelectedIndex - 1, 9, 0)
            cmbDatabaseType.SelectedIndex = aDBProfileArray(cmbDatabase.SelectedIndex - 1, 10, 0)
            lblTestConnection.Text = ""
            txtConnectionString.Text = aDBProfileArray(cmbDatabase.SelectedIndex - 1, 0, 0)
            txtUserID.Text = aDBProfileArray(cmbDatabase.SelectedIndex - 1, 1, 0)
            ' The password box is not reloaded. Its current text is selected so that typing
            ' replaces it.
            txtPassword.SelectionStart = 0
            txtPassword.SelectionLength = Len(txtPassword.Text)
        Else
            ' Picking the placeholder while the form is active only warns and leaves the fields as
            ' they are.
            If bFormStateVisible Then
                MsgBox("You must either choose an existing connection, or create a new connection.", MsgBoxStyle.Exclamation)
            Else
                bFormStateVisible = True
            End If
        End If

    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        lblTestConnection.Text = ""
        ' -1 is what PressedButton reports for Cancel. Hide rather than Close keeps the form alive
        ' so the caller can still read it.
        iButtonPressed = -1
        Me.Hide()
    End Sub

    Private Sub cmdNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNew.Click
        cmbProvider.Visible = True
        cmbDatabaseType.Visible = True
        bNewDBProfile = True
        ' The name of the new profile is typed into txtNewDatabase in place of the combo. That
        ' text box is placed at 960 twips, converted to pixels.
        cmbDatabase.Visible = False
        cmbProvider.SelectedIndex = 0
        cmbDatabaseType.SelectedIndex = 0
        txtNewDatabase.Visible = True
        txtNewDatabase.Top = VB6.TwipsToPixelsY(960)
        txtConnectionString.Text = ""
        txtUserID.Text = ""
        txtPassword.Text = ""
        txtConnectionString.Visible = True
        lblConnectionString.Visible = True
        txtUserID.Visible = True
        lblUserID.Visible = True
        txtPassword.Visible = True
        lblPassword.Visible = True
        lblTestConnection.Text = ""
        lblTestConnection.Visible = True
        cmdUse.Enabled = True
        cmdOK.Enabled = True
        txtNewDatabase.Focus()
    End Sub

    Private Sub cmdUse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUse.Click
        Dim bTemp As Boolean
        ' Saves without closing the form. The result is discarded because failures are already
        ' shown by a message box inside the save.
        bTemp = CheckForChangesAndSave(False)
        lblTestConnection.Text = ""
    End Sub

    Private Sub frmDatabase_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason

        ' The test result is cleared only when the user closes a visible form. Cancel is written
        ' back unchanged, so the close itself goes ahead.
        If UnloadMode = System.Windows.Forms.CloseReason.UserClosing And Me.Visible Then
            lblTestConnection.Text = ""
        End If

        eventArgs.Cancel = Cancel

    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim bTemp As Boolean
        ' Saves, then hides the form and reports 1 whether or not the save succeeded.
        bTemp = CheckForChangesAndSave(False)
        lblTestConnection.Text = ""
        iButtonPressed = 1
        Me.Hide()
    End Sub

    Private Sub cmdTest_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdTest.Click
        Dim sTemp As String
        Dim oERPDB As DAL
        Dim oGardavex As New valdeNia.Gardavex.PelnoVikServiceClient

        Try
            lblTestConnection.Text = ""
            sTemp = ""

            ' Provider index 5 opens no DAL connection. The connection string is only checked,
            ' case-insensitively, for a fixed host substring, and message 60618 is shown when it
            ' is missing.
            If cmbProvider.SelectedIndex = 5 Then
                'Gardavex
                If InStr(txtConnectionString.Text, "Gardavex.no", CompareMethod.Text) <> 0 Then
                    Try
                    Catch ex As Exception
                        lblTestConnection.Text = LRS(60620, ex.Message)
                    End Try
                Else
                    lblTestConnection.Text = LRS(60618)
                End If
            Else
                'Database test
                oERPDB = New DAL
                ' Every other provider gets a throwaway DAL built from the unsaved field values. A
                ' failed ConnectToDB shows the DAL's ErrorMessage, and the connection is closed
                ' afterwards in both cases.
                oERPDB.Provider = cmbProvider.SelectedIndex
                oERPDB.Connectionstring = txtConnectionString.Text
                oERPDB.UserID = txtUserID.Text
                oERPDB.Password = txtPassword.Text
                Cursor.Current = Cursors.WaitCursor
                If Not oERPDB.ConnectToDB() Then
                    Cursor.Current = Cursors.Default
                    lblTestConnection.Text = oERPDB.ErrorMessage
                Else
                    Cursor.Current = Cursors.Default
                    lblTestConnection.Text = LRS(60159) & " OK!"
                End If
                If Not oERPDB Is Nothing Then
                    oERPDB.Close()
                    oERPDB = Nothing
                End If
            End If
        Catch ex As Exception
            ' Any exception ends up in the label instead of propagating out of the click handler.
            lblTestConnection.Text = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Stores the profile array used by selection, the change check and ID assignment. It must be
    ''' called before the form is shown, because those steps index into it.
    ''' </summary>
    Public Function SetDBProfileArray(ByRef aArray As String(,,)) As Boolean
        aDBProfileArray = VB6.CopyArray(aArray)
    End Function
    ''' <summary>
    ''' Returns -1 after Cancel, or when the form is closed without OK because Load sets -1. Returns
    ''' 1 after OK.
    ''' </summary>
    Friend Function PressedButton() As Short
        PressedButton = iButtonPressed
    End Function

    Friend Function SetCompanyID(ByRef lID As Integer) As Boolean
        lCompanyID = lID

    End Function

    Private Sub frmDatabase_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Applies the shared form styling and the localized captions to every control.
        FormvbStyle(Me, "dollar.jpg", 0, 110)
        FormLRSCaptions(Me)

        ' Starts as cancelled, so a close through the title bar is reported as -1.
        iButtonPressed = -1
        bNewDBProfile = False

    End Sub

    Private Sub frmDatabase_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    Private Sub txtPassword_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtPassword.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        ' Enter (key code 13) in the password box acts exactly like clicking OK.
        If KeyCode = 13 Then
            cmdOK_Click(cmdOK, New System.EventArgs())
        End If

    End Sub
    Private Function CheckForChangesAndSave(ByRef bJustCheck As Boolean) As Boolean
        ' *****************************************************************
        ' Name: CheckForChangesAndSave       (private)
        ' Input:
        ' - bJustCheck boolean
        '   True:  Check for changes and return True/False
        '   False: Save changes, show a message if it fails
        ' Output:   True if changes are found (bJustCheck = True)
        '           or saved (bJustCheck = False)
        ' Description: Check for changes,
        '               if bJustCheck = True only return True if
        '               changes are made, False if No changes made.
        '              if bJustCheck = False
        '               Save any changes
        ' *****************************************************************
        Dim sMySQL, sTempConString1, sTempConString2, sPartOfNewConString As String
        Dim oERPDB As DAL
        Dim lRecordsAffected As Integer
        Dim iCounter As Integer
        Dim bChangesMade As Boolean
        Dim bTempForChanges As Boolean
        Dim sTempCrypto As String

        ' Every Err.Raise or thrown exception below jumps to CheckAndSaveError. There the DAL is
        ' closed, the error is shown in a message box, and the result is False.
        On Error GoTo CheckAndSaveError
        bChangesMade = False
        sTempConString1 = ""
        sTempConString2 = ""

        Cursor.Current = Cursors.WaitCursor

        ' Find out if there are changes made to the DBProfile
        If bNewDBProfile Then
            bTempForChanges = True
        Else
            bTempForChanges = False
            ' SelectedIndex -1 means the user typed a name into the combo instead of picking an
            ' item, so the profile is treated as changed.
            If cmbDatabase.SelectedIndex = -1 Then
                bTempForChanges = True
            Else
                If txtConnectionString.Text <> aDBProfileArray(cmbDatabase.SelectedIndex - 1, 0, 0) Then
                    bTempForChanges = True
                End If
                If cmbProvider.SelectedIndex <> aDBProfileArray(cmbDatabase.SelectedIndex - 1, 9, 0) Then
                    bTempForChanges = True
                End If
                If cmbDatabaseType.SelectedIndex <> aDBProfileArray(cmbDatabase.SelectedIndex - 1, 10, 0) Then
                    bTempForChanges = True
                End If
                If txtUserID.Text <> aDBProfileArray(cmbDatabase.SelectedIndex - 1, 1, 0) Then
                    bTempForChanges = True
                End If
                ' A difference in any one of the five compared fields is enough to mark the
                ' profile as changed.
                If txtPassword.Text <> aDBProfileArray(cmbDatabase.SelectedIndex - 1, 2, 0) Then
                    bTempForChanges = True
                End If

            End If
        End If

        If Not bJustCheck Then
            If bTempForChanges Then
                oERPDB = New DAL
                ' The save connection is opened with TypeOfDB 0 and gets no connection string
                ' here. The writes therefore go through the DAL's own database, not through the
                ' profile being edited.
                oERPDB.TypeOfDB = 0
                If Not oERPDB.ConnectToDB() Then
                    Throw New Exception(oERPDB.ErrorMessage)
                End If

                If Len(txtConnectionString.Text) = 0 Then
                    Err.Raise(999999, "frmDatabase", "You must enter a connectionstring.")
                End If
                ' May not exceed 255, if so then concatenate into 2 fields;
                sPartOfNewConString = txtConnectionString.Text
                ' DB_Profile holds the string in two 255-character columns. For example, 300
                ' characters become 255 in Constring1 and 45 (from character 256 on) in
                ' Constring2. Anything over 510 is rejected.
                If Len(sPartOfNewConString) > 255 Then
                    If Len(sPartOfNewConString) > 510 Then
                        Throw New Exception("The Connectionstring is too long.")
                    Else
                        sTempConString1 = Microsoft.VisualBasic.Left(sPartOfNewConString, 255)
                        sTempConString2 = Mid(sPartOfNewConString, 256)
                    End If
                Else
                    sTempConString1 = sPartOfNewConString
                    sTempConString2 = ""
                End If

                If bNewDBProfile Then
                    If Len(txtNewDatabase.Text) = 0 Then
                        Err.Raise(999999, "frmDatabase", "You must give the connection a name.")
                    End If
                    ' Assemble new DB_Provile
                    sMySQL = "INSERT INTO DB_Profile(Company_ID, DBProfile_ID, Name, Constring1, "
                    sMySQL = sMySQL & "Constring2, UID, PWD, ProviderType, DatabaseType) "
                    ' The new DBProfile_ID is one past the current row count. It is 1 for an empty
                    ' array; with three rows (UBound 2) it is 4.
                    If Array_IsEmpty(aDBProfileArray) Then
                        sMySQL = sMySQL & "VALUES(" & lCompanyID.ToString & ", 1"
                    Else
                        sMySQL = sMySQL & "VALUES(" & lCompanyID.ToString & ", " & (UBound(aDBProfileArray) + 2).ToString
                    End If
                    ' Single quotes are doubled so the text stays inside the SQL literal. The
                    ' password is stored through BBEncrypt instead of being escaped.
                    sMySQL = sMySQL & ", '" & Replace(txtNewDatabase.Text, "'", "''")
                    sMySQL = sMySQL & "', '" & Replace(sTempConString1, "'", "''") & "', '" & Replace(sTempConString2, "'", "''")
                    sMySQL = sMySQL & "', '" & Replace(txtUserID.Text, "'", "''") & "', '" & BBEncrypt(txtPassword.Text, 3, False) _
                    & "', " & cmbProvider.SelectedIndex.ToString & ", " & cmbDatabaseType.SelectedIndex.ToString & ")"
                Else
                    'Update the ERP Connection
                    If cmbDatabase.SelectedIndex = -1 Then
                        ' With no item selected, the typed combo text becomes the name. Otherwise
                        ' the selected item's text is written back.
                        sMySQL = "UPDATE DB_Profile SET Name = '" & Replace(cmbDatabase.Text, "'", "''")
                    Else
                        sMySQL = "UPDATE DB_Profile SET Name = '" & Replace(VB6.GetItemString(cmbDatabase, cmbDatabase.SelectedIndex), "'", "''")
                    End If
                    sMySQL = sMySQL & "', ConString1 = '" & Replace(sTempConString1, "'", "''")
                    sMySQL = sMySQL & "', ConString2 = '" & Replace(sTempConString2, "'", "''")
                    sMySQL = sMySQL & "', UID = '" & Replace(txtUserID.Text, "'", "''")
                    ' When EmptyString reports the password blank, PWD is left out of the SET
                    ' list, so the stored password is kept.
                    If Not EmptyString(txtPassword.Text) Then 'True = Not new password
                        sMySQL = sMySQL & "', PWD = '" & BBEncrypt(txtPassword.Text, 3, False)
                    End If
                    sMySQL = sMySQL & "', ProviderType = " & cmbProvider.SelectedIndex.ToString _
                        & ", DatabaseType = " & cmbDatabaseType.SelectedIndex.ToString
                    ' The combo index doubles as DBProfile_ID because of the placeholder at item
                    ' 0. Item n shows row n-1, which was inserted with ID n.
                    sMySQL = sMySQL & " WHERE Company_ID = " & lCompanyID.ToString
                    If cmbDatabase.SelectedIndex = -1 Then
                        sMySQL = sMySQL & " AND DBProfile_ID = " & iCMBDatabase_SelectedIndex.ToString
                    Else
                        sMySQL = sMySQL & " AND DBProfile_ID = " & cmbDatabase.SelectedIndex.ToString
                    End If
                End If
                oERPDB.SQL = sMySQL
                If oERPDB.ExecuteNonQuery Then
                    lRecordsAffected = oERPDB.RecordsAffected
                Else
                    Throw New Exception(LRSCommon(45002) & vbCrLf & oERPDB.ErrorMessage)
                End If

                ' After the write, messages are pumped for one second of Timer time in a busy
                ' loop, so the window keeps repainting while the write settles.
                System.Windows.Forms.Application.DoEvents()
                Dim TestTimer As Single = 1
                Dim sngTimerTime As Single = Microsoft.VisualBasic.DateAndTime.Timer
                Do While Microsoft.VisualBasic.DateAndTime.Timer < sngTimerTime + TestTimer
                    System.Windows.Forms.Application.DoEvents()
                    'Wait for the specified time.
                Loop

                ' Zero rows affected is raised as an error, so the reload below only runs after a
                ' real write.
                If lRecordsAffected < 1 Then
                    Err.Raise(999999, "frmDatabase", "No records updated" & vbCrLf & vbCrLf & oERPDB.ErrorMessage)
                Else
                    If bNewDBProfile Then

                        ' All six ERPQuery rows fill SpecialMatch and Query1 to Query13 (14
                        ' values) with the same encrypted single space.
                        sTempCrypto = BBEncrypt(" ", 3, False)
                        ' Add 6 new records in ERPQuery for this new Connection
                        For iCounter = 1 To 6

                            ' Each row gets ERPQuery_ID and Qorder equal to the loop counter, the
                            ' name 'Not in use', Type 1, DescGroup 0 and MatchType 2. DBProfile_ID
                            ' is computed as in the profile INSERT. This works because the array
                            ' is not reloaded until after the loop.
                            sMySQL = "INSERT INTO ERPQuery(Company_ID, DBProfile_ID, ERPQuery_ID, Name, Type, "
                            sMySQL = sMySQL & "DescGroup, Qorder, MatchType, SpecialMatch, Query1, Query2, Query3, Query4, Query5, Query6, Query7, Query8, Query9, Query10, Query11, Query12, Query13)"
                            If Array_IsEmpty(aDBProfileArray) Then
                                sMySQL = sMySQL & " VALUES(" & lCompanyID.ToString & ", 1"
                            Else
                                sMySQL = sMySQL & " VALUES(" & lCompanyID.ToString & ", " & (UBound(aDBProfileArray) + 2).ToString
                            End If
                            sMySQL = sMySQL & ", " & iCounter.ToString & ", 'Not in use', 1, 0, " & iCounter.ToString & ", 2"
                            sMySQL = sMySQL & ", '" & sTempCrypto & "'"
                            sMySQL = sMySQL & ", '" & sTempCrypto & "'"
                            sMySQL = sMySQL & ", '" & sTempCrypto & "'"
                            sMySQL = sMySQL & ", '" & sTempCrypto & "'"
                            sMySQL = sMySQL & ", '" & sTempCrypto & "'"
                            sMySQL = sMySQL & ", '" & sTempCrypto & "'"
                            sMySQL = sMySQL & ", '" & sTempCrypto & "'"
                            sMySQL = sMySQL & ", '" & sTempCrypto & "'"
                            sMySQL = sMySQL & ", '" & sTempCrypto & "'"
                            sMySQL = sMySQL & ", '" & sTempCrypto & "'"
                            sMySQL = sMySQL & ", '" & sTempCrypto & "'"
                            sMySQL = sMySQL & ", '" & sTempCrypto & "'"
                            sMySQL = sMySQL & ", '" & sTempCrypto & "'"
                            sMySQL = sMySQL & ", '" & sTempCrypto & "')"

                            ' Any of the six inserts that fails or affects no row aborts through
                            ' the error handler. Rows already inserted stay in place.
                            oERPDB.SQL = sMySQL
                            If oERPDB.ExecuteNonQuery Then
                                If oERPDB.RecordsAffected > 0 Then
                                    bChangesMade = True
                                Else
                                    Err.Raise(999999, "frmDatabase", "Unable to add a new record for manual matching." & vbCrLf & vbCrLf & oERPDB.ErrorMessage)
                                End If
                            Else
                                Throw New Exception(LRSCommon(45002) & vbCrLf & oERPDB.ErrorMessage)
                            End If

                            ' The same one-second message-pumping wait runs after each ERPQuery
                            ' insert.
                            System.Windows.Forms.Application.DoEvents()
                            TestTimer = 1
                            sngTimerTime = Microsoft.VisualBasic.DateAndTime.Timer
                            Do While Microsoft.VisualBasic.DateAndTime.Timer < sngTimerTime + TestTimer
                                System.Windows.Forms.Application.DoEvents()
                                'Wait for the specified time.
                            Loop

                        Next iCounter

                    End If
                    ' update array
                    aDBProfileArray = bb_utils.GetERPDBInfo(lCompanyID, 1, -1)

                    ' Rebuilds the combo from the reloaded array. The placeholder goes at 0 and
                    ' each row's name (field 4) at row + 1, which keeps the SelectedIndex - 1
                    ' mapping intact.
                    cmbDatabase.Items.Clear()
                    cmbDatabase.Items.Insert(0, "Choose a Connection")
                    For iCounter = 0 To UBound(aDBProfileArray)
                        cmbDatabase.Items.Insert(iCounter + 1, aDBProfileArray(iCounter, 4, 0))
                    Next iCounter
                    ' Leaves new-profile mode and shows the combo again before a selection is made
                    ' in it.
                    If bNewDBProfile Then
                        bNewDBProfile = False
                        txtNewDatabase.Visible = False
                        cmbDatabase.Visible = True
                    End If
                    ' After the loop, iCounter is UBound + 1, which selects the last item and so
                    ' the last row. Setting the index raises SelectedIndexChanged, which refills
                    ' the fields from that row.
                    cmbDatabase.SelectedIndex = iCounter
                    bChangesMade = True
                End If

            Else
                ' No change was detected, so nothing is written and the result is False.
                bChangesMade = False
            End If
        Else
            ' Check-only mode returns the comparison result without opening any connection.
            bChangesMade = bTempForChanges
        End If

        If Not oERPDB Is Nothing Then
            oERPDB.Close()
            oERPDB = Nothing
        End If

        Cursor.Current = Cursors.Default

        CheckForChangesAndSave = bChangesMade
        Exit Function

CheckAndSaveError:
        ' The wait cursor is reset here as well, because the normal exit path is skipped on error.
        Cursor.Current = Cursors.Default

        If Not oERPDB Is Nothing Then
            oERPDB.Close()
            oERPDB = Nothing
        End If
        MsgBox(Err.Description, MsgBoxStyle.Critical, "Can't save the connection.")
        CheckForChangesAndSave = False

    End Function

    Private Sub lblConnectionString_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblConnectionString.Click

        ' When RunTime() is False, clicking the label fills a fixed sample connection string and
        ' sets provider and database type to index 0.
        If Not RunTime() Then

            cmbProvider.SelectedIndex = 0
            cmbDatabaseType.SelectedIndex = 0
            txtConnectionString.Text = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\BabelDemo\ERP.mdb"

        End If

    End Sub

    Private Sub cmbDatabase_LostFocus(sender As Object, e As EventArgs) Handles cmbDatabase.LostFocus

        ' Typing into the combo text makes SelectedIndex read -1. Saving the last index here keeps
        ' the profile identity available for the UPDATE's WHERE clause.
        iCMBDatabase_SelectedIndex = cmbDatabase.SelectedIndex

    End Sub
End Class
