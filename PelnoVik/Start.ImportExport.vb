Option Strict Off
Option Explicit On

Imports valdeNia

Partial Module Start

    ''' <summary>
    ''' Runs the file setups named in aSetups (their short names, iNoOfSetups of them) of oProfile:
    ''' imports each setup's input files (FileNameIn1-3, wildcards allowed) into one BabelFiles,
    ''' runs the setup's customer treatment (TestForTreatSpecial) and the general ones, and exports
    ''' through PrepareExport and ExportBabel to the files of its output setup, adding PGP, secure
    ''' envelope and AUTACK as that setup asks. Then it checks that every payment was exported,
    ''' takes the backups and renames the input files not backed up to .old. It logs the files read
    ''' and planned, and runs the setup's reports after the import, the treatments and the export.
    ''' With bImport False nothing is read from files: the payments are oOwnerForm's export object
    ''' (frmStart.GetExportObject, retrieved from matching), and after the export the matched ones
    ''' leave the matching tables when bRemoveExported, and the statistics are updated. With
    ''' bMatchSave the imported payments are saved for matching (MATCH_SaveData with
    ''' bMatchAddToExisting and bMatchUseProfile) instead of being exported, and the import
    ''' information is kept until they are. bSilent, or the setup's Silent, shows no messages;
    ''' oBabelLog, or the setup's own log when it is Nothing, gets them. sSpecial goes to the export.
    ''' bShowProgress shows the progress window. Returns False when a setup is not found, has no
    ''' input file, or its import, treatment or export fails.
    ''' </summary>
    Public Function ImportExport(ByRef aSetups() As String, ByRef oProfile As Profile, ByVal iNoOfSetups As Short, ByVal bImport As Boolean, ByVal bExport As Boolean, ByVal oBabelLog As vbLog.vbLogging, ByVal bMatchSave As Boolean, ByVal bMatchAddToExisting As Boolean, ByVal bMatchUseProfile As Boolean, ByVal oOwnerForm As System.Windows.Forms.Form, ByVal sSpecial As String, ByVal bSilent As Boolean, ByVal bRemoveExported As Boolean, ByVal bShowProgress As Boolean) As Boolean
        Dim oFilesetup As FileSetup
        Dim oFilesetupOut As FileSetup
        Dim oBabelFiles As BabelFiles
        Dim aImportInformation(,) As String
        Dim aExportInformation(,) As String
        Dim sShortname As String
        Dim sFilename As String
        Dim sMask As String
        Dim iSetup As Short
        Dim iFilenameNo As Short
        Dim iRun As Short
        Dim bFirstTime As Boolean
        Dim bExitFor As Boolean
        Dim bSetupSilent As Boolean
        Dim bLog As Boolean
        Dim bExportStarted As Boolean
        Dim oLog As vbLog.vbLogging
        Dim oForm As Object
        Dim sFolder As String
        Dim bReturnValue As Boolean = True

        ' The bank's list of the accounts (TBIW) comes into the clients first, when the profile
        ' names its folder.
        If Not EmptyString(oProfile.AccountsFile) Then
            Try
                CheckDnBTBIW_AccountsFile(oProfile)
            Catch ex As Exception
                ErrorHandling(Err, ex.Message, "PelnoVik", bSilent, Not oBabelLog Is Nothing, oBabelLog, Nothing)
                Return False
            End Try
        End If

        For iSetup = 0 To iNoOfSetups - 1
            sShortname = aSetups(iSetup)
            aImportInformation = Nothing
            aExportInformation = Nothing
            oBabelFiles = Nothing
            bExportStarted = False
            iNoOfFilesExported = -1
            iPelnoVikCancel = 0

            If Not ProfileValidate(sShortname, oProfile) Then
                bReturnValue = False
                Continue For
            End If
            oFilesetup = Nothing
            For Each oFilesetup In oProfile.FileSetups
                If oFilesetup.ShortName = sShortname Then Exit For
            Next oFilesetup
            bSetupSilent = bSilent Or oFilesetup.Silent

            oLog = oBabelLog
            If oLog Is Nothing And oFilesetup.Log And Not EmptyString(oFilesetup.LogFilename) Then
                oLog = New vbLog.vbLogging
                oLog.LogPath = oFilesetup.LogFilename
                oLog.LogOverWrite = oFilesetup.LogOverwrite
                oLog.AutoDeleteLines = oFilesetup.LogMaxLines
                oLog.StartLog()
            End If
            bLog = Not oLog Is Nothing
            If bLog Then
                oLog.Heading = "PelnoVik info: "
                oLog.AddLogEvent(sShortname, TraceEventType.Information)
            End If

            Try
                oFilesetupOut = oProfile.FileSetups(oFilesetup.FileSetupOut)
                If bShowProgress And Not bSetupSilent Then
                    ProgressStart(False)
                    ProgressText(LRS(60003))
                    ProgressPos(5)
                End If

                If bImport Then
                    ' One column per input file, as UpdateImportArray fills it.
                    bFirstTime = True
                    For iFilenameNo = 1 To 3
                        Select Case iFilenameNo
                            Case 1
                                sMask = oFilesetup.FileNameIn1
                            Case 2
                                sMask = oFilesetup.FileNameIn2
                            Case Else
                                sMask = oFilesetup.FileNameIn3
                        End Select
                        If Not EmptyString(sMask) Then
                            sFolder = Left(sMask, Math.Max(InStrRev(sMask, "\"), InStrRev(sMask, "/")))
                            sFilename = Dir(sMask)
                            If EmptyString(sFilename) Then
                                ReportImportError(LRS(15707, sMask), bSetupSilent, bLog, oLog)
                            End If
                            Do While Not EmptyString(sFilename)
                                aImportInformation = UpdateImportArray(bFirstTime, oFilesetup.Enum_ID, sFolder & sFilename, oFilesetup.FileSetup_ID, BabelFiles.PrintType.NoPrint, BabelFiles.PrintType.NoPrint, iFilenameNo, "", oFilesetup.Version, oFilesetup.TreatSpecial, oFilesetupOut.AutoMatch, oFilesetupOut.MatchOCR, oFilesetup.EnumBank_ID, "", oFilesetup.ValidateFormatAtImport)
                                bFirstTime = False
                                sFilename = Dir()
                            Loop
                        End If
                    Next iFilenameNo
                    If Array_IsEmpty(aImportInformation) Then
                        bReturnValue = False
                        Continue For
                    End If
                    oBabelFiles = ImportBabel(aImportInformation, oProfile, bSetupSilent, bLog, oLog, bMatchSave)
                    If bLog Then
                        For iRun = 0 To UBound(aImportInformation, 2)
                            oLog.AddLogEvent(aImportInformation(1, iRun), TraceEventType.Information)
                        Next iRun
                    End If
                Else
                    oForm = oOwnerForm
                    oBabelFiles = oForm.GetExportObject()
                End If
                If bShowProgress And Not bSetupSilent Then ProgressPos(40)
                RunReports(oBabelFiles, BabelFiles.ReportTime.After_Import, oFilesetup.FileSetup_ID, bLog, oLog)

                ' The customer treatment first; unless it says so, the general ones follow.
                bExitFor = False
                If Not EmptyString(oFilesetup.TreatSpecial) Then
                    If Not TestForTreatSpecial(oFilesetup.TreatSpecial, oBabelFiles, oFilesetup.FileSetup_ID, oProfile, bExitFor, bLog, oLog, bSetupSilent) Then
                        Throw New Exception("TestForTreatSpecial: " & oFilesetup.TreatSpecial)
                    End If
                End If
                If Not bExitFor Then
                    If Not EmptyString(oFilesetupOut.StructText) Then
                        TreatStructured(oBabelFiles, oFilesetup.FileSetup_ID, oFilesetup.TreatSpecial)
                    End If
                    TreatTelepayWrongStructure(oBabelFiles, oFilesetup.FileSetup_ID)
                End If
                If iPelnoVikCancel = -1 Then
                    bReturnValue = False
                    Continue For
                End If
                RunReports(oBabelFiles, BabelFiles.ReportTime.After_SpecialRoutine, oFilesetup.FileSetup_ID, bLog, oLog)

                If bMatchSave Then
                    If Not oBabelFiles.MATCH_SaveData(False, False, bMatchAddToExisting, False, sSpecial, bMatchUseProfile) Then
                        Throw New Exception(oBabelFiles.MATCH_ErrorText)
                    End If
                    SaveImportInformation(aImportInformation, oProfile.Company_ID)
                ElseIf bExport Then
                    If bShowProgress And Not bSetupSilent Then
                        ProgressText(LRS(60030))
                        ProgressPos(60)
                    End If
                    aExportInformation = PrepareExport(oProfile, oBabelFiles, False, bSetupSilent, bLog, oLog)
                    If Array_IsEmpty(aExportInformation) And bImport Then
                        If oBabelFiles.Count > 0 Then
                            If oBabelFiles.Item(1).ImportFormat = BabelFiles.FileType.MiderelSecureEnvelope Then
                                aExportInformation = PrepareExportSecureEnvelope(oProfile, aImportInformation)
                            End If
                        End If
                    End If
                    If iPelnoVikCancel = -1 Or Array_IsEmpty(aExportInformation) Then
                        bReturnValue = False
                        Continue For
                    End If
                    If bLog Then
                        For iRun = 0 To UBound(aExportInformation, 2)
                            oLog.AddLogEvent(aExportInformation(3, iRun), TraceEventType.Information)
                        Next iRun
                    End If

                    RunReports(oBabelFiles, BabelFiles.ReportTime.Before_Export, oFilesetup.FileSetup_ID, bLog, oLog)
                    If Not ExportBabel(aExportInformation, oBabelFiles, False, sSpecial, bLog, oLog, False, False, bExportStarted, bSetupSilent) Then
                        If bExportStarted Then CleanupExportfiles(aExportInformation, oProfile)
                        bReturnValue = False
                        Continue For
                    End If
                    CheckJCL(oProfile, aExportInformation)
                    For iRun = 0 To UBound(aExportInformation, 2)
                        If Not EmptyString(aExportInformation(3, iRun)) Then
                            If oFilesetupOut.Enum_ID = BabelFiles.FileType.PAYMULAutack Then
                                AddAutackToPaymul(aExportInformation, iRun)
                            End If
                            If oFilesetupOut.secEncrypt Or oFilesetupOut.secSign Then
                                vbSecurity.AddPGPSecurity(aExportInformation, iRun, oFilesetupOut)
                            End If
                            If oFilesetupOut.secSecureEnvelope Then
                                vbSecurity.AddSecureEnvelope(aExportInformation(3, iRun), iRun, oFilesetupOut, bSetupSilent, bLog, oLog)
                            End If
                        End If
                    Next iRun
                    ExportCheck(oBabelFiles, bSetupSilent, bLog, oLog)
                    RunReports(oBabelFiles, BabelFiles.ReportTime.After_Export, oFilesetup.FileSetup_ID, bLog, oLog)

                    If Not bImport Then
                        Statistics_Update(oBabelFiles, False, False, bSetupSilent, bLog, oLog, sSpecial)
                        If bRemoveExported Then
                            oBabelFiles.MATCH_RemoveMatchedPayments(False)
                        End If
                        DeleteImportInformation(oProfile.Company_ID, Trim(Str(oFilesetup.FileSetup_ID)), sSpecial)
                    End If
                End If

                If oProfile.Backup Or oFilesetup.BackupIn Or oFilesetupOut.BackupOut Then
                    Backup(aImportInformation, aExportInformation, oProfile, bSetupSilent, bLog, oLog, bImport, Not Array_IsEmpty(aExportInformation))
                End If
                If bImport Then
                    BB_Rename(aImportInformation, oProfile)
                End If
                RunReports(oBabelFiles, BabelFiles.ReportTime.Before_End, oFilesetup.FileSetup_ID, bLog, oLog)

                If bShowProgress And Not bSetupSilent Then
                    ProgressText(LRS(60056))
                    ProgressPos(100)
                End If

            Catch ex As valdeNia.Payment.PaymentException
                bReturnValue = False
                If bExportStarted Then CleanupExportfiles(aExportInformation, oProfile)
                ExPaymentErrorHandling(ex, "PelnoVik", bSetupSilent, bLog, oLog, aImportInformation)
            Catch ex As Exception
                bReturnValue = False
                If bExportStarted Then CleanupExportfiles(aExportInformation, oProfile)
                ErrorHandling(Err, ex.Message, "PelnoVik", bSetupSilent, bLog, oLog, aImportInformation)
            Finally
                If bShowProgress And Not bSetupSilent Then ProgressStop()
            End Try

        Next iSetup

        Return bReturnValue

    End Function

    ''' <summary>
    ''' Runs the reports the setup asks for at eTime (the Reports table's ReportWhen).
    ''' </summary>
    Private Sub RunReports(ByVal oBabelFiles As BabelFiles, ByVal eTime As BabelFiles.ReportTime, ByVal iFileSetup_ID As Integer, ByVal bLog As Boolean, ByVal oLog As vbLog.vbLogging)
        Dim oReport As New BabelReport

        oReport.BabelFiles = oBabelFiles
        oReport.VB_ReportTime = eTime
        oReport.LoggingActivated = bLog
        If bLog Then oReport.BabelLog = oLog
        oReport.RunReports(iFileSetup_ID)

    End Sub

    Private Sub ReportImportError(ByVal sMessage As String, ByVal bSilent As Boolean, ByVal bLog As Boolean, ByVal oLog As vbLog.vbLogging)
        If bLog Then
            oLog.Heading = "PelnoVik Warning: "
            oLog.AddLogEvent(sMessage, TraceEventType.Warning)
        End If
        If Not bSilent Then
            MsgBox(sMessage, MsgBoxStyle.Exclamation, "PelnoVik")
        End If
    End Sub

    ''' <summary>
    ''' Imports each file of aImportInformation, one column per file with the rows UpdateImportArray
    ''' fills (0 format, 1 file name, 2 file setup, 3 and 4 the reports, 5 the file number, 6 the
    ''' client, 7 the version, 8 the special, 9 the bank, 11 match OCR, 12 the CONTRL file name), into
    ''' a new BabelFiles of oProfile. A file with no setup (row 2 empty) is read without a profile in
    ''' use. With bMatchingImport the collection matches OCR payments as row 11 says. Errors reach the
    ''' caller.
    ''' </summary>
    Public Function ImportBabel(ByRef aImportInformation(,) As String, ByRef oProfile As Profile, ByVal bSilent As Boolean, ByVal bLog As Boolean, ByVal oBabelLog As vbLog.vbLogging, ByVal bMatchingImport As Boolean) As BabelFiles
        Dim oBabelFiles As BabelFiles
        Dim oBabelFile As BabelFile
        Dim oProgress As Progress
        Dim i As Integer

        oBabelFiles = New BabelFiles
        oBabelFiles.VB_Profile = oProfile
        For i = 0 To UBound(aImportInformation, 2)
            oBabelFile = oBabelFiles.Add()
            oBabelFile.VB_Profile = oProfile
            oBabelFile.ImportFormat = Val(aImportInformation(0, i))
            oBabelFile.FilenameIn = aImportInformation(1, i)
            If EmptyString(aImportInformation(2, i)) Then
                oBabelFile.VB_FileSetupID = -1
                oBabelFile.VB_ProfileInUse = False
            Else
                oBabelFile.VB_FileSetupID = Val(aImportInformation(2, i))
                oBabelFile.VB_ProfileInUse = True
            End If
            oBabelFile.REPORT_Print = Val(aImportInformation(3, i))
            oBabelFile.REPORT_Screen = Val(aImportInformation(4, i))
            oBabelFile.VB_FilenameInNo = Val(aImportInformation(5, i))
            If Not EmptyString(aImportInformation(6, i)) Then oBabelFile.ClientNo = aImportInformation(6, i)
            oBabelFile.Version = aImportInformation(7, i)
            oBabelFile.Special = aImportInformation(8, i)
            If Val(aImportInformation(9, i)) > 0 Then oBabelFile.BankByCode = Val(aImportInformation(9, i))
            If Not EmptyString(aImportInformation(12, i)) Then
                oBabelFile.EDI_CreateCONTRLMessage = True
                oBabelFile.EDI_FilenameCONTRLMessage = aImportInformation(12, i)
            End If
            oBabelFile.LoggingActivated = bLog
            If bLog Then oBabelFile.BabelLog = oBabelLog
            If Not bSilent Then
                oProgress = New Progress
                oProgress.SetImportObject(oBabelFile)
            End If
            oBabelFile.Import()
        Next i
        If bMatchingImport Then
            oBabelFiles.MATCH_MatchOCR = (aImportInformation(11, 0) = "True")
        End If

        Return oBabelFiles

    End Function

    ''' <summary>
    ''' Removes payments before an export: with bRemoveExported those already exported, and with a
    ''' filter those whose field matches it. sFilter is a field name, DATE_BOOK (the payment date,
    ''' yyyyMMdd) or E_ACCOUNT, ending in "&gt;" or "&lt;" to remove values after or before sValue;
    ''' else FilterCheck compares, so * and ? may stand in sValue. Batches and files left empty go.
    ''' The filter covers all files; iFileSetup_ID and sSpecial are the callers' context. Returns
    ''' False on an error.
    ''' </summary>
    Public Function TreatFilter(ByRef oBabelFiles As BabelFiles, ByVal iFileSetup_ID As Integer, ByVal bRemoveExported As Boolean, ByVal sFilter As String, ByVal sValue As String, ByVal sSpecial As String) As Boolean
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim lFile As Integer, lBatch As Integer, lPayment As Integer
        Dim sField As String
        Dim sCompare As String = ""
        Dim sPaymentValue As String
        Dim bRemove As Boolean

        Try
            sField = UCase(Trim(sFilter))
            If Right(sField, 1) = ">" Or Right(sField, 1) = "<" Then
                sCompare = Right(sField, 1)
                sField = Left(sField, Len(sField) - 1)
            End If
            For lFile = oBabelFiles.Count To 1 Step -1
                oBabelFile = oBabelFiles.Item(lFile)
                For lBatch = oBabelFile.Batches.Count To 1 Step -1
                    oBatch = oBabelFile.Batches.Item(lBatch)
                    For lPayment = oBatch.Payments.Count To 1 Step -1
                        oPayment = oBatch.Payments.Item(lPayment)
                        bRemove = bRemoveExported And oPayment.Exported
                        If Not bRemove And Not EmptyString(sField) Then
                            Select Case sField
                                Case "DATE_BOOK"
                                    sPaymentValue = oPayment.DATE_Payment
                                Case "E_ACCOUNT"
                                    sPaymentValue = oPayment.E_Account
                                Case Else
                                    Throw New Exception("TreatFilter: " & sFilter)
                            End Select
                            Select Case sCompare
                                Case ">"
                                    bRemove = sPaymentValue > sValue
                                Case "<"
                                    bRemove = sPaymentValue < sValue
                                Case Else
                                    bRemove = FilterCheck(sPaymentValue, sValue)
                            End Select
                        End If
                        If bRemove Then oBatch.Payments.Remove(lPayment)
                    Next lPayment
                    If oBatch.Payments.Count = 0 Then oBabelFile.Batches.Remove(lBatch)
                Next lBatch
                If oBabelFile.Batches.Count = 0 Then oBabelFiles.Remove(lFile)
            Next lFile
            Return True
        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The KAR check (account owner lookup) run on the first iNoOfAccounts accounts of the profile's
    ''' clients against the profile's company number, each result shown as the Test KAR menu shows
    ''' it.
    ''' </summary>
    Public Sub KARTest(ByVal oProfile As Profile, ByVal iNoOfAccounts As Integer)
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oAccount As Account
        Dim sOwner As String = ""
        Dim sAddress As String = ""
        Dim sError As String = ""
        Dim sErrorextra As String = ""
        Dim iCounter As Integer = 0

        For Each oFilesetup In oProfile.FileSetups
            For Each oClient In oFilesetup.Clients
                For Each oAccount In oClient.Accounts
                    If iCounter >= iNoOfAccounts Then Exit Sub
                    iCounter = iCounter + 1
                    Try
                        bb_utils.verifyAccountOwner(sOwner, sAddress, oProfile.CompanyNo, oAccount.Account, sError, sErrorextra, True)
                        MsgBox(sError & " - " & sErrorextra, MsgBoxStyle.OkOnly, "KAR Check " & oAccount.Account)
                    Catch ex As Exception
                        MsgBox("ERROR;" & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "KAR Check " & oAccount.Account)
                    End Try
                Next oAccount
            Next oClient
        Next oFilesetup

    End Sub

    ''' <summary>
    ''' Documents the setup: the texts the user writes in frmDocumentation, around a list of the
    ''' profile's file setups, their clients and accounts and their matching, written as a text file
    ''' beside the program and named to the user.
    ''' </summary>
    Public Sub BBDocumentation()
        Dim oProfile As Profile
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oAccount As Account
        Dim oDoc As New System.Text.StringBuilder
        Dim sFilename As String

        frmDocumentation.ShowDialog()
        If frmDocumentation.bContinue Then
            oProfile = New Profile
            oProfile.Load(1)
            With frmDocumentation
                oDoc.AppendLine(.txtStartHeader.Text).AppendLine(.txtStartBody.Text).AppendLine()
                oDoc.AppendLine(.txtProfilesHeader.Text).AppendLine(.txtProfilesBody.Text)
                For Each oFilesetup In oProfile.FileSetups
                    oDoc.AppendLine(oFilesetup.ShortName & vbTab & oFilesetup.Description & vbTab & bb_utils.GetEnumFileType(oFilesetup.Enum_ID))
                    If Not EmptyString(oFilesetup.FileNameIn1) Then oDoc.AppendLine(vbTab & oFilesetup.FileNameIn1)
                    If Not EmptyString(oFilesetup.FileNameOut1) Then oDoc.AppendLine(vbTab & oFilesetup.FileNameOut1)
                Next oFilesetup
                oDoc.AppendLine().AppendLine(.txtClientsHeader.Text).AppendLine(.txtClientsBody.Text)
                For Each oFilesetup In oProfile.FileSetups
                    For Each oClient In oFilesetup.Clients
                        oDoc.AppendLine(oFilesetup.ShortName & vbTab & oClient.ClientNo & vbTab & oClient.Name)
                        For Each oAccount In oClient.Accounts
                            oDoc.AppendLine(vbTab & oAccount.Account)
                        Next oAccount
                    Next oClient
                Next oFilesetup
                oDoc.AppendLine().AppendLine(.txtMatchingHeader.Text).AppendLine(.txtMatchingBody.Text)
                For Each oFilesetup In oProfile.FileSetups
                    If oFilesetup.AutoMatch Then oDoc.AppendLine(oFilesetup.ShortName & vbTab & LRS(60005))
                Next oFilesetup
                oDoc.AppendLine().AppendLine(.txtEndHeader.Text).AppendLine(.txtEndBody.Text)
            End With
            sFilename = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "PelnoVik documentation.txt")
            System.IO.File.WriteAllText(sFilename, oDoc.ToString)
            MsgBox(sFilename, MsgBoxStyle.Information, "PelnoVik")
        End If
        frmDocumentation.Close()

    End Sub

    ''' <summary>
    ''' Leaves the output as PrepareExport grouped it; no further split is known for this special.
    ''' </summary>
    Function PrepareExportPowerSparebank(ByRef oProfile As Profile, ByRef oBabelFiles As BabelFiles, ByRef aFromPrepareExport(,) As String) As String(,)
        Return aFromPrepareExport
    End Function

    ''' <summary>
    ''' Leaves the output as PrepareExport grouped it; no further split is known for this special.
    ''' </summary>
    Function PrepareExportSantander(ByRef oProfile As Profile, ByRef oBabelFiles As BabelFiles, ByRef aFromPrepareExport(,) As String) As String(,)
        Return aFromPrepareExport
    End Function

    ''' <summary>
    ''' Leaves the output as PrepareExport grouped it; no further split is known for this special.
    ''' </summary>
    Function PrepareExportEnergikonto_Utbet(ByRef aFromPrepareExport(,) As String) As String(,)
        Return aFromPrepareExport
    End Function

    ''' <summary>
    ''' A customer treatment that this program does not hold: says so, as the treatments not yet
    ''' converted do, and returns False.
    ''' </summary>
    Private Function TreatNotAvailable(ByVal sFunction As String) As Boolean
        MsgBox("The function " & sFunction & " is not available in this program.", MsgBoxStyle.Critical, "Function not available")
        Return False
    End Function

End Module
