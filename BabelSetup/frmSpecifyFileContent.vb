' Lets a user give each of five numbered slots (SIF_ID 1 to 5) of one company's file setup a file
' type and a service ID, kept as rows in the SpecifyImportFiles table. Company_ID and FileSetup_ID
' must be called before the form loads, because every query is built from those two values. Load
' opens the database connection, copies the existing rows into the five combo and text box pairs,
' and inserts any missing slot rows. OK runs SaveSetup, which writes each slot back as an update
' or a blanking of its row, then closes the connection. Cancel, OK and disposal each close the
' shared connection held in oMyDAL.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Public Class frmSpecifyFileContent
	''' <summary>
	''' Opened in Load and kept open until OK, Cancel or disposal sets it back to Nothing.
	''' </summary>
	Dim oMyDAL As valdeNia.DAL = Nothing
	''' <summary>
	''' Holds the last SQL statement built, which the error messages also include.
	''' </summary>
	Dim sMySQL As String = ""
	Dim iRecordCounter As Integer = 0
	Dim iCompany_ID As Integer
	Dim iFileSetup_ID As Integer
	Dim bCreateEntries As Boolean
	''' <summary>
	''' Each slot flag is set in Load only when that slot's row has a non-empty ServiceID.
	''' </summary>
	Dim bSIF_ID1Exists As Boolean
    Dim bSIF_ID2Exists As Boolean
    Dim bSIF_ID3Exists As Boolean
    Dim bSIF_ID4Exists As Boolean
	Dim bSIF_ID5Exists As Boolean
	''' <summary>
	''' SIF_IDs of every row Load read, with or without a ServiceID; CreateEntries skips these
	''' slots.
	''' </summary>
	Dim aSIF_IDRows As New List(Of Integer)

	'UPGRADE_WARNING: Event cmdCancel.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        ' The form is hidden rather than closed, so this is where the connection is released on
        ' Cancel.
        If Not oMyDAL Is Nothing Then
            oMyDAL.Close()
            oMyDAL = Nothing
        End If

		Me.Hide()

	End Sub
	'UPGRADE_WARNING: Event cmdOK.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

		' The Finally block closes the connection even when SaveSetup throws; that exception then
		' propagates, so Me.Hide is not reached.
		Try
			SaveSetup()
		Finally
			If Not oMyDAL Is Nothing Then
				oMyDAL.Close()
				oMyDAL = Nothing
			End If
		End Try


		Me.Hide()

	End Sub
	Public Sub frmSpecifyFileContent_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

		vb_Utils.FormvbStyle(Me, "dollar.jpg", 0, 110)
		FormLRSCaptions(Me)

		' Each combo receives the same six items in the same order, so the item index matches the
		' value FindSelectIndex returns for that code (item 4 is "NDCAPXMLI-Pain.001" and
		' FindSelectIndex("NDCAPXMLI") returns 4).
		cmbFileType1.Text = ""
		cmbFileType1.Items.Clear()
		cmbFileType1.Items.Add((AddExplaination("NDARCRAXMLO")))
		cmbFileType1.Items.Add((AddExplaination("NDAREXXMLO")))
		cmbFileType1.Items.Add((AddExplaination("NDARSTXMLO")))
		cmbFileType1.Items.Add((AddExplaination("NDCAPXMLD54O")))
		cmbFileType1.Items.Add((AddExplaination("NDCAPXMLI")))
		cmbFileType1.Items.Add((AddExplaination("NDCAPXMLO")))

		cmbFileType2.Text = ""
		cmbFileType2.Items.Clear()
		cmbFileType2.Items.Add((AddExplaination("NDARCRAXMLO")))
		cmbFileType2.Items.Add((AddExplaination("NDAREXXMLO")))
		cmbFileType2.Items.Add((AddExplaination("NDARSTXMLO")))
		cmbFileType2.Items.Add((AddExplaination("NDCAPXMLD54O")))
		cmbFileType2.Items.Add((AddExplaination("NDCAPXMLI")))
		cmbFileType2.Items.Add((AddExplaination("NDCAPXMLO")))

		cmbFileType3.Text = ""
		cmbFileType3.Items.Clear()
		cmbFileType3.Items.Add((AddExplaination("NDARCRAXMLO")))
		cmbFileType3.Items.Add((AddExplaination("NDAREXXMLO")))
		cmbFileType3.Items.Add((AddExplaination("NDARSTXMLO")))
		cmbFileType3.Items.Add((AddExplaination("NDCAPXMLD54O")))
		cmbFileType3.Items.Add((AddExplaination("NDCAPXMLI")))
		cmbFileType3.Items.Add((AddExplaination("NDCAPXMLO")))

		cmbFileType4.Text = ""
		cmbFileType4.Items.Clear()
		cmbFileType4.Items.Add((AddExplaination("NDARCRAXMLO")))
		cmbFileType4.Items.Add((AddExplaination("NDAREXXMLO")))
		cmbFileType4.Items.Add((AddExplaination("NDARSTXMLO")))
		cmbFileType4.Items.Add((AddExplaination("NDCAPXMLD54O")))
		cmbFileType4.Items.Add((AddExplaination("NDCAPXMLI")))
		cmbFileType4.Items.Add((AddExplaination("NDCAPXMLO")))

		cmbFileType5.Text = ""
		cmbFileType5.Items.Clear()
		cmbFileType5.Items.Add((AddExplaination("NDARCRAXMLO")))
		cmbFileType5.Items.Add((AddExplaination("NDAREXXMLO")))
		cmbFileType5.Items.Add((AddExplaination("NDARSTXMLO")))
		cmbFileType5.Items.Add((AddExplaination("NDCAPXMLD54O")))
		cmbFileType5.Items.Add((AddExplaination("NDCAPXMLI")))
		cmbFileType5.Items.Add((AddExplaination("NDCAPXMLO")))

		' No slot starts selected; only the rows read below select a file type.
		cmbFileType1.SelectedIndex = -1
		cmbFileType2.SelectedIndex = -1
		cmbFileType3.SelectedIndex = -1
		cmbFileType4.SelectedIndex = -1
		cmbFileType5.SelectedIndex = -1

		' Resets the per-slot state so that only the rows read below fill it.
		bSIF_ID1Exists = False
		bSIF_ID2Exists = False
		bSIF_ID3Exists = False
		bSIF_ID4Exists = False
		bSIF_ID5Exists = False
		aSIF_IDRows.Clear()

		oMyDAL = New valdeNia.DAL
		oMyDAL.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
		' A failed connection stops Load with the DAL's error message.
		If Not oMyDAL.ConnectToDB() Then
			Throw New System.Exception(oMyDAL.ErrorMessage)
		End If

		bCreateEntries = False
		' Counts this setup's rows. Any count other than 5 makes Load call CreateEntries, which
		' inserts the rows missing among SIF_ID 1 to 5.
		sMySQL = "SELECT Count(*) AS Occurance FROM SpecifyImportFiles WHERE Company_ID = " & iCompany_ID.ToString & " AND FileSetup_ID = " & iFileSetup_ID.ToString

		oMyDAL.SQL = sMySQL
		If oMyDAL.Reader_Execute(-1) Then
			If oMyDAL.Reader_HasRows = True Then
				Do While oMyDAL.Reader_ReadRecord
					' Only the first record is read, because Exit Do leaves the loop after one
					' pass.
					If CInt(oMyDAL.Reader_GetString("Occurance", True)) <> 5 Then
						bCreateEntries = True
					End If
					Exit Do
				Loop
			Else
				' Nothing later in the form reads iRecordCounter.
				iRecordCounter = 0
				cmbFileType1.SelectedIndex = -1
			End If
		Else
			Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyDAL.ErrorMessage)
		End If

		sMySQL = "SELECT SIF_ID, FileType, ServiceID FROM SpecifyImportFiles WHERE Company_ID = " & iCompany_ID.ToString & " AND FileSetup_ID = " & iFileSetup_ID.ToString & " ORDER BY SIF_Id"

		oMyDAL.SQL = sMySQL

		If oMyDAL.Reader_Execute(-1) Then
			If oMyDAL.Reader_HasRows = True Then
				Do While oMyDAL.Reader_ReadRecord
                    aSIF_IDRows.Add(CInt(oMyDAL.Reader_GetString("SIF_ID", True)))
                    ' A row with an empty ServiceID is still recorded in aSIF_IDRows, but its
                    ' controls stay blank and its flag stays False.
                    If Not EmptyString(oMyDAL.Reader_GetString("ServiceID", True)) Then
                        Select Case CInt(oMyDAL.Reader_GetString("SIF_ID", True))
                            Case 1
                                bSIF_ID1Exists = True
                                ' An unknown stored file type gives -1 from FindSelectIndex, which
                                ' leaves the combo unselected.
                                cmbFileType1.SelectedIndex = FindSelectIndex(oMyDAL.Reader_GetString("Filetype", True))
                                txtServiceID1.Text = oMyDAL.Reader_GetString("ServiceID", True)
                            Case 2
                                bSIF_ID2Exists = True
                                cmbFileType2.SelectedIndex = FindSelectIndex(oMyDAL.Reader_GetString("Filetype", True))
                                txtServiceID2.Text = oMyDAL.Reader_GetString("ServiceID", True)
                            Case 3
                                bSIF_ID3Exists = True
                                cmbFileType3.SelectedIndex = FindSelectIndex(oMyDAL.Reader_GetString("Filetype", True))
                                txtServiceID3.Text = oMyDAL.Reader_GetString("ServiceID", True)
                            Case 4
                                bSIF_ID4Exists = True
                                cmbFileType4.SelectedIndex = FindSelectIndex(oMyDAL.Reader_GetString("Filetype", True))
                                txtServiceID4.Text = oMyDAL.Reader_GetString("ServiceID", True)
                            Case 5
                                bSIF_ID5Exists = True
                                cmbFileType5.SelectedIndex = FindSelectIndex(oMyDAL.Reader_GetString("Filetype", True))
                                txtServiceID5.Text = oMyDAL.Reader_GetString("ServiceID", True)
                        End Select
                    End If

                Loop
			Else
				iRecordCounter = 0
				cmbFileType1.SelectedIndex = -1
			End If
		Else
			Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyDAL.ErrorMessage)
		End If

		' After the read, so that CreateEntries knows the slots that have a row.
		If bCreateEntries Then
			CreateEntries()
		End If

	End Sub
	''' <summary>
	''' Releases the connection if the form is disposed while it is still open, for example without
	''' OK or Cancel.
	''' </summary>
	Private Sub frmSpecifyFileContent_Disposed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Disposed
		If Not oMyDAL Is Nothing Then
			oMyDAL.Close()
			oMyDAL = Nothing
		End If
	End Sub
	''' <summary>
	''' Maps a bare file type code to its combo index from 0 to 5, and any other value to -1 (no
	''' selection). The order must stay the same as the Items.Add calls in Load.
	''' </summary>
	Private Function FindSelectIndex(ByVal sFileTypeValue As String) As Integer
		Dim iOutPutValue As Integer

		iOutPutValue = -1

		Select Case sFileTypeValue
			Case "NDARCRAXMLO"
				iOutPutValue = 0
			Case "NDAREXXMLO"
				iOutPutValue = 1
			Case "NDARSTXMLO"
				iOutPutValue = 2
			Case "NDCAPXMLD54O"
				iOutPutValue = 3
			Case "NDCAPXMLI"
				iOutPutValue = 4
			Case "NDCAPXMLO"
				iOutPutValue = 5
		End Select

		FindSelectIndex = iOutPutValue

	End Function
	''' <summary>
	''' Builds the combo text as the code, a dash and a suffix; an unknown code gives "ERROR".
	''' </summary>
	Private Function AddExplaination(ByRef sFileType As String) As String
		Dim sOutPut As String

		sOutPut = ""

		Select Case sFileType
			Case "NDARCRAXMLO"
				sOutPut = sFileType & "-Camt.054C"
			Case "NDAREXXMLO"
				sOutPut = sFileType & "-Camt.053 Extended"
			Case "NDARSTXMLO"
				sOutPut = sFileType & "-Camt.053"
			Case "NDCAPXMLD54O"
				sOutPut = sFileType & "-Camt.054D"
			Case "NDCAPXMLI"
				sOutPut = sFileType & "-Pain.001"
			Case "NDCAPXMLO"
				sOutPut = sFileType & "-Pain.002"
			Case Else
				sOutPut = "ERROR"
		End Select

		AddExplaination = sOutPut
	End Function
	''' <summary>
	''' Reverses AddExplaination by taking the text before the first dash. For "NDCAPXMLI-Pain.001",
	''' IndexOf("-") is 9, so the result is "NDCAPXMLI". Text with no dash, or a prefix that is not
	''' one of the six codes, gives "ERROR".
	''' </summary>
	Private Function RemoveExplaination(ByRef sFileType As String) As String
		Dim sOutPut As String
		Dim iPos As Integer
		Dim sTypeCode As String

		sOutPut = ""
		iPos = -1

		If sFileType.Contains("-") Then
			iPos = sFileType.IndexOf("-")
			sTypeCode = sFileType.Substring(0, iPos)

			Select Case sTypeCode
				Case "NDARCRAXMLO"
					sOutPut = sTypeCode
				Case "NDAREXXMLO"
					sOutPut = sTypeCode
				Case "NDARSTXMLO"
					sOutPut = sTypeCode
				Case "NDCAPXMLD54O"
					sOutPut = sTypeCode
				Case "NDCAPXMLI"
					sOutPut = sTypeCode
				Case "NDCAPXMLO"
					sOutPut = sTypeCode
				Case Else
					sOutPut = "ERROR"
			End Select
		Else
			sOutPut = "ERROR"
		End If

		RemoveExplaination = sOutPut

	End Function
	''' <summary>
	''' Inserts a row for each slot that has none (aSIF_IDRows), with only the keys set, so FileType
	''' and ServiceID start empty. A row count other than 1 raises error 34222.
	''' </summary>
	Public Sub CreateEntries()
		Dim iCounter As Integer


		' Slots already in aSIF_IDRows are skipped, so running this again does not insert
		' duplicate slot rows.
		For iCounter = 1 To 5
			If aSIF_IDRows.Contains(iCounter) Then Continue For
			sMySQL = "INSERT INTO SpecifyImportFiles(Company_ID, FileSetup_ID, SIF_ID) "
			sMySQL = sMySQL & "VALUES(" & iCompany_ID.ToString & ", " & iFileSetup_ID.ToString & ", "
			sMySQL = sMySQL & iCounter.ToString & ")"

			oMyDAL.SQL = sMySQL

			If oMyDAL.ExecuteNonQuery Then
				' An empty Then branch means exactly one inserted row counts as success; any other
				' count raises the error.
				If oMyDAL.RecordsAffected = 1 Then
				Else
					Err.Raise(34222, "SpecifyFileContent.CreateEntries", "En uventet feil oppstod ved lagring filtypen." & vbCrLf & "SQL: " & sMySQL & vbCrLf & vbCrLf & "PelnoVik avbrytes!")
				End If
			Else
				' A failed statement throws, and slots inserted earlier in the loop stay in the
				' table.
				Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDAL.ErrorMessage)
			End If
		Next

	End Sub
	''' <summary>
	''' Writes one slot's file type and service ID into its existing row. The row must already
	''' exist, which Load's CreateEntries ensures; otherwise RecordsAffected is 0 and error 34222 is
	''' raised.
	''' </summary>
	Public Sub UpdateBBDB(ByVal iSIF_ID As Integer, ByVal sFileType As String, ByVal sServiceID As String)
		Dim bIsNew As Boolean

		bIsNew = True

		Select Case iSIF_ID
			Case 1
				If bSIF_ID1Exists Then
					bIsNew = False
				End If
			Case 2
				If bSIF_ID2Exists Then
					bIsNew = False
				End If
			Case 3
				If bSIF_ID3Exists Then
					bIsNew = False
				End If
			Case 4
				If bSIF_ID4Exists Then
					bIsNew = False
				End If
			Case 5
				If bSIF_ID5Exists Then
					bIsNew = False
				End If
		End Select

		' The combo text is reduced to its bare code, so the stored FileType is, for example,
		' "NDCAPXMLI", not the text with the suffix.
		sMySQL = "UPDATE SpecifyImportFiles SET FileType = '" & RemoveExplaination(sFileType)
		' Single quotes in the service ID are doubled so that the value stays inside its SQL
		' string literal.
		sMySQL = sMySQL & "' , ServiceID = '" & Replace(sServiceID, "'", "''") & "' WHERE Company_ID = "
		sMySQL = sMySQL & iCompany_ID.ToString & " AND FileSetup_ID = " & iFileSetup_ID.ToString
		sMySQL = sMySQL & " AND SIF_ID = " & iSIF_ID.ToString

		oMyDAL.SQL = sMySQL

		If oMyDAL.ExecuteNonQuery Then
			If oMyDAL.RecordsAffected = 1 Then
			Else
				Err.Raise(34222, "SpecifyFileContent.UpdateBBDB", "En uventet feil oppstod ved lagring filtypen." & vbCrLf & "SQL: " & sMySQL & vbCrLf & vbCrLf & "PelnoVik avbrytes!")
			End If
		Else
			Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDAL.ErrorMessage)
		End If

	End Sub
	''' <summary>
	''' Clears a slot by setting FileType and ServiceID to empty strings rather than deleting the
	''' row, so the five slot rows stay in place for later updates. Any count other than one row
	''' raises error 34223.
	''' </summary>
	Public Sub RemoveFromBBDB(ByVal iSIF_ID As Integer)
		sMySQL = "UPDATE SpecifyImportFiles SET FileType = '"
		sMySQL = sMySQL & "' , ServiceID = '' WHERE Company_ID = "
		sMySQL = sMySQL & iCompany_ID.ToString & " AND FileSetup_ID = " & iFileSetup_ID.ToString
		sMySQL = sMySQL & " AND SIF_ID = " & iSIF_ID.ToString

		oMyDAL.SQL = sMySQL

		If oMyDAL.ExecuteNonQuery Then
			If oMyDAL.RecordsAffected = 1 Then
			Else
				Err.Raise(34223, "RemoveFromBBDB", "En uventet feil oppstod ved sletting av filtypen." & vbCrLf & "SQL: " & sMySQL & vbCrLf & vbCrLf & "Handling avbrytes!")
			End If
		Else
			Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDAL.ErrorMessage)
		End If

	End Sub
	''' <summary>
	''' Each slot is saved when both a file type is selected and a service ID is entered; otherwise
	''' it is blanked. For example, slot 2 with a type but no service ID is cleared. Slots run in
	''' order 1 to 5, and a failure stops the run, leaving the earlier slots written.
	''' </summary>
	Public Sub SaveSetup()

		If cmbFileType1.SelectedIndex > -1 And Not EmptyString(txtServiceID1.Text) Then
			UpdateBBDB(1, cmbFileType1.Text, txtServiceID1.Text)
		Else
			RemoveFromBBDB(1)
		End If

		If cmbFileType2.SelectedIndex > -1 And Not EmptyString(txtServiceID2.Text) Then
			UpdateBBDB(2, cmbFileType2.Text, txtServiceID2.Text)
		Else
			RemoveFromBBDB(2)
		End If

		If cmbFileType3.SelectedIndex > -1 And Not EmptyString(txtServiceID3.Text) Then
			UpdateBBDB(3, cmbFileType3.Text, txtServiceID3.Text)
		Else
			RemoveFromBBDB(3)
		End If

		If cmbFileType4.SelectedIndex > -1 And Not EmptyString(txtServiceID4.Text) Then
			UpdateBBDB(4, cmbFileType4.Text, txtServiceID4.Text)
		Else
			RemoveFromBBDB(4)
		End If

		If cmbFileType5.SelectedIndex > -1 And Not EmptyString(txtServiceID5.Text) Then
			UpdateBBDB(5, cmbFileType5.Text, txtServiceID5.Text)
		Else
			RemoveFromBBDB(5)
		End If

	End Sub
    ''' <summary>
    ''' Must be called before the form loads; iCompany_ID otherwise stays 0 in every query.
    ''' </summary>
    Sub Company_ID(ByVal i As Integer)
        iCompany_ID = i

    End Sub
    ''' <summary>
    ''' Must likewise be called before loading, because the load, update and insert queries all
    ''' filter on iFileSetup_ID.
    ''' </summary>
    Sub FileSetup_ID(ByVal i As Integer)
        iFileSetup_ID = i
    End Sub
End Class
