Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.IO
Imports System.Xml.XPath
Imports Microsoft.VisualBasic

''' <summary>
''' Holds a company profile, an ERP connection and the shared statement dialog while matching rules
''' are edited. Start lets the user pick a connection, then shows frmSQLStatements modally and hands
''' it this object through SetQuery. The Friend methods read that dialog's controls through the
''' shared field, so they only work while Start's ShowDialog is running.
''' </summary>
<System.Runtime.InteropServices.ProgId("Query_NET.Query")> Public Class Query
	''' <summary>
	''' Assigned anew by ConnectERP on each connection attempt, whether or not the attempt succeeds.
	''' RunTheQuery runs the user's test SQL on it, so it must have connected first.
	''' </summary>
	Private oMyERPDal As valdeNia.DAL = Nothing
	Private oProfile As valdeNia.Profile
	Public bStatus As Boolean 'Used to set if some errors occur

	''' <summary>
	''' FindTestClient takes the current payment from oBabel, using lBatchCounter and
	''' lPaymentCounter as the batch and payment indexes.
	''' </summary>
	Private oBabelFiles As valdeNia.BabelFiles
	Private oBabel As valdeNia.BabelFile
	Private oBatch As valdeNia.Batch
	Private oPayment As valdeNia.Payment
	Private oInvoice As valdeNia.Invoice
	Private oFreetext As valdeNia.Freetext
	Private lPaymentCounter As Integer
	Private lBatchCounter As Integer
	Private lInvoiceCounter As Integer
	Private iMatchWizard As Short
	Private sMatchSQL As String

	Private nTotalMatchAmount As Double
	Private aResultArray(,) As String
	Private sOldAccount As String
	Private sClientNo As String
	Private sOldClientNo As String
	Private bFirstPayment As Boolean
	''' <summary>
	''' Set in ShowDatabaseForm from the selected index of cmbDatabase, where index 0 is the "Choose
	''' a Connection" item whenever the list is filled. Every ERPQuery and ERPQueryLine statement
	''' filters or keys on it as DBProfile_ID, and Start passes it to GetPattern and to the dialog.
	''' </summary>
	Private iDBProfileID As Short
	''' <summary>
	''' Filled by GetERPDBInfo in Start, one entry per stored connection on the first index.
	''' ShowDatabaseForm reads slot 4 as the name listed in cmbDatabase, and in the single-entry
	''' case slots 0, 1, 9 and 10 as connection string, user ID, provider index and database type
	''' index.
	''' </summary>
	Private aQueryArray(,,) As String

	''' <summary>
	''' A non-zero window handle suspends painting of that window, and passing 0 releases it.
	''' AddRestrictedNames brackets its text rewrite with the two calls.
	''' </summary>
	Private Declare Function LockWindowUpdate Lib "user32" (ByVal hwndLock As Integer) As Integer 'To avoid flashes
	''' <summary>
	''' Shared, so every Query instance sees the same dialog. Start creates it before the modal call
	''' and sets it back to Nothing afterwards.
	''' </summary>
	Private Shared frmSQLStatements As frmSQLStatements
	''' <summary>
	''' ShowDatabaseForm declares a local of the same name and ConnectERP takes a parameter of the
	''' same name, so neither of them uses this shared field.
	''' </summary>
	Private Shared frmDatabase As frmDatabase

	''' <summary>
	''' Both branches store Value unchanged, so the type test does not affect the result. This must
	''' be set before Start, because Start and the save methods read oProfile.Company_ID.
	''' </summary>
	WriteOnly Property Profile() As Object
		Set(ByVal Value As Object)
			If IsReference(Value) And Not TypeOf Value Is String Then
				oProfile = Value
			Else
				oProfile = Value
			End If

		End Set
	End Property
	''' <summary>
	''' Called from the constructor. MonoDialogs.Watch runs for every instance, and both branches of
	''' the RunTime test are empty.
	''' </summary>
	Sub Class_Initialize_Renamed()
		MonoDialogs.Watch()

		If vb_Utils.RunTime() Then
		Else
			'Add startup code for compiled dll here
		End If
	End Sub


	''' <summary>
	''' Runs the initialisation routine right after the base constructor, so MonoDialogs.Watch has
	''' run before any other member is used.
	''' </summary>
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()

	End Sub

	''' <summary>
	''' Returns False when the connection dialog is cancelled or no ERP connection is made, and True
	''' after the rule dialog closes. The order of steps matters: ShowDatabaseForm sets iDBProfileID
	''' and oMyERPDal, and GetPattern and the dialog setup both need iDBProfileID.
	''' </summary>
	Public Function Start() As Boolean

		Dim bDebug As Boolean
		Dim sDebugTemp As String = ""
		Dim aPattern(,) As String

		' New code when using Access MDB-file
		aQueryArray = GetERPDBInfo(oProfile.Company_ID, (1))

		Dim sHaveCalledFrom As String = ""
		Dim bDBFromBB As Boolean = False
		Dim bUseBBSettings As Boolean = True
		Dim bIsReadyToRock As Boolean = False
		Dim sSetupCode As String = ""
		Dim bOK As Boolean = False
		Dim bWriteBBFields As Boolean = True
		Dim sBBFieldsToSave As String = CStr(True)
		Dim bWriteBackNon As Boolean = False
		Dim bWriteBackAll As Boolean = False
		Dim bShowSaveMatchedDialog As Boolean = True
		Dim bShowSendMailDialog As Boolean = True
		Dim bDBLogonAfter As Boolean = False
		Dim sStatus As String = ""

		' Stopper av 2 slettes vanligvis av PelnoVik
		RestoreManualSetup(bDebug, sDebugTemp, "", bOK, bUseBBSettings, bIsReadyToRock, sHaveCalledFrom, bDBFromBB, bWriteBBFields, bWriteBackNon, sSetupCode, "", sBBFieldsToSave, bWriteBackAll, bShowSaveMatchedDialog, bShowSendMailDialog, bDBLogonAfter, False, False, sStatus)

        'Check if we have connected to database, if not we call the form to change LogOnInfo
        '06.11.2013 - Changed code because if we change LogOnInfo in Setup we later get Exceptions
        'because the existing dbprofiles arent changed. Also if Setup is started from Pelnovik we must
        'use the LogOnInfo set in as a parameter from Pelnovik.

        If Not ShowDatabaseForm(aQueryArray, True) Then
            Start = False
            Exit Function
        End If

        ' The shared field is assigned before the dialog opens, because the Friend methods reached
        ' through SetQuery(Me) read its controls while ShowDialog runs.
        frmSQLStatements = New frmSQLStatements

        ' GetPattern is keyed on iDBProfileID, so it has to run after ShowDatabaseForm has set
        ' that field.
        aPattern = GetPattern(oProfile.Company_ID, iDBProfileID)
        bOK = frmSQLStatements.SetProfile(oProfile)
        bOK = frmSQLStatements.SetQuery(Me)
        bOK = frmSQLStatements.SetiDBProfileID(iDBProfileID)
        bOK = frmSQLStatements.SetPatternArray(aPattern)
        bOK = frmSQLStatements.SetColumnsToEnterData(sSetupCode)
        ' The dialog opens on match type 1; UpdateQorder maps optAutomatic to MatchType 1.
        frmSQLStatements.optAutomatic.Checked = True
        frmSQLStatements.ShowDialog()

        ' Once the field is cleared, any later call to a method that reads frmSQLStatements fails.
        frmSQLStatements.Dispose()
        frmSQLStatements = Nothing

        Start = True


    End Function
    'CHANGE-SQL-05052010 - New function
    Friend Function UpdateQorder(ByRef bUp As Boolean, ByRef iNewIndex As Short) As String
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim bExportoBabel As Boolean
        Dim iBackcolor As Integer

        ' Throw statements below are caught by this handler, which closes the connection before
        ' showing the error text.
        On Error GoTo saveErr

        oMyDal = New valdeNia.DAL
        ' The ERPQuery tables are written through a new BBDB-type connection, separate from the
        ' ERP connection in oMyERPDal.
        oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
        If Not oMyDal.ConnectToDB() Then
            Throw New Exception(oMyDal.ErrorMessage)
        End If

        Dim sMatchType As String
        ' The checked option button gives MatchType 1 to 4, and 5 when none of the first four is
        ' checked. Only rules of that type are reordered.
        If frmSQLStatements.optAutomatic.Checked Then
            sMatchType = "1"
        Else
            If frmSQLStatements.optManual.Checked Then
                sMatchType = "2"
            Else
                If frmSQLStatements.optAfter.Checked Then
                    sMatchType = "3"
                Else
                    If frmSQLStatements.optValidation.Checked Then
                        sMatchType = "4"
                    Else
                        sMatchType = "5"
                    End If
                End If
            End If
        End If

        ' Step one parks the neighbour at the negative index, so step two cannot match it.
        ' Otherwise two rows would hold the same QOrder value while step two runs.
        sMySQL = "UPDATE ERPQuery SET QOrder = -" & iNewIndex.ToString
        sMySQL = sMySQL & " WHERE Company_ID = " & oProfile.Company_ID.ToString
        sMySQL = sMySQL & " AND DBProfile_ID = " & iDBProfileID.ToString
        sMySQL = sMySQL & " AND MatchType = " & sMatchType

        ' bUp picks the neighbour above (iNewIndex + 1), otherwise the one below (iNewIndex - 1).
        If bUp Then
            sMySQL = sMySQL & " AND QOrder = " & Trim(Str(iNewIndex + 1))
        Else
            sMySQL = sMySQL & " AND QOrder = " & Trim(Str(iNewIndex - 1))
        End If

        oMyDal.SQL = sMySQL

        If oMyDal.ExecuteNonQuery Then

            System.Windows.Forms.Application.DoEvents()

            ' When no row is affected, a message is shown and the next step still runs. Only a
            ' failed execution raises an error.
            If oMyDal.RecordsAffected > 0 Then
                'Update OK
            Else
                MsgBox(LRS(60411), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRS(60406))
            End If
        Else
            Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
        End If

        ' Step two moves the row currently at iNewIndex into the slot the neighbour left free.
        sMySQL = "UPDATE ERPQuery SET Qorder = "
        If bUp Then
            sMySQL = sMySQL & CStr(iNewIndex + 1)
        Else
            sMySQL = sMySQL & CStr(iNewIndex - 1)
        End If

        sMySQL = sMySQL & " WHERE Company_ID = " & oProfile.Company_ID.ToString
        sMySQL = sMySQL & " AND DBProfile_ID = " & Trim(Str(iDBProfileID))
        sMySQL = sMySQL & " AND MatchType = " & sMatchType
        sMySQL = sMySQL & " AND QOrder = " & iNewIndex.ToString
        oMyDal.SQL = sMySQL



        If oMyDal.ExecuteNonQuery Then

            System.Windows.Forms.Application.DoEvents()

            If oMyDal.RecordsAffected > 0 Then
                'Update OK
            Else
                MsgBox(LRS(60411), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRS(60406))
            End If
        Else
            Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
        End If
        ' Step three gives the parked row its final position, iNewIndex.
        sMySQL = "UPDATE ERPQuery SET QOrder = " & (iNewIndex).ToString
        sMySQL = sMySQL & " WHERE Company_ID = " & oProfile.Company_ID.ToString
        sMySQL = sMySQL & " AND DBProfile_ID = " & iDBProfileID.ToString
        sMySQL = sMySQL & " AND MatchType = " & sMatchType
        sMySQL = sMySQL & " AND QOrder = -" & iNewIndex.ToString
        oMyDal.SQL = sMySQL
        If oMyDal.ExecuteNonQuery Then
            System.Windows.Forms.Application.DoEvents()
            If oMyDal.RecordsAffected > 0 Then
                'Update OK
            Else
                MsgBox(LRS(60411), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRS(60406))
            End If
        Else
            Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
        End If

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        UpdateQorder = ""

        Exit Function
' Reached through On Error or any Throw above. The return value is left unset here.
saveErr:
        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If
        MsgBox(LRS(60411) & vbCrLf & Err.Description, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRS(60406))

    End Function

    'CHANGE-SQL-05052010 - the whole function
    Friend Function SaveMatchingRule(ByRef bNewRule As Boolean) As Boolean
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim bExportoBabel As Boolean
        Dim iBackcolor As Integer
        Dim iMaxQorder As Short
        Dim bInsertQuery As Boolean
        Dim bUpdateQuery As Boolean
        Dim i As Long
        Dim iQueryLine As Long = 0
        Dim nLineLength As Long = 0
        Dim sQuery As String = ""
        Dim sQuery1 As String = ""
        Dim sQuery2 As String = ""
        Dim sQuery3 As String = ""
        Dim sQuery4 As String = ""
        Dim sQuery5 As String = ""
        Dim sQuery6 As String = ""
        Dim sQuery7 As String = ""
        Dim sQuery8 As String = ""
        Dim sQuery9 As String = ""
        Dim sQuery10 As String = ""
        Dim sQuery11 As String = ""
        Dim sQuery12 As String = ""
        Dim sQuery13 As String = ""

        On Error GoTo saveErr

        ' 26.02.2019 - test code for encryption
        '----------------------------------------------------------------------
        Dim s As String = ""

        ' The text is cleaned and encoded before any check, so s is ready both for the length
        ' split and for the line inserts below.
        s = frmSQLStatements.txtWriSQL.Text

        'XNET 04.03.2011 - added the replacements
        s = Replace(s, Chr(8), "")
        s = Replace(s, Chr(9), "")
        s = Replace(s, Chr(10), " ") 'Replace linefeed with space
        s = Replace(s, Chr(13), "")

        'XNET - 20.10.2014
        s = Replace(BBEncrypt(s, 3, False), "'", "@?@")


        '----------------------------------------------------------------------

        If Len(s) > 255 Then
            If Len(s) > 510 Then
                If Len(s) > 765 Then
                    If Len(s) > 1020 Then
                        If Len(s) > 1275 Then
                            If Len(s) > 1530 Then
                                If Len(s) > 1785 Then
                                    If Len(s) > 2040 Then
                                        If Len(s) > 2295 Then
                                            If Len(s) > 2550 Then
                                                If Len(s) > 2805 Then
                                                    If Len(s) > 3060 Then
                                                        ' Above 3315 characters this test takes its empty
                                                        ' branch, so every piece keeps its initial empty
                                                        ' value.
                                                        If Len(s) > 3315 Then
                                                        Else
                                                            sQuery1 = Left(s, 255)
                                                            sQuery2 = Mid(s, 256, 255)
                                                            sQuery3 = Mid(s, 511, 255)
                                                            sQuery4 = Mid(s, 766, 255)
                                                            sQuery5 = Mid(s, 1021, 255)
                                                            sQuery6 = Mid(s, 1276, 255)
                                                            sQuery7 = Mid(s, 1531, 255)
                                                            sQuery8 = Mid(s, 1786, 255)
                                                            sQuery9 = Mid(s, 2041, 255)
                                                            sQuery10 = Mid(s, 2296, 255)
                                                            sQuery11 = Mid(s, 2551, 255)
                                                            sQuery12 = Mid(s, 2806, 255)
                                                            sQuery13 = Mid(s, 3061)
                                                        End If
                                                    Else
                                                        sQuery1 = Left(s, 255)
                                                        sQuery2 = Mid(s, 256, 255)
                                                        sQuery3 = Mid(s, 511, 255)
                                                        sQuery4 = Mid(s, 766, 255)
                                                        sQuery5 = Mid(s, 1021, 255)
                                                        sQuery6 = Mid(s, 1276, 255)
                                                        sQuery7 = Mid(s, 1531, 255)
                                                        sQuery8 = Mid(s, 1786, 255)
                                                        sQuery9 = Mid(s, 2041, 255)
                                                        sQuery10 = Mid(s, 2296, 255)
                                                        sQuery11 = Mid(s, 2551, 255)
                                                        sQuery12 = Mid(s, 2806)
                                                        sQuery13 = vbNullString
                                                    End If
                                                Else
                                                    sQuery1 = Left(s, 255)
                                                    sQuery2 = Mid(s, 256, 255)
                                                    sQuery3 = Mid(s, 511, 255)
                                                    sQuery4 = Mid(s, 766, 255)
                                                    sQuery5 = Mid(s, 1021, 255)
                                                    sQuery6 = Mid(s, 1276, 255)
                                                    sQuery7 = Mid(s, 1531, 255)
                                                    sQuery8 = Mid(s, 1786, 255)
                                                    sQuery9 = Mid(s, 2041, 255)
                                                    sQuery10 = Mid(s, 2296, 255)
                                                    sQuery11 = Mid(s, 2551)
                                                    sQuery12 = ""
                                                    sQuery13 = vbNullString
                                                End If
                                            Else
                                                sQuery1 = Left(s, 255)
                                                sQuery2 = Mid(s, 256, 255)
                                                sQuery3 = Mid(s, 511, 255)
                                                sQuery4 = Mid(s, 766, 255)
                                                sQuery5 = Mid(s, 1021, 255)
                                                sQuery6 = Mid(s, 1276, 255)
                                                sQuery7 = Mid(s, 1531, 255)
                                                sQuery8 = Mid(s, 1786, 255)
                                                sQuery9 = Mid(s, 2041, 255)
                                                sQuery10 = Mid(s, 2296)
                                                sQuery11 = ""
                                                sQuery12 = ""
                                                sQuery13 = vbNullString
                                            End If
                                        Else
                                            sQuery1 = Left(s, 255)
                                            sQuery2 = Mid(s, 256, 255)
                                            sQuery3 = Mid(s, 511, 255)
                                            sQuery4 = Mid(s, 766, 255)
                                            sQuery5 = Mid(s, 1021, 255)
                                            sQuery6 = Mid(s, 1276, 255)
                                            sQuery7 = Mid(s, 1531, 255)
                                            sQuery8 = Mid(s, 1786, 255)
                                            sQuery9 = Mid(s, 2041)
                                            sQuery10 = ""
                                            sQuery11 = ""
                                            sQuery12 = ""
                                            sQuery13 = vbNullString
                                        End If
                                    Else
                                        sQuery1 = Left(s, 255)
                                        sQuery2 = Mid(s, 256, 255)
                                        sQuery3 = Mid(s, 511, 255)
                                        sQuery4 = Mid(s, 766, 255)
                                        sQuery5 = Mid(s, 1021, 255)
                                        sQuery6 = Mid(s, 1276, 255)
                                        sQuery7 = Mid(s, 1531, 255)
                                        sQuery8 = Mid(s, 1786)
                                        sQuery9 = ""
                                        sQuery10 = ""
                                        sQuery11 = ""
                                        sQuery12 = ""
                                        sQuery13 = vbNullString
                                    End If
                                Else
                                    sQuery1 = Left(s, 255)
                                    sQuery2 = Mid(s, 256, 255)
                                    sQuery3 = Mid(s, 511, 255)
                                    sQuery4 = Mid(s, 766, 255)
                                    sQuery5 = Mid(s, 1021, 255)
                                    sQuery6 = Mid(s, 1276, 255)
                                    sQuery7 = Mid(s, 1531)
                                    sQuery8 = ""
                                    sQuery9 = ""
                                    sQuery10 = ""
                                    sQuery11 = ""
                                    sQuery12 = ""
                                    sQuery13 = vbNullString
                                End If
                            Else
                                sQuery1 = Left(s, 255)
                                sQuery2 = Mid(s, 256, 255)
                                sQuery3 = Mid(s, 511, 255)
                                sQuery4 = Mid(s, 766, 255)
                                sQuery5 = Mid(s, 1021, 255)
                                sQuery6 = Mid(s, 1276)
                                sQuery7 = ""
                                sQuery8 = ""
                                sQuery9 = ""
                                sQuery10 = ""
                                sQuery11 = ""
                                sQuery12 = ""
                                sQuery13 = vbNullString
                            End If
                        Else
                            sQuery1 = Left(s, 255)
                            sQuery2 = Mid(s, 256, 255)
                            sQuery3 = Mid(s, 511, 255)
                            sQuery4 = Mid(s, 766, 255)
                            sQuery5 = Mid(s, 1021)
                            sQuery6 = ""
                            sQuery7 = ""
                            sQuery8 = ""
                            sQuery9 = ""
                            sQuery10 = ""
                            sQuery11 = ""
                            sQuery12 = ""
                            sQuery13 = vbNullString
                        End If
                    Else
                        sQuery1 = Left(s, 255)
                        sQuery2 = Mid(s, 256, 255)
                        sQuery3 = Mid(s, 511, 255)
                        sQuery4 = Mid(s, 766)
                        sQuery5 = ""
                        sQuery6 = ""
                        sQuery7 = ""
                        sQuery8 = ""
                        sQuery9 = ""
                        sQuery10 = ""
                        sQuery11 = ""
                        sQuery12 = ""
                        sQuery13 = vbNullString
                    End If
                Else
                    sQuery1 = Left(s, 255)
                    sQuery2 = Mid(s, 256, 255)
                    sQuery3 = Mid(s, 511)
                    sQuery4 = ""
                    sQuery5 = ""
                    sQuery6 = ""
                    sQuery7 = ""
                    sQuery8 = ""
                    sQuery9 = ""
                    sQuery10 = ""
                    sQuery11 = ""
                    sQuery12 = ""
                    sQuery13 = vbNullString
                End If
            Else
                sQuery1 = Left(s, 255)
                sQuery2 = Mid(s, 256)
                sQuery3 = ""
                sQuery4 = ""
                sQuery5 = ""
                sQuery6 = ""
                sQuery7 = ""
                sQuery8 = ""
                sQuery9 = ""
                sQuery10 = ""
                sQuery11 = ""
                sQuery12 = ""
                sQuery13 = vbNullString
            End If
        Else
            ' Up to 255 characters, the whole text goes into sQuery1 and the other pieces are
            ' blank.
            sQuery1 = s
            sQuery2 = ""
            sQuery3 = ""
            sQuery4 = ""
            sQuery5 = ""
            sQuery6 = ""
            sQuery7 = ""
            sQuery8 = ""
            sQuery9 = ""
            sQuery10 = ""
            sQuery11 = ""
            sQuery12 = ""
            sQuery13 = vbNullString
        End If

        ' A rule name is required. Focus returns to the name box, and nothing has been written to
        ' the database at this point.
        If Len(frmSQLStatements.txtRuleName.Text) = 0 Then
            MsgBox(LRS(60407), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, LRS(60406))
            frmSQLStatements.txtRuleName.Focus()
            SaveMatchingRule = False
            Exit Function
        End If

        ' An empty rule type is filled in, not refused, for some match types: "2" for match type
        ' 2, and "0" for match types 4 and 5. Any other match type is refused.
        If Len(frmSQLStatements.txtRuleType.Text) = 0 Then

            If frmSQLStatements.GetMatchType = 2 Then
                frmSQLStatements.txtRuleType.Text = "2"

            Else
                If frmSQLStatements.GetMatchType = 4 Or frmSQLStatements.GetMatchType = 5 Then
                    'OK
                    frmSQLStatements.txtRuleType.Text = "0"
                Else
                    MsgBox(LRS(60408), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, LRS(60406))
                    frmSQLStatements.txtRuleType.Focus()
                    SaveMatchingRule = False
                    Exit Function
                End If
            End If
        End If
        ' Qorder is later put into the SQL unquoted, so an empty rule order is refused here.
        If EmptyString(frmSQLStatements.txtRuleOrder.Text) Then
            MsgBox(LRS(60628), MsgBoxStyle.OkOnly +
                                MsgBoxStyle.Exclamation, LRS(60406))
            frmSQLStatements.txtRuleName.Focus()
            SaveMatchingRule = False
            Exit Function
        End If

        ' For rule types 1 and 101 under match type 1, a pattern must be chosen. Index 0 counts as
        ' no choice, just as -1 does.
        If frmSQLStatements.txtRuleType.Text = "1" Or frmSQLStatements.txtRuleType.Text = "101" Then
            If frmSQLStatements.GetMatchType = 1 Then
                If frmSQLStatements.cmbPatterns.SelectedIndex < 1 Then
                    MsgBox(LRS(60409), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, LRS(60406))
                    SaveMatchingRule = False
                    Exit Function
                End If
            End If
        End If
        ' Rule type 2 under match type 1 also needs a summarize value, because that value is
        ' stored as DescGroup.
        If frmSQLStatements.txtRuleType.Text = "2" Then
            'Summarialize field must be set
            If frmSQLStatements.GetMatchType = 1 Then
                If frmSQLStatements.txtSummarize.Text = "" Then
                    MsgBox(LRS(60621), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, LRS(60406))
                    SaveMatchingRule = False
                    Exit Function
                End If
            End If
        End If


        ' For match type 4 the pattern must be neither index 0 nor the item whose text equals
        ' LRS(60467).
        If frmSQLStatements.GetMatchType = 4 Then
            If frmSQLStatements.cmbPatterns.SelectedIndex < 1 Or frmSQLStatements.cmbPatterns.Text = LRS(60467) Then
                MsgBox(LRS(60466), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, LRS(60406))
                SaveMatchingRule = False
                Exit Function
            End If
        End If

        ' Rule type 3 requires SpecialMatch text.
        If frmSQLStatements.txtRuleType.Text = "3" Then
            If Len(frmSQLStatements.txtRuleSpecial.Text) = 0 Then
                MsgBox(LRS(60410), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, LRS(60406))
                SaveMatchingRule = False
                Exit Function
            End If
        End If

        oMyDal = New valdeNia.DAL
        oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
        If Not oMyDal.ConnectToDB() Then
            Throw New Exception(oMyDal.ErrorMessage)
        End If

        ' A new rule's ERPQuery_ID is the largest existing ID for this company and profile plus
        ' one, so a MaxID of 7 gives 8. Despite its name, iMaxQorder holds this ID; QOrder itself
        ' comes from txtRuleOrder.
        If bNewRule Then
            'First we must find the maximum Qorder
            sMySQL = "SELECT MAX(ERPQuery_ID) AS MaxID FROM ERPQuery WHERE Company_ID = " & oProfile.Company_ID.ToString
            sMySQL = sMySQL & " AND DBProfile_ID = " & iDBProfileID.ToString
            oMyDal.SQL = sMySQL
            If oMyDal.Reader_Execute() Then
                Do While oMyDal.Reader_ReadRecord
                    iMaxQorder = CShort(Val(oMyDal.Reader_GetString("MaxID"))) + 1
                Loop
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

            'Then we must insert into ERPQuery
            bInsertQuery = False
            ' The values below must follow this column order. The SQL text is not stored in Query1
            ' to Query3, which get empty strings; it goes to ERPQueryLine further down.
            sMySQL = "INSERT INTO ERPQuery(Company_ID, DBProfile_ID, ERPQuery_ID, Name, "
            sMySQL = sMySQL & "MatchType, DescGroup, Qorder, Type, SpecialMatch, UseAdjustment, ProposeMatch, UseAdjustmentFinal, CustomerNoSearch, IncludeOCR, Query1, Query2, Query3) "
            sMySQL = sMySQL & "VALUES(" & oProfile.Company_ID.ToString & ", " & iDBProfileID.ToString
            sMySQL = sMySQL & ", " & iMaxQorder.ToString & ", '" & Replace(frmSQLStatements.txtRuleName.Text, "'", "''")
            sMySQL = sMySQL & "', " & frmSQLStatements.GetMatchType.ToString

            ' DescGroup is the pattern index for match type 4. For rule type 2 it is the summarize
            ' value, or 0 when that is blank, and the pattern index in every other case.
            If frmSQLStatements.GetMatchType = 4 Then
                'Validation do not use descgroup for patterns
                sMySQL = sMySQL & ", " & Trim(Str(frmSQLStatements.GetPatternIndex))
            Else

                'Use DescGroup for Summarize
                If Trim(frmSQLStatements.txtRuleType.Text) = "2" Then
                    If EmptyString(frmSQLStatements.txtSummarize.Text) Then
                        sMySQL = sMySQL & ", 0"
                    Else
                        sMySQL = sMySQL & ", " & Trim(frmSQLStatements.txtSummarize.Text)
                    End If
                Else
                    '15.10.2012 - Use DescGroup for Patterns
                    sMySQL = sMySQL & ", " & Trim(Str(frmSQLStatements.GetPatternIndex))
                End If
            End If
            ' Rule order and rule type are inserted unquoted, as numbers.
            sMySQL = sMySQL & ", " & frmSQLStatements.txtRuleOrder.Text
            sMySQL = sMySQL & ", " & frmSQLStatements.txtRuleType.Text
            sMySQL = sMySQL & ", '" & Replace(frmSQLStatements.txtRuleSpecial.Text, "'", "''") & "', "

            ' Check boxes are stored as -1 for checked and 0 otherwise, in the same order as
            ' UseAdjustment, ProposeMatch, UseAdjustmentFinal, CustomerNoSearch and IncludeOCR in
            ' the column list.
            If frmSQLStatements.chkUseAdjustments.CheckState = CheckState.Checked Then
                sMySQL = sMySQL & Trim(Str(-1)) & ", "
            Else
                sMySQL = sMySQL & Trim(Str(0)) & ", "
            End If

            If frmSQLStatements.chkProposeMatch.CheckState = CheckState.Checked Then
                sMySQL = sMySQL & Trim(Str(-1)) & ", "
            Else
                sMySQL = sMySQL & Trim(Str(0)) & ", "
            End If

            If frmSQLStatements.chkUseAdjustmentsFinal.CheckState = CheckState.Checked Then
                sMySQL = sMySQL & Trim(Str(-1)) & ", "
            Else
                sMySQL = sMySQL & Trim(Str(0)) & ", "
            End If

            If frmSQLStatements.chkCustomerNo.CheckState = CheckState.Checked Then
                sMySQL = sMySQL & Trim(Str(-1)) & ", "
            Else
                sMySQL = sMySQL & Trim(Str(0)) & ", "
            End If

            If frmSQLStatements.chkIncludeOCR.CheckState = CheckState.Checked Then
                sMySQL = sMySQL & Trim(Str(-1))
            Else
                sMySQL = sMySQL & Trim(Str(0))
            End If

            sMySQL = sMySQL & ", '', '', '')"
        Else
            'Update rule
            bUpdateQuery = False
            ' The update finds the row by ERPQuery_ID from txtRuleERPIndex, within this company
            ' and DBProfile_ID.
            sMySQL = "UPDATE ERPQuery SET Name = '" & Replace(frmSQLStatements.txtRuleName.Text, "'", "''")
            sMySQL = sMySQL & "', MatchType = " & frmSQLStatements.GetMatchType.ToString

            ' For match types 1 and 101, DescGroup is the summarize text when the rule type is 2
            ' and the pattern index otherwise. Match type 4 uses the pattern index, and any other
            ' match type gets 0.
            If frmSQLStatements.GetMatchType = 1 Or frmSQLStatements.GetMatchType = 101 Then
                '15.10.2012 - Use descgroup for patterns and summarize
                If Trim(frmSQLStatements.txtRuleType.Text) = "2" Then
                    sMySQL = sMySQL & ", DescGroup = " & Trim(frmSQLStatements.txtSummarize.Text)
                Else
                    sMySQL = sMySQL & ", DescGroup = " & Trim(Str(frmSQLStatements.GetPatternIndex))
                End If
            Else
                If frmSQLStatements.GetMatchType = 4 Then
                    'Validation do not use descgroup for patterns
                    sMySQL = sMySQL & ", DescGroup = " & frmSQLStatements.GetPatternIndex.ToString
                Else
                    sMySQL = sMySQL & ", DescGroup = 0 "
                End If
            End If
            sMySQL = sMySQL & ", Qorder = " & frmSQLStatements.txtRuleOrder.Text
            sMySQL = sMySQL & ", Type = " & frmSQLStatements.txtRuleType.Text
            ' The closing quote of the SpecialMatch literal is added at the start of the
            ' UseAdjustment part below.
            sMySQL = sMySQL & ", SpecialMatch = '" & Replace(frmSQLStatements.txtRuleSpecial.Text, "'", "''")

            If frmSQLStatements.chkUseAdjustments.CheckState = CheckState.Checked Then
                sMySQL = sMySQL & "', UseAdjustment = " & Trim(Str(-1))
            Else
                sMySQL = sMySQL & "', UseAdjustment = " & Trim(Str(0))
            End If

            If frmSQLStatements.chkUseAdjustmentsFinal.CheckState = CheckState.Checked Then
                sMySQL = sMySQL & ", UseAdjustmentFinal = " & Trim(Str(-1))
            Else
                sMySQL = sMySQL & ", UseAdjustmentFinal = " & Trim(Str(0))
            End If

            If frmSQLStatements.chkCustomerNo.CheckState = CheckState.Checked Then
                sMySQL = sMySQL & ", CustomerNoSearch = " & Trim(Str(-1))
            Else
                sMySQL = sMySQL & ", CustomerNoSearch = " & Trim(Str(0))
            End If

            If frmSQLStatements.chkProposeMatch.CheckState = CheckState.Checked Then
                sMySQL = sMySQL & ", ProposeMatch = " & Trim(Str(-1))
            Else
                sMySQL = sMySQL & ", ProposeMatch = " & Trim(Str(0))
            End If

            If frmSQLStatements.chkIncludeOCR.CheckState = CheckState.Checked Then
                sMySQL = sMySQL & ", IncludeOCR = " & Trim(Str(-1))
            Else
                sMySQL = sMySQL & ", IncludeOCR = " & Trim(Str(0))
            End If

            sMySQL = sMySQL & " WHERE Company_ID = " & Trim(Str(oProfile.Company_ID))
            sMySQL = sMySQL & " AND DBProfile_ID = " & Trim(Str(iDBProfileID))
            sMySQL = sMySQL & " AND ERPQuery_ID = " & frmSQLStatements.txtRuleERPIndex.Text
        End If

        oMyDal.SQL = sMySQL

        ' The ERPQuery insert or update runs before the lines are written. When no row is
        ' affected, only a message is shown and the method goes on.
        If oMyDal.ExecuteNonQuery Then

            System.Windows.Forms.Application.DoEvents()

            If oMyDal.RecordsAffected > 0 Then
                'Update OK
            Else
                MsgBox(LRS(60411), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRS(60406))
            End If
        Else
            Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
        End If

        bInsertQuery = True
        ' On an update, every existing line of the rule is deleted first, and the new lines then
        ' reuse its ERPQuery_ID. A rule with no lines affects zero rows here, which gives a
        ' message but does not stop the method.
        If Not bNewRule Then
            sMySQL = "DELETE FROM ERPQueryLine"
            sMySQL = sMySQL & " WHERE Company_ID = " & oProfile.Company_ID.ToString
            sMySQL = sMySQL & " AND DBProfile_ID = " & iDBProfileID.ToString
            sMySQL = sMySQL & " AND ERPQuery_ID = " & frmSQLStatements.txtRuleERPIndex.Text

            oMyDal.SQL = sMySQL

            If oMyDal.ExecuteNonQuery Then

                System.Windows.Forms.Application.DoEvents()

                If oMyDal.RecordsAffected > 0 Then
                    'Update OK
                Else
                    MsgBox(LRS(60411), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRS(60406))
                End If
            Else
                Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
            End If

            iMaxQorder = CShort(frmSQLStatements.txtRuleERPIndex.Text)

        End If

        'Then we must insert into ERPQueryLine
        sMySQL = "INSERT INTO ERPQueryLine (Company_ID, DBProfile_ID, ERPQuery_ID, ERPQueryLine_ID, QueryLine) VALUES("
        iQueryLine = 0
        If Not (s Is Nothing) Then
            Do While s.Length > 0
                iQueryLine = iQueryLine + 1
                nLineLength = s.Length
                If nLineLength > 255 Then
                    nLineLength = 255
                Else
                    nLineLength = nLineLength
                End If
                ' Each chunk sits inside single quotes. This works because the apostrophes were
                ' already replaced in s.
                oMyDal.SQL = sMySQL & oProfile.Company_ID.ToString & ", " & iDBProfileID.ToString & ", " & iMaxQorder.ToString & ", " & iQueryLine.ToString & ", '" & s.Substring(0, nLineLength) & "')"
                If oMyDal.ExecuteNonQuery Then

                    System.Windows.Forms.Application.DoEvents()

                    If oMyDal.RecordsAffected > 0 Then
                        'Update OK
                    Else
                        MsgBox(LRS(60411), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRS(60406))
                    End If
                Else
                    Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
                End If

                ' When the whole remainder fitted, the loop ends. Otherwise the written chunk is
                ' cut off the front.
                If nLineLength = s.Length Then
                    s = String.Empty
                Else
                    s = s.Substring(nLineLength)
                End If

            Loop
        End If

        ' Success means the ERPQuery statement and every line insert ran without failing, even
        ' where a warning about zero affected rows was shown.
        SaveMatchingRule = True

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        Exit Function
' Closes the BBDB connection and reports the error. Statements that already ran are not rolled
' back here.
saveErr:
        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If
        MsgBox(LRS(60411) & vbCrLf & Err.Description, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRS(60406))
        SaveMatchingRule = False

    End Function

	''' <summary>
	''' Builds the connection dialog in one of three layouts and then asks ConnectERP to connect.
	''' With no stored connection, the picker is hidden and the fields are entered by hand. With two
	''' or more, only the picker is offered. With exactly one, the fields are pre-filled and that
	''' entry is selected. Returns False on cancel and otherwise ConnectERP's result. The locals
	''' bStatus and frmDatabase hide the class members of the same names.
	''' </summary>
	Friend Function ShowDatabaseForm(ByRef aLogOnInfo As String(,,), ByRef bLogOn As Boolean) As Boolean
		Dim bStatus As Boolean
		Dim iTestCounter As Integer
		Dim iCounter As Integer
		Dim iLoopCounter As Integer
		Dim frmDatabase As frmDatabase


		frmDatabase = New frmDatabase
		If bLogOn Then
			iLoopCounter = 3
		Else
			iLoopCounter = 1
		End If

		frmDatabase.Text = LRS(60162)
		frmDatabase.cmdCancel.Text = LRS(55002)
		frmDatabase.cmdTest.Text = LRS(55010)
		frmDatabase.cmdUse.Text = LRS(55025)
		frmDatabase.lblConnectionString.Text = LRS(60159)
		frmDatabase.lblUserID.Text = LRS(60160)
		frmDatabase.lblPassword.Text = LRS(60161)

		frmDatabase.SetCompanyID(oProfile.Company_ID)
		' ConnectERP stores SelectedIndex as the provider value, and the one-entry layout selects
		' by a stored index. Changing the order of these items changes what each stored index
		' means.
		frmDatabase.cmbProvider.Items.Insert(0, ("OleDb"))
		frmDatabase.cmbProvider.Items.Insert(1, ("Odbc"))
		frmDatabase.cmbProvider.Items.Insert(2, ("OracleClient"))
		frmDatabase.cmbProvider.Items.Insert(3, ("SqlClient"))
		frmDatabase.cmbProvider.Items.Insert(4, ("SqlServerCe.3.5"))
		frmDatabase.cmbProvider.Items.Insert(5, ("WCF Service"))

		' The stored slot 10 selects by position in this list, so the order of the items must stay
		' fixed.
		frmDatabase.cmbDatabaseType.Items.Insert(0, LRS(60548))
		frmDatabase.cmbDatabaseType.Items.Insert(1, ("Microsoft Access"))
		frmDatabase.cmbDatabaseType.Items.Insert(2, ("Oracle"))
		frmDatabase.cmbDatabaseType.Items.Insert(3, ("Paradox"))
		frmDatabase.cmbDatabaseType.Items.Insert(4, ("Pervasive"))
		frmDatabase.cmbDatabaseType.Items.Insert(5, ("Progress"))
		frmDatabase.cmbDatabaseType.Items.Insert(6, ("SQL Server"))

		If Array_IsEmpty(aLogOnInfo) Then
			bStatus = frmDatabase.SetDBProfileArray(aLogOnInfo)
			ShowDatabaseForm = False
			frmDatabase.cmbDatabase.Visible = False

			frmDatabase.ShowDialog()
		Else
			' An upper bound above 0 means at least two connections. With an upper bound of 2, the
			' list holds the placeholder at 0 and three connections at 1 to 3, so choosing the
			' second connection gives SelectedIndex 2.
			If UBound(aLogOnInfo) > 0 Then
				bStatus = frmDatabase.SetDBProfileArray(aLogOnInfo)
				With frmDatabase
					.lblProvider.Visible = False
					.cmbProvider.Visible = False
					.lblConnectionString.Visible = False
					.lblUserID.Visible = False
					.lblPassword.Visible = False
					.txtPassword.Visible = False
					.txtConnectionString.Visible = False
					.txtUserID.Visible = False
					.cmdOK.Enabled = False
					.cmdTest.Visible = False
					.cmdUse.Enabled = False
					.lblTestConnection.Visible = False

					.SetCompanyID(oProfile.Company_ID)
					.cmbDatabase.Items.Insert(0, "Choose a Connection")
					For iCounter = 0 To UBound(aLogOnInfo)
						.cmbDatabase.Items.Insert(iCounter + 1, aLogOnInfo(iCounter, 4, 0))
					Next
					.cmbDatabase.SelectedIndex = 0

				End With

				frmDatabase.ShowDialog()
			Else
				' With exactly one connection, its values are copied into the visible fields and
				' list item 1 is selected. Unless the user changes the choice, iDBProfileID
				' therefore becomes 1.
				bStatus = frmDatabase.SetDBProfileArray(aLogOnInfo)
				ShowDatabaseForm = False
				With frmDatabase
					.txtPassword.SelectionStart = 0
					.txtPassword.SelectionLength = Len(frmDatabase.txtPassword.Text)

					.txtConnectionString.Text = aLogOnInfo(0, 0, 0)
					.txtUserID.Text = aLogOnInfo(0, 1, 0)
					' A string element is assigned to an integer property here. This relies on the
					' implicit conversion that Option Strict Off allows.
					.cmbProvider.SelectedIndex = aLogOnInfo(0, 9, 0)
					.cmbDatabaseType.SelectedIndex = aLogOnInfo(0, 10, 0)
					.cmbDatabase.Items.Insert(0, "Choose a Connection")
					.cmbDatabase.Items.Insert(1, (aLogOnInfo(0, 4, 0)))
					.cmbDatabase.SelectedIndex = 1
				End With

				frmDatabase.ShowDialog()

			End If

		End If


		' A PressedButton value of -1 is treated as cancel. Any other value goes on to ConnectERP,
		' which proceeds only on 1.
		If frmDatabase.PressedButton = -1 Then
			ShowDatabaseForm = False
		Else
			' Because the placeholder sits at index 0, the first listed connection gives a profile
			' ID of 1.
			iDBProfileID = frmDatabase.cmbDatabase.SelectedIndex
			ShowDatabaseForm = ConnectERP(True, frmDatabase)

		End If

		frmDatabase.Close()
		frmDatabase = Nothing

	End Function
	''' <summary>
	''' Tries to open oMyERPDal from the dialog's fields. When bLogOn is set it makes up to three
	''' attempts, showing the dialog again before the second and third. A button other than 1 stops
	''' at once. Returns whether a connection was made, and closes and disposes the dialog it was
	''' given.
	''' </summary>
	Friend Function ConnectERP(ByRef bLogOn As Boolean, ByVal frmDatabase As frmDatabase) As Boolean
        Dim bMyConnected As Boolean
        Dim i As Integer
		Dim iLoopCounter As Integer

		If bLogOn Then
			iLoopCounter = 3
		Else
			iLoopCounter = 1
		End If

		For i = 1 To iLoopCounter
			bMyConnected = False
			If i > 1 Then
				'OK, not the first time, then do another showdialog
				frmDatabase.ShowDialog()
			End If
			If frmDatabase.PressedButton = 1 Then

				ConnectERP = False
				' Once this statement has run, it stays in effect for the rest of the method, so a
				' runtime error skips only the statement that raised it.
				On Error Resume Next

				oMyERPDal = New valdeNia.DAL
				oMyERPDal.Connectionstring = frmDatabase.txtConnectionString.Text '-XPRESS
				oMyERPDal.Provider = frmDatabase.cmbProvider.SelectedIndex
				oMyERPDal.UserID = frmDatabase.txtUserID.Text

				' When the user ID box is empty, the ID is taken from the connection string. For
				' "DSN=x;UID=abc;PWD=y", the text after "UID=" is "abc;PWD=y", and cutting it at
				' the first semicolon gives "abc". The search is case-sensitive, so "uid=" is not
				' found. If no semicolon follows, Left raises an error that is skipped, and
				' sUserID keeps the whole remainder.
				If EmptyString(frmDatabase.txtUserID.Text) Then
					If InStr(frmDatabase.txtConnectionString.Text, "UID=") > 0 Then
						Dim sUserID As String = ""
						sUserID = Mid$(frmDatabase.txtConnectionString.Text, InStr(frmDatabase.txtConnectionString.Text, "UID=") + 4)
						sUserID = Left(sUserID, InStr(sUserID, ";") - 1)
						oMyERPDal.UserID = sUserID
					End If

				End If
				oMyERPDal.Password = frmDatabase.txtPassword.Text
				oMyERPDal.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB

				' A failed connection shows the reason and moves to the next attempt, which shows
				' the dialog again.
				If Not oMyERPDal.ConnectToDB() Then
					MsgBox("Can't connect to the database. Reason: " & vbCrLf & oMyERPDal.ErrorMessage & vbCrLf & vbCrLf & "Please try again.",MsgBoxStyle.Exclamation)
				Else
					bMyConnected = True
					Exit For
				End If
			Else
				ConnectERP = False
				Exit For
			End If
		Next

		' i is 4 only when all three attempts ran without Exit For. With bLogOn False, the loop
		' ends with i at 2, so this message does not appear.
		If bMyConnected = False Then
			If i = 4 Then
				MsgBox("Too many attempts to log on database." & vbCrLf & vbCrLf & "Choice abandoned.",MsgBoxStyle.Exclamation)
				ConnectERP = False
			End If
		End If
		frmDatabase.Close()
		frmDatabase.Dispose()
		Return bMyConnected
	End Function
	''' <summary>
	''' Builds a test version of the edited SQL by replacing each placeholder with the test value
	''' from its parameter box, ignoring case, and writes the result to txtIntSQL for RunTheQuery to
	''' run. The function never sets its return value.
	''' </summary>
	Friend Function UpdateSQLInterpreted() As Boolean
		'Insert Amount?
		With frmSQLStatements
			Dim s As String
			s = .txtWriSQL.Text
			s = Replace(s, "BB_Amount", .txtParaAmount.Text, 1, , vbTextCompare)
			s = Replace(s, "BB_InvoiceIdentifier", .txtParaInvoice.Text, , , vbTextCompare)
			s = Replace(s, "BB_CustomerNo", .txtParaCustomer.Text, 1, , vbTextCompare)

			'New adjustment code 10.09.2010
			s = Replace(s, "BB_Name", .txtParaName.Text, 1, , vbTextCompare)

			s = Replace(s, "BB_AccountNo", .txtParaAccount.Text, 1, , vbTextCompare)
			s = Replace(s, "BB_ClientNo", .txtParaClient.Text, 1, , vbTextCompare)

			s = Replace(s, "BB_Currency", .txtParaCurrency.Text, 1, , vbTextCompare)
			s = Replace(s, "BB_MyText", .txtParaMyText.Text, 1, , vbTextCompare)

			' A custom placeholder label is used only when it is longer than three characters. A
			' shorter label such as "ab" is skipped, so a very short label cannot replace common
			' text.
			If Len(.txtParaDivLabel.Text) > 3 Then
				s = Replace(s, Trim(.txtParaDivLabel.Text), .txtParaDiv.Text, 1, , vbTextCompare)
			End If
			.txtIntSQL.Text = s

		End With
	End Function
	''' <summary>
	''' Resets the box's formatting and upper-cases the SQL keywords in the Searches list. It also
	''' resets each placeholder to its listed casing and then colours matches: keywords in bold
	''' green, placeholders in green. For example, "select * from t where bb_amount = 1" becomes
	''' "SELECT * FROM t WHERE BB_Amount = 1".
	''' </summary>
	Public Sub RTB_Color(ByVal rtb As RichTextBox, ByVal bDoUppercase As Boolean)
		Dim i As Integer

		Dim index As Integer
		Dim start_index As Integer
		Dim sSearch As String
		Dim oColor As System.Drawing.Color
		Dim Colors As New List(Of String)
		Dim Searches As New List(Of String)
		Dim FontBold As New Font(rtb.Font, FontStyle.Bold)
		Dim FontNonBold As New Font(rtb.Font, FontStyle.Regular)
		Dim lx As Integer

		'Need a way to delimit word searching by char one side/both sides e.g. join(x, ) , join(,y) join(,)
		'It is better to paste the relevant words into the array than have added logic to deal with different boundaries on a case by case basis.

		Searches.Add("SELECT ")
		Searches.Add(" WHERE ")
		Searches.Add(" GROUP BY")
		Searches.Add(" FROM ")
		Searches.Add("APPEND ")
		Searches.Add("UPDATE ")
		Searches.Add("DELETE ")
		Searches.Add("ORDER BY")
		Searches.Add(" UNION ")
		Searches.Add(" JOIN ")
		Searches.Add("INSERT INTO")
		Searches.Add("(")
		Searches.Add(")")
		Searches.Add(" AS ")
		Searches.Add(" CASE  ")
		Searches.Add(" WITH ")
		Searches.Add(" END ")
		Searches.Add(" WHEN ")
		Searches.Add(" ELSE ")
		Searches.Add(" THEN ")
		Searches.Add(" INNER ")
		Searches.Add(" OUTER ")

		Dim colBBFields As New List(Of String)
		colBBFields.Add("BB_MyText")
		colBBFields.Add("BB_Amount")
		colBBFields.Add("BB_CustomerNo")
		colBBFields.Add("BB_ClientNo")
		colBBFields.Add("BB_AccountNo")
		colBBFields.Add("BB_MyAccountNo")
		colBBFields.Add("BB_Currency")
		colBBFields.Add("BB_Name")
		colBBFields.Add("BB_ValueDate")
		colBBFields.Add("BB_InvoiceIdentifier")
		colBBFields.Add("BBRET_ClientNo")
		colBBFields.Add("BBRET_MyField")
		colBBFields.Add("BBRET_MyField2")
		colBBFields.Add("BBRET_MyField3")
		colBBFields.Add("BBRET_FreeText")
		colBBFields.Add("BBRET_MatchID")
		colBBFields.Add("BBRET_AKontoID")
		colBBFields.Add("BBRET_GLID")
		colBBFields.Add("BBRET_InvoiceNo")
		colBBFields.Add("BBRET_Amount")
		colBBFields.Add("BBRET_Currency")
		colBBFields.Add("BBRET_CustomerNo")
		colBBFields.Add("BBRET_Name")
		colBBFields.Add("BBRET_Dim1")
		colBBFields.Add("BBRET_Dim2")
		colBBFields.Add("BBRET_Dim3")
		colBBFields.Add("BBRET_Dim4")
		colBBFields.Add("BBRET_Dim5")
		colBBFields.Add("BBRET_Dim6")
		colBBFields.Add("BBRET_Dim7")
		colBBFields.Add("BBRET_Dim8")
		colBBFields.Add("BBRET_Dim9")
		colBBFields.Add("BBRET_Dim10")
		colBBFields.Add("BBRET_Red")
		colBBFields.Add("BBRET_Green")
		colBBFields.Add("BBRET_Blue")
		colBBFields.Add("BBRET_Yellow")

		' rgSQL puts both lists into one array; the colouring loops below walk Searches and
		' colBBFields directly.
		Dim rgSQL As List(Of String)() = New List(Of String)() {Searches, colBBFields}


		'Clear all colors in the RichTextBox
		rtb.SelectionStart = 0
		rtb.SelectionLength = rtb.TextLength
		rtb.SelectionColor = rtb.ForeColor
		rtb.SelectionBackColor = rtb.BackColor
		rtb.SelectionFont = FontNonBold
		' An empty box has nothing to colour: Replace gives Nothing for "", and setting Text to Nothing
		' raises TextChanged again under Mono, which colours the box again without end.
		If rtb.TextLength = 0 Then Exit Sub
		' Make SQL uppercase
		For Each sUpper As String In Searches
			' The case-insensitive Replace finds " where " in any casing and writes back the
			' upper-case form. Because most entries carry their spaces, words that merely contain
			' a keyword are left alone.
			rtb.Text = Replace(rtb.Text, sUpper, sUpper.ToUpper, 1, , vbTextCompare)
		Next

		'Exception capitals
		'bbProfile
		For Each sBB As String In colBBFields
			' Replacing each placeholder with itself, ignoring case, gives it the casing in the
			' list, so "bb_amount" becomes "BB_Amount".
			rtb.Text = Replace(rtb.Text, sBB, sBB, 1, , vbTextCompare)
		Next

		'Calculate The search colour

		For Each sUpper As String In Searches
			sSearch = sUpper
			oColor = Color.Green
			lx = sSearch.Length - 1

			' The search pass runs Length - 1 times per entry, so "SELECT " runs six times and a
			' one-character entry such as "(" runs none. index starts at 0 and is reset to 0 after
			' each pass, so the Do loop is entered every time.
			For i = 1 To lx
				' Find instances of the word in the second String.
				Do While index <> -1
					' Find is case-insensitive here because MatchCase is not given. It also
					' selects the match, so the colour and font set next apply to that match.
					' start_index then moves one character past the match's start.
					index = rtb.Find(sSearch.ToUpper(), start_index, RichTextBoxFinds.None)

					If index <> -1 Then
						' We found the word. Highlight it.
						rtb.SelectionColor = oColor
						rtb.SelectionFont = FontBold

						' Move past the word.
						start_index = index + 1
					End If
				Loop
				index = 0
				start_index = 0
			Next i
		Next
		'Calculate The search colour

		For Each sUpper As String In colBBFields
			sSearch = sUpper
			oColor = Color.Green
			lx = sSearch.Length - 1

			For i = 1 To lx
				' Find instances of the word in the second String.
				Do While index <> -1
					' The upper-case search still matches mixed-case placeholders such as
					' BB_Amount, because Find ignores case. Placeholders get colour only, without
					' bold.
					index = rtb.Find(sSearch.ToUpper(), start_index, RichTextBoxFinds.None)
                    If index <> -1 Then
                        ' We found the word. Highlight it.
                        rtb.SelectionColor = oColor

                        ' Move past the word.
                        start_index = index + 1
                    End If
                Loop
                index = 0
                start_index = 0
            Next i
        Next

    End Sub
    ''' <summary>
    ''' Inserts sText at the caret and adds a space on either side where the neighbouring character
    ''' is not one. For "SELECT x" with the caret at 6, the character before is "T", so sText
    ''' becomes " BB_Amount", the text becomes "SELECT BB_Amount x", and the caret moves to 16.
    ''' Because sText is ByRef, the caller sees the padded text.
    ''' </summary>
    Friend Function AddRestrictedNames(ByRef rtxtcontrol As System.Windows.Forms.RichTextBox, ByRef sText As String) As Boolean
        Dim iSelectionPos As Short

        LockWindowUpdate(rtxtcontrol.Handle.ToInt32)

        With rtxtcontrol
            ' The caret position is held in a Short, so it covers positions up to 32767.
            iSelectionPos = .SelectionStart
            If iSelectionPos > 0 Then
                ' SelectionStart counts from 0 while Mid counts from 1, so Mid at iSelectionPos
                ' reads the character just before the caret, and Mid at iSelectionPos + 1 reads
                ' the one just after it.
                If Mid(.Text, iSelectionPos, 1) <> " " Then
                    sText = " " & sText
                End If
            End If
            If Len(.Text) > iSelectionPos Then
                If Mid(.Text, iSelectionPos + 1, 1) <> " " Then
                    sText = sText & " "
                End If
            End If

            .Text = Left(.Text, iSelectionPos) & sText & Mid(.Text, iSelectionPos + 1)
            .SelectionStart = iSelectionPos + Len(sText)
        End With
        LockWindowUpdate(0)

        Return True

    End Function

	''' <summary>
	''' Runs the interpreted test SQL on the ERP connection and shows the outcome in the dialog's
	''' grid. Text starting with UPDATE or INSERT, in any case, is executed and its affected-row
	''' count is shown in a one-cell grid. Everything else, DELETE included, is read as a result
	''' set.
	''' </summary>
	Friend Function RunTheQuery() As Boolean
		Dim bQueryResultValue As Boolean
		Dim bQueryExecute As Boolean
		Dim i As Integer
		Dim iNoOfRecords As Integer
		Dim iRecNo As Integer
		Dim iNoOfFields As Integer
		Dim iFieldnameCounter As Integer
		Dim aResults(,) As String = Nothing
		Dim bResultShown As Boolean
		Dim sFieldnames As String = ""

		' This fills txtIntSQL first. Without it, the placeholders would be sent to the ERP
		' database unchanged.
		bQueryExecute = UpdateSQLInterpreted()

		On Error GoTo GeneralError


		If UCase(Left(frmSQLStatements.txtIntSQL.Text, 6)) = "UPDATE" Or UCase(Left(frmSQLStatements.txtIntSQL.Text, 6)) = "INSERT" Then
			oMyERPDal.SQL = frmSQLStatements.txtIntSQL.Text
			If oMyERPDal.ExecuteNonQuery Then
				iNoOfRecords = oMyERPDal.RecordsAffected
				If iNoOfRecords > 0 Then
					MsgBox("Antall oppdatert: " & Str(iNoOfRecords))
				Else
					MsgBox("Ingen records oppdatert")
				End If
			Else
                Throw New Exception(LRSCommon(45002) & vbCrLf & oMyERPDal.ErrorMessage)
			End If
			' One row, one column, holding the affected-row count. The parentheses in the call
			' below pass copies to the ByRef parameters.
			ReDim aResults(0, 0)
			aResults(0, 0) = Trim(Str(iNoOfRecords))

			bResultShown = ShowResultInGrid((1), ("Records affected"), (aResults))

		Else
			oMyERPDal.SQL = frmSQLStatements.txtIntSQL.Text
			oMyERPDal.ShowErrorMessage = True
			If oMyERPDal.Reader_Execute Then
				If oMyERPDal.Reader_HasRows Then
					' Results are stored by field and then by record, because ReDim Preserve can
					' only grow the last dimension. The first index runs from 0 to iNoOfFields,
					' and the grid is told to expect iNoOfFields + 1 columns.
					iNoOfFields = oMyERPDal.Reader_FieldCount
					iRecNo = -1
                    While oMyERPDal.Reader_ReadRecord
                        iRecNo = iRecNo + 1
                        ReDim Preserve aResults(iNoOfFields, iRecNo)
                        For i = 0 To iNoOfFields
                            aResults(i, iRecNo) = oMyERPDal.Reader_GetField(i)
                            If i = 0 Then
                                ' The field-name list is rebuilt for every record, and the one
                                ' from the last record is passed to the grid.
                                sFieldnames = oMyERPDal.Reader_GetFieldName(i)
                            Else
                                sFieldnames = sFieldnames & "," & oMyERPDal.Reader_GetFieldName(i)
                            End If
                        Next i
                    End While

                    bResultShown = ShowResultInGrid(iNoOfFields + 1, sFieldnames, (aResults))

                Else
                    MsgBox("No records found")
                End If
            End If
            oMyERPDal.ShowErrorMessage = True
        End If


        Exit Function
GeneralError:
        ' Any error above, including the ones thrown after failed statements, ends here with the
        ' error number and source in the title.
        MsgBox(Err.Description, MsgBoxStyle.Exclamation, CStr(Err.Number) & Err.Source)

    End Function
    ''' <summary>
    ''' Adds one text column per name in sHeadings, which must end with a comma; ShowResultInGrid
    ''' adds that comma. For "Amount,Name," with two fields, the loop takes "Amount" and then
    ''' "Name". If there are fewer names than iNoofFields, InStr returns 0, Left gets -1 and raises
    ''' an error, and the handler returns False.
    ''' </summary>
    Private Function SpreadResultHeadings(ByRef iNoofFields As Short, ByRef sHeadings As String, ByRef bRealHeading As Boolean) As Boolean
        Dim iCurrentField As Integer
        Dim iPos As Short
        Dim sHeadingSingle As String
        Dim column As Object

        'Purpose: Puts a headline above the columns in the result grid

        On Error GoTo ErrorSpreadResultHeadings


    With frmSQLStatements.gridResult


      ' Only a real heading clears the grid and sets its style. Otherwise new columns are added
      ' after the existing ones.
      If bRealHeading Then ' first call to the function
        .Columns.Clear()

        .ScrollBars = ScrollBars.Both
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect
        .AllowUserToAddRows = False 'Remove empty row at bottom of grid
        .RowHeadersVisible = False 'Remove header in the left column
        .BorderStyle = BorderStyle.None 'Remove the border around the grid
        .RowTemplate.Height = 16 'Set the row height to 16 p
        .BackgroundColor = Color.White
        .CellBorderStyle = DataGridViewCellBorderStyle.None
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
      Else
        'If we are called to insert a subheadline between paragraphs, then
        'we must start at the beginning
      End If

      For iCurrentField = 1 To iNoofFields
          iPos = InStr(1, sHeadings, ",")
          sHeadingSingle = Trim(Left(sHeadings, iPos - 1))
          sHeadings = Mid(sHeadings, iPos + 1)
          column = New DataGridViewTextBoxColumn()
          column.HeaderText = sHeadingSingle
          column.DisplayIndex = iCurrentField - 1
          .Columns.Add(column)

      Next
    End With
    SpreadResultHeadings = True
    Exit Function

ErrorSpreadResultHeadings:
    SpreadResultHeadings = False
    Exit Function
  End Function

	''' <summary>
	''' Fills the grid rows from aResult, which is indexed by column and then by row.
	''' iRightJustifyColumn picks a column to right-align; the default of -1 matches no column.
	''' </summary>
	Private Function SpreadResultPopulate(ByRef aResult As String(,), ByRef iRightJustifyColumn As Short) As Boolean
		Dim iCurrentRow As Integer
		Dim iCurrentCol As Integer
		Dim bColumnHeadingError As Boolean
		Dim sColumnHeadingErrorText As String
		Dim iColNo As Short


		'Purpose: Populating the spreadsheet grid section with information

		On Error GoTo ErrorSpreadResultPopulate

        With frmSQLStatements.gridResult
            ' "KOKO" acts as a sentinel. If reading aResult(0, 0) fails under Resume Next, the
            ' sentinel stays in place and the single-column branch is used. The same happens if
            ' that cell holds exactly that text.
            sColumnHeadingErrorText = "KOKO"

            ' From here on, errors are skipped statement by statement, so a failing cell leaves it
            ' blank and the function still returns True.
            On Error Resume Next

            sColumnHeadingErrorText = aResult(0, 0)

            If sColumnHeadingErrorText = "KOKO" Then
                'A single dimensional array
                For iCurrentRow = 0 To UBound(aResult)
                    .Rows.Add()
                    .Rows(iCurrentRow).Cells(0).Value = aResult(iCurrentRow, 0)
                Next
            Else
                ' Row indexes match the loop index only because ShowResultInGrid cleared the
                ' columns, and with them the rows, first. The limit is tested before each add, so
                ' the grid stops after 101 rows.
                For iCurrentRow = 0 To UBound(aResult, 2)
                    If .Rows.Count > 100 Then
                        MsgBox("Viser kun de 100 første rader - av totalt " & UBound(aResult, 2).ToString)
                        Exit For
                    End If
                    .Rows.Add()
                    For iCurrentCol = 0 To UBound(aResult, 1)
                        .Rows(iCurrentRow).Cells(iCurrentCol).Value = aResult(iCurrentCol, iCurrentRow)
                        If iRightJustifyColumn = iCurrentCol Then .Rows(iCurrentRow).Cells(iCurrentCol).Style.Alignment = DataGridViewContentAlignment.MiddleRight
                    Next


                Next
            End If


        End With 'frmQuery.Result.ResultGrid
        SpreadResultPopulate = True
        Exit Function

ErrorSpreadResultPopulate:
        SpreadResultPopulate = False
        Exit Function

    End Function
    Friend Function MoveNext(ByRef iStep As Short) As Boolean
        MsgBox("This function is not yet converted to Visual Basic.net")
    End Function
    ''' <summary>
    ''' Finds the client whose accounts include the account number of the current payment. It looks
    ''' only at file setups that are not from the accounting system and have Enum_ID 501. Returns
    ''' that client, or Nothing after a message when no account matches.
    ''' </summary>
    Private Function FindTestClient() As valdeNia.Client
        Dim oFileSetup As valdeNia.FileSetup
        Dim oClient As valdeNia.Client = Nothing
        Dim oAccount As valdeNia.Account
        Dim bClientFound As Boolean

        On Error GoTo GeneralError

        bClientFound = False
        'Find the client based on the accountno. in the Payment

            For Each oFileSetup In oProfile.FileSetups
                If Not oFileSetup.FromAccountingSystem Then
                    If oFileSetup.Enum_ID = 501 Then
                        '501 = Telepay
                        For Each oClient In oFileSetup.Clients
                            For Each oAccount In oClient.Accounts
                    ' The payment is found through oBabel's Batches and Payments by lBatchCounter
                    ' and lPaymentCounter, so those indexes and oBabel must point to a payment
                    ' before this call.
                    If oAccount.Account = oBabel.Batches.Item(lBatchCounter).Payments.Item(lPaymentCounter).I_Account Then
                        bClientFound = True
                        Exit For
                    End If
                            Next oAccount
                            ' The found flag lets each outer loop stop too, so oClient keeps the
                            ' matching client.
                            If bClientFound Then Exit For
                        Next oClient

                    End If 'If oFileSetup.FileSetupOut.Enum_ID = 501 Then '501 = Telepay
                End If
                If bClientFound Then Exit For
            Next oFileSetup

        If bClientFound Then
            FindTestClient = oClient
        Else
            MsgBox("No corresponding client found for the accountnumber:" & vbNewLine & oBabel.Batches.Item(lBatchCounter).Payments.Item(lPaymentCounter).I_Account, MsgBoxStyle.Exclamation)
            FindTestClient = Nothing
        End If
        ' The return value already refers to the client, so clearing the local variable does not
        ' affect what the caller gets.
        oAccount = Nothing
        oClient = Nothing
        oFileSetup = Nothing


        Exit Function

' Any error while walking the setups ends here, and the result is Nothing.
GeneralError:
        MsgBox("Error during retrieving correct client." & _
                   "Is a client registered?", MsgBoxStyle.Exclamation)

        oAccount = Nothing
        oClient = Nothing
        oFileSetup = Nothing

    End Function
    ''' <summary>
    ''' Draws the headings and then the rows. A comma is added after the last heading because
    ''' SpreadResultHeadings cuts each name at a comma. When aInformation is Nothing, only the
    ''' headings are drawn. The grid is made visible only after both steps succeed.
    ''' </summary>
    Private Function ShowResultInGrid(ByRef iNoOfColumns As Short, ByRef sHeading As String, ByRef aInformation As String(,), Optional ByRef iRightJustifyColumn As Short = -1) As Boolean
        Dim bSpreadResult As Boolean

        ' sHeading & "," is an expression, so the ByRef parameter gets a temporary copy.
        ' SpreadResultHeadings uses up that copy and leaves the caller's string unchanged.
        bSpreadResult = SpreadResultHeadings(iNoOfColumns, sHeading & ",", True)
        If Not bSpreadResult Then MsgBox("Can't show result of query. Error when creating headings. Reason: " & vbCrLf & Err.Description, MsgBoxStyle.Exclamation)
        If Not aInformation Is Nothing Then bSpreadResult = SpreadResultPopulate(aInformation, iRightJustifyColumn)
        If Not bSpreadResult Then
            MsgBox("Can't show result of query. Error when populating grid. Reason: " & vbCrLf & Err.Description, MsgBoxStyle.Exclamation)
            Exit Function
        Else
            frmSQLStatements.gridResult.Visible = True
        End If

        Exit Function

    End Function

End Class
