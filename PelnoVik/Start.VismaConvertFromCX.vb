' Copies the profile, export, import, client and export-parameter setup from a CX database into
' the BB tables of another database, with every write made on one dedicated connection inside a
' transaction. The caller's DAL reads the CX source tables stage by stage, while two further
' connections serve nested lookups for sequence parameters. Two flag arrays carry state from stage
' to stage: one records which profile groups were inserted and which of them gained a profile, the
' other which bbProfile IDs exist. Later stages copy clients and parameters only when those flags
' say they have a home. The stages therefore have to run in the order written, since each reads
' flags set by the ones before it.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports vbLog
Imports Scripting
Partial Module Start
#If Not xDOTNET Then
    ''' <summary>
    ''' Returns True after TEST_CommitTrans, and False when the user declines to overwrite existing
    ''' BB profile groups. Any failure rolls back and is rethrown as a new Exception, so the False
    ''' assigned in the Catch never reaches the caller. With bShowProgress False no form is shown,
    ''' but the overwrite question is still asked.
    ''' </summary>
    Public Function Visma_ConvertFromCXtoBB(ByRef oMyCXDal As valdeNia.DAL, ByRef sUID As String, ByRef sPWD As String, ByRef sBBDatabase As String, ByRef sCXDatabase As String, ByRef sUser As String, sInstance As String, Optional ByVal bShowProgress As Boolean = True) As Boolean

        Dim sMySQL As String
        ' oMyDalExe runs every INSERT and DELETE. oMyDal reads the client rows for a SEQ#
        ' parameter, and oMyDalLRS reads BPart divisions for each of those clients. This lets
        ' their readers run while the reader on oMyCXDal is still walking the outer parameter
        ' result.
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim oMyDalExe As valdeNia.DAL = Nothing
        Dim oMyDalLRS As valdeNia.DAL = Nothing
        Dim sErrorString As String
        Dim lCounter As Long
        ' Highest bbProfile ID handed out so far. It first becomes the largest ExportID and then
        ' grows by one per import row, so import profiles get IDs above every export: with exports
        ' 3 and 7, the imports get 8, 9 and so on.
        Dim iMaxProfile As Integer
        Dim sFormatCoID As String
        Dim sExportFileName As String
        Dim lFormatId As Long
        Dim sTmpString As String
        ' Holds the profile name of the row being copied, only to add a Bank line to the rethrown
        ' error. It is cleared between stages, so rows without a name set report no bank.
        Dim sMyClientName As String
        Dim sBPartId As String
        Dim sBPartNo As String
        Dim sTmpDiv As String
        ' The division that all clients of one SEQ# parameter agree on. It holds the marker
        ' QQTOMQQ once an empty Div has been seen, so that an empty Div can be told apart from no
        ' row read yet.
        Dim sCurrentDiv As String
        ' Flags indexed by CX ProfileID: row 0 is 1 when a bbProfileGroup was inserted, row 1 is 1
        ' when that profile got at least one export or import profile. ProfileID sits in the
        ' second dimension because ReDim Preserve can only resize the last one.
        Dim aClientProfileId(,) As Integer
        ' Flags indexed by bbProfile ID, set to 1 for each inserted export or import profile. The
        ' parameter stage copies a parameter only when its ExportID is flagged here.
        Dim bExportAccountId() As Integer
        Dim oFrmProgress As New frmVisma_ConvertDatabaseProgress
        Dim iProgressCounter As Integer
        ' Set once TEST_BeginTrans has run; the Catch calls TEST_Rollback only when it is True, so
        ' an error while connecting skips the rollback.
        Dim bTransactionOpen As Boolean

        Try
            bTransactionOpen = False

            sFormatCoID = ""
            iProgressCounter = 0
            ' The form is created in every case but shown only here, so every later progress
            ' update and close is guarded by the same flag.
            If bShowProgress Then
                oFrmProgress.Show()
            End If

            iMaxProfile = 0
            ' Both arrays start with upper bound 0 and grow on demand; aClientProfileId is two
            ' rows by one column here.
            ReDim aClientProfileId(1, 0), bExportAccountId(0)
            oMyDalExe = New valdeNia.DAL
            oMyDalExe = ConnectToVismaBusinessDB(False, sErrorString, True, "") ' False under test
            oMyDal = New valdeNia.DAL
            oMyDal = ConnectToVismaBusinessDB(False, sErrorString, True, "") ' False under test
            oMyDalLRS = New valdeNia.DAL
            oMyDalLRS = ConnectToVismaBusinessDB(False, sErrorString, True, "") ' False under test

            oMyDalExe.TEST_UseCommitFromOutside = True
            ' From here on, every exit path ends in either TEST_CommitTrans or TEST_Rollback on
            ' this connection.
            oMyDalExe.TEST_BeginTrans()
            bTransactionOpen = True

            '1 To get all unique profiles
            sMySQL = "SELECT * FROM " & sBBDatabase & ".dbo.bbProfileGroup"
            oMyCXDal.SQL = sMySQL
            ' Existing BB profile groups trigger a Yes/No question. Declining rolls back, closes
            ' all three connections and the form, and returns False before anything is deleted; an
            ' empty table skips the question entirely.
            If oMyCXDal.Reader_Execute(-1) Then
                If oMyCXDal.Reader_HasRows Then
                    If MsgBox(LRS(35190, Nothing, Nothing, Nothing) & vbCrLf & LRS(35191, Nothing, Nothing, Nothing), MsgBoxStyle.YesNo + MsgBoxStyle.Critical, LRS(35192, Nothing, Nothing, Nothing)) = MsgBoxResult.Yes Then
                        ' delete Parameters 
                        ' insert Others
                    Else
                        Visma_ConvertFromCXtoBB = False
                        oMyDalExe.TEST_Rollback()
                        bTransactionOpen = False
                        oMyDalExe.Close()
                        oMyDal.Close()
                        oMyDalLRS.Close()
                        If bShowProgress Then
                            oFrmProgress.Close()
                        End If
                        Exit Function
                    End If
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyCXDal.ErrorMessage)
            End If

            oMyCXDal.Reader_Close()

            ' Progress moves through fixed percentages (5, 8, 10, 30, 50, 60, 80, 100) after each
            ' stage. DoEvents lets the form repaint while the work keeps the UI thread busy.
            iProgressCounter = 5
            If bShowProgress Then
                oFrmProgress.txtProgress.Text = LRS(35273, Str(iProgressCounter), Nothing, Nothing) '% Complete"
                oFrmProgress.prgProgress.Value = iProgressCounter
                System.Windows.Forms.Application.DoEvents()
            End If

            ' Each of the four BB tables is emptied only if sys.tables lists it as a user table
            ' (type 'U'), so a database lacking one of them skips that DELETE instead of failing.
            ' The order is bbParameter, bbClient, bbProfile, then bbProfileGroup.
            sMySQL = "SELECT * FROM " & sBBDatabase & ".sys.tables WHERE name = N'bbParameter' AND type = 'U'"

            oMyCXDal.SQL = sMySQL
            If oMyCXDal.Reader_Execute(-1) Then
                If oMyCXDal.Reader_HasRows Then
                    sMySQL = "DELETE FROM " & sBBDatabase & ".dbo.bbParameter"
                    oMyDalExe.SQL = sMySQL
                    ' Only a False result from ExecuteNonQuery counts as an error here. A DELETE
                    ' that removes zero rows is accepted, unlike the INSERTs below, where zero
                    ' rows affected throws.
                    If oMyDalExe.ExecuteNonQuery Then
                        '
                    Else
                        Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDalExe.ErrorMessage)
                    End If
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyCXDal.ErrorMessage)
            End If
            oMyCXDal.Reader_Close()

            sMySQL = "SELECT * FROM " & sBBDatabase & ".sys.tables WHERE name = N'bbClient' AND type = 'U'"

            oMyCXDal.SQL = sMySQL
            If oMyCXDal.Reader_Execute(-1) Then
                If oMyCXDal.Reader_HasRows Then
                    sMySQL = "DELETE FROM " & sBBDatabase & ".dbo.bbClient"
                    oMyDalExe.SQL = sMySQL
                    If oMyDalExe.ExecuteNonQuery Then
                        '
                    Else
                        Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDalExe.ErrorMessage)
                    End If
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyCXDal.ErrorMessage)
            End If
            oMyCXDal.Reader_Close()

            sMySQL = "SELECT * FROM " & sBBDatabase & ".sys.tables WHERE name = N'bbProfile' AND type = 'U'"

            oMyCXDal.SQL = sMySQL
            If oMyCXDal.Reader_Execute(-1) Then
                If oMyCXDal.Reader_HasRows Then
                    sMySQL = "DELETE FROM " & sBBDatabase & ".dbo.bbProfile"
                    oMyDalExe.SQL = sMySQL
                    If oMyDalExe.ExecuteNonQuery Then
                        '
                    Else
                        Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDalExe.ErrorMessage)
                    End If
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyCXDal.ErrorMessage)
            End If
            oMyCXDal.Reader_Close()

            sMySQL = "SELECT * FROM " & sBBDatabase & ".sys.tables WHERE name = N'bbProfileGroup' AND type = 'U'"

            oMyCXDal.SQL = sMySQL
            If oMyCXDal.Reader_Execute(-1) Then
                If oMyCXDal.Reader_HasRows Then
                    sMySQL = "DELETE FROM " & sBBDatabase & ".dbo.bbProfileGroup"
                    oMyDalExe.SQL = sMySQL
                    If oMyDalExe.ExecuteNonQuery Then
                        '
                    Else
                        Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDalExe.ErrorMessage)
                    End If
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyCXDal.ErrorMessage)
            End If
            oMyCXDal.Reader_Close()

            iProgressCounter = 8
            If bShowProgress Then
                oFrmProgress.txtProgress.Text = LRS(35273, Str(iProgressCounter), Nothing, Nothing) '% Complete"
                oFrmProgress.prgProgress.Value = iProgressCounter
                System.Windows.Forms.Application.DoEvents()
            End If

            ' Use DAL here
            sMySQL = "SELECT * FROM " & sCXDatabase & ".dbo.cxProfile"

            ' Every cxProfile row becomes a bbProfileGroup with the same ID. Groups that end up
            ' with no export or import profile are removed again after the import stage.
            oMyCXDal.SQL = sMySQL
            If oMyCXDal.Reader_Execute(-1) Then
                If oMyCXDal.Reader_HasRows Then
                    'Ser ut til å være et filter på bankprofiler....ikke kun bankprofiler, men Visma skiller på bank og filprofiler
                    While oMyCXDal.Reader_ReadRecord
                        sMyClientName = oMyCXDal.Reader_GetString("Name", True)
                        'Add profilegroup
                        sMySQL = "INSERT INTO " & sBBDatabase & ".dbo.bbProfileGroup(ProfileGroupID, Name, ChDt, ChTm, ChUsr) VALUES("
                        ' ProfileID is spliced in unquoted as a number. Names have single quotes
                        ' doubled so they stay inside their SQL string literal, and an empty name
                        ' is stored as NO NAME.
                        sMySQL = sMySQL & oMyCXDal.Reader_GetString("ProfileID", True) & ", '"
                        If Not EmptyString(oMyCXDal.Reader_GetString("Name", True)) Then
                            sMySQL = sMySQL & Replace(oMyCXDal.Reader_GetString("Name", True), "'", "''")
                        Else
                            sMySQL = sMySQL & "NO NAME"
                        End If
                        ' ChDt and ChTm come from the server clock. Style 112 gives yyyymmdd, and
                        ' style 114 cut to five characters gives hh:mi with its colon removed, so
                        ' 14:07 becomes 1407.
                        sMySQL = sMySQL & "', CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & Replace(sUser, "'", "''") & "')"
                        oMyDalExe.SQL = sMySQL
                        If oMyDalExe.ExecuteNonQuery Then
                            ' An INSERT that reports zero rows affected is treated as a failure
                            ' and thrown, not skipped.
                            If oMyDalExe.RecordsAffected = 0 Then
                                Throw New Exception("Visma_ConvertFromCXtoBB" & vbCrLf & "35006: The record was not updated when running this SQL: " & vbCrLf & sMySQL & vbCrLf & vbCrLf & "Visma Payment (PelnoVik) updated 0 records.")
                            Else
                                ' Grows the flag array to exactly the ProfileID while keeping
                                ' flags already set: with upper bound 5 and ProfileID 12, the
                                ' array becomes (1, 12). CInt throws on a non-numeric ID, which
                                ' ends in the rollback.
                                If CInt(oMyCXDal.Reader_GetString("ProfileID", True)) > aClientProfileId.GetUpperBound(1) Then ' find largest profileID
                                    ReDim Preserve aClientProfileId(1, CInt(oMyCXDal.Reader_GetString("ProfileID", True)))
                                End If
                                aClientProfileId(0, CInt(oMyCXDal.Reader_GetString("ProfileID", True))) = 1
                            End If
                        Else
                            Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDalExe.ErrorMessage)
                        End If
                    End While
                Else
                    ' No profiles found
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyCXDal.ErrorMessage)
            End If

            sMyClientName = ""
            iProgressCounter = 10
            If bShowProgress Then
                oFrmProgress.txtProgress.Text = LRS(35273, Str(iProgressCounter), Nothing, Nothing) '% Complete"
                oFrmProgress.prgProgress.Value = iProgressCounter
                System.Windows.Forms.Application.DoEvents()
            End If

            ' Use DAL here
            '2 Check export profiles  / update cxProfiles
            sMySQL = "SELECT E.*, P.Name AS ProfileName FROM " & sCXDatabase & ".dbo.cxExport E, " & sCXDatabase & ".dbo.cxProfile P WHERE E.ProfileID = P.ProfileID"

            oMyCXDal.SQL = sMySQL
            If oMyCXDal.Reader_Execute(-1) Then
                If oMyCXDal.Reader_HasRows Then
                    While oMyCXDal.Reader_ReadRecord
                        sFormatCoID = ""
                        sMyClientName = oMyCXDal.Reader_GetString("ProfileName", True)
                        sMySQL = "INSERT INTO " & sBBDatabase & ".dbo.bbProfile(ProfileId, ProfileName, ProfileGroupId, Export, FormatId, " & _
                        "Path_file, ChDt, ChTm, ChUsr) VALUES("
                        ' Export profiles keep their CX ExportID as their bbProfile ID.
                        sMySQL = sMySQL & oMyCXDal.Reader_GetString("ExportID", True) & ", '"
                        ' find max export id
                        If CInt(oMyCXDal.Reader_GetString("ExportID", True)) > iMaxProfile Then
                            iMaxProfile = CInt(oMyCXDal.Reader_GetString("ExportID", True))
                        End If
                        If Not EmptyString(oMyCXDal.Reader_GetString("ExportName", True)) Then
                            sMySQL = sMySQL & Replace(oMyCXDal.Reader_GetString("ExportName", True), "'", "''") & "', "
                        Else
                            sMySQL = sMySQL & "NO NAME', "
                        End If
                        sMySQL = sMySQL & oMyCXDal.Reader_GetString("ProfileID", True) & ", '"
                        ' FormatID is translated to BB-FormatID 
                        If Not EmptyString(oMyCXDal.Reader_GetString("FormatID", True)) Then
                            ' An empty FormatID is passed to Visma_ConvertExportFormatID as 0. The
                            ' returned BB format ID goes into the statement as a bare number.
                            lFormatId = CLng(oMyCXDal.Reader_GetString("FormatID", True)) ' cxProfile.currenttransporttype
                        Else
                            lFormatId = 0
                        End If
                        sFormatCoID = Visma_ConvertExportFormatID(lFormatId).ToString

                        ' Export is written as the text True here; import rows below write False.
                        sMySQL = sMySQL & "True', " & sFormatCoID & ", '"
                        If Not EmptyString(oMyCXDal.Reader_GetString("FileName", True)) Then
                            sMySQL = sMySQL & Replace(oMyCXDal.Reader_GetString("FileName", True), "'", "''")
                        Else
                            sMySQL = sMySQL & "NO NAME"
                        End If
                        sMySQL = sMySQL & "', CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & Replace(sUser, "'", "''") & "')"
                        ' The statement is built in full but sent only when the converter did not
                        ' return -99. A row skipped this way sets no flags, so a group whose every
                        ' export and import is skipped is deleted in the clean-up loop and gets no
                        ' clients.
                        If sFormatCoID = "-99" Then
                            ' No format to insert. Do not use this client in BB
                        Else
                            oMyDalExe.SQL = sMySQL
                            If oMyDalExe.ExecuteNonQuery Then
                                If oMyDalExe.RecordsAffected = 0 Then
                                    Throw New Exception("Visma_ConvertFromCXtoBB" & vbCrLf & "35006: The record was not updated when running this SQL: " & vbCrLf & sMySQL & vbCrLf & vbCrLf & "Visma Payment (PelnoVik) updated 0 records.")
                                Else
                                    ' Marks the profile group as used. This keeps it out of the
                                    ' clean-up delete and lets its clients through later.
                                    aClientProfileId(1, CInt(oMyCXDal.Reader_GetString("ProfileID", True))) = 1
                                    ' Find max export-id
                                    If CInt(oMyCXDal.Reader_GetString("ExportID", True)) > bExportAccountId.GetUpperBound(0) Then
                                        ReDim Preserve bExportAccountId(CInt(oMyCXDal.Reader_GetString("ExportID", True)))
                                    End If
                                    bExportAccountId(CInt(oMyCXDal.Reader_GetString("ExportID", True))) = 1 ' flag that this profile has export-Id
                                End If
                            Else
                                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDalExe.ErrorMessage)
                            End If
                        End If
                    End While
                Else
                    ' No exporttypes found
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyCXDal.ErrorMessage)
            End If

            oMyCXDal.Reader_Close()

            iProgressCounter = 30
            If bShowProgress Then
                oFrmProgress.txtProgress.Text = LRS(35273, Str(iProgressCounter), Nothing, Nothing) '% Complete"
                oFrmProgress.prgProgress.Value = iProgressCounter
                System.Windows.Forms.Application.DoEvents()
            End If

            '3 Check import profiles  / update cxProfiles
            'Importkonfigurasjonene gis også et nytt formatId tilsvarende type
            sMySQL = "SELECT I.*, P.Name AS ProfileName FROM " & sCXDatabase & ".dbo.cxImport I, " & sCXDatabase & ".dbo.cxProfile P WHERE I.ProfileID = P.ProfileID"

            ' Use DAL here
            oMyCXDal.SQL = sMySQL
            If oMyCXDal.Reader_Execute(-1) Then
                If oMyCXDal.Reader_HasRows Then
                    While oMyCXDal.Reader_ReadRecord
                        ' Import rows take the next number after iMaxProfile as their bbProfile
                        ' ID. The counter advances even when the row is then skipped for format
                        ' -99, which leaves a gap in the IDs.
                        iMaxProfile = iMaxProfile + 1
                        sMySQL = "INSERT INTO " & sBBDatabase & ".dbo.bbProfile(ProfileId, ProfileName, ProfileGroupId, Export, FormatId, " & _
                        "Path_file, ChDt, ChTm, ChUsr) VALUES("
                        sMySQL = sMySQL & Trim(Str(iMaxProfile)) & ", '"
                        If Not EmptyString(oMyCXDal.Reader_GetString("ImportName", True)) Then
                            sMySQL = sMySQL & Replace(oMyCXDal.Reader_GetString("ImportName", True), "'", "''") & "', "
                        Else
                            sMySQL = sMySQL & "NO NAME', "
                        End If
                        sMySQL = sMySQL & oMyCXDal.Reader_GetString("ProfileID", True) & ", '"
                        ' FormatID is translated to BB-FormatID 
                        If Not EmptyString(oMyCXDal.Reader_GetString("FormatID", True)) Then
                            lFormatId = CLng(oMyCXDal.Reader_GetString("FormatID", True))
                        Else
                            lFormatId = 0
                        End If
                        ' The same -99 rule applies as for exports, but the mapping goes through
                        ' Visma_ConvertImportFormatID.
                        sFormatCoID = Visma_ConvertImportFormatID(lFormatId).ToString
                        sMySQL = sMySQL & "False', " & sFormatCoID & ", '"
                        If Not EmptyString(oMyCXDal.Reader_GetString("FileName", True)) Then
                            sMySQL = sMySQL & Replace(oMyCXDal.Reader_GetString("FileName", True), "'", "''")
                        Else
                            sMySQL = sMySQL & "NO NAME"
                        End If
                        sMySQL = sMySQL & "', CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & Replace(sUser, "'", "''") & "')"
                        If sFormatCoID = "-99" Then
                            ' No format to insert. Do not use this client in BB
                        Else
                            oMyDalExe.SQL = sMySQL
                            If oMyDalExe.ExecuteNonQuery Then
                                If oMyDalExe.RecordsAffected = 0 Then
                                    Throw New Exception("Visma_ConvertFromCXtoBB" & vbCrLf & LRS(35209, sMySQL, "0", Nothing)) ' The record was not updated when running this SQL:
                                Else
                                    ' The join with cxProfile again keeps this ProfileID inside
                                    ' the array grown in the profile-group stage.
                                    aClientProfileId(1, CInt(oMyCXDal.Reader_GetString("ProfileID", True))) = 1
                                    ' Find max profile-id
                                    If iMaxProfile > UBound(bExportAccountId) Then
                                        ReDim Preserve bExportAccountId(iMaxProfile)
                                    End If
                                    ' Flags the newly numbered import profile, so parameters whose
                                    ' ExportID matches this number pass the check in the parameter
                                    ' stage.
                                    bExportAccountId(iMaxProfile) = 1
                                End If
                            Else
                                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDalExe.ErrorMessage)
                            End If
                        End If
                    End While
                Else
                    'No import profiles, only export
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyCXDal.ErrorMessage)
            End If

            sMyClientName = ""
            iProgressCounter = 50
            If bShowProgress Then
                oFrmProgress.txtProgress.Text = LRS(35273, Str(iProgressCounter), Nothing, Nothing) '% Complete"
                oFrmProgress.prgProgress.Value = iProgressCounter
                System.Windows.Forms.Application.DoEvents()
            End If


            ' Walks profile IDs from 1 to the upper bound and deletes any group that was inserted
            ' (row 0) but never got a profile (row 1). For example, with groups 1, 2 and 3 and
            ' exports only for 1 and 3, group 2 is deleted. Index 0 is never examined.
            For lCounter = 1 To aClientProfileId.GetUpperBound(1)
                If aClientProfileId(0, lCounter) = 1 Then
                    If aClientProfileId(1, lCounter) <> 1 Then
                        ' No export or import, so delete from BankProfile;
                        ' Delete record
                        sMySQL = "DELETE FROM " & sBBDatabase & ".dbo.bbProfileGroup WHERE ProfileGroupID = " & Trim(Str(lCounter))
                        oMyDalExe.SQL = sMySQL
                        If oMyDalExe.ExecuteNonQuery Then
                            ' Deleting zero rows is an error here, because row 0 says the group
                            ' was inserted earlier in this same transaction.
                            If oMyDalExe.RecordsAffected = 0 Then
                                Throw New Exception("Visma_ConvertFromCXtoBB" & vbCrLf & LRS(35209, sMySQL, "0", Nothing)) ' The record was not updated when running this SQL:
                            End If
                        Else
                            Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDalExe.ErrorMessage)
                        End If
                    End If
                End If
            Next lCounter
            iProgressCounter = 60
            If bShowProgress Then
                oFrmProgress.txtProgress.Text = LRS(35273, Str(iProgressCounter), Nothing, Nothing) '% Complete"
                oFrmProgress.prgProgress.Value = iProgressCounter
                System.Windows.Forms.Application.DoEvents()
            End If

            '4 Check Client / update cxClient
            ' PROBLEM: THE BabelReceiver-client won't be updated in BB. Therefore it has to be setup manually !!!!!!
            sMySQL = "SELECT C.*, P.Name AS ProfileName FROM " & sCXDatabase & ".dbo.cxClient C, " & sCXDatabase & ".dbo.cxProfile P WHERE C.ProfileID = P.ProfileID"

            ' Use DAL here
            oMyCXDal.SQL = sMySQL
            ' Client rows are joined to cxProfile, so every ProfileID read below lies inside
            ' aClientProfileId.
            If oMyCXDal.Reader_Execute(-1) Then
                If oMyCXDal.Reader_HasRows Then
                    While oMyCXDal.Reader_ReadRecord
                        ' 11.01.2017
                        ' If cxClient.profile ID is not in acxProfileID, DON'T update bbClient
                        If aClientProfileId(1, CInt(oMyCXDal.Reader_GetString("ProfileID", True))) = 1 Then
                            sMySQL = "INSERT INTO " & sBBDatabase & ".dbo.bbClient(ClientId, FrmNo, BPartNo, ClientName, AccountNo, " & _
                            "ProfileGroupId, Div1, Div2, ChDt, ChTm, ChUsr) VALUES("
                            sMySQL = sMySQL & oMyCXDal.Reader_GetString("ClientId", True) & ", "
                            sTmpString = oMyCXDal.Reader_GetString("InternalClientID", True)
                            ' InternalClientID is split at its first ';'. The part before goes to
                            ' FrmNo and the rest to BPartNo, both unquoted, so '12;345' gives 12
                            ' and 345. The value must contain ';': without one, Left is asked for
                            ' length -1, which throws and ends in the rollback.
                            sTmpString = Left(sTmpString, InStr(1, sTmpString, ";", vbTextCompare) - 1)
                            sMySQL = sMySQL & sTmpString & ", "
                            ' new 09.09.2014
                            sTmpString = oMyCXDal.Reader_GetString("InternalClientID", True)
                            sTmpString = Mid(sTmpString, InStr(1, sTmpString, ";", vbTextCompare) + 1)
                            sMySQL = sMySQL & sTmpString & ", '"
                            If Not EmptyString(oMyCXDal.Reader_GetString("Name", True)) Then
                                sMySQL = sMySQL & Replace(oMyCXDal.Reader_GetString("Name", True), "'", "''") & "', '"
                            Else
                                sMySQL = sMySQL & "NO NAME', '"
                            End If
                            ' Spaces, dots and hyphens are stripped before quoting, so '1234
                            ' 56.789-0' is stored as '1234567890'. Div1 and Div2 are written as
                            ' empty strings.
                            sMySQL = sMySQL & Replace(Replace(Replace(Replace(oMyCXDal.Reader_GetString("AccountNo", True), " ", ""), ".", ""), "-", ""), "'", "''") & "', "
                            sMySQL = sMySQL & oMyCXDal.Reader_GetString("ProfileID", True) & ", '', ''"
                            sMySQL = sMySQL & ", CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & Replace(sUser, "'", "''") & "')"
                            oMyDalExe.SQL = sMySQL
                            If oMyDalExe.ExecuteNonQuery Then
                                If oMyDalExe.RecordsAffected = 0 Then
                                    Throw New Exception("Visma_ConvertFromCXtoBB" & vbCrLf & LRS(35209, sMySQL, "0", Nothing)) ' The record was not updated when running this SQL:
                                Else
                                    aClientProfileId(1, CInt(oMyCXDal.Reader_GetString("ProfileID", True))) = 1
                                    'Setup an export-array of profileId's
                                    If iMaxProfile > UBound(bExportAccountId) Then
                                        ReDim Preserve bExportAccountId(iMaxProfile)
                                    End If
                                    bExportAccountId(iMaxProfile) = 1
                                End If
                            Else
                                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDalExe.ErrorMessage)
                            End If
                        End If
                    End While
                Else
                    ' No clients found
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyCXDal.ErrorMessage)
            End If

            sMyClientName = ""
            iProgressCounter = 80
            If bShowProgress Then
                oFrmProgress.txtProgress.Text = LRS(35273, Str(iProgressCounter), Nothing, Nothing) '% Complete"
                oFrmProgress.prgProgress.Value = iProgressCounter
                System.Windows.Forms.Application.DoEvents()
            End If

            '5 Check Parameters / update cxParameters
            sMySQL = "SELECT E.*, P.Name AS ProfileName FROM " & sCXDatabase & ".dbo.cxExportParameter E, " & sCXDatabase & ".dbo.cxExport Ex, " & sCXDatabase & ".dbo.cxProfile P WHERE E.ExportID = Ex.ExportID AND Ex.ProfileID = P.ProfileID"


            ' Use DAL here
            oMyCXDal.SQL = sMySQL
            ' Parameters are joined through cxExport to cxProfile, giving one row per export
            ' parameter, with the ExportID that selects its bbProfile.
            If oMyCXDal.Reader_Execute(-1) Then
                If oMyCXDal.Reader_HasRows Then
                    While oMyCXDal.Reader_ReadRecord

                        ' UBound is tested first and AndAlso short-circuits, so an ExportID beyond
                        ' the array is skipped instead of indexing past its end. Only exports that
                        ' became bbProfile rows carry their parameters over.
                        If CInt(oMyCXDal.Reader_GetString("ExportID", True)) <= UBound(bExportAccountId) AndAlso bExportAccountId(CInt(oMyCXDal.Reader_GetString("ExportID", True))) = 1 Then ' only if this account has an Exporter

                            sTmpString = oMyCXDal.Reader_GetString("StringId", True)
                            ' The CX StringId is mapped to a BB LRS ID, which is later written
                            ' unquoted into LRS_ID; the text DONOTUSE marks a parameter that is
                            ' left out.
                            sTmpString = Visma_ConvertParameterToLRSID(sTmpString)

                            'LRS_ID in bbParameter
                            'LRS_ID is BB LRS-ID, StringId from Visma is handled in BB

                            If sTmpString = "DONOTUSE" Then
                                ' Do NOT try to update
                                ' Parameters not in this version of PelnoVik, but existing in old versions of CX+
                            Else
                                '-------- New 10.05.2018 -----
                                If Left(oMyCXDal.Reader_GetString("Parameter", True), 4) = "SEQ#" Then
                                    ' add filename to differ between autmatic payments from Visma 

                                    ' Add division to differ between business areas to differ between payments from Visma 
                                    ' Differs between bAreas within a client.
                                    ' Find Division from the Client, based on BPartNo from the client
                                    'I column BPartNo will be BPartNo.Div.

                                    ' First we have to find the BPartNo from Client (CXClient) 
                                    sMySQL = "SELECT DISTINCT P.Parameter, E.Filename, C.InternalClientId FROM " & sCXDatabase & ".dbo.cxExportParameter P, " & sCXDatabase & ".dbo.cxExport E, " & sCXDatabase & ".dbo.cxClient C "
                                    ' Lists the clients of the export's profile, DISTINCT over
                                    ' parameter, file name and InternalClientId, so their
                                    ' divisions can be compared. The ExportParameterId is spliced
                                    ' in unquoted.
                                    sMySQL = sMySQL & "WHERE P.ExportParameterId = " & oMyCXDal.Reader_GetString("ExportParameterId", True) & " AND P.ExportId = E.ExportId And C.ProfileId = E.ProfileId"

                                    ' Reset for each parameter, so one parameter's division never
                                    ' carries over to the next.
                                    sCurrentDiv = ""
                                    oMyDal.SQL = sMySQL
                                    If oMyDal.Reader_Execute(-1) Then
                                        If oMyDal.Reader_HasRows Then
                                            sExportFileName = ""
                                            sBPartId = ""
                                            sBPartNo = ""
                                            sTmpDiv = ""
                                            sCurrentDiv = ""
                                            Do While oMyDal.Reader_ReadRecord
                                                sExportFileName = oMyDal.Reader_GetString("InternalClientID", True)
                                                ' The first xDelim field of InternalClientID, passed
                                                ' through Visma_FindDatabaseName, becomes the
                                                ' database prefix of the BPart query. The second
                                                ' field is the BPartNo matched there.
                                                sBPartId = xDelim(sExportFileName, ";", 1, "", "", "")
                                                'found from Client

                                                sBPartId = Visma_FindDatabaseName(sBPartId)

                                                sBPartNo = xDelim(sExportFileName, ";", 2, "", "", "")
                                                ' BPartNo in BBClient, Parameter from Client
                                                sMySQL = "SELECT Div FROM " & sBPartId & ".dbo.BPart WHERE BPartNo = " & sBPartNo & " AND CustNo = '" & Replace(Trim(Mid(oMyCXDal.Reader_GetString("Parameter", True), 5)), "'", "''") & "'"

                                                oMyDalLRS.SQL = sMySQL
                                                If oMyDalLRS.Reader_Execute(-1) Then
                                                    If oMyDalLRS.Reader_HasRows Then
                                                        'Store aclient.Div in sDiv
                                                        Do While oMyDalLRS.Reader_ReadRecord
                                                            sTmpDiv = oMyDalLRS.Reader_GetString("Div", True)
                                                            If Not EmptyString(sTmpDiv) Then
                                                                If Not EmptyString(sCurrentDiv) Then
                                                                    If sTmpDiv <> sCurrentDiv Then
                                                                        '250615 - no boxes
                                                                        Err.Raise(35102, "Visma_ConvertFromCXtoBB " & LRS(35102, Nothing, Nothing, Nothing))
                                                                    End If
                                                                Else
                                                                    sCurrentDiv = sTmpDiv
                                                                End If
                                                            Else
                                                                If Not EmptyString(sCurrentDiv) Then
                                                                    If sCurrentDiv <> "QQTOMQQ" Then
                                                                        Err.Raise(35102, "Visma_ConvertFromCXtoBB " & LRS(35102, Nothing, Nothing, Nothing))
                                                                    End If
                                                                Else
                                                                    sCurrentDiv = "QQTOMQQ"
                                                                End If
                                                            End If
                                                        Loop
                                                    End If
                                                Else
                                                    Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyDalLRS.ErrorMessage)
                                                End If
                                                ' Each client's BPart reader is closed before the
                                                ' next client reuses oMyDalLRS.
                                                oMyDalLRS.Reader_Close()

                                            Loop
                                        End If
                                    Else
                                        Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyDal.ErrorMessage)
                                    End If
                                    oMyDal.Reader_Close()

                                    sMySQL = "INSERT INTO " & sBBDatabase & ".dbo.bbParameter(ParameterId, BB_Id, LRS_ID, ProfileId, Value, AllowedValues, " & _
                                    "ParameterType, DataType, ChDt, ChTm, ChUsr) VALUES("
                                    sMySQL = sMySQL & oMyCXDal.Reader_GetString("ExportParameterId", True) & ", '"
                                    ' The marker is turned back into an empty string so it never
                                    ' reaches the database.
                                    If sCurrentDiv = "QQTOMQQ" Then
                                        sCurrentDiv = ""
                                    End If
                                    ' BB_Id is the parameter followed by the division between #
                                    ' signs. 'SEQ#1001' with Div A gives 'SEQ#1001#A#', and with
                                    ' no division it gives 'SEQ#1001##'.
                                    sMySQL = sMySQL & Replace(oMyCXDal.Reader_GetString("Parameter", True), "'", "''") & "#" & Replace(sCurrentDiv, "'", "''") & "#', "
                                    sMySQL = sMySQL & sTmpString & ", "
                                    ' ProfileId takes the ExportID, which for export rows is also
                                    ' their bbProfile ID.
                                    sMySQL = sMySQL & oMyCXDal.Reader_GetString("ExportID", True) & ", '"
                                    sMySQL = sMySQL & Replace(oMyCXDal.Reader_GetString("Value1", True), "'", "''") & "', '"
                                    sMySQL = sMySQL & Replace(oMyCXDal.Reader_GetString("Value2", True), "'", "''") & "', "
                                    ' ParameterType and DataType are copied unquoted as numbers.
                                    sMySQL = sMySQL & oMyCXDal.Reader_GetString("ParameterType", True) & ", "
                                    sMySQL = sMySQL & oMyCXDal.Reader_GetString("DataType", True)
                                    sMySQL = sMySQL & ", CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & Replace(sUser, "'", "''") & "')"
                                Else

                                    sMySQL = "INSERT INTO " & sBBDatabase & ".dbo.bbParameter(ParameterId, BB_Id, LRS_ID, ProfileId, Value, AllowedValues, " & _
                                    "ParameterType, DataType, ChDt, ChTm, ChUsr) VALUES("
                                    sMySQL = sMySQL & oMyCXDal.Reader_GetString("ExportParameterId", True) & ", '"
                                    ' Outside the SEQ# case, BB_Id is the CX StringId itself,
                                    ' quoted.
                                    sMySQL = sMySQL & Replace(oMyCXDal.Reader_GetString("StringId", True), "'", "''") & "', "
                                    sMySQL = sMySQL & sTmpString & ", "
                                    sMySQL = sMySQL & oMyCXDal.Reader_GetString("ExportID", True) & ", '"
                                    ' For LRS ID 35018, Value1 is not copied: the fixed text
                                    ' tested here becomes 4 and any other value becomes 0. Value2
                                    ' is copied as usual.
                                    If sTmpString = "35018" Then 'Formatspesifikt oppdragsnummer
                                        ' Export format for Miderel (3 eller 4) was fixed number ("Miderel") before starting PelnoVik.
                                        If oMyCXDal.Reader_GetString("Value1", True) = "Miderel" Then
                                            sMySQL = sMySQL & "4', '"
                                        Else
                                            sMySQL = sMySQL & "0', '"
                                        End If
                                        sMySQL = sMySQL & Replace(oMyCXDal.Reader_GetString("Value2", True), "'", "''") & "', "
                                    Else
                                        sMySQL = sMySQL & Replace(oMyCXDal.Reader_GetString("Value1", True), "'", "''") & "', '"
                                        sMySQL = sMySQL & Replace(oMyCXDal.Reader_GetString("Value2", True), "'", "''") & "', "

                                    End If

                                    sMySQL = sMySQL & oMyCXDal.Reader_GetString("ParameterType", True) & ", "
                                    sMySQL = sMySQL & oMyCXDal.Reader_GetString("DataType", True)
                                    sMySQL = sMySQL & ", CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & Replace(sUser, "'", "''") & "')"


                                End If


                                ' Insert record
                                oMyDalExe.SQL = sMySQL

                                ' Both branches end in the same insert, checked like every other
                                ' one: a failed call or zero rows affected throws.
                                If oMyDalExe.ExecuteNonQuery Then
                                    If oMyDalExe.RecordsAffected = 0 Then
                                        Throw New Exception("Visma_ConvertFromCXtoBB" & vbCrLf & LRS(35209, sMySQL, "0", Nothing)) ' The record was not updated when running this SQL:
                                    Else

                                    End If
                                Else
                                    Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDalExe.ErrorMessage)
                                End If
                            End If
                        End If
                    End While
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyCXDal.ErrorMessage)
            End If

            sMyClientName = ""
            ' The commit comes only after all five stages; any throw before this point leaves the
            ' rollback to the Catch.
            oMyDalExe.TEST_CommitTrans()


            ' The connections are closed and cleared after the commit. The same checks repeat in
            ' the Catch, so a failure closes them too.
            If Not oMyDalExe Is Nothing Then
                oMyDalExe.Close()
                oMyDalExe = Nothing
            End If
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            If Not oMyDalLRS Is Nothing Then
                oMyDalLRS.Close()
                oMyDalLRS = Nothing
            End If
            Visma_ConvertFromCXtoBB = True
            iProgressCounter = 100
            ' The form is set to 100 percent and Pause(1) runs before the form is closed and
            ' cleared.
            If bShowProgress Then
                oFrmProgress.txtProgress.Text = LRS(35273, Str(iProgressCounter), Nothing, Nothing) '% Complete"
                oFrmProgress.prgProgress.Value = iProgressCounter
                System.Windows.Forms.Application.DoEvents()
                Pause(1)
                oFrmProgress.Close()
                oFrmProgress = Nothing
            End If


        Catch ex As Exception
            ' The rollback runs before the write connection is closed, because the transaction is
            ' on oMyDalExe.
            If bTransactionOpen Then
                oMyDalExe.TEST_Rollback()
                bTransactionOpen = False
            End If

            If Not oMyDalExe Is Nothing Then
                oMyDalExe.Close()
                oMyDalExe = Nothing
            End If
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            If Not oMyDalLRS Is Nothing Then
                oMyDalLRS.Close()
                oMyDalLRS = Nothing
            End If
            Visma_ConvertFromCXtoBB = False
            Pause(1)
            If bShowProgress Then
                oFrmProgress.Close()
                oFrmProgress = Nothing
            End If
            ' The rethrown message adds the last SQL text built, which for a failing nested lookup
            ' is that lookup's statement, and the bank name while one is set. Only ex.Message is
            ' carried over, not the original exception object.
            If Not EmptyString(sMySQL) Then
                If Not EmptyString(sMyClientName) Then
                    Throw New Exception("Visma_ConvertFromCXtoBB" & vbCrLf & "Bank: " & sMyClientName & vbCrLf & ex.Message & vbCrLf & "SQL: " & sMySQL)
                Else
                    Throw New Exception("Visma_ConvertFromCXtoBB" & vbCrLf & ex.Message & vbCrLf & "SQL: " & sMySQL)
                End If
            Else
                If Not EmptyString(sMyClientName) Then
                    Throw New Exception("Visma_ConvertFromCXtoBB" & vbCrLf & "Bank: " & sMyClientName & vbCrLf & ex.Message)
                Else
                    Throw New Exception("Visma_ConvertFromCXtoBB" & vbCrLf & ex.Message)
                End If
            End If
        End Try

    End Function
#End If
End Module
