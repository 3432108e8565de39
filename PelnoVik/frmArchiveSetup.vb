' Dialog that edits one company's archive-database settings, reading them from and writing them
' back to the Company table through the DAL class. The caller sets the company id with
' SetCompany_ID before the form is first shown, because Load runs RetrieveArchiveInfo with it at
' once. OK and Use check the connection string and database type, call UpdateArchiveInfo, then
' copy the activation checkbox into bActivateArchiving for ActivateArchiving to report. The oMyDal
' field is shared by the read and update routines, each of which closes and clears it when done.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Friend Class frmArchiveSetup
	Inherits System.Windows.Forms.Form
	
	' XNET 10.02.2014 EVENHANDLERS //////////////////////////////////////////////////////
	Private Sub chkActivate_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkActivate.CheckStateChanged
		' A value of 1 is CheckState.Checked; only then can the archive fields be edited.
		If chkActivate.CheckState = 1 Then
			txtConnstring.Enabled = True
			cmbDatabaseType.Enabled = True
			chkIncludeOCR.Enabled = True
		Else
			' Any other state, including Indeterminate, is forced to Unchecked so the later CBool
			' and Checked comparisons see a plain off value.
			chkActivate.CheckState = System.Windows.Forms.CheckState.Unchecked
			txtConnstring.Enabled = False
			cmbDatabaseType.Enabled = False
			chkIncludeOCR.Enabled = False
		End If
	End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' Cancel writes nothing to the database, but the in-memory flag still follows the checkbox
        ' as it stands.
        bActivateArchiving = CBool(chkActivate.CheckState)
        Me.Hide()

	End Sub
	Friend Function ActivateArchiving() As Boolean
		
		' Returns the flag as last set by OK, Use, Cancel or SetActivateArchiving.
		ActivateArchiving = bActivateArchiving
		
	End Function
	Friend Function SetActivateArchiving(ByRef bx As Boolean) As Boolean
		
		bActivateArchiving = bx
		
	End Function
	Friend Function SetCompany_ID(ByRef l As Integer) As Boolean
		
		' Must be called before the form loads, since both the SELECT and the UPDATE filter on
		' this id.
		iCompany_ID = l
		
	End Function
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' Both checks must pass before anything is saved; on failure the dialog stays open with a
        ' message.
        If Not EmptyString(txtConnstring.Text) Then
            If Not EmptyString(cmbDatabaseType.Text) Then
                UpdateArchiveInfo()
                bActivateArchiving = CBool(chkActivate.CheckState)
                Me.Hide()
            Else
                ' 'You must select a databasetype.'
                MsgBox(LRS(48017), MsgBoxStyle.Information + MsgBoxStyle.OkOnly, LRS(48016))
            End If
        Else
            ' 'You must enter a connection string.'
            MsgBox(LRS(48018), MsgBoxStyle.Information + MsgBoxStyle.OkOnly, LRS(48016))
        End If

	End Sub
	''' <summary>
	''' Same save path as OK but without hiding the form, so the user can keep working in it.
	''' </summary>
	Private Sub cmdUse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUse.Click
		' Avoid that a user closes this setup-dialog
        If Not EmptyString(txtConnstring.Text) Then
            If Not EmptyString(cmbDatabaseType.Text) Then
                UpdateArchiveInfo()
                bActivateArchiving = CBool(chkActivate.CheckState)
            Else
                ' 'You must select a databasetype.'
                MsgBox(LRS(48017), MsgBoxStyle.Information + MsgBoxStyle.OkOnly, LRS(48016))
            End If
        Else
            ' 'You must enter a connection string.'
            MsgBox(LRS(48018), MsgBoxStyle.Information + MsgBoxStyle.OkOnly, LRS(48016))
        End If

	End Sub
	Private Sub CmdTest_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdTest.Click
		
		' A local DAL that shadows the oMyDal field, so testing never disturbs the shared
		' connection.
		Dim oMyDal As valdeNia.DAL = Nothing
		
		Try
			
			' Check connection to db
			oMyDal = New valdeNia.DAL
			' The cases follow the insertion order of cmbProvider in Load, e.g. index 3 is
			' "SqlClient". With no selection (-1) no case matches and the DAL keeps its own
			' default provider.
			Select Case cmbProvider.SelectedIndex
				Case 0
					oMyDal.Provider = valdeNia.DAL.ProviderType.OLEDB
				Case 1
					oMyDal.Provider = valdeNia.DAL.ProviderType.ODBC
				Case 2
					oMyDal.Provider = valdeNia.DAL.ProviderType.OracleClient
				Case 3
					oMyDal.Provider = valdeNia.DAL.ProviderType.SQLClient
				Case 4
					oMyDal.Provider = valdeNia.DAL.ProviderType.SqlServerCe_3_5
			End Select
			oMyDal.Connectionstring = txtConnstring.Text
			oMyDal.UserID = txtUserID.Text
			oMyDal.Password = txtPassword.Text
			If oMyDal.ConnectToDB() = False Then
				' "Could not connect to Database. Check the connectionstring.
				lblTestConnection.Text = LRS(48019) & vbCrLf & oMyDal.ErrorMessage
			Else
				' Colons are stripped from the localized text before " OK!" is appended.
				lblTestConnection.Text = Replace(LRS(25004), ":", "") & " OK!"
			End If
			
		Catch ex As Exception
			
			' The DAL is closed before the exception is rethrown with the routine name added.
			If Not oMyDal Is Nothing Then
				oMyDal.Close()
				oMyDal = Nothing
			End If
			Throw New Exception("Function: frmArchiveSetup CmdTest_Click" & vbCrLf & ex.Message)
			
		End Try
		
		If Not oMyDal Is Nothing Then
			oMyDal.Close()
			oMyDal = Nothing
		End If
		
	End Sub
	Private Sub frmArchiveSetup_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		FormvbStyle(Me, "dollar.jpg", 0, 110)
		FormLRSCaptions(Me)
		
		' Fixed positions matter: the stored ArchiveProvider value is this index, and CmdTest maps
		' it by the same order.
		cmbProvider.Items.Insert(0, "OleDb")
		cmbProvider.Items.Insert(1, "Odbc")
		cmbProvider.Items.Insert(2, "OracleClient")
		cmbProvider.Items.Insert(3, "SqlClient")
		cmbProvider.Items.Insert(4, "SqlServerCe.3.5")
		
		' ArchiveDatabasetype is stored as the index in this list, e.g. "SQL Server" is saved as
		' 2.
		cmbDatabaseType.Items.Add("Microsoft Access")
		cmbDatabaseType.Items.Add("Oracle ver. ??")
		cmbDatabaseType.Items.Add("SQL Server")
		cmbDatabaseType.Items.Add("Oracle for Ralnebex")
		
		Call RetrieveArchiveInfo()
		
	End Sub
	Private Sub RetrieveArchiveInfo()
		
		Dim sMySQL As String = ""
		
		Try
			
			'Retrieve info about Archivesettings from table Company.
			oMyDal = New valdeNia.DAL
			oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
			If oMyDal.ConnectToDB() = False Then
				Throw New System.Exception(oMyDal.ErrorMessage)
			End If
			
			' Every column is read back as a string and converted, so indexes come through CInt
			' and flags through CBool.
			sMySQL = "SELECT ArchiveConnString, ArchiveDatabasetype, ArchiveIncludeOCR, ArchiveUseArchive, ArchiveDatabasetype, "
			sMySQL = sMySQL & "ArchiveUID, ArchivePWD, ArchiveProvider "
			sMySQL = sMySQL & "FROM Company WHERE Company_ID = " & iCompany_ID.ToString
			
			oMyDal.SQL = sMySQL
			If oMyDal.Reader_Execute() Then
				
				'Looping through the recordset
				If oMyDal.Reader_HasRows Then
					' Each matching row overwrites the controls, so if several rows matched, the
					' last one would win.
					Do While oMyDal.Reader_ReadRecord
						txtConnstring.Text = oMyDal.Reader_GetString("ArchiveConnString")
						' Setting the index also sets cmbDatabaseType.Text, which is what OK and
						' Use check.
						cmbDatabaseType.SelectedIndex = CInt(oMyDal.Reader_GetString("ArchiveDatabasetype"))
                        If CBool(oMyDal.Reader_GetString("ArchiveIncludeOCR")) = True Then
                            chkIncludeOCR.CheckState = System.Windows.Forms.CheckState.Checked
                        Else
                            chkIncludeOCR.CheckState = System.Windows.Forms.CheckState.Unchecked
                        End If
                        If CBool(oMyDal.Reader_GetString("ArchiveUseArchive")) = True Then
                            chkActivate.CheckState = System.Windows.Forms.CheckState.Checked
                        Else
                            ' Setting the checkbox may not raise CheckStateChanged when the state
                            ' is unchanged, so the fields are disabled here directly.
                            chkActivate.CheckState = System.Windows.Forms.CheckState.Unchecked
                            txtConnstring.Enabled = False
                            cmbDatabaseType.Enabled = False
                            chkIncludeOCR.Enabled = False
                        End If
                        txtUserID.Text = oMyDal.Reader_GetString("ArchiveUID")
                        ' The password is stored encoded and is decoded with the same arguments
                        ' that UpdateArchiveInfo encodes with.
                        txtPassword.Text = BBDecrypt(oMyDal.Reader_GetString("ArchivePWD"), 3, False)
                        cmbProvider.SelectedIndex = CInt(oMyDal.Reader_GetString("ArchiveProvider"))
					Loop 
				Else
					' Default value
					cmbDatabaseType.SelectedIndex = 0
				End If
			Else
				
				Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
				
			End If
			
		Catch ex As Exception
			If Not oMyDal Is Nothing Then
				oMyDal.Close()
				oMyDal = Nothing
			End If
			Throw New System.Exception("Function: RetrieveArchiveInfo" & vbCrLf & ex.Message)
		End Try
		
		If Not oMyDal Is Nothing Then
			oMyDal.Close()
			oMyDal = Nothing
		End If
		
	End Sub
	
	Private Sub UpdateArchiveInfo()

        Try

            ' Opens a connection only when none is held; RetrieveArchiveInfo clears the field, so
            ' normally a new one is made here.
            If oMyDal Is Nothing Then
                oMyDal = New valdeNia.DAL
                oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
                If oMyDal.ConnectToDB() = False Then
                    Throw New Exception(oMyDal.ErrorMessage)
                End If
            End If

            Dim sMySQL As String

            ' Single quotes in text values are doubled for the SQL literal, e.g. O'Brien becomes
            ' O''Brien.
            sMySQL = "UPDATE Company SET ArchiveConnString = '" & Replace(txtConnstring.Text, "'", "''")
            If chkIncludeOCR.CheckState = System.Windows.Forms.CheckState.Checked Then
                sMySQL = sMySQL & "', ArchiveIncludeOCR = True"
            Else
                sMySQL = sMySQL & "', ArchiveIncludeOCR = False"
            End If
            If chkActivate.CheckState = System.Windows.Forms.CheckState.Checked Then
                sMySQL = sMySQL & ", ArchiveUseArchive = True"
            Else
                sMySQL = sMySQL & ", ArchiveUseArchive = False"
            End If
            ' Indexes, not display text, are stored; they are read back with CInt in
            ' RetrieveArchiveInfo.
            sMySQL = sMySQL & ", ArchiveDatabasetype = " & cmbDatabaseType.SelectedIndex.ToString
            sMySQL = sMySQL & ", ArchiveUID = '" & Replace(txtUserID.Text, "'", "''")
            sMySQL = sMySQL & "', ArchivePWD = '" & Replace(BBEncrypt(txtPassword.Text, 3, False), "'", "''")
            sMySQL = sMySQL & "', ArchiveProvider = " & cmbProvider.SelectedIndex.ToString
            sMySQL = sMySQL & " WHERE Company_ID = " & iCompany_ID.ToString

            oMyDal.SQL = sMySQL

            If oMyDal.ExecuteNonQuery Then

                ' Exactly one row must change; zero rows, such as an unknown company id, is
                ' treated as a failure.
                If oMyDal.RecordsAffected = 1 Then
                    ' OK Update
                Else
                    Throw New Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
                End If

            Else
                Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception
            ' Any failure closes and clears the shared DAL, then rethrows with the routine name
            ' added.
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New System.Exception("Function: UpdateArchiveInfo" & vbCrLf & ex.Message)
        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

    End Sub
	Dim bx As Boolean
	Dim bAnythingChanged As Boolean
	''' <summary>
	''' Holds the activation state that callers read through ActivateArchiving.
	''' </summary>
	Dim bActivateArchiving As Boolean
	''' <summary>
	''' Shared by RetrieveArchiveInfo and UpdateArchiveInfo; Nothing whenever neither is running.
	''' </summary>
	Dim oMyDal As valdeNia.DAL = Nothing
	Dim iCompany_ID As Integer
	
	
End Class
