' Edits rows of the SwapFiles table through a dialog: a combo lists the stored setups, picking one
' loads its fields into the controls, and New, Save, OK and Delete write the changes back. The
' field iSwapID carries the current setup's ID between handlers. RestoreSwapSetup fills the combo,
' the combo's SelectedIndexChanged handler sets iSwapID from the chosen item and calls FillSwap,
' and SaveSwapSetup reads the ID back from txtSwapID. Each data method opens its own valdeNia.DAL
' connection. bStatus tells the caller whether the dialog ended by OK or by Cancel.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class frmSwapInFiles
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' ID of the setup shown in the controls; -1 means none. It is shared by the load, save and
	''' delete paths.
	''' </summary>
	Private iSwapID As Short
    ''' <summary>
    ''' Set to True by OK and to False by Cancel, so the code that showed the form can tell how it
    ''' was closed.
    ''' </summary>
    Public bStatus As Boolean

    ''' <summary>
    ''' Deletes the setup whose ID is in txtSwapID after the user confirms. The combo and the fields
    ''' are then rebuilt from the table.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
		Dim oDb As valdeNia.DAL = Nothing
		Dim sMySQL As String = ""
		Dim lCompanyNo As Short = 1
		
        ' Any failure, including the thrown exceptions below, jumps to the handler at the end,
        ' which reports it and closes the connection.
        On Error GoTo ERR_Renamed
        If MsgBox(LRS(60427, txtName.Text), CType(MsgBoxStyle.Question + MsgBoxStyle.YesNo, MsgBoxStyle), LRS(60427)) = MsgBoxResult.Yes Then
            lCompanyNo = 1
            ' Val returns 0 for non-numeric text, so an unreadable ID deletes nothing and ends in
            ' the "No records affected" error.
            iSwapID = CShort(Val(txtSwapID.Text))
            'Open connection to database
            oDb = New valdeNia.DAL
            oDb.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oDb.ConnectToDB() Then
                Throw New Exception(oDb.ErrorMessage)
            End If
            sMySQL = "DELETE FROM SwapFiles WHERE Company_ID = 1 and SwapFile_ID = " & Str(iSwapID)
            oDb.SQL = sMySQL
            If oDb.ExecuteNonQuery Then
                ' Exactly one deleted row counts as success. Zero rows, for an ID that is not
                ' stored, is raised as an error.
                If oDb.RecordsAffected = 1 Then
                Else
                    Throw New Exception("No records affected" & vbCrLf & oDb.ErrorMessage)
                End If
            Else
                Throw New Exception("cmdDelete_Click - " & LRSCommon(45002) & vbCrLf & oDb.ErrorMessage)
            End If

            oDb.Close()
            oDb = Nothing

            ' Runs only after a successful delete, so the list no longer holds the removed setup
            ' and the first remaining one is shown.
            RestoreSwapSetup()

        End If


        Exit Sub

ERR_Renamed:

        Start.ErrorHandling(Err, Nothing, "PelnoVik - SwapFiles", False, False, Nothing, Nothing)

        If Not oDb Is Nothing Then
            oDb.Close()
            oDb = Nothing
        End If

    End Sub


    ''' <summary>
    ''' Rebuilds the combo from every SwapFiles row and shows the first row's setup. When the table
    ''' is empty it disables and blanks the edit fields instead. Connection errors are thrown to the
    ''' caller.
    ''' </summary>
    Private Function RestoreSwapSetup() As Boolean

        Dim oDb As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim lCompanyNo As Short = 1

        cmbSelectSwapSetup.Items.Clear()
        cmbSelectSwapSetup.SelectedIndex = -1

        ' Reset so the loop below can pick up the first row's ID as the one to show.
        iSwapID = -1

        'Open connection to database
        oDb = New valdeNia.DAL
        oDb.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
        If Not oDb.ConnectToDB() Then
            Throw New Exception(oDb.ErrorMessage)
        End If
        sMySQL = "Select * FROM SwapFiles"
        oDb.SQL = sMySQL
        If oDb.Reader_Execute Then
            If oDb.Reader_HasRows Then
                Do While oDb.Reader_ReadRecord
                    ' Each item keeps the display name and the numeric ID. The selection handler
                    ' reads the ID back from the item's itemdata.
                    cmbSelectSwapSetup.Items.Add(New _MyListBoxItem(oDb.Reader_GetString("Name"), CInt(oDb.Reader_GetString("SwapFile_ID"))))
                    If iSwapID = -1 Then
                        iSwapID = CInt(oDb.Reader_GetString("SwapFile_ID"))
                    End If
                Loop
                ' Moving the index from -1 to 0 raises SelectedIndexChanged. That handler takes
                ' the ID from item 0 and calls FillSwap, and FillSwap is then called again
                ' directly here.
                cmbSelectSwapSetup.SelectedIndex = 0
                FillSwap()
            Else
                txtSwapID.Enabled = False
                txtName.Enabled = False : txtName.Text = ""
                txtFileName.Enabled = False : txtFileName.Text = ""
                cmbSelectSwapSetup.SelectedIndex = -1
                txtSQLName.Enabled = False : txtSQLName.Text = ""
            End If
        End If

        'Close and set to nothing
        oDb.Close()
        oDb = Nothing

    End Function

    ''' <summary>
    ''' Loads the SwapFiles row for company 1 and the current iSwapID into the controls. If no row
    ''' matches, it disables the edit controls and sets iSwapID to -1.
    ''' </summary>
    Private Sub FillSwap()

        Dim oDb As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim aFormatArray(,) As Object
        Dim i As Integer
        Dim iFormatID As Integer
        Dim lCompanyNo As Short = 1

        'Open connection to database
        oDb = New valdeNia.DAL
        oDb.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
        If Not oDb.ConnectToDB() Then
            Throw New Exception(oDb.ErrorMessage)
        End If
        ' Str adds a leading space to a positive number, for example Str(1) is " 1". SQL ignores
        ' that space.
        sMySQL = "Select * FROM SwapFiles WHERE Company_ID = " & Str(lCompanyNo) & " AND SwapFile_Id = " & iSwapID
        oDb.SQL = sMySQL

        If oDb.Reader_Execute Then
            If oDb.Reader_HasRows Then
                Do While oDb.Reader_ReadRecord
                    txtName.Enabled = True
                    txtFileName.Enabled = True
                    txtFileName.Enabled = True
                    txtSQLName.Enabled = True
                    txtSwapID.Text = Trim(Str(iSwapID))
                    txtName.Text = oDb.Reader_GetString("Name")
                    txtFileName.Text = oDb.Reader_GetString("FileName")
                    iSwapID = CInt(oDb.Reader_GetString("SwapFile_ID"))
                    iFormatID = CInt(oDb.Reader_GetString("FormatID"))
                    ' The stored flags pass through bVal, and the result is converted with CBool
                    ' for the check boxes.
                    chkAllowDiff.Checked = CBool(bVal(oDb.Reader_GetString("AllowDiff")))
                    chkSwapAuto.Checked = CBool(bVal(oDb.Reader_GetString("SwapAuto")))
                    chkRemoveAtExport.Checked = CBool(bVal(oDb.Reader_GetString("RemoveAtExport")))
                    txtDiffAccount.Text = oDb.Reader_GetString("DiffAccount")
                    ' DiffAccountType is stored one above the combo index: a stored 1 selects the
                    ' first entry. SaveSwapSetup writes SelectedIndex + 1, so no selection is
                    ' saved as 0 and loads back as -1.
                    cmbDiffType.SelectedIndex = CInt(oDb.Reader_GetString("DiffAccountType")) - 1
                    txtSQLName.Text = oDb.Reader_GetString("SQLName")

                    ' Rows are read as column 0 holding the format name and column 1 holding its
                    ' numeric ID, as the loop below uses them.
                    aFormatArray = ArrayFormat(False, "", True, False)

                    ' Fill cmbFormat;
                    cmbFormat.Items.Clear()
                    'Mind cmbFormat has a Marginal, so we cannot fill to the right.
                    For i = 0 To UBound(aFormatArray, 2)
                        ' The ID is appended after 100 spaces so it is pushed out of sight yet
                        ' stays at the end of the text. SaveSwapSetup reads it back from the last
                        ' four characters.
                        cmbFormat.Items.Add(aFormatArray(0, i) + Space(100) + Str(aFormatArray(1, i)))
                        ' The format whose ID matches the row's FormatID becomes the selection. If
                        ' none matches, the combo keeps no selection.
                        If aFormatArray(1, i) = iFormatID Then
                            cmbFormat.SelectedIndex = cmbFormat.Items.Count - 1
                        End If
                    Next i
                Loop
            Else
                txtName.Enabled = False
                txtFileName.Enabled = False
                cmbDiffType.SelectedIndex = -1
                txtFileName.Enabled = False
                txtSQLName.Enabled = False
                lbDiffType.Enabled = False
                lblDiffaccount.Enabled = False
                txtDiffAccount.Enabled = False
                cmbDiffType.Enabled = False
                iSwapID = -1
            End If
        End If

        'Close and set to nothing
        oDb.Close()
        oDb = Nothing

    End Sub

    ''' <summary>
    ''' Writes the fields to SwapFiles. It updates the row when the ID in txtSwapID exists, and
    ''' otherwise inserts a new row. Any exception is shown in a message box and the connection is
    ''' closed.
    ''' </summary>
    Private Function SaveSwapSetup() As Boolean

        Dim bNewRecord As Boolean
        Dim oDb As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""

        'Declare local variables
        Dim lCompanyNo As Short
        Dim sFormatItem As String

        bNewRecord = False

        Try


            '--------------------------------------------------------------------
            ' set lCompany to correct company:
            '--------------------------------------------------------------------

            lCompanyNo = 1

            'Open connection to database
            oDb = New valdeNia.DAL
            oDb.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oDb.ConnectToDB() Then
                Throw New Exception(oDb.ErrorMessage)
            End If


            ' CShort on non-numeric text throws, and that exception lands in the Catch below.
            iSwapID = CShort(txtSwapID.Text)


            'Check if we already have this one stored
            '-----------------------------------------
            sMySQL = "Select * FROM SwapFiles WHERE SwapFile_ID = " & CStr(iSwapID)
            oDb.SQL = sMySQL
            If oDb.Reader_Execute Then
                If oDb.Reader_HasRows Then
                    bNewRecord = False
                Else
                    bNewRecord = True
                End If
            Else
                Throw New Exception("Database error: " & vbCrLf & oDb.ErrorMessage & vbCrLf & "SQL: " & sMySQL)
            End If

            If bNewRecord = False Then

                sMySQL = "UPDATE SwapFiles SET "
                sMySQL = sMySQL & "Company_ID = " & Str(lCompanyNo)
                sMySQL = sMySQL & ", SwapFile_ID = " & Str(iSwapID)
                sMySQL = sMySQL & ", Name = '" & Replace(Trim(txtName.Text), "'", "''") & "'"
                sMySQL = sMySQL & ", Filename = '" & Replace(Trim(txtFileName.Text), "'", "''") & "'"
                If cmbFormat.SelectedIndex = -1 Then
                    sMySQL = sMySQL & ", FormatID = 0"
                Else
                    sFormatItem = cmbFormat.SelectedItem
                    ' Right(…, 4) recovers the ID appended in FillSwap. For example, an item
                    ' ending in 100 spaces plus " 12" gives "  12", which SQL reads as 12.
                    sMySQL = sMySQL & ", FormatID = " & VB.Right(sFormatItem, 4)
                End If
                sMySQL = sMySQL & ", AllowDiff = " & Str(chkAllowDiff.Checked)
                sMySQL = sMySQL & ", SwapAuto = " & Str(chkSwapAuto.Checked)
                sMySQL = sMySQL & ", RemoveAtExport = " & Str(chkRemoveAtExport.Checked)

                sMySQL = sMySQL & ", DiffAccount = '" & Replace(Trim(txtDiffAccount.Text), "'", "''") & "'"
                sMySQL = sMySQL & ", DiffAccountType = " & Str(cmbDiffType.SelectedIndex + 1)
                sMySQL = sMySQL & ", SQLName = '" & Replace(Trim(txtSQLName.Text), "'", "''") & "'"

                sMySQL = sMySQL & " WHERE Company_ID = 1 and SwapFile_ID = " & Str(iSwapID)

                oDb.SQL = sMySQL

                If oDb.ExecuteNonQuery Then
                Else
                    Throw New Exception("cmdDelete_Click - " & LRSCommon(45002) & vbCrLf & oDb.ErrorMessage)
                End If


            Else
                'Added for 57540, must give new SwapFile_ID if -1.
                If iSwapID = -1 Then
                    ' if iSwapID is changed to -1 (was 24), then we have a delete, but we also miss max(swapfile_id);
                    'Get the highest (max) swapfile_id-number
                    sMySQL = "Select MAX(SwapFile_ID) As MaxID FROM SwapFiles"
                    oDb.SQL = sMySQL
                    If oDb.Reader_Execute Then
                        If oDb.Reader_HasRows Then

                            Do While oDb.Reader_ReadRecord
                                iSwapID = CShort(oDb.Reader_GetString("MaxID"))
                            Loop

                        End If
                    End If
                End If
                ' Every new row is inserted at the looked-up or typed ID plus one. A typed ID of 7
                ' that is not stored is therefore inserted as 8.
                iSwapID = iSwapID + 1
                ' A new row needs both a name and a file name. Without them nothing is inserted,
                ' and the ID falls back to -1.
                If ((Not EmptyString(txtName.Text)) And (Not EmptyString(txtFileName.Text))) Then
                    sMySQL = "INSERT INTO SwapFiles(Company_ID, SwapFile_ID, Name, Filename, FormatID, AllowDiff, SwapAuto, RemoveAtExport, DiffAccount, DiffAccountType, SQLName) "
                    sMySQL = sMySQL & "VALUES("
                    sMySQL = sMySQL & Str(lCompanyNo) & ","
                    sMySQL = sMySQL & Str(iSwapID) & ","
                    sMySQL = sMySQL & "'" & Replace(Trim(txtName.Text), "'", "''") & "',"
                    sMySQL = sMySQL & "'" & Replace(Trim(txtFileName.Text), "'", "''") & "',"
                    If cmbFormat.SelectedIndex = -1 Then
                        sMySQL = sMySQL & "0" & ","
                    Else
                        sFormatItem = cmbFormat.SelectedItem
                        sMySQL = sMySQL & VB.Right(sFormatItem, 4) & ","
                    End If
                    sMySQL = sMySQL & Str(chkAllowDiff.Checked) & ","
                    sMySQL = sMySQL & Str(chkSwapAuto.Checked) & ","
                    sMySQL = sMySQL & Str(chkRemoveAtExport.Checked) & ","
                    sMySQL = sMySQL & "'" & Replace(Trim(txtDiffAccount.Text), "'", "''") & "',"
                    sMySQL = sMySQL & Str(cmbDiffType.SelectedIndex + 1) & ","
                    sMySQL = sMySQL & "'" & Replace(Trim(txtSQLName.Text), "'", "''") & "')"

                    oDb.SQL = sMySQL

                    If oDb.ExecuteNonQuery Then
                    Else
                        Throw New Exception("SaveSwapSetup - " & LRSCommon(45002) & vbCrLf & oDb.ErrorMessage)
                    End If

                    'Store new item in cmbSelectSwapSetup
                    cmbSelectSwapSetup.Items.Add(New _MyListBoxItem(txtName.Text, iSwapID))
                Else
                    iSwapID = -1
                End If

            End If

            ' Shows the ID actually used: the inserted ID, the updated ID, or -1 when nothing was
            ' inserted.
            txtSwapID.Text = LTrim(Str(iSwapID))

        Catch ex As Exception

            If Not oDb Is Nothing Then
                oDb.Close()
                oDb = Nothing
            End If

            MsgBox(ex.Message, MsgBoxStyle.Critical, "SaveSwapSetup")

        End Try

        If Not oDb Is Nothing Then
            oDb.Close()
            oDb = Nothing
        End If

    End Function
	
	''' <summary>
	''' The difference account and its type can be edited only while AllowDiff is checked.
	''' CheckState 1 is Checked.
	''' </summary>
	Private Sub chkAllowDiff_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkAllowDiff.CheckStateChanged
		If chkAllowDiff.CheckState = 1 Then
			lbDiffType.Enabled = True
			lblDiffaccount.Enabled = True
			txtDiffAccount.Enabled = True
			cmbDiffType.Enabled = True
		Else
			lbDiffType.Enabled = False
			lblDiffaccount.Enabled = False
			txtDiffAccount.Enabled = False
			cmbDiffType.Enabled = False
		End If
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
		Me.Hide()
        bStatus = False
	End Sub
	
	''' <summary>
	''' Lets the user browse for a folder or file while keeping the current file name. For example,
	''' "C:\in\swap.txt" keeps "\swap.txt", a bare "swap.txt" becomes "\swap.txt", and text with no
	''' dot keeps nothing.
	''' </summary>
	Private Sub cmdFileOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpen.Click
		Dim sTmp As String
		Dim sGetFolder As String
		If InStr(txtFileName.Text, "\") > 0 And InStr(txtFileName.Text, ".") > 0 Then
			sTmp = Mid(txtFileName.Text, InStrRev(txtFileName.Text, "\"))
		Else
			If InStr(txtFileName.Text, ".") > 0 Then
				sTmp = "\" & txtFileName.Text
			Else
				sTmp = ""
			End If
		End If
        sGetFolder = BrowseForFilesOrFolders(txtFileName.Text, Me, LRS(60010), True)
		If Len(sGetFolder) > 0 Then
			' A folder (no dot, or an existing folder) gets the kept file name appended; any other
			' result is taken as a full file path and replaces the text as it is.
			txtFileName.Text = FolderPickToFilename(sGetFolder, sTmp)
		End If
	End Sub
	
	''' <summary>
	''' Saves, then closes the form with bStatus set to True.
	''' </summary>
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOK.Click
        SaveSwapSetup()
        bStatus = True
        Me.Close()
    End Sub
	
	Public Sub frmSwapInFiles_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim obj As System.Windows.Forms.Control
		Dim nextobj As System.Windows.Forms.Control
		
		' Styles the form and loads its captions before the header picture and the data are set
		' up.
		Call FormvbStyle(Me, "dollar.jpg", 600, 110)
		Call FormLRSCaptions(Me)
		
		For	Each obj In Me.Controls
			If TypeName(obj) = "PictureBox" Then
				'Must do the trick with nextobj because it is limited what you can do
				'within a FOR EACH obj ... NEXT obj;
				nextobj = obj
				' The picture at the top-left corner is the header. The heading label is moved
				' into it so its transparent background shows the picture rather than the form.
				If obj.Left = 0 And obj.Top = 0 Then
					lblHeading.Location = New System.Drawing.Point(250, 18)
					lblHeading.BackColor = System.Drawing.Color.Transparent
					lblHeading.Parent = nextobj
				End If
			End If
		Next obj

        'Restore the latest selected choice in cmbSelectSwapSetup
        RestoreSwapSetup()


    End Sub

    ''' <summary>
    ''' Checks that the folder in sPath exists and offers to create it if not. With
    ''' bFilenameIncluded, sPath is cut back to its folder in place, for example "C:\in\swap.txt"
    ''' becomes "C:\in\". The result is False when there is no backslash, the user declines, or
    ''' creation fails.
    ''' </summary>
    Private Function CheckPath(ByRef sPath As String, ByRef bFilenameIncluded As Boolean, Optional ByRef bMustBeStated As Boolean = True) As Boolean
        ' ------------------------------------------------------------------------------------------
        ' Check if pathdefinitions REALLY exists. To avoid runtimeproblems.
        ' Do this ONLY if we made changes / have saved the paths;
        ' ------------------------------------------------------------------------------------------

        Dim oFs As valdeNia.BabelFileHandling
        Dim bCheckOK As Boolean = True
        Dim bPathOK As Boolean
        Dim iAnswer As Short

        If Not EmptyString(sPath) Then

            bPathOK = False
            If bFilenameIncluded Then
                If InStrRev(sPath, "\") > 0 Then
                    ' sPath is ByRef, so the caller's variable keeps this shortened folder path,
                    ' including its trailing backslash.
                    sPath = VB.Left(sPath, InStrRev(sPath, "\"))
                    bPathOK = True
                Else
                    MsgBox(LRS(60428), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, LRS(60429))
                    bPathOK = False
                    bCheckOK = False
                End If
            Else
                bPathOK = True
            End If

            If bPathOK Then

                oFs = New valdeNia.BabelFileHandling
                oFs.BackupPath = Trim(sPath)
                If Not oFs.BackupPathExists Then
                    ' Pathen finnes ikke. Spør om den skal opprettes;
                    iAnswer = MsgBox(oFs.Message, MsgBoxStyle.Question + MsgBoxStyle.YesNo, LRS(60010))
                    If iAnswer = MsgBoxResult.Yes Then
                        ' A return value above zero from CreateFolderOK is treated as failure.
                        If oFs.CreateFolderOK > 0 Then
                            ' feil ved oppretting;
                            MsgBox(oFs.Message & vbCrLf & LRS(60011), MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, LRS(60429))
                            bCheckOK = False
                        Else
                            ' Pathen er opprettet OK;
                            bCheckOK = True
                        End If
                    Else
                        bCheckOK = False
                    End If
                End If
            End If

        Else
            ' An empty path passes only when bMustBeStated is False.
            If bMustBeStated Then
                MsgBox(LRS(60428), MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, LRS(60429))
                bCheckOK = False
            Else
                bCheckOK = True
            End If

        End If

        CheckPath = bCheckOK

    End Function

    ''' <summary>
    ''' Saves without closing the form, so the user can keep editing other setups.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        SaveSwapSetup()
    End Sub

	''' <summary>
	''' Prepares the fields for a new setup. The difference controls stay disabled until AllowDiff
	''' is checked.
	''' </summary>
	Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click
		' Setting the index to -1 raises SelectedIndexChanged, and that handler refills the fields
		' from the current row. The fields are therefore cleared only after this line.
		cmbSelectSwapSetup.SelectedIndex = -1
		txtSwapID.Enabled = True
		txtName.Enabled = True
		txtFileName.Enabled = True
		txtSQLName.Enabled = True
		lbDiffType.Enabled = False
		lblDiffaccount.Enabled = False
		txtDiffAccount.Enabled = False
		cmbDiffType.Enabled = False
		
		txtName.Text = ""
		txtFileName.Text = ""
		txtDiffAccount.Text = ""
		txtSQLName.Text = ""
		' -1 tells SaveSwapSetup to take the highest stored ID plus one for the new row.
		txtSwapID.Text = "-1"
		txtDiffAccount.Text = ""
		cmbDiffType.SelectedIndex = -1
		chkAllowDiff.Checked = False
		chkSwapAuto.Checked = False
        chkRemoveAtExport.Checked = False
        cmbFormat.SelectedIndex = -1
	End Sub

	''' <summary>
	''' Loads the chosen setup. With an empty list the ID becomes -1, so FillSwap finds no row and
	''' disables the fields.
	''' </summary>
	Private Sub cmbSelectSwapSetup_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSelectSwapSetup.SelectedIndexChanged
		
		If cmbSelectSwapSetup.Items.Count > 0 Then
			If cmbSelectSwapSetup.SelectedIndex > - 1 Then
				' With no selection and a non-empty list, iSwapID keeps its value, and FillSwap
				' reloads that same setup.
				iSwapID = CShort(cmbSelectSwapSetup.Items.Item(cmbSelectSwapSetup.SelectedIndex).itemdata)
			End If
		Else
			iSwapID = - 1
		End If
		
		FillSwap()
		
	End Sub

End Class
