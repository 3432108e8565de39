' Edits up to three KID layouts, with IDs 1 to 3, that are stored in the KIDDescription table for
' one account and one client. The caller sets these through SetAccount_ID and SetClient_ID before
' any layout is picked. Load opens the shared DAL connection, FormClosed closes it, and every
' query in between runs through that one object. Picking a layout radio button first offers to
' save the layout shown before, then reads the new layout into the text boxes. Change handlers set
' bAnythingChanged, which SaveCurrentOCRSettings checks before it writes; a count query then
' chooses INSERT or UPDATE.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Friend Class frmAccountOCRSettings
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Created in Load and closed in FormClosed; every query shares it, so each caller sets SQL
    ''' immediately before executing.
    ''' </summary>
    Dim oMyDal As valdeNia.DAL
	''' <summary>
	''' Set by every text change, and by the check box once a layout is chosen; cleared after a
	''' successful save, after a layout load and at the end of Load. Code that fills fields must
	''' clear it afterwards, or the next layout switch will offer a save.
	''' </summary>
	Dim bAnythingChanged As Boolean
	''' <summary>
	''' Layout being edited, 1 to 3; stays 0 until a radio button is picked. Together with
	''' Company_ID, Account_ID and Client_ID it identifies one KIDDescription row.
	''' </summary>
	Dim iOCRSettings_ID As Short
	Dim bDontBotherHandlingKeypress As Boolean
	''' <summary>
	''' Scratch SQL text, overwritten by each query before it runs.
	''' </summary>
	Dim sMySQL As String
    ''' <summary>
    ''' Both stay 0 until the setters are called. Every query filters on them, so they must be set
    ''' before a layout is picked.
    ''' </summary>
    Dim iAccount_ID, iClient_ID As Integer
    Public Sub SetAccount_ID(ByVal iA_Id As Integer)
        iAccount_ID = iA_Id
    End Sub
    Public Sub SetClient_ID(ByVal iC_Id As Integer)
        iClient_ID = iC_Id
    End Sub
	
	''' <summary>
	''' Writes the shown layout only when bAnythingChanged is set; with nothing changed it returns
	''' True without touching the database. It returns False only when the user declines the prompt.
	''' Database failures and non-numeric position or length text throw instead of returning False.
	''' With bAsk False it saves without prompting, as OK does.
	''' </summary>
	Private Function SaveCurrentOCRSettings(Optional ByRef bAsk As Boolean = True) As Boolean
        Dim sCompany_ID As String
        Dim bOK, bInsert As Boolean

        ' Company is fixed at 1; the delete and load queries use the same literal in their SQL.
        sCompany_ID = "1"

		bInsert = False
		
		bOK = True
		'If bAnything changed then we need to do something
		If bAnythingChanged Then
			If bAsk Then
                ' Declining leaves bOK False, so nothing is written and the flag below stays set.
                bOK = (MsgBox(LRS(60471) & " ?",  MsgBoxStyle.YesNo Or MsgBoxStyle.Question,  "PelnoVik") = MsgBoxResult.Yes)
            Else
                bOK = True
			End If
			If bOK Then
                ' See if we have a record
                sMySQL = "SELECT Count(*) AS Occurance FROM KIDDescription WHERE Company_ID = " & sCompany_ID & " AND KIDDescription_ID = " & iOCRSettings_ID.ToString & " AND Account_ID = " & iAccount_ID.ToString & _
                    " And Client_ID = " & iClient_ID.ToString

                oMyDal.SQL = sMySQL
                If oMyDal.Reader_Execute() Then
                    If oMyDal.Reader_HasRows Then
                        If oMyDal.Reader_ReadRecord Then
                            ' Option Strict Off lets the count text compare against the number 0.
                            ' A count of 0, no row read or no rows at all lead to an INSERT; any
                            ' other count leads to an UPDATE of the matching row.
                            If oMyDal.Reader_GetString("Occurance") = 0 Then
                                bInsert = True
                            Else
                                bInsert = False
                            End If
                        Else
                            bInsert = True
                        End If
                    Else
                        bInsert = True
                    End If

                Else
                    ' Trace answer
                    Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                End If

                ' Blank fields get defaults before the SQL is built, so CInt below does not fail
                ' on empty text. The name becomes KidSetup, positions and lengths become -1, CDV
                ' becomes 10 and KID length becomes 0; the mask is not defaulted. These
                ' assignments fire TextChanged, which is why the flag is cleared only at the end.
                If Len(txtName.Text) = 0 Then
                    txtName.Text = "KidSetup"
                End If
                If Len(txtClientStart.Text) = 0 Then
                    txtClientStart.Text = "-1"
                End If
                If Len(txtClientLen.Text) = 0 Then
                    txtClientLen.Text = "-1"
                End If
                If Len(txtCustomerStart.Text) = 0 Then
                    txtCustomerStart.Text = "-1"
                End If
                If Len(txtCustomerLen.Text) = 0 Then
                    txtCustomerLen.Text = "-1"
                End If
                If Len(txtInvoiceStart.Text) = 0 Then
                    txtInvoiceStart.Text = "-1"
                End If
                If Len(txtInvoiceLen.Text) = 0 Then
                    txtInvoiceLen.Text = "-1"
                End If
                If Len(txtCDV.Text) = 0 Then
                    txtCDV.Text = "10"
                End If
                If Len(txtKIDLen.Text) = 0 Then
                    txtKIDLen.Text = "0"
                End If

                If bInsert Then
                    sMySQL = "INSERT INTO KIDDescription(Company_ID, Client_ID, Account_ID, KIDDescription_ID, KIDName, "
                    sMySQL = sMySQL & "CDVControl, StartPosClient, LengthClient, StartPosCustomer, LengthCustomer, StartPosInvoice, "
                    sMySQL = sMySQL & "LengthInvoice, KIDLength, KIDMask, AllowNegative) "
                    sMySQL = sMySQL & "VALUES ( " & sCompany_ID & ", " & iClient_ID.ToString & ", " & iAccount_ID.ToString
                    sMySQL = sMySQL & ", " & iOCRSettings_ID.ToString & ", '" & Replace(txtName.Text, "'", "''") & "', '" & Replace(txtCDV.Text, "'", "''")
                    ' The position and length fields are placed in the statement without quotes,
                    ' so they are converted to integers first. Only the name, CDV and mask are quoted, with
                    ' single quotes doubled.
                    sMySQL = sMySQL & "', " & Str(CInt(Trim(txtClientStart.Text))) & ", " & Str(CInt(Trim(txtClientLen.Text))) & ", " & Str(CInt(Trim(txtCustomerStart.Text)))
                    ' Str puts a leading space before non-negative numbers. For example, text " 7
                    ' " is trimmed to "7", CInt gives 7 and Str gives " 7", while "-1" stays "-1".
                    ' Text such as "7a" makes CInt throw before any SQL runs.
                    sMySQL = sMySQL & ", " & Str(CInt(Trim(txtCustomerLen.Text))) & ", " & Str(CInt(Trim(txtInvoiceStart.Text))) & ", " & Str(CInt(Trim(txtInvoiceLen.Text)))
                    sMySQL = sMySQL & ", " & Str(CInt(Trim(txtKIDLen.Text))) & ", '" & Replace(txtMask.Text, "'", "''") & "', "
                    ' CheckState 1 is Checked; the literal True or False is written unquoted.
                    If chkNegativeAmounts.CheckState = 1 Then
                        sMySQL = sMySQL & "True"
                    Else
                        sMySQL = sMySQL & "False"
                    End If
                    sMySQL = sMySQL & ")"
                Else
                    ' Sets the same columns as the INSERT and matches the row by the same four
                    ' keys used in the count query.
                    sMySQL = "UPDATE KIDDescription SET KIDName = '" & Replace(txtName.Text, "'", "''")
                    sMySQL = sMySQL & "', CDVControl = '" & Replace(txtCDV.Text, "'", "''") & "', StartPosClient = " & Str(CInt(Trim(txtClientStart.Text)))
                    sMySQL = sMySQL & ", LengthClient = " & Str(CInt(Trim(txtClientLen.Text))) & ", StartPosCustomer = " & Str(CInt(Trim(txtCustomerStart.Text)))
                    sMySQL = sMySQL & ", LengthCustomer = " & Str(CInt(Trim(txtCustomerLen.Text))) & ", StartPosInvoice = " & Str(CInt(Trim(txtInvoiceStart.Text)))
                    sMySQL = sMySQL & ", LengthInvoice = " & Str(CInt(Trim(txtInvoiceLen.Text))) & ", KIDLength = " & Str(CInt(Trim(txtKIDLen.Text)))
                    sMySQL = sMySQL & ", KIDMask = '" & Replace(txtMask.Text, "'", "''")
                    If chkNegativeAmounts.CheckState = 1 Then
                        sMySQL = sMySQL & "', AllowNegative = True "
                    Else
                        sMySQL = sMySQL & "', AllowNegative = False "
                    End If
                    sMySQL = sMySQL & "WHERE Company_ID = " & sCompany_ID & " And KIDDescription_ID = " & iOCRSettings_ID.ToString & _
                        " And Account_ID = " & iAccount_ID.ToString & " And Client_ID = " & iClient_ID.ToString
                End If

                ' Execute either INSERT or UPDATE:
                oMyDal.SQL = sMySQL
                ' Exactly one row must change. Zero or several affected rows throw, so the flag is
                ' not cleared and the caller does not close the form.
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
		End If 
        ' Cleared last because the defaults written above set the flag again through TextChanged.
        If bOK Then
            bAnythingChanged = False
        End If
        SaveCurrentOCRSettings = bOK
	End Function
	
	''' <summary>
	''' Closes without saving, so pending edits are dropped; FormClosed then releases the
	''' connection.
	''' </summary>
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
		Dim bOK As Boolean

		bOK = True

		If bAnythingChanged Then
			'Yes do you want to save current acc first
		End If

		Me.Close()

	End Sub
	
	Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click


		' DefaultButton2 makes No the default answer, so pressing Enter on the prompt does not
		' delete.
		If MsgBox(LRS(60511) & Str(iOCRSettings_ID) & "?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, LRS(60472)) = MsgBoxResult.Yes Then

            ' Delete 
            ' DONT Locate this KID in the DB!
            sMySQL = "DELETE FROM KIDDescription WHERE Company_ID = 1 AND KIDDescription_ID = " & iOCRSettings_ID.ToString & _
                " AND Account_ID = " & iAccount_ID.ToString & " And Client_ID = " & iClient_ID.ToString
            ' Removes only the row of the shown layout. If that layout was never saved, zero rows
            ' change and the exception below is thrown before the fields are cleared.
            oMyDal.SQL = sMySQL
            If oMyDal.ExecuteNonQuery Then
                If oMyDal.RecordsAffected = 1 Then

                Else
                    Throw New Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
                End If
            Else
                Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
            End If

            ' Fields are cleared before closing; the close fires FormClosed, which closes the
            ' connection.
            txtName.Text = ""
            txtCDV.Text = ""
            txtClientStart.Text = ""
            txtClientLen.Text = ""
            txtCustomerStart.Text = ""
            txtCustomerLen.Text = ""
            txtInvoiceStart.Text = ""
            txtInvoiceLen.Text = ""
            txtMask.Text = ""
            Me.Close()

            ' Clearing the fields above set the flag through TextChanged, so it is reset here.
            bAnythingChanged = False
		End If

	End Sub
	
	Public Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim bOK As Boolean

        ' Saves without asking. The form is shut, and the connection closed by FormClosed, only
        ' when the save succeeds; a thrown error leaves both open.
        bOK = SaveCurrentOCRSettings(False)
        If bOK Then
            Me.Close()
        End If

    End Sub
	

    ''' <summary>
    ''' A failed connection throws out of Load before the styling and captions are applied.
    ''' </summary>
    Private Sub frmAccountOCRSettings_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        'Open a connection to the database
        oMyDal = New valdeNia.DAL
        oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
        If Not oMyDal.ConnectToDB() Then
            Throw New Exception(oMyDal.ErrorMessage)
        End If

        FormvbStyle(Me, "", 400, 110)
        FormLRSCaptions(Me)
        ' Cleared last so the form opens with no pending edits.
        bAnythingChanged = False
    End Sub

    Private Sub frmAccountOCRSettings_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Guarded so closing works when there is no DAL object, and the DAL is closed only once.
        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If
    End Sub


	''' <summary>
	''' CheckedChanged fires both for the button losing the check and for the one gaining it; only
	''' the gaining one passes the test below. Option Strict Off allows the late-bound Checked call
	''' on the Object sender.
	''' </summary>
	Private Sub optKID1_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optKID1.CheckedChanged
		Dim bOK As Boolean

		If eventSender.Checked Then
			' As in optKID2 and optKID3, unsaved edits to the layout shown before are offered
			' for saving before this load.
			bOK = SaveCurrentOCRSettings()
			EnableTextBoxes()
			' Set only after the save, so the save writes the previous layout under its own ID.
			' Its result is not checked: if the user declines, the read below replaces the unsaved
			' edits.
			iOCRSettings_ID = 1

            'Read and display the correct settings for the id
            ' First we must see if it exists an entry other than filsetupID
            ' Can't we tag it to the record ?

            ' Use SQL to pick up data;
            sMySQL = "SELECT * FROM KIDdescription WHERE Company_ID = 1 AND KIDDescription_ID = 1 AND Account_ID = " & iAccount_ID.ToString & " AND Client_ID = " & iClient_ID.ToString
            oMyDal.SQL = sMySQL
            If oMyDal.Reader_Execute() Then
                If oMyDal.Reader_HasRows Then
                    ' Only the first row is used, because Exit Do leaves after one pass. Filling
                    ' the fields fires TextChanged, so the flag is cleared after the fill.
                    Do While oMyDal.Reader_ReadRecord
                        txtCDV.Text = oMyDal.Reader_GetString("CDVControl")
                        txtClientStart.Text = oMyDal.Reader_GetString("StartPosClient")
                        txtClientLen.Text = oMyDal.Reader_GetString("LengthClient")
                        txtCustomerStart.Text = oMyDal.Reader_GetString("StartPosCustomer")
                        txtCustomerLen.Text = oMyDal.Reader_GetString("LengthCustomer")
                        txtInvoiceStart.Text = oMyDal.Reader_GetString("StartPosInvoice")
                        txtInvoiceLen.Text = oMyDal.Reader_GetString("LengthInvoice")
                        txtKIDLen.Text = oMyDal.Reader_GetString("KIDLength")
                        txtName.Text = oMyDal.Reader_GetString("KIDName")
                        txtMask.Text = oMyDal.Reader_GetString("KIDMask")
                        ' CBool accepts the stored text as True, False or a number; any nonzero
                        ' number reads as checked.
                        If CBool(oMyDal.Reader_GetString("AllowNegative")) Then
                            chkNegativeAmounts.CheckState = 1
                        Else
                            chkNegativeAmounts.CheckState = 0
                        End If
                        bAnythingChanged = False
                        Exit Do
                    Loop
                Else
                    ' No saved row leaves blank fields and an unchecked box. The flag is cleared
                    ' because the clearing set it.
                    txtCDV.Text = ""
                    txtClientStart.Text = ""
                    txtClientLen.Text = ""
                    txtCustomerStart.Text = ""
                    txtCustomerLen.Text = ""
                    txtInvoiceStart.Text = ""
                    txtInvoiceLen.Text = ""
                    txtKIDLen.Text = ""
                    txtName.Text = ""
                    txtMask.Text = ""
                    chkNegativeAmounts.CheckState = 0
                    bAnythingChanged = False

                    ' With no saved layout 1, a fixed preset is filled in when any Filesetup row
                    ' carries the TreatSpecial value tested below; otherwise the fields stay
                    ' blank.
                    sMySQL = "SELECT TreatSpecial FROM Filesetup"
                    oMyDal.SQL = sMySQL
                    If oMyDal.Reader_Execute Then
                        Do While oMyDal.Reader_ReadRecord
                            If oMyDal.Reader_GetString("TreatSpecial") = "SGCLIENTREPORTING" Then
                                txtCDV.Text = "10"
                                txtClientStart.Text = "2"
                                txtClientLen.Text = "4"
                                txtCustomerStart.Text = "0"
                                txtCustomerLen.Text = "0"
                                txtInvoiceStart.Text = "6"
                                txtInvoiceLen.Text = "8"
                                txtKIDLen.Text = "16"
                                txtName.Text = "Standard KID 16"
                                txtMask.Text = "9############00#"
                                chkNegativeAmounts.CheckState = 0
                                ' Set to True so the preset counts as an edit and is written on
                                ' OK, or offered for saving on the next layout switch.
                                bAnythingChanged = True
                                Exit Do
                            End If
                        Loop
                    Else
                        Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                    End If

                End If
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

		End If
		
	End Sub
	
	''' <summary>
	''' Same flow as optKID1 for layout 2, but without the preset: a missing row only leaves blank
	''' fields.
	''' </summary>
	Private Sub optKID2_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optKID2.CheckedChanged
		Dim bOK As Boolean

		If eventSender.Checked Then

			'Check and see if anything has changed, if anything DO
            bOK = SaveCurrentOCRSettings()
		
			EnableTextBoxes()
			' Set after the save, so the save targets the layout shown before.
			iOCRSettings_ID = 2
		
			'Read and display the correct settings for the id
			' First we must see if it exists an entry other than filsetupID
			' Can't we tag it to the record ?
		

            ' Use SQL to pick up data;
            sMySQL = "SELECT * FROM KIDdescription WHERE Company_ID = 1 AND KIDDescription_ID = 2 AND Account_ID = " & iAccount_ID.ToString & " AND Client_ID = " & iClient_ID.ToString
            oMyDal.SQL = sMySQL
            If oMyDal.Reader_Execute() Then
                If oMyDal.Reader_HasRows Then
                    Do While oMyDal.Reader_ReadRecord
                        txtCDV.Text = oMyDal.Reader_GetString("CDVControl")
                        txtClientStart.Text = oMyDal.Reader_GetString("StartPosClient")
                        txtClientLen.Text = oMyDal.Reader_GetString("LengthClient")
                        txtCustomerStart.Text = oMyDal.Reader_GetString("StartPosCustomer")
                        txtCustomerLen.Text = oMyDal.Reader_GetString("LengthCustomer")
                        txtInvoiceStart.Text = oMyDal.Reader_GetString("StartPosInvoice")
                        txtInvoiceLen.Text = oMyDal.Reader_GetString("LengthInvoice")
                        txtKIDLen.Text = oMyDal.Reader_GetString("KIDLength")
                        txtName.Text = oMyDal.Reader_GetString("KIDName")
                        txtMask.Text = oMyDal.Reader_GetString("KIDMask")
                        If CBool(oMyDal.Reader_GetString("AllowNegative")) Then
                            chkNegativeAmounts.CheckState = 1
                        Else
                            chkNegativeAmounts.CheckState = 0
                        End If
                        bAnythingChanged = False
                        Exit Do
                    Loop
                Else
                    txtCDV.Text = ""
                    txtClientStart.Text = ""
                    txtClientLen.Text = ""
                    txtCustomerStart.Text = ""
                    txtCustomerLen.Text = ""
                    txtInvoiceStart.Text = ""
                    txtInvoiceLen.Text = ""
                    txtKIDLen.Text = ""
                    txtName.Text = ""
                    txtMask.Text = ""
                    chkNegativeAmounts.CheckState = 0
                End If
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If
			' Cleared after either branch, since loading or clearing the fields set it through
			' TextChanged.
			bAnythingChanged = False
		End If

	End Sub
	
	''' <summary>
	''' Layout 3 follows the optKID2 flow step for step, with ID 3 in the key.
	''' </summary>
	Private Sub optKID3_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optKID3.CheckedChanged
        Dim bOK As Boolean

        If eventSender.Checked Then

            'Check and see if anything has changed, if anything DO
            bOK = SaveCurrentOCRSettings()

            EnableTextBoxes()
            iOCRSettings_ID = 3

            'Read and display the correct settings for the id
            ' First we must see if it exists an entry other than filsetupID
            ' Can't we tag it to the record ?

            ' Use SQL to pick up data;
            sMySQL = "SELECT * FROM KIDdescription WHERE Company_ID = 1 AND KIDDescription_ID = 3 AND Account_ID = " & iAccount_ID.ToString & " AND Client_ID = " & iClient_ID.ToString
            oMyDal.SQL = sMySQL
            If oMyDal.Reader_Execute() Then
                If oMyDal.Reader_HasRows Then
                    Do While oMyDal.Reader_ReadRecord
                        txtCDV.Text = oMyDal.Reader_GetString("CDVControl")
                        txtClientStart.Text = oMyDal.Reader_GetString("StartPosClient")
                        txtClientLen.Text = oMyDal.Reader_GetString("LengthClient")
                        txtCustomerStart.Text = oMyDal.Reader_GetString("StartPosCustomer")
                        txtCustomerLen.Text = oMyDal.Reader_GetString("LengthCustomer")
                        txtInvoiceStart.Text = oMyDal.Reader_GetString("StartPosInvoice")
                        txtInvoiceLen.Text = oMyDal.Reader_GetString("LengthInvoice")
                        txtKIDLen.Text = oMyDal.Reader_GetString("KIDLength")
                        txtName.Text = oMyDal.Reader_GetString("KIDName")
                        txtMask.Text = oMyDal.Reader_GetString("KIDMask")
                        If CBool(oMyDal.Reader_GetString("AllowNegative")) Then
                            chkNegativeAmounts.CheckState = 1
                        Else
                            chkNegativeAmounts.CheckState = 0
                        End If
                        bAnythingChanged = False
                        Exit Do
                    Loop
                Else
                    txtCDV.Text = ""
                    txtClientStart.Text = ""
                    txtClientLen.Text = ""
                    txtCustomerStart.Text = ""
                    txtCustomerLen.Text = ""
                    txtInvoiceStart.Text = ""
                    txtInvoiceLen.Text = ""
                    txtKIDLen.Text = ""
                    txtName.Text = ""
                    txtMask.Text = ""
                    chkNegativeAmounts.CheckState = 0
                End If
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If
            bAnythingChanged = False
        End If

	End Sub
	''' <summary>
	''' Called on every layout pick, so all fields are editable once a layout is chosen.
	''' </summary>
	Private Sub EnableTextBoxes()

		txtCDV.Enabled = True
		txtClientStart.Enabled = True
		txtClientLen.Enabled = True
		txtCustomerStart.Enabled = True
		txtCustomerLen.Enabled = True
		txtInvoiceStart.Enabled = True
		txtInvoiceLen.Enabled = True
		txtKIDLen.Enabled = True
		txtMask.Enabled = True
		txtName.Enabled = True
		txtMask.Enabled = True
		
	End Sub
	
	''' <summary>
	''' Every change once a layout is chosen, including ones made by code, marks the layout as edited. This is why loads and
	''' defaults reset the flag afterwards.
	''' </summary>
	Private Sub chkNegativeAmounts_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkNegativeAmounts.CheckStateChanged
		' Unlike the text handlers below, this one ignores changes while no layout is picked, that
		' is, while the ID is 0.
		If iOCRSettings_ID <> 0 Then bAnythingChanged = True
	End Sub

	''' <summary>
	''' Each TextChanged handler marks an edit whatever the source, including code that fills or
	''' clears the field.
	''' </summary>
	Private Sub txtCDV_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCDV.TextChanged
		bAnythingChanged = True
	End Sub
	Private Sub txtClientLen_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtClientLen.TextChanged
		bAnythingChanged = True
	End Sub
	
	Private Sub txtClientStart_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtClientStart.TextChanged
		bAnythingChanged = True
	End Sub
	
	Private Sub txtCustomerLen_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCustomerLen.TextChanged
		bAnythingChanged = True
	End Sub
	
	Private Sub txtCustomerStart_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCustomerStart.TextChanged
		bAnythingChanged = True
	End Sub
	Private Sub txtMask_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMask.TextChanged
		bAnythingChanged = True
	End Sub
	Private Sub txtInvoiceLen_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtInvoiceLen.TextChanged
		bAnythingChanged = True
	End Sub
	
	Private Sub txtInvoiceStart_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtInvoiceStart.TextChanged
		bAnythingChanged = True
	End Sub
	
	Private Sub txtKIDLen_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtKIDLen.TextChanged
        bAnythingChanged = True
    End Sub

    Private Sub txtName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtName.TextChanged
        bAnythingChanged = True
    End Sub

    ''' <summary>
    ''' Enter moves focus along a fixed chain: name, KID length, client start, client length,
    ''' customer start, customer length, invoice start, invoice length, CDV, then mask. The next
    ''' field's text is selected, so typing replaces it.
    ''' </summary>
    Private Sub txtName_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtName.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Enter Then
            ' Jump to nxt item
            txtKIDLen.SelectionStart = 0
            txtKIDLen.SelectionLength = Len(txtKIDLen.Text)
            txtKIDLen.Focus()
        End If
    End Sub

    Private Sub txtKIDLen_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtKIDLen.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Enter Then
            ' Jump to nxt item
            txtClientStart.SelectionStart = 0
            txtClientStart.SelectionLength = Len(txtClientStart.Text)
            txtClientStart.Focus()
        End If
    End Sub

    Private Sub txtClientStart_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtClientStart.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Enter Then
            ' Jump to nxt item
            txtClientLen.SelectionStart = 0
            txtClientLen.SelectionLength = Len(txtClientLen.Text)
            txtClientLen.Focus()
        End If
    End Sub

    Private Sub txtClientLen_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtClientLen.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Enter Then
            ' Jump to nxt item
            txtCustomerStart.SelectionStart = 0
            txtCustomerStart.SelectionLength = Len(txtCustomerStart.Text)
            txtCustomerStart.Focus()
        End If
    End Sub

    Private Sub txtCustomerStart_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtCustomerStart.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Enter Then
            ' Jump to nxt item
            txtCustomerLen.SelectionStart = 0
            txtCustomerLen.SelectionLength = Len(txtCustomerLen.Text)
            txtCustomerLen.Focus()
        End If
    End Sub

    Private Sub txtCustomerLen_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtCustomerLen.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Enter Then
            ' Jump to nxt item
            txtInvoiceStart.SelectionStart = 0
            txtInvoiceStart.SelectionLength = Len(txtInvoiceStart.Text)
            txtInvoiceStart.Focus()
        End If
    End Sub

    Private Sub txtInvoiceStart_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtInvoiceStart.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Enter Then
            ' Jump to nxt item
            txtInvoiceLen.SelectionStart = 0
            txtInvoiceLen.SelectionLength = Len(txtInvoiceLen.Text)
            txtInvoiceLen.Focus()
        End If
    End Sub

    Private Sub txtInvoiceLen_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtInvoiceLen.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Enter Then
            ' Jump to nxt item
            txtCDV.SelectionStart = 0
            txtCDV.SelectionLength = Len(txtCDV.Text)
            txtCDV.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Last link of the chain: Enter in CDV moves to the mask, which has no KeyUp handler, so the
    ''' chain stops there.
    ''' </summary>
    Private Sub txtcdv_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtCDV.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Enter Then
            ' Jump to nxt item
            txtMask.SelectionStart = 0
            txtMask.SelectionLength = Len(txtMask.Text)
            txtMask.Focus()
        End If
    End Sub

End Class
