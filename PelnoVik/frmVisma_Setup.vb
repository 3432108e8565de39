' Runs the main setup window: on load it copies connection values from the command line, builds
' two five-column grids, then loads profile groups into the combo box, whose selection fills both
' grids with that group's export and import profiles. aProfileGroups and the combo items share one
' index, so the combo's selected index picks the group ID used in the profile queries and passed
' to the profile setup dialogs. Menu items open other dialogs, show the newest lines of the log
' file, convert older settings, rebuild database views and write a language code to language.txt
' beside the executable. Each database routine uses On Error GoTo, closes its connections in the
' handler and re-raises with the step label kept in sMySQL.
Option Strict Off
Option Explicit On
''' <summary>
''' Main setup window. It keeps the connection values read from the command line and the profile
''' groups of the PelnoVik database, and it shows the export and import profiles of the selected
''' group in two grids.
''' </summary>
Friend Class frmVisma_Setup
	Inherits System.Windows.Forms.Form
	
	Private Declare Function SetWindowLong Lib "user32"  Alias "SetWindowLongA"(ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
	Private Declare Function GetWindowLong Lib "user32"  Alias "GetWindowLongA"(ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
	Private Declare Function DestroyCaret Lib "user32" () As Integer
	
	Private Const WS_EX_APPWINDOW As Integer = &H40000
	Private Const GWL_EXSTYLE As Short = (-20)
	
	
	
	Private sCurrentSpread As String
	Private Const vbGray As Integer = &HC0C0C0
	Private Const vbLightGray As Integer = &H808080
	
	''' <summary>
	''' Filled by cmbProfileGroupFill: row 0 holds the ProfileGroupID and row 1 the Name, with one
	''' column per group in the same order as cmbProfileGroup.Items. The group index is the last
	''' dimension because ReDim Preserve can only grow the last one.
	''' </summary>
	Private aProfileGroups(,) As String
	''' <summary>
	''' One ProfileGroupID per group, converted to Short, kept at the same index as the columns of
	''' aProfileGroups.
	''' </summary>
	Private aProfileGroupsStatus() As Short
	''' <summary>
	''' Index into aProfileGroups of the current group; it stays -1 until cmbProfileGroupFill loads
	''' at least one group, and sprExportImportFill does nothing while it is -1.
	''' </summary>
	Private iSelectedProfileGroupIndex As Integer = -1
	''' <summary>
	''' Ends up holding the ProfileID from hidden column 4 of the first export row after a group
	''' change.
	''' </summary>
	Private iProfileID As Short
	''' <summary>
	''' Group ID handed to the profile setup dialog; it is set only in
	''' cmbProfileGroup_SelectedIndexChanged, so it stays 0 until that handler has run with a loaded
	''' group.
	''' </summary>
	Private iProfileGroupID As Short
	''' <summary>
	''' Connection values copied from the command line in Load and passed on to the Start routines.
	''' </summary>
	Private sUID As String
	Private sPWD As String
	Private sBBDatabase As String
    Private sUser As String
    Private sInstance As String
	
	Private bChanged As Boolean = False
	
    Private sSystemDatabase As String
    ''' <summary>
    ''' Set from outside through SetbLog and SetLogObject. cmbProfileGroupFill writes to oBabelLog
    ''' whenever bLog is True, so the log object must be passed before logging is switched on and
    ''' before the form loads.
    ''' </summary>
    Private bLog As Boolean
    Private oBabelLog As vbLog.vbLogging
	
	Private bNewMode As Boolean

	Private lPreviousImportRow As Integer
	Private lPreviousExportRow As Integer
	
	''' <summary>
	''' True from construction until Load has built the grid columns, and again while
	''' sprExportImportFill rebuilds rows.
	''' </summary>
	Private bInit As Boolean = True
	
	' XNET 07.06.2013
	Private Sub cmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdHelp.Click
		Dim sURL As String
		Dim sLanguage As String
		
		' A language.txt written by LanguageSelect wins over the Windows user locale; Hex renders
		' the LCID in uppercase without leading zeros, which gives the codes compared below.
		If Len(Dir(My.Application.Info.DirectoryPath & "\language.txt", FileAttribute.Normal)) > 0 Then
			sLanguage = GetLanguageCodeFromFile()
		Else
			sLanguage = Hex(GetUserDefaultLCID())
		End If
		
		' The UCase compare for the Swedish code matches both the lowercase 41d that
		' LanguageSelect writes and the uppercase Hex output. The English code 809 written by
		' LanguageSelect matches no branch and falls to the final Else, as does any other locale.
		If sLanguage = "414" Or sLanguage = "814" Then
			'Norwegian, we use Bokmaal
			sURL = "http://doc.visma.net/userdoc/PelnoVik/1.88/nb-no/VismaPaymentPelnovik.html"
			
		ElseIf UCase(sLanguage) = "41D" Then 
			'Swedish
			sURL = "http://doc.visma.net/userdoc/PelnoVik/1.88/sv-se/VismaPaymentPelnovik.html"

		ElseIf sLanguage = "406" Then 
			'Danish
			sURL = "http://doc.visma.net/userdoc/PelnoVik/1.88/da-dk/VismaPaymentPelnovik.html"
			
		Else
			'Use English
			sURL = "http://doc.visma.net/userdoc/PelnoVik/1.88/en-gb/VismaPaymentPelnovik.html"
		End If
		
		' The page address goes to the shell's open verb, so it opens in the user's default
		' browser.
		ShellExecute(Me.Handle.ToInt32, "open", sURL, vbNullString, vbNullString, 5)
	End Sub
	Private Sub Form_Initialize_Renamed()
		Dim iBar As Integer
	End Sub
	Private Sub frmVisma_Setup_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim oVCL As VismaCommandLine
		
		' The connection values are copied into fields because every later database call reads
		' them from there.
		oVCL = New VismaCommandLine()
		Me.sSystemDatabase = oVCL.SystemDatabase
		Me.sBBDatabase = oVCL.BBDatabase
		Me.sUser = oVCL.User
		Me.sUID = oVCL.UID
		Me.sPWD = oVCL.PWD
        Me.sInstance = oVCL.Instance
		oVCL = Nothing
		
		FormLRSCaptions(Me)
		FormVismaStyle(Me)
		bChanged = False
		
		' The grid columns must exist before cmbProfileGroupFill runs, because selecting a group
		' fills the grids and sets the headers of columns 0 and 3 by index.
		sprExportImportCreate()
		bInit = False
		
		' 15.06.2011 changed to show PelnoViks version
		lblBBVersion.Text = LRS(60045) & " " & Replace(System.Diagnostics.FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\PelnoVik.exe").ProductVersion, ".0.", ".")
		
		' When groups exist, cmbProfileGroupFill has already selected index 0; the block below
		' then shows the combo box and the export label.
		cmbProfileGroupFill()
		If cmbProfileGroup.Items.Count > 0 Then
			iSelectedProfileGroupIndex = 0
			cmbProfileGroup.SelectedIndex = 0
			cmbProfileGroup.Visible = True
			sCurrentSpread = "E"
			lblExp.Text = LRS(60008)
			lblExp.Visible = True
		End If
		
	End Sub
	Private Sub mnuConvertXToPelnoVik_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuConvertXToPelnoVik.Click
		Dim oDB As valdeNia.DAL = Nothing
		Dim sMySQL As String
		
		' sMySQL is a step label, not SQL; the handler appends it to the re-raised error so the
		' failing step can be told apart.
		On Error GoTo errCXtoBB
		
        If MsgBox(LRS(35224), MsgBoxStyle.YesNo, "Visma Payment (PelnoVik)") = MsgBoxResult.Yes Then

            sMySQL = "Starts ConnectToVismaBusinessDB"
            oDB = Start.ConnectToVismaBusinessDB(False, sMySQL, True)

            sMySQL = "Retrieve values from the ConvertX database"
            Dim sSystemDB As String = ""
            ' When the lookup finds no such database, the user only gets a message and nothing
            ' else is changed.
            If Start.Visma_FindCXDatabase(oDB, Me.sSystemDatabase, sSystemDB) = True Then
                'All set up. New setup stored in PelnoVik progileGroup.
            Else
                MsgBox(LRS(35200), MsgBoxStyle.Exclamation, LRS(35201))
            End If

            sMySQL = "Refreshing form"
            Me.prgActionProgress.Visible = False
            oDB.Close()
            oDB = Nothing
        End If
		
		Exit Sub
		
errCXtoBB: 
		
		' The connection is closed before re-raising so a failed step does not leave it open.
		If Not oDB Is Nothing Then
			oDB.Close()
			oDB = Nothing
		End If
		
		If Not Err Is Nothing Then
			' The new error carries the step label, then the original number and description on
			' the next line.
			Err.Raise(30008, "mnuConvertXTilBabel_Click", sMySQL & vbNewLine & Trim(Str(Err.Number)) & ": " & Err.Description)
		Else
			Err.Raise(30008, "mnuConvertXTilBabel_Click", sMySQL)
		End If
		
	End Sub
	
	Private Sub mnuLog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuLog.Click
		Dim oFSO As Scripting.FileSystemObject
		Dim oFile As Scripting.TextStream
		Dim sDetailString As String
		Dim sMySQL As String
		Dim sFile As String
		Dim oDb As valdeNia.DAL = Nothing
		Dim frmLogView As New frmVisma_LogView
		Dim i As Integer
		Dim aTmpArray() As String
		Dim iNoLines As Integer
		
		On Error GoTo errLog
		
		sMySQL = "Before finding logfile"
        oDb = Start.ConnectToVismaBusinessDB(False, sMySQL, True)
		
		' The log lies in the program data folder that Start returns for the system database; the
		' connection is needed only for that lookup and is closed straight after.
		sFile = Start.Visma_RetrieveProgramDataPelnoVik(oDb, Me.sSystemDatabase) & "\Log.txt"
		
		oDb.Close()
		oDb = Nothing
		
		sMySQL = "Before set oFS="
		oFSO = New Scripting.FileSystemObject
		If oFSO.FileExists(sFile) Then
			
			sMySQL = "Logfile found"
			
			oFile = oFSO.OpenTextFile(sFile, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)
			
			' Load the file's contents into a string
			sMySQL = "Before reading file"
			
			sDetailString = oFile.ReadAll
			
			' Splitting on vbNewLine gives one element per line; a trailing newline leaves an
			' empty last element, which becomes a blank first line in the reversed text.
			aTmpArray = Split(sDetailString, vbNewLine)
			iNoLines = UBound(aTmpArray)
			
			sDetailString = ""
			' Rebuilds the text newest line first: for lines a, b, c the result is c, b, a, each
			' followed by vbNewLine. The loop stops once the text passes 65000 characters, and
			' because the check comes after appending, the text can exceed that by one line; older
			' lines are left out.
			For i = iNoLines To 0 Step -1
				sDetailString = sDetailString & aTmpArray(i) & vbNewLine
				If Len(sDetailString) > 65000 Then
					Exit For
				End If
			Next i
			' 30.03.2017
			frmLogView.txtLog.Text = sDetailString
			' New 26.12.06
			frmLogView.txtLogFile.Text = sFile
			
			' Close the file
			oFile.Close()
			oFile = Nothing
			oFSO = Nothing
		Else
			' With no log file the viewer opens empty but still shows the expected path below.
			frmLogView.txtLog.Text = ""
		End If
		
		frmLogView.txtLogFile.Text = sFile
		frmLogView.txtLogFile.Select(frmLogView.txtLogFile.Text.Length, 0)
		
		sMySQL = "Before frmVisma_Logview.Show"
		frmLogView.ShowDialog()
		
		frmLogView = Nothing
		
		Exit Sub
		
errLog: 
		
		' The handler closes an open file before re-raising.
		If Not oFile Is Nothing Then
			oFile.Close()
			oFile = Nothing
		End If
		If Not oFSO Is Nothing Then
			oFSO = Nothing
		End If
		
		If Not Err Is Nothing Then
			Err.Raise(30002, "mnuLog_Click", sMySQL & vbNewLine & Trim(Str(Err.Number)) & ": " & Err.Description)
		Else
			Err.Raise(30002, "mnuLog_Click", sMySQL)
		End If
		
	End Sub
	
	Private Sub mnuUpgradeViews_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuUpgradeViews.Click
		Dim oDB As valdeNia.DAL = Nothing
		Dim oDBSystemDB As valdeNia.DAL = Nothing
		Dim sMySQL As String
		Dim bReturnValue As Boolean
		
		On Error GoTo errUpdateViews
		
        If MsgBox(LRS(35225), MsgBoxStyle.YesNo, "Visma Payment (PelnoVik)") = MsgBoxResult.Yes Then

            ' Before 14.02.2014
            sMySQL = "Starts ConnectToVismaBusinessDB"
            ' Two connections are opened the same way; one is passed as the business database and
            ' the other as the system database to the views check.
            oDB = Start.ConnectToVismaBusinessDB(False, sMySQL, True)
            ' Always provide the Systemdatabase
            oDBSystemDB = Start.ConnectToVismaBusinessDB(False, sMySQL, True)

            ' Ny 01.01.09
            ' This operation could actually be done thru Visma Payment (PelnoVik), but we have chosen to keep this design for now
            sMySQL = "CreateNNFrmViews"
            ' The success message below reflects only the result of the system database views step
            ' that follows.
            bReturnValue = Start.Visma_CheckIfBBViewsExists(oDB, oDBSystemDB, sSystemDatabase, sBBDatabase, sUID, sPWD, sInstance, True, Me, Nothing)

            sMySQL = "CreateBBSystemdatabaseViews"
            bReturnValue = Start.Visma_CreateBBSystemdatabaseViews(sUID, sPWD, sSystemDatabase)
            If bReturnValue Then
                MsgBox(LRS(35185), MsgBoxStyle.OkOnly, "Visma Payment (PelnoVik)")
            End If

            ' Both connections are closed on the normal path; the handler closes whichever is
            ' still open on failure.
            oDB.Close()
            oDB = Nothing
            oDBSystemDB.Close()
            oDBSystemDB = Nothing

            prgActionProgress.Visible = False

        End If
		
		Exit Sub
		
errUpdateViews: 

		If Not oDB Is Nothing Then
			oDB.Close()
			oDB = Nothing
		End If
		If Not oDBSystemDB Is Nothing Then
			oDBSystemDB.Close()
			oDBSystemDB = Nothing
		End If
		If Not Err Is Nothing Then
			Err.Raise(30009, "mnuUpdateViews_Click", sMySQL & vbNewLine & Trim(Str(Err.Number)) & ": " & Err.Description)
		Else
			Err.Raise(30009, "mnuUpdateViews_Click", sMySQL)
		End If
		
	End Sub
	
	Private Sub cmbProfileGroup_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbProfileGroup.SelectedIndexChanged
		Dim bFillExport As Boolean
		
		bFillExport = True
		
		If bFillExport Then
			' The index is copied only after cmbProfileGroupFill has set it to 0; before that the
			' fill calls below return at once because the index is still -1.
			If iSelectedProfileGroupIndex > -1 Then
				iSelectedProfileGroupIndex = cmbProfileGroup.SelectedIndex
				' Row 0 of aProfileGroups holds the group ID as text; CShort raises an error for
				' an ID that is not numeric or too large for Short.
				iProfileGroupID = CShort(aProfileGroups(0, iSelectedProfileGroupIndex))
			End If
			
			' Both grids are refilled for the new group, and iProfileID is finally taken from
			' hidden column 4 of the first export row.
			sprExportImportFill(Me.gridImp, "I")
			' select first row in the grid (if any)
			If gridExp.RowCount > 0 Then
				gridExp.Rows(0).Cells(4).Selected = True
                iProfileID = CShort(gridExp.Rows(0).Cells(4).Value)
            End If

            sprExportImportFill(Me.gridExp, "E")
			' select first row in the grid (if any)
			If gridExp.RowCount > 0 Then
				gridExp.Rows(0).Cells(4).Selected = True
                iProfileID = CShort(gridExp.Rows(0).Cells(4).Value)
            End If

        End If

        cmbProfileGroup.Focus()

    End Sub

    Private Sub mnuProfileGroup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProfileGroup.Click

        Dim frmProfileGroup As New frmVisma_ShowProfileGroups
        '-------------------------------------------------
        'Visma_DeleteFileSetup only works with one ProfileGroup
        'Do not allow user to add more than one.
        '-------------------------------------------------

        frmProfileGroup.ShowDialog()
        frmProfileGroup.Close()
        frmProfileGroup = Nothing
        ' Reloading after the dialog picks up added or renamed groups and selects the first group
        ' again.
        cmbProfileGroupFill()
    End Sub

    Private Sub sprExportImportCreate()
        Dim sMySQL As String

        On Error GoTo SprExportImportCreateErr

        ' Set attributes for the spreads spprI and spprE

        With Me.gridExp
            ' Clearing first lets this run again without doubling columns; after the clear
            ' ColumnCount is 0, so the styling block always applies.
            .Rows.Clear()
            .Columns.Clear()

            If .ColumnCount = 0 Then

                .ScrollBars = System.Windows.Forms.ScrollBars.Both
                .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
                .AllowUserToAddRows = False
                .RowHeadersVisible = False
                .BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
                .RowTemplate.Height = 18
                .BackgroundColor = Color.White
                .RowsDefaultCellStyle.SelectionBackColor = Color.LightBlue
                .RowsDefaultCellStyle.SelectionForeColor = Color.Black
                .CellBorderStyle = DataGridViewCellBorderStyle.Single
                ' The export grid is read-only while the import grid below is editable; apart from
                ' that the two setups match.
                .ReadOnly = True
            End If

            'Format (Hidden column)
            Dim oColumn As New DataGridViewTextBoxColumn
            ' Five columns are added in fixed order: text, text, image, combo box and a hidden
            ' text column. sprExportImportFill and the selection handler use these positions by
            ' number and cast cell 3 to a combo cell, so reordering here breaks both.
            oColumn.Width = WidthFromSpreadToGrid(12)
            .Columns.Add(oColumn)

            'ProfileName
            oColumn = New DataGridViewTextBoxColumn
            oColumn.HeaderText = Replace(LRS(60382), ":", "")
            oColumn.Width = WidthFromSpreadToGrid(22)
            .Columns.Add(oColumn)

            'Parameterbutton (button is placed in cellpainting event)
            Dim oImageColumn As New DataGridViewImageColumn
            oImageColumn.HeaderText = " "
            oImageColumn.Width = WidthFromSpreadToGrid(1)
            oImageColumn.Resizable = DataGridViewTriState.NotSet
            ' A NullValue of Nothing keeps rows without an image from showing the grid's default
            ' placeholder image.
            oImageColumn.DefaultCellStyle.NullValue = Nothing
            .Columns.Add(oImageColumn)

            'FormatName
            Dim oCCol As New DataGridViewComboBoxColumn
            oCCol.Width = WidthFromSpreadToGrid(12)
            .Columns.Add(oCCol)

            'ProfileID (Hidden column)
            oColumn = New DataGridViewTextBoxColumn
            ' The hidden column at index 4 carries ProfileID for
            ' cmbProfileGroup_SelectedIndexChanged.
            oColumn.Visible = False
            .Columns.Add(oColumn)
        End With

        ' gridImp gets the same five columns so both grids can be filled by the same code.
        With Me.gridImp
            .Rows.Clear()
            .Columns.Clear()

            If .ColumnCount = 0 Then

                .ScrollBars = System.Windows.Forms.ScrollBars.Both
                .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
                .AllowUserToAddRows = False
                .RowHeadersVisible = False
                .BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
                .RowTemplate.Height = 18
                .BackgroundColor = Color.White
                .RowsDefaultCellStyle.SelectionBackColor = Color.LightBlue
                .RowsDefaultCellStyle.SelectionForeColor = Color.Black
                .CellBorderStyle = DataGridViewCellBorderStyle.Single
                .ReadOnly = False
            End If

            'Format (Hidden column)
            Dim oColumn As New DataGridViewTextBoxColumn
            oColumn.Width = WidthFromSpreadToGrid(12)
            .Columns.Add(oColumn)

            'ProfileName
            oColumn = New DataGridViewTextBoxColumn
            oColumn.HeaderText = Replace(LRS(60382), ":", "")
            oColumn.Width = WidthFromSpreadToGrid(22)
            .Columns.Add(oColumn)

            'Parameterbutton (button is placed in cellpainting event)
            Dim oImageColumn As New DataGridViewImageColumn
            oImageColumn.HeaderText = " "
            oImageColumn.Width = WidthFromSpreadToGrid(1)
            oImageColumn.Resizable = DataGridViewTriState.NotSet
            oImageColumn.DefaultCellStyle.NullValue = Nothing
            .Columns.Add(oImageColumn)

            'FormatName
            Dim oCCol As New DataGridViewComboBoxColumn
            oCCol.Width = WidthFromSpreadToGrid(12)
            .Columns.Add(oCCol)

            'ProfileID (Hidden column)
            oColumn = New DataGridViewTextBoxColumn
            oColumn.Visible = False
            .Columns.Add(oColumn)

        End With
        Exit Sub

SprExportImportCreateErr:

        If Not Err Is Nothing Then
            Err.Raise(30011, "sprExportImportCreate", sMySQL & vbNewLine & Trim(Str(Err.Number)) & ": " & Err.Description)
        Else
            Err.Raise(30011, "sprExportImportCreate", sMySQL)
        End If
    End Sub
    ''' <summary>
    ''' sType "E" loads export profiles (Export=1); any other value loads import profiles
    ''' (Export=0).
    ''' </summary>
    Private Sub sprExportImportFill(ByVal grid As DataGridView, ByRef sType As String)
        Dim sMySQL As String
        Dim sSQL As String
        Dim i As Short

        Dim oDb As valdeNia.DAL = Nothing

        On Error GoTo sprExportImportFillErr

        ' Nothing happens until a group is selected, since the group ID comes from aProfileGroups
        ' at that index.
        If iSelectedProfileGroupIndex > -1 Then
            bInit = True
            sMySQL = "ConnectToVismaBusinessDB"
            oDb = Start.ConnectToVismaBusinessDB(False, sMySQL, True)

            sMySQL = "Visma_Formats"

            ' aFormats holds format names for this direction in row 0, one column per format;
            ' every row's combo gets the full list.
            Dim aFormats(,) As String = Start.Visma_Formats(sType, oDb, sBBDatabase)

            If sType = "E" Then
                ' The group ID is spliced into the SQL text: for index 2, Str gives " 2", CInt
                ' turns it into 2, and if aProfileGroups(0, 2) is "7" the query ends with
                ' ProfileGroupID =7. The database name from the command line is spliced in the
                ' same way.
                sSQL = "SELECT ProfileName,Path_File, FormatName, ProfileID, P.FormatID " & " FROM " & sBBDatabase & ".dbo.bbProfile P, " & sBBDatabase & ".dbo.bbFormat F" & " WHERE Export=1 AND P.FormatID = F.FormatID AND P.ProfileGroupID =" & CInt(aProfileGroups(0, CInt(Str(iSelectedProfileGroupIndex))))
            Else
                sSQL = "SELECT ProfileName, Path_File, FormatName, ProfileID, P.FormatID" & " FROM " & sBBDatabase & ".dbo.bbProfile P, " & sBBDatabase & ".dbo.bbFormat F" & " WHERE Export=0 AND P.FormatID = F.FormatID AND P.ProfileGroupID =" & CInt(aProfileGroups(0, CInt(Str(iSelectedProfileGroupIndex))))
            End If
            sMySQL = "sprExportImportFill"

            With grid
                ' Old rows are removed first; the headers of columns 0 and 3 depend on the
                ' direction and need the columns added by sprExportImportCreate.
                .Rows.Clear()

                If sType = "E" Then
                    ' Export spread - headers
                    .Columns(0).HeaderText = Replace(LRS(60355), ":", "")
                Else
                    'Import spread - headers
                    .Columns(0).HeaderText = Replace(LRS(60356), ":", "")
                End If
                If sType = "E" Then
                    .Columns(3).HeaderText = Replace(LRS(60369), ":", "")
                Else
                    .Columns(3).HeaderText = Replace(LRS(60358), ":", "")
                End If

                oDb.SQL = sSQL
                ' Rows are added only when the query runs and returns rows; otherwise the grid
                ' stays empty.
                If oDb.Reader_Execute() Then
                    If oDb.Reader_HasRows Then
                        Do While oDb.Reader_ReadRecord

                            Dim dgvNewRow As New DataGridViewRow
                            ' Cells are built from gridExp's column layout for either grid, which
                            ' fits because both grids were given the same five columns.
                            dgvNewRow.CreateCells(gridExp)

                            'Profilename
                            dgvNewRow.Cells(0).Value = oDb.Reader_GetString("ProfileName", True).Trim
                            'Path_File
                            dgvNewRow.Cells(1).Value = oDb.Reader_GetString("Path_File", True).Trim

                            'Parameterbutton
                            dgvNewRow.Cells(2).Value = frmMATCH_Manual.imgPlus.Image

                            Dim sTemp As String = ""
                            'Format

                            ' The row's own cell of the combo column (Mono inserts a cell that is assigned).
                            Dim oCBCell As DataGridViewComboBoxCell = dgvNewRow.Cells(3)
                            'Added this property so the combobox-button always gets displayed
                            oCBCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
                            ' The item list is filled before Value is set, so the stored
                            ' FormatName can match one of the choices.
                            For i = 0 To UBound(aFormats, 2)
                                oCBCell.Items.Add(aFormats(0, i).Trim)
                            Next i
                            oCBCell.Value = oDb.Reader_GetString("FormatName", True).Trim


                            'ProfileID
                            dgvNewRow.Cells(4).Value = oDb.Reader_GetString("ProfileID")

                            grid.Rows.Add(dgvNewRow)
                        Loop

                        ' Reached only when rows were read, so row 0 exists.
                        grid.Rows(0).Cells(0).Selected = True


                    End If
                End If


            End With

            ' The connection is closed on the normal path too; the handler closes it if anything
            ' above fails.
            oDb.Close()
            oDb = Nothing

            ' gridExp is shown and focused after either grid is filled.
            gridExp.Visible = True
            gridExp.Focus()

            bInit = False

        End If
        Exit Sub

sprExportImportFillErr:

        If Not oDb Is Nothing Then
            oDb.Close()
            oDb = Nothing
        End If

        If Not Err Is Nothing Then
            Err.Raise(30005, "sprExportImportFill", sMySQL & vbNewLine & Trim(Str(Err.Number)) & ": " & Err.Description)
        Else
            Err.Raise(30005, "sprExportImportFill", sMySQL)
        End If
    End Sub
    ''' <summary>
    ''' Makes sure a profile group setup exists, converting older settings when none is found,
    ''' checks the version and database views, then reloads the groups into aProfileGroups,
    ''' aProfileGroupsStatus and the combo box.
    ''' </summary>
    Public Sub cmbProfileGroupFill()

        Dim sMySQL As String
        Dim sSQL As String
        Dim i As Short
        Dim oDBVisma As valdeNia.DAL = Nothing
        Dim oDB As valdeNia.DAL = Nothing
        Dim sSystemDB As String

        On Error GoTo cmbProfileGroupFillErr

        sMySQL = "ConnectToVismaBusinessDB"
        oDBVisma = Start.ConnectToVismaBusinessDB(False, sMySQL, True)

        'Ut 23.09.2014
        sMySQL = "Visma_PelnoVikProfileGroupExists"
        ' When no profile group is found for this user, settings are converted from the other
        ' database, but only if it is found and its cxProfile table returns at least one row.
        If Start.Visma_PelnoVikProfileGroupExists(oDBVisma, sBBDatabase, sSystemDatabase, sUser) Then
            'OK, a default profilegroup is set up. We may proceed
        Else
            'PelnoVik not set up before. Also, an update from Nettoklient
            '-------------------------------------------------
            'Convert settings from ConvertX to PelnoVik
            '-------------------------------------------------
            sMySQL = "Check if ConvertX database exists"
            sSystemDB = ""

            If Start.Visma_FindCXDatabase(oDBVisma, sSystemDatabase, sSystemDB) = True Then
                ' New SQL  21.01.2009
                sSQL = "SELECT * FROM " & sSystemDB & ".dbo.cxProfile"
                oDBVisma.SQL = sSQL
                If oDBVisma.Reader_Execute() Then
                    If oDBVisma.Reader_HasRows Then
                        'All set up. New setup stored in PelnoVik progileGroup.
                        oDBVisma.Reader_ReadRecord()
                        sMySQL = "Convert from the ConvertX database"
                        ' Convert the settings
                        If Start.Visma_ConvertFromCXtoBB(oDBVisma, sUID, sPWD, sBBDatabase, sSystemDB, sUser, Me.sInstance, True) Then
                            MsgBox(LRS(35172), MsgBoxStyle.Information)
                        Else
                            MsgBox(LRS(35173), MsgBoxStyle.Information)
                        End If
                    Else
                        'Do nothing
                    End If
                End If
            End If
        End If

        Start.Visma_CheckVersion(Me.sUser, oDBVisma, Me.sBBDatabase, Nothing, Me)

        ' A second connection is opened for the views check; it is closed at the end and in the
        ' handler.
        oDB = Start.ConnectToVismaBusinessDB(False, sMySQL, True)
        If Start.Visma_CheckIfBBViewsExists(oDBVisma, oDB, Me.sSystemDatabase, Me.sBBDatabase, Me.sUID, _
                Me.sPWD, Me.sInstance, False, Me, Nothing) = True Then
            'views exists, and are OK
        Else
            ' When the views check returns False loading still goes on, and the event is logged
            ' only if bLog is set.
            If bLog Then
                oBabelLog.Heading = "Visma Payment (PelnoVik) error: "
                oBabelLog.AddLogEvent(LRS(35227), 2)
            End If
        End If

        ' Clear either cmbProfileGroup or clsProfileGroups, not depending of notimplemented code
        'PelnoVik- previouse, BB 3.x always at least one profile group. No delete of ProfileGroup in PelnoVik

        Me.cmbProfileGroup.Items.Clear()
        ' Starting at -1 makes the first group land at index 0, keeping array columns and combo
        ' items aligned.
        i = -1

        sSQL = "SELECT * FROM " & sBBDatabase & ".dbo.bbProfileGroup ORDER BY Name"

        ' Fill arrays and cmdProfileGroup
        sMySQL = "Fill arrays and cmdProfileGroup"
        oDBVisma.SQL = sSQL
        If oDBVisma.Reader_Execute() Then
            ' With no rows the combo is left empty while aProfileGroups and
            ' iSelectedProfileGroupIndex keep their earlier values.
            If oDBVisma.Reader_HasRows Then
                Do While oDBVisma.Reader_ReadRecord()
                    i = i + 1
                    ReDim Preserve aProfileGroups(1, i)
                    ReDim Preserve aProfileGroupsStatus(i)
                    aProfileGroups(0, i) = oDBVisma.Reader_GetString("ProfileGroupID")
                    aProfileGroups(1, i) = oDBVisma.Reader_GetString("Name")
                    aProfileGroupsStatus(i) = CShort(oDBVisma.Reader_GetString("ProfileGroupID"))
                    Me.cmbProfileGroup.Items.Add(oDBVisma.Reader_GetString("Name"))
                Loop
                ' Setting SelectedIndex after the loop fires SelectedIndexChanged with
                ' iSelectedProfileGroupIndex already 0, so the grids are filled for the first
                ' group.
                iSelectedProfileGroupIndex = 0
                Me.cmbProfileGroup.SelectedIndex = 0
            Else
                'No rows returned from bbProfileGroup
            End If
        End If

        oDBVisma.Close()
        oDBVisma = Nothing
        If Not oDB Is Nothing Then
            oDB.Close()
            oDB = Nothing
        End If

        Exit Sub

cmbProfileGroupFillErr:

        If Not oDBVisma Is Nothing Then
            oDBVisma.Close()
            oDBVisma = Nothing
        End If
        If Not oDB Is Nothing Then
            oDB.Close()
            oDB = Nothing
        End If

        If Not Err Is Nothing Then
            Err.Raise(30006, "cmbProfileGroupFill", sMySQL & vbNewLine & Trim(Str(Err.Number)) & ": " & Err.Description)
        Else
            Err.Raise(30006, "cmbProfileGroupFill", sMySQL)
        End If
    End Sub
    Public Sub SetbLog(ByRef bUselog As Boolean)
        bLog = bUselog
    End Sub
    Public Sub SetLogObject(ByRef oLog As vbLog.vbLogging)
        '-----------------------------------------------------------
        'Added procedure for passing the LogObject to this class
        '-----------------------------------------------------------
        oBabelLog = oLog
    End Sub
    ''' <summary>
    ''' These handlers carry no Handles clause; each passes a fixed language name to LanguageSelect,
    ''' as the ToolStrip handlers further down do.
    ''' </summary>
    Public Sub mnuNorwegian_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim sLanguage As String
        sLanguage = "Norsk"
        LanguageSelect(sLanguage)
    End Sub
    Public Sub mnuDanish_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim sLanguage As String
        sLanguage = "Dansk"
        LanguageSelect(sLanguage)
    End Sub
    Public Sub mnuEnglish_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim sLanguage As String
        sLanguage = "English"
        LanguageSelect(sLanguage)
    End Sub
    Public Sub mnuSwedish_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim sLanguage As String
        sLanguage = "Svenska"
        LanguageSelect(sLanguage)
    End Sub
    Private Sub LanguageSelect(ByRef sLanguage As String)
        Dim oFSO As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sMsg As String = ""
        Dim sLangCode As String = ""

        ' Maps the menu name to the message shown and the code written to language.txt.
        Select Case sLanguage
            Case "Norsk" : sMsg = "Norsk språk valgt." : sLangCode = "414"
            Case "English" : sMsg = "English language selected." : sLangCode = "809"
            Case "Dansk" : sMsg = "Dansk språg valgt." : sLangCode = "406"
            Case "Svenska" : sMsg = "Svensk språk vald." : sLangCode = "41d"
        End Select
        ' Nothing in this method changes the current captions, hence the request to restart.
        MsgBox(sMsg & vbNewLine & "Please restart to update language! /" & vbNewLine & "Vennligst lukk og start igjen for å oppdatere språk !", MsgBoxStyle.Information, "Visma Payment (PelnoVik)")

        oFSO = New Scripting.FileSystemObject
        ' delete language.txt
        If oFSO.FileExists(My.Application.Info.DirectoryPath & "\language.txt") Then
            oFSO.DeleteFile((My.Application.Info.DirectoryPath & "\language.txt"), False)
        End If
        ' Create and open language.txt
        oFile = oFSO.OpenTextFile(My.Application.Info.DirectoryPath & "\language.txt", Scripting.IOMode.ForWriting, True)

        oFile.Write(sLangCode)

        ' Close file and free memory used by FS
        oFile.Close()
        oFile = Nothing
        oFSO = Nothing

    End Sub

    ''' <summary>
    ''' The ToolStrip language items route to LanguageSelect just like the mnu handlers above.
    ''' </summary>
    Private Sub DanskToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DanskToolStripMenuItem.Click
        Dim sLanguage As String
        sLanguage = "Dansk"
        LanguageSelect(sLanguage)
    End Sub

    Private Sub EnglishToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnglishToolStripMenuItem.Click
        Dim sLanguage As String
        sLanguage = "English"
        LanguageSelect(sLanguage)
    End Sub

    Private Sub NorskToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NorskToolStripMenuItem.Click
        Dim sLanguage As String
        sLanguage = "Norsk"
        LanguageSelect(sLanguage)
    End Sub

    Private Sub SvenskaToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SvenskaToolStripMenuItem.Click
        Dim sLanguage As String
        sLanguage = "Svenska"
        LanguageSelect(sLanguage)
    End Sub

    ''' <summary>
    ''' Opens the setup dialog for export profiles of the current group, then refills gridExp so
    ''' changes made there show at once.
    ''' </summary>
    Private Sub mnuExportFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportFiles.Click
        Dim frmGridSetup As frmVisma_GridSetup

        'Export-button
        frmGridSetup = New frmVisma_GridSetup
        sCurrentSpread = "E"
        frmGridSetup.PassType(("E"))
        ' iProfileGroupID is the ID stored by the last group selection.
        frmGridSetup.PassProfileGroupID(iProfileGroupID)
        frmGridSetup.PassUser(sUser)
        frmGridSetup.PassbbDatabase(Me.sBBDatabase)
        ' ShowDialog blocks until the dialog closes, so the refill below sees the saved changes.
        frmGridSetup.ShowDialog(Me)
        ' 14.11.2013 Delete after use
        frmGridSetup.Close()
        frmGridSetup = Nothing

        sprExportImportFill(Me.gridExp, "E")
    End Sub

    ''' <summary>
    ''' Same flow as mnuExportFiles_Click, for import profiles and gridImp.
    ''' </summary>
    Private Sub mnuImportFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuImportFiles.Click
        Dim frmGridSetup As frmVisma_GridSetup

        ' Import-button
        frmGridSetup = New frmVisma_GridSetup
        sCurrentSpread = "I"
        frmGridSetup.PassType(("I"))
        frmGridSetup.PassProfileGroupID(iProfileGroupID)
        frmGridSetup.PassUser(sUser)
        frmGridSetup.PassbbDatabase(Me.sBBDatabase)
        frmGridSetup.ShowDialog(Me)
        ' 14.11.2013 Delete after use
        frmGridSetup.Close()
        frmGridSetup = Nothing

        sprExportImportFill(Me.gridImp, "I")
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        Dim frmAbout As frmVisma_About
        Dim sSystemDatabase As String

        frmAbout = New frmVisma_About
        sSystemDatabase = ""
        frmAbout.ShowDialog()
        frmAbout = Nothing

    End Sub

    Private Sub mnuSQLPassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSQLPassword.Click
        ' Shows the form's default instance instead of a new one.
        frmVisma_SQLPassword.ShowDialog()
    End Sub

    Private Sub mnuReportSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuReportSetup.Click
        Dim oFrmReportSetup As frmVisma_ReportSetup
        oFrmReportSetup = New frmVisma_ReportSetup
        oFrmReportSetup.ShowDialog()
        oFrmReportSetup = Nothing
    End Sub

    Private Sub mnuClients_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClients.Click

        Dim frmClients As frmVisma_ShowClients

        frmClients = New frmVisma_ShowClients

        frmClients.ShowDialog()
        frmClients.Close()
        frmClients = Nothing

    End Sub

    ''' <summary>
    ''' Any cell click or double click on the export grid opens the export setup dialog and refills
    ''' the grid afterwards; which cell was hit is not used.
    ''' </summary>
    Private Sub gridExp_CellClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridExp.CellClick, gridExp.DoubleClick

        mnuExportFiles_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Same for the import grid and the import setup dialog.
    ''' </summary>
    Private Sub gridImp_CellClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridImp.CellClick, gridImp.DoubleClick

        mnuImportFiles_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' End stops the process at once, without raising the form's closing events.
    ''' </summary>
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        End
    End Sub

    Private Sub gridExp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridExp.Click
        Dim iMilliSecs As Double
        iMilliSecs = 0.1
        Pause(iMilliSecs)
    End Sub

    Private Sub gridImp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridImp.Click
        Dim iMilliSecs As Double
        iMilliSecs = 0.1
        Pause(iMilliSecs)
    End Sub
End Class
