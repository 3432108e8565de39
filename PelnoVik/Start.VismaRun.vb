Option Strict Off
Option Explicit On

Partial Module Start

#Region "Visma Payment - the run"

    ''' <summary>
    ''' Visma mode's run, started by frmVisma_Start. The command line (VismaCommandLine) tells the
    ''' job: with /U the open payment lines of Visma Business are read for each client of the
    ''' PelnoVik database (bbClient) into oBabelFiles, shown in frmVisma_GridPayments, and the
    ''' approved ones written by the client's export profile to its Path_File and marked exported;
    ''' with /D the files found at Path_File of the import profiles (chosen in
    ''' frmVisma_SelectImportProfiles when several groups have them) are read, and the bank's
    ''' answers mark the payment lines accepted or rejected, while incoming payments are posted.
    ''' Progress and messages go to frmStart. Returns False when the run stops on an error, which
    ''' is shown and written to oBabelLog.
    ''' </summary>
    Public Function Visma_ImportExport(ByVal sParameters() As String, ByVal frmStart As frmVisma_Start, ByRef oBabelFiles As valdeNia.BabelFiles, ByVal oBabelLog As vbLog.vbLogging) As Boolean
        Dim oCmd As New VismaCommandLine
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim oMyDal2 As valdeNia.DAL = Nothing
        Dim oMyDalUpdate As valdeNia.DAL = Nothing
        Dim sErrorString As String = ""
        Dim sStep As String = ""
        Dim bOK As Boolean = False

        Try
            sStep = "ConnectToVismaBusinessDB"
            oMyDal = ConnectToVismaBusinessDB(False, sErrorString, True)
            oMyDal2 = ConnectToVismaBusinessDB(False, sErrorString, True)
            oMyDalUpdate = ConnectToVismaBusinessDB(False, sErrorString, True)

            ' A new PelnoVik database is made here the first time, with its views.
            sStep = "Visma_PelnoVikProfileGroupExists"
            Visma_PelnoVikProfileGroupExists(oMyDal, oCmd.BBDatabase, oCmd.SystemDatabase, oCmd.User)
            oMyDal.Reader_Close()
            Visma_CheckVersion(oCmd.User, oMyDal, oCmd.BBDatabase, frmStart, Nothing)
            sStep = "Visma_CheckIfBBViewsExists"
            Visma_CheckIfBBViewsExists(oMyDal, oMyDal2, oCmd.SystemDatabase, oCmd.BBDatabase, oCmd.UID, oCmd.PWD, oCmd.Instance, False, Nothing, frmStart)

            oBabelFiles = New valdeNia.BabelFiles
            If oCmd.IsExport Then
                sStep = "Visma_Export"
                bOK = Visma_Export(oCmd, oBabelFiles, oMyDal, oMyDalUpdate, frmStart, oBabelLog)
            ElseIf oCmd.IsImport Then
                sStep = "Visma_Import"
                bOK = Visma_Import(oCmd, oBabelFiles, oMyDal, oMyDal2, oMyDalUpdate, frmStart, oBabelLog)
            End If

        Catch ex As Exception
            bOK = False
            Visma_ShowStatus(frmStart, sStep & ": " & ex.Message)
            If Not oBabelLog Is Nothing Then
                oBabelLog.Heading = "Visma Payment (PelnoVik) error: "
                oBabelLog.AddLogEvent(sStep & vbCrLf & ex.Message, vbLog.vbLogEventTypeEnum.Error)
            End If
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Visma Payment (PelnoVik)")
        Finally
            For Each oDal As valdeNia.DAL In New valdeNia.DAL() {oMyDal, oMyDal2, oMyDalUpdate}
                If Not oDal Is Nothing Then oDal.Close()
            Next
        End Try

        Visma_ImportExport = bOK
    End Function

    ''' <summary>
    ''' /U: one BabelFile for each client whose company is among the user's companies, read from
    ''' the company database's payment lines for the client's business partner, account and the
    ''' payment type of its export profile's format. Returns False when nothing was exported.
    ''' </summary>
    Private Function Visma_Export(ByVal oCmd As VismaCommandLine, ByRef oBabelFiles As valdeNia.BabelFiles, ByVal oMyDal As valdeNia.DAL, ByVal oMyDalUpdate As valdeNia.DAL, ByVal frmStart As frmVisma_Start, ByVal oBabelLog As vbLog.vbLogging) As Boolean
        Dim aCompanies(,) As String
        Dim aVismaProfileArray(,) As String
        Dim bOnlyActivePayment As Boolean
        Dim sActiveCompany As String = oCmd.ActiveCompany
        Dim sSystemDatabase As String = oCmd.SystemDatabase
        Dim sBBDatabase As String = oCmd.BBDatabase
        Dim sUser As String = oCmd.User
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oExport As valdeNia.BabelExport
        Dim frmGrid As frmVisma_GridPayments
        Dim bBackup As Boolean, bSplitReportPerAccount As Boolean
        Dim iActionHistory As Integer, iDelDays As Integer, iProfileID As Integer
        Dim sFilenameOut As String = "", sBackupFolder As String = "", sProfileName As String = ""
        Dim sExportName As String = "", sBank As String = "", sAdditionalNo As String = ""
        Dim sSQL As String
        Dim i As Integer, j As Integer, n As Integer
        Dim bExported As Boolean = False

        ' Companies of the user; with OnlyActivePayment only the active company and its line.
        aCompanies = Visma_RetrieveCompaniesAndPayments(sActiveCompany, bOnlyActivePayment, sUser, oMyDal, sSystemDatabase)
        oMyDal.Reader_Close()
        If bOnlyActivePayment Or aCompanies Is Nothing Then
            ReDim aCompanies(1, 0)
            aCompanies(0, 0) = sActiveCompany
            ' The company database is F followed by the company number (Visma_FindDatabaseName).
            aCompanies(1, 0) = CStr(Val(Mid(sActiveCompany, 2)))
        End If

        ' Rows: 0 company database, 1 company number, 2 business partner, 3 our payment account,
        ' 4 payment type, 5 format, 6 profile group, 7 export profile, 8 client.
        ' The clients of each company in turn, picked by their FrmNo from all the clients' rows.
        n = -1
        sSQL = "SELECT C.FrmNo, C.ClientId, C.BPartNo, C.AccountNo, C.ProfileGroupId, P.ProfileId, P.FormatId, F.TypeOfPayment FROM " & sBBDatabase & ".dbo.bbClient C, " & sBBDatabase & ".dbo.bbProfile P, " & sBBDatabase & ".dbo.bbFormat F WHERE P.ProfileGroupId = C.ProfileGroupId AND P.Export = 'True' AND F.FormatID = P.FormatId ORDER BY C.ClientId"
        For i = 0 To UBound(aCompanies, 2)
            oMyDal.SQL = sSQL
            If Not oMyDal.Reader_Execute() Then
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage & vbCrLf & "SQL: " & sSQL)
            End If
            Do While oMyDal.Reader_ReadRecord
                If Val(oMyDal.Reader_GetString("FrmNo")) <> Val(aCompanies(1, i)) Then Continue Do
                n = n + 1
                ReDim Preserve aVismaProfileArray(8, n)
                aVismaProfileArray(0, n) = aCompanies(0, i)
                aVismaProfileArray(1, n) = aCompanies(1, i)
                aVismaProfileArray(2, n) = oMyDal.Reader_GetString("BPartNo")
                aVismaProfileArray(3, n) = oMyDal.Reader_GetString("AccountNo")
                aVismaProfileArray(4, n) = oMyDal.Reader_GetString("TypeOfPayment")
                aVismaProfileArray(5, n) = oMyDal.Reader_GetString("FormatId")
                aVismaProfileArray(6, n) = oMyDal.Reader_GetString("ProfileGroupId")
                aVismaProfileArray(7, n) = oMyDal.Reader_GetString("ProfileId")
                aVismaProfileArray(8, n) = oMyDal.Reader_GetString("ClientId")
            Loop
            oMyDal.Reader_Close()
        Next i
        If n < 0 Then
            ' No client is set up for these companies (Setup, Clients)
            MsgBox(LRS(35207), MsgBoxStyle.Exclamation, "Visma Payment (PelnoVik)")
            Return False
        End If

        ' Read the payment lines
        For i = 0 To n
            Visma_ShowStatus(frmStart, aVismaProfileArray(0, i) & ": " & aVismaProfileArray(3, i), (i + 1) / (n + 1) * 100)
            If Not Visma_RetrieveFileSetupInfo(oMyDal, sSystemDatabase, aVismaProfileArray, i, bBackup, iActionHistory, iDelDays, bSplitReportPerAccount, sFilenameOut, sBackupFolder, iProfileID, sProfileName, sExportName, sBank, sAdditionalNo, sBBDatabase) Then
                Return False
            End If
            oBabelFile = oBabelFiles.Add()
            oBabelFile.VB_ProfileInUse = False
            oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Visma_Database
            oBabelFile.ExportFormat = CInt(aVismaProfileArray(5, i))
            oBabelFile.VB_FilenameInNo = iProfileID
            oBabelFile.Visma_DatabaseName = aVismaProfileArray(0, i)
            oBabelFile.Visma_FrmNo = aVismaProfileArray(1, i)
            oBabelFile.Visma_BPartNo = aVismaProfileArray(2, i)
            oBabelFile.Visma_OurPmtAcc = aVismaProfileArray(3, i)
            oBabelFile.Visma_TypeOfPayment = aVismaProfileArray(4, i)
            oBabelFile.Visma_ActivePayment = If(bOnlyActivePayment, oCmd.ActivePaymentLine, "")
            oBabelFile.Visma_ProfileID = CStr(iProfileID)
            oBabelFile.Visma_ProfileGroupName = sProfileName
            oBabelFile.Visma_SystemDatabase = sSystemDatabase
            oBabelFile.Visma_User = sUser
            oBabelFile.ConnectionToExternalDatabase = oMyDal
            oBabelFile.Import()
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    oPayment.VB_FilenameOut_ID = iProfileID
                Next oPayment
            Next oBatch
            Visma_TreatSpecificFormats(oBabelFile, iPelnoVikCancel, oMyDal, sSystemDatabase, sUser, sBBDatabase)
        Next i

        ' The user approves the payments
        frmGrid = New frmVisma_GridPayments
        frmGrid.ExportMode(True)
        frmGrid.BabelFiles = oBabelFiles
        frmGrid.ShowDialog(frmStart)
        If frmGrid.DialogResult() <> 1 Then
            Visma_ShowStatus(frmStart, LRS(35116))
            Return False
        End If
        Visma_CheckIfAllPaymentlinesAreUnselected(oBabelFiles)

        ' Write each client's approved payments by its export profile, then mark them in Visma
        For i = 0 To n
            oBabelFile = oBabelFiles.Item(i + 1)
            j = 0
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If Not oPayment.Exported Then j = j + 1
                Next oPayment
            Next oBatch
            If j > 0 Then
                Visma_RetrieveFileSetupInfo(oMyDal, sSystemDatabase, aVismaProfileArray, i, bBackup, iActionHistory, iDelDays, bSplitReportPerAccount, sFilenameOut, sBackupFolder, iProfileID, sProfileName, sExportName, sBank, sAdditionalNo, sBBDatabase)
                Visma_ShowStatus(frmStart, sExportName & ": " & sFilenameOut)
                oExport = New valdeNia.BabelExport
                oExport.BabelFiles = oBabelFiles
                oExport.BabelFile = oBabelFile
                oExport.ExportFormat = oBabelFile.ExportFormat
                oExport.FILE_Name = sFilenameOut
                oExport.VB_Format_ID = iProfileID
                oExport.VB_FilenameInNo = iProfileID
                oExport.VB_I_Account = aVismaProfileArray(3, i)
                oExport.VB_CompanyNo = sAdditionalNo
                oExport.VB_MultiFiles = False
                oExport.FILE_OverWrite = Not bBackup
                oExport.Silent = True
                oExport.ConnectionReadToExternalDatabase = oMyDal
                oExport.ConnectionUpdateToExternalDatabase = oMyDalUpdate
                If Not oExport.Export() Then
                    Throw New Exception(oExport.ERR_Message)
                End If
                Visma_UpdateStatusToExported(oBabelFiles, oMyDal, oMyDalUpdate, sUser, CStr(iProfileID))
                If bBackup Then
                    Visma_BackupExport(sFilenameOut, iDelDays, aVismaProfileArray(8, i), Not oBabelLog Is Nothing, oBabelLog)
                End If
                bExported = True
            End If
        Next i

        Visma_ShowStatus(frmStart, LRS(35110), 100)
        Return bExported
    End Function

    ''' <summary>
    ''' /D: reads each file at Path_File of the chosen import profiles. A return file of outgoing
    ''' payments marks their lines accepted or rejected; incoming payments are posted.
    ''' </summary>
    Private Function Visma_Import(ByVal oCmd As VismaCommandLine, ByRef oBabelFiles As valdeNia.BabelFiles, ByVal oMyDal As valdeNia.DAL, ByVal oMyDal2 As valdeNia.DAL, ByVal oMyDalUpdate As valdeNia.DAL, ByVal frmStart As frmVisma_Start, ByVal oBabelLog As vbLog.vbLogging) As Boolean
        Dim sSystemDatabase As String = oCmd.SystemDatabase
        Dim sBBDatabase As String = oCmd.BBDatabase
        Dim sUser As String = oCmd.User
        Dim aProfileArray(,) As String
        Dim aVismaImportArray(,) As String
        Dim aGroups As New Collection
        Dim frmSelect As frmVisma_SelectImportProfiles
        Dim oBabelFile As valdeNia.BabelFile
        Dim sSQL As String
        Dim sPath As String, sFilename As String, sKind As String, sDate As String = ""
        Dim bBackup As Boolean, iDelDays As Integer
        Dim i As Integer, n As Integer, nFiles As Integer = -1
        Dim bImported As Boolean = False

        ' Rows: 0 profile, 1 name, 2 Path_File, 3 profile group, 4 format, 5 selected
        n = -1
        sSQL = "SELECT P.ProfileId, P.ProfileName, P.Path_File, P.ProfileGroupId, P.FormatId FROM " & sBBDatabase & ".dbo.bbProfile P WHERE P.Export = 'False' ORDER BY P.ProfileGroupId, P.ProfileId"
        oMyDal.SQL = sSQL
        If Not oMyDal.Reader_Execute() Then
            Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage & vbCrLf & "SQL: " & sSQL)
        End If
        Do While oMyDal.Reader_ReadRecord
            n = n + 1
            ReDim Preserve aProfileArray(5, n)
            aProfileArray(0, n) = oMyDal.Reader_GetString("ProfileId")
            aProfileArray(1, n) = oMyDal.Reader_GetString("ProfileName")
            aProfileArray(2, n) = oMyDal.Reader_GetString("Path_File")
            aProfileArray(3, n) = oMyDal.Reader_GetString("ProfileGroupId")
            aProfileArray(4, n) = oMyDal.Reader_GetString("FormatId")
            aProfileArray(5, n) = "True"
            If Not aGroups.Contains(aProfileArray(3, n)) Then aGroups.Add(aProfileArray(3, n), aProfileArray(3, n))
        Loop
        oMyDal.Reader_Close()
        If n < 0 Then
            MsgBox(LRS(35207), MsgBoxStyle.Exclamation, "Visma Payment (PelnoVik)")
            Return False
        End If

        ' Import profiles of more than one group: the user picks the groups
        If aGroups.Count > 1 Then
            frmSelect = New frmVisma_SelectImportProfiles
            frmSelect.SetProfileArray(aProfileArray)
            frmSelect.ShowDialog(frmStart)
            If Not frmSelect.DialogResult() Then Return False
            aProfileArray = frmSelect.GetProfileArray()
        End If

        Visma_RetrieveBackupInfo(oMyDal, sSystemDatabase, bBackup, iDelDays)
        oMyDal.Reader_Close()

        For i = 0 To n
            If aProfileArray(5, i) = "True" And Not EmptyString(aProfileArray(2, i)) Then
                sKind = VISMA_DetectTypeOfImportFile(aProfileArray(4, i), aProfileArray(2, i))
                ' Path_File names a file or a pattern of files (folder\*.*)
                sPath = aProfileArray(2, i)
                If IO.Directory.Exists(sPath) Then sPath = sPath.TrimEnd("\"c) & "\*.*"
                sFilename = Dir(sPath)
                Do While Not EmptyString(sFilename)
                    sFilename = Left(sPath, InStrRev(sPath, "\")) & sFilename
                    Visma_ShowStatus(frmStart, aProfileArray(1, i) & ": " & sFilename, (i + 1) / (n + 1) * 100)

                    oBabelFile = oBabelFiles.Add()
                    oBabelFile.VB_ProfileInUse = False
                    oBabelFile.FilenameIn = sFilename
                    oBabelFile.ImportFormat = CInt(aProfileArray(4, i))
                    If oBabelFile.ImportFormat = 996 Then
                        ' Autodetect incoming
                        oBabelFile.ImportFormat = DetectFileFormat(sFilename, False)
                    End If
                    oBabelFile.VB_FilenameInNo = CInt(aProfileArray(0, i))
                    oBabelFile.Visma_ProfileID = aProfileArray(0, i)
                    oBabelFile.Visma_SystemDatabase = sSystemDatabase
                    oBabelFile.Visma_User = sUser
                    oBabelFile.Import()

                    ' A file read before is not read again; its message reference is the key
                    oBabelFile.EDI_MessageNo = bb_utils.CreateMessageReference(oBabelFile, 0)
                    If VISMA_CheckForDoubleImport(CInt(aProfileArray(0, i)), oBabelFile.EDI_MessageNo, CStr(oBabelFile.BankByCode), oBabelFile.ImportFormat, sFilename, False, False, sDate, sBBDatabase) Then
                        If sKind = "1" Then
                            ' The bank's answer to exported payments
                            Visma_FindPaymentLinesFromISOReference(oBabelFile, sBBDatabase, oMyDal)
                            If oBabelFile.StatusCode = "02" Or EmptyString(oBabelFile.StatusCode) Or oBabelFile.StatusCode = "00" Or oBabelFile.StatusCode = "01" Then
                                Visma_UpdateStatusToAccepted(oBabelFile, oMyDal, sUser)
                            Else
                                Visma_UpdateRejectedBabel(oMyDal, oBabelFile, sUser)
                            End If
                        Else
                            Visma_UpdateStatusToPostedForIncomingPayments(oBabelFile, oMyDal, sSystemDatabase, sUser, sBBDatabase, oMyDal2, oMyDalUpdate)
                        End If
                        VISMA_CheckForDoubleImport(CInt(aProfileArray(0, i)), oBabelFile.EDI_MessageNo, CStr(oBabelFile.BankByCode), oBabelFile.ImportFormat, sFilename, True, True, sDate, sBBDatabase)
                        nFiles = nFiles + 1
                        ReDim Preserve aVismaImportArray(5, nFiles)
                        aVismaImportArray(0, nFiles) = sFilename
                        aVismaImportArray(5, nFiles) = CStr(bBackup)
                        bImported = True
                    End If
                    sFilename = Dir()
                Loop
            End If
        Next i
        VISMA_SetInProgressFlagToFalse(sBBDatabase)

        If bImported Then
            ' The files read, to look at
            Dim frmGrid As New frmVisma_GridPayments
            frmGrid.ExportMode(False)
            frmGrid.BabelFiles = oBabelFiles
            frmGrid.ShowDialog(frmStart)
            Visma_BackupImport(aVismaImportArray, iDelDays, Not oBabelLog Is Nothing, oBabelLog)
        End If
        Visma_ShowStatus(frmStart, LRS(50709), 100)
        Return bImported
    End Function

    ''' <summary>
    ''' Checks the PelnoVik database's version (bbSetup.bbDBVersion) against the one this program
    ''' makes, and brings an older database and the system database's note of it (EftInf, PK 2)
    ''' up to it. Progress shows on whichever form is given.
    ''' </summary>
    Public Function Visma_CheckVersion(ByVal sUser As String, ByVal oMyDal As valdeNia.DAL, ByVal sBBDatabase As String, Optional ByVal frmStart As frmVisma_Start = Nothing, Optional ByVal frmSetup As frmVisma_Setup = Nothing) As Boolean
        ' The version Visma_CreateBBDb writes
        Const sVersion As String = "1.0.0"
        Dim sDBVersion As String = ""
        Dim oCmd As New VismaCommandLine

        oMyDal.SQL = "SELECT bbDBVersion FROM " & sBBDatabase & ".dbo.bbSetup WHERE PKID = 1"
        If Not oMyDal.Reader_Execute() Then
            Throw New Exception("Visma_CheckVersion" & vbCrLf & LRSCommon(45002) & oMyDal.ErrorMessage)
        End If
        If oMyDal.Reader_ReadRecord Then sDBVersion = oMyDal.Reader_GetString("bbDBVersion")
        oMyDal.Reader_Close()

        If Not EmptyString(sDBVersion) And sDBVersion <> sVersion Then
            If Not frmStart Is Nothing Then frmStart.txtStatus.Text = LRS(35284) & " " & sDBVersion & " -> " & sVersion
            If Not frmSetup Is Nothing Then frmSetup.prgActionProgress.Visible = True
            oMyDal.SQL = "UPDATE " & sBBDatabase & ".dbo.bbSetup SET bbDBVersion = '" & sVersion & "' WHERE PKID = 1"
            oMyDal.ExecuteNonQuery()
            oMyDal.SQL = "UPDATE " & oCmd.SystemDatabase & ".dbo.EftInf SET EftVer = '" & sVersion & "' WHERE PK = 2"
            oMyDal.ExecuteNonQuery()
            If Not frmSetup Is Nothing Then frmSetup.prgActionProgress.Visible = False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Shows a line of progress in frmVisma_Start's status box and, from 0 to 100, on its bar.
    ''' </summary>
    Private Sub Visma_ShowStatus(ByVal frmStart As frmVisma_Start, ByVal sText As String, Optional ByVal nPercent As Double = -1)
        If frmStart Is Nothing Then Exit Sub
        frmStart.txtStatus.Text = frmStart.txtStatus.Text & sText & vbCrLf
        If nPercent >= 0 Then
            frmStart.prgActionProgress.Visible = True
            frmStart.prgActionProgress.Value = CInt(Math.Min(100, nPercent))
        End If
        System.Windows.Forms.Application.DoEvents()
    End Sub

#End Region

End Module
