' Handles the start window's commands: exporting payments, creating, changing and deleting
' profiles and their file setups, running a setup, opening manual matching, and closing the
' program. The export fills a new collection in oExportBabelFiles from the matching data and
' requires every retrieved file to share one file setup. It then passes that setup's short name to
' ImportExport, and GetExportObject returns the same collection to other code. The profile
' handlers follow one pattern: they give the form-level oProfile to a setup object, then either
' take its profile back, save, reload and refill the list boxes on success, or only reload on
' failure. Manual matching configures the matching form from the file setups before showing it and
' clears oBabelFiles afterwards.
Option Strict Off
Imports valdeNia.DataAccess
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.Compatibility
Imports System.ServiceModel
Partial Friend Class frmStart
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Exports retrieved payments through the one file setup that all of them share. It stops early
    ''' when FindPaymentsLocked returns anything, then retrieves either only matched payments or all
    ''' payments, and runs ImportExport once. For one specific company a second pass follows that
    ''' retrieves all payments again and exports them with VB_FilenameInNo set to 2.
    ''' </summary>
    Public Sub ExportPayments_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ExportPayments.Click
        Dim sMySQL As String
        Dim aSpecialActionsArray() As String
        Dim oBabelFile As valdeNia.BabelFile
        Dim bOnlyOneBabelFilesShares As Boolean
        Dim oCurrentFilesetup As valdeNia.FileSetup
        Dim iSpecialFileSetup_ID As Short
        Dim bRetValue As Boolean
        Dim bReturnValue As Boolean
        Dim bContinue As Boolean
        Dim sChoice As MsgBoxResult
        Dim bExportOnlyMatched As Boolean

        Dim aObject(,) As Object
        Dim bAnyIsEmpty As Boolean

        ' Sjekk om vi har tidligere "tapte" importerte betalinger som vi kan retivere !!
        bAnyIsEmpty = False
        ' bAnyIsEmpty is recomputed from the returned array, so only the array's content decides:
        ' a non-empty result shows an information message and ends the export before any data is
        ' retrieved.
        aObject = frmMATCH_Manual.FindPaymentsLocked(True, bAnyIsEmpty)
        bAnyIsEmpty = vb_Utils.Array_IsEmpty(aObject)

        If bAnyIsEmpty = False Then
            MsgBox(LRS(17512) & vbCrLf & vbCrLf & LRS(17513, Replace(LRS(50707), "&", ""), Replace(LRS(50700), "&", "")), MsgBoxStyle.Information, LRS(17514))
            Exit Sub
        End If

        ' Stored in the form-level field that GetExportObject returns; each click replaces the
        ' collection from the previous export.
        oExportBabelFiles = New valdeNia.BabelFiles
        oExportBabelFiles.VB_Profile = oProfile
        ' -1 means no file setup ID has been seen yet; both file loops compare each file's
        ' VB_FileSetupID against this value.
        iSpecialFileSetup_ID = -1
        bOnlyOneBabelFilesShares = False
        bRetValue = True
        bExportOnlyMatched = True

        ' Only these three company names get the prompt. Yes keeps the matched-only default. No
        ' asks for confirmation that all payments will be exported, and No to that ends the
        ' handler. Every other company keeps bExportOnlyMatched True without being asked.
        If oProfile.CompanyName.Trim.ToUpper = "QUANERIA AS" Or oProfile.CompanyName.Trim.ToUpper = "QUANERIA EQ" _
            Or oProfile.CompanyName.Trim.ToUpper = "MIDEREL FINANCE MELNOVEL" Then
            ' Ask the user if he wants to export only matched items. If yes, continue, as it in known for the program
            ' If no, then export all payments
            sChoice = MsgBox("Ønsker du å eksportere kun avstemte betalinger?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Eksport")

            If sChoice = MsgBoxResult.Yes Then
            Else
                sChoice = MsgBox("Alle innbetalinger vil bli eksportert!" & vbCrLf & vbCrLf & "Ønsker du å fortsette med eksport?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Eksport")
                If sChoice = MsgBoxResult.Yes Then
                    bExportOnlyMatched = False
                Else
                    Exit Sub
                End If
            End If
        End If

        ' For this company the flag is True, so the retrieval mode below depends only on
        ' ExportOnlyMatchedPayments for the company ID.
        If oProfile.CompanyName.Trim.ToUpper = "RENNOREN" Then
            bExportOnlyMatched = True
        End If

        ' All payments are retrieved when the company is not set for matched-only export or the
        ' user chose to export everything; otherwise the third argument True restricts retrieval.
        ' Example: ExportOnlyMatchedPayments returns True, but the user answers No and then Yes,
        ' so bExportOnlyMatched is False and this first branch runs.
        If Not ExportOnlyMatchedPayments(oProfile.Company_ID) Or bExportOnlyMatched = False Then

            If oExportBabelFiles.MATCH_RetrieveData(False, 1, False, False, False, 0, 0, 0) Then
                bRetValue = True
            Else
                ' The collection's MATCH_ErrorText is shown and bRetValue False skips the rest of
                ' this pass.
                MsgBox(oExportBabelFiles.MATCH_ErrorText, MsgBoxStyle.Critical, LRS(17508))
                bRetValue = False
            End If

        Else

            If oExportBabelFiles.MATCH_RetrieveData(False, 1, True, False, False, 0, 0, 0) Then
                bRetValue = True
            Else
                MsgBox(oExportBabelFiles.MATCH_ErrorText, MsgBoxStyle.Critical, LRS(17508))
                bRetValue = False
            End If

        End If


        If bRetValue = True Then
            bContinue = True
            If oExportBabelFiles.Count > 0 Then
                ' The first file fixes iSpecialFileSetup_ID, files with the same ID pass, and the
                ' first file with another ID shows an error and cancels the export. Example: IDs
                ' 4, 4, 9 keep 4 until the 9, which sets bRetValue False and leaves the loop.
                For Each oBabelFile In oExportBabelFiles
                    If oBabelFile.VB_FileSetupID <> iSpecialFileSetup_ID Then
                        If iSpecialFileSetup_ID = -1 Then
                            iSpecialFileSetup_ID = oBabelFile.VB_FileSetupID
                            bOnlyOneBabelFilesShares = True
                        Else
                            If bOnlyOneBabelFilesShares Then
                                MsgBox(LRS(17515), MsgBoxStyle.Critical, LRS(17514))
                                bRetValue = False
                                Exit For
                            End If
                            iSpecialFileSetup_ID = oBabelFile.VB_FileSetupID
                            bOnlyOneBabelFilesShares = True
                        End If
                    End If
                Next
            Else
                ' Hvis ikke noe eksport, så legges det ikke til rette for at sluttfiler skrives ut.
                If oProfile.CompanyName.Trim.ToUpper = "RENNOREN" Then
                    ' For this company an empty result ends the first pass without a message; the
                    ' second pass below still runs.
                    bRetValue = False
                Else
                    MsgBox(LRS(17511), MsgBoxStyle.Information, LRS(17508))
                    bRetValue = False
                End If

            End If

            If bRetValue Then
                ' The short name of the setup whose ID matches the shared one becomes the single
                ' entry of the action array handed to ImportExport.
                For Each oCurrentFilesetup In oProfile.FileSetups
                    If oCurrentFilesetup.FileSetup_ID = iSpecialFileSetup_ID Then

                        ReDim Preserve aSpecialActionsArray(0)
                        aSpecialActionsArray(0) = oCurrentFilesetup.ShortName
                    End If
                Next oCurrentFilesetup
                ' Differs from the second-pass call only in the thirteenth argument, which is True
                ' here and False there.
                bReturnValue = Start.ImportExport(aSpecialActionsArray, oProfile, 1, False, True, Nothing, False, False, False, Me, "", True, True, True)

            End If
        End If

        ' Second pass for one company, which runs whatever the first pass did. It retrieves all
        ' payments (third argument False) and exports them again. iSpecialFileSetup_ID and
        ' bOnlyOneBabelFilesShares carry over from the first pass. If the first pass fixed ID 4
        ' and these files carry ID 9, the error message appears and nothing more is exported.
        If oProfile.CompanyName.Trim.ToUpper = "RENNOREN" Then
            bRetValue = True
            If oExportBabelFiles.MATCH_RetrieveData(False, 1, False, False, False, 0, 0, 0) Then
                bRetValue = True
            Else
                MsgBox(oExportBabelFiles.MATCH_ErrorText, MsgBoxStyle.Critical, LRS(17508))
                bRetValue = False
            End If

            If bRetValue Then

                If oExportBabelFiles.Count > 0 Then
                    ' Each file visited gets VB_FilenameInNo = 2 before the export; after an ID
                    ' mismatch the loop exits, so later files are not changed.
                    For Each oBabelFile In oExportBabelFiles
                        If oBabelFile.VB_FileSetupID <> iSpecialFileSetup_ID Then
                            If iSpecialFileSetup_ID = -1 Then
                                iSpecialFileSetup_ID = oBabelFile.VB_FileSetupID
                                bOnlyOneBabelFilesShares = True
                            Else
                                If bOnlyOneBabelFilesShares Then
                                    MsgBox(LRS(17515), MsgBoxStyle.Critical, LRS(17514))
                                    bRetValue = False
                                    Exit For
                                End If
                                iSpecialFileSetup_ID = oBabelFile.VB_FileSetupID
                                bOnlyOneBabelFilesShares = True
                            End If
                        End If
                        ' 30.12.2020
                        oBabelFile.VB_FilenameInNo = 2
                    Next
                Else
                    ' Hvis ikke noe eksport, så legges det ikke til rette for at sluttfiler skrives ut.
                    MsgBox(LRS(17511), MsgBoxStyle.Information, LRS(17508))
                    bRetValue = False

                End If

                If bRetValue Then
                    For Each oCurrentFilesetup In oProfile.FileSetups
                        If oCurrentFilesetup.FileSetup_ID = iSpecialFileSetup_ID Then

                            ReDim Preserve aSpecialActionsArray(0)
                            aSpecialActionsArray(0) = oCurrentFilesetup.ShortName
                        End If
                    Next oCurrentFilesetup
                    ' The thirteenth argument is False here, unlike the first pass.
                    bReturnValue = Start.ImportExport(aSpecialActionsArray, oProfile, 1, False, True, Nothing, False, False, False, Me, "", True, False, True)
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Returns the collection built by the most recent export click; after FormClosing it is
    ''' Nothing.
    ''' </summary>
    Public Function GetExportObject() As valdeNia.BabelFiles

        GetExportObject = oExportBabelFiles

    End Function
    ''' <summary>
    ''' Closing this form ends the application. It resets BabelBase through vb_Utils.SetEnvironment
    ''' and drops the shared profile, client, setup and file references. It forces Cancel to False
    ''' so the close cannot be vetoed, disposes the form and calls Application.Exit.
    ''' </summary>
    Private Sub frmStart_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason

        vb_Utils.SetEnvironment("BabelBase", "")
        If Not oProfile Is Nothing Then
            oProfile = Nothing
        End If
        If Not oClients Is Nothing Then
            oClients = Nothing
        End If
        If Not oFilesetup Is Nothing Then
            oFilesetup = Nothing
        End If
        If Not oBabel Is Nothing Then
            oBabel = Nothing
        End If
        If Not oBabelFiles Is Nothing Then
            oBabelFiles = Nothing
        End If
        If Not oExportBabelFiles Is Nothing Then
            oExportBabelFiles = Nothing
        End If
        eventArgs.Cancel = False
        MyBase.Dispose()
        System.Windows.Forms.Application.Exit()

    End Sub

    ''' <summary>
    ''' The backup view opens only when the profile's Backup flag is set, and it receives the
    ''' profile and its BackupPath. A ReturnValue of -1 from the view brings a follow-up message;
    ''' with backups off the user gets a different message instead.
    ''' </summary>
    Public Sub BackupFiles_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BackupFiles.Click
        ' locate BackupFiles
        Dim oBackup As valdeNia.BackupView
        Dim lReturnValue As Object

        If oProfile.Backup = True Then
            oBackup = New valdeNia.BackupView
            oBackup.BackupPath = oProfile.BackupPath
            oBackup.Profile = oProfile
            oBackup.Show()

            If oBackup.ReturnValue = -1 Then
                MsgBox(LRS(60071), MsgBoxStyle.Information)
            End If
        Else
            MsgBox(LRS(60069), MsgBoxStyle.Information)
        End If

    End Sub
    ''' <summary>
    ''' Delegates entirely to AutoMatch.ResetDBValues for the profile's company ID.
    ''' </summary>
    Public Sub CleanUpDatabase_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CleanUpDatabase.Click
        Dim sMySQL As String
        Dim aObject(,) As Object
        Dim iNoOfTaxTransTypes As Integer
        Dim bAnyIsEmpty As Boolean
        Dim sSpecial As String
        Dim iCounter As Integer
        Dim iRowCounter As Integer
        Dim i As Integer
        Dim iNoOfRecs As Integer
        Dim sFormatArray() As String
        Dim aTransTypeArray() As String
        ' Fra BB Settings - feb 2023

        AutoMatch.ResetDBValues(oProfile.Company_ID)

    End Sub
    ''' <summary>
    ''' Always uses Setup(), whatever the licence says. Filesetup_ID -1 is passed instead of a
    ''' selected ID, whereas the change handlers pass iSelectedProfile.
    ''' </summary>
    Private Sub cmdNewFIProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNewFIProfile.Click

        Dim oNewSetup As New BabelSetup.vbBabelSetup
        Dim bReturnValue As Boolean

        oNewSetup.Profile = (oProfile)
        oNewSetup.Filesetup_ID = -1
        bReturnValue = oNewSetup.Setup()

        ' On success the setup object's profile replaces oProfile, is saved and reloaded with
        ' argument 1, and the list boxes are refilled. On failure only the reload runs, so
        ' oProfile again reflects the stored profile.
        If bReturnValue Then
            oProfile = oNewSetup.Profile
            oProfile.Save(CShort(1))
            oProfile.Load(CShort(1), False)
            FillListboxes()
        Else
            oProfile.Load(CShort(1), False)
        End If

    End Sub
    ''' <summary>
    ''' Same flow as cmdNewFIProfile_Click, except the licence picks the entry point. A services
    ''' string containing "T" or "DNBX" starts Start_ZenmeTro_TBIW_SendProfile, and any other string
    ''' uses Setup(). Because oNewSetup is typed Object, these calls are late bound under Option
    ''' Strict Off.
    ''' </summary>
    Private Sub cmdNewProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNewProfile.Click
        Dim oNewSetup As Object
        Dim bReturnValue As Boolean
        Dim oLicense As valdeNia.License
        Dim sAvailServices As String

        oNewSetup = New BabelSetup.vbBabelSetup

        oNewSetup.Profile = (oProfile)
        oNewSetup.Filesetup_ID = -1

        oLicense = New valdeNia.License()
        sAvailServices = oLicense.LicServicesAvailable
        ' The licence object is needed only to read the services string.
        oLicense = Nothing

        If InStr(sAvailServices, "T") > 0 Or InStr(sAvailServices, "DNBX") > 0 Then
            bReturnValue = oNewSetup.Start_ZenmeTro_TBIW_SendProfile()
        Else
            bReturnValue = oNewSetup.Setup()
        End If

        If bReturnValue Then
            oProfile = oNewSetup.Profile
            oProfile.Save(CShort(1))
            oProfile.Load(CShort(1), False)
            FillListboxes()
        Else
            oProfile.Load(CShort(1), False)
        End If

    End Sub
    ''' <summary>
    ''' Same steps as cmdNewProfile_Click without event arguments, for calls from code.
    ''' </summary>
    Private Sub NewProfile()
        Dim oNewSetup As Object
        Dim bReturnValue As Boolean
        Dim oLicense As valdeNia.License
        Dim sAvailServices As String

        oNewSetup = New BabelSetup.vbBabelSetup

        oNewSetup.Profile = (oProfile)
        oNewSetup.Filesetup_ID = -1

        oLicense = New valdeNia.License()
        sAvailServices = oLicense.LicServicesAvailable
        oLicense = Nothing

        If InStr(sAvailServices, "T") > 0 Or InStr(sAvailServices, "DNBX") > 0 Then
            bReturnValue = oNewSetup.Start_ZenmeTro_TBIW_SendProfile()
        Else
            bReturnValue = oNewSetup.Setup()
        End If

        If bReturnValue Then
            oProfile = oNewSetup.Profile
            oProfile.Save(CShort(1))
            oProfile.Load(CShort(1), False)
            FillListboxes()
        Else
            oProfile.Load(CShort(1), False)
        End If

    End Sub

    ''' <summary>
    ''' Deletion marks entries rather than removing them. The selected file setup, the profile and,
    ''' when FileSetupOut is not -1, the setup it points to all get CollectionStatus.Deleted, and
    ''' Save writes that state. The confirmation defaults to No, and a selection of 0 means nothing
    ''' is selected.
    ''' </summary>
    Private Sub cmdDeleteProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDeleteProfile.Click
        Dim iStyle As MsgBoxStyle
        Dim sMySQL As String = ""

        iStyle = MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2

        If iSelectedProfile = 0 Then
            MsgBox(LRS(60042), MsgBoxStyle.Information)
        Else
            If MsgBox(LRS(60043), iStyle, LRS(60044) & " " & sSelectedShortname) = MsgBoxResult.Yes Then
                oProfile.FileSetups.Item(iSelectedProfile).Status = valdeNia.Profile.CollectionStatus.Deleted
                oProfile.Status = valdeNia.Profile.CollectionStatus.Deleted
                ' FileSetupOut is used directly as the key into FileSetups; -1 means the selected
                ' setup has no linked outgoing setup.
                If oProfile.FileSetups.Item(iSelectedProfile).FileSetupOut <> -1 Then
                    oProfile.FileSetups.Item(oProfile.FileSetups.Item(iSelectedProfile).FileSetupOut).Status = valdeNia.Profile.CollectionStatus.Deleted
                Else

                End If

                oProfile.Save(CShort(1))
                oProfile.Load(CShort(1), False)
                FillListboxes()
                ' Resetting the selection to 0 makes a later click ask for a selection instead of
                ' acting on the deleted setup.
                iSelectedProfile = 0
            End If
        End If
    End Sub


    ''' <summary>
    ''' With the licensed services, the selected setup decides the entry point: FromAccountingSystem
    ''' True uses Start_ZenmeTro_TBIW_SendProfile, otherwise Setup() runs. Without those services
    ''' Setup() always runs. If no file setup carries iSelectedProfile, bReturnValue stays False and
    ''' the profile is only reloaded.
    ''' </summary>
    Private Sub cmdChangeProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdChangeProfile.Click
        Dim bReturnValue As Boolean
        Dim oLicense As valdeNia.License
        Dim sAvailServices As String
        Dim oNewSetup As BabelSetup.vbBabelSetup
        ' This local shadows the form-level oFilesetup, so the loop below leaves that field
        ' untouched.
        Dim oFilesetup As valdeNia.FileSetup
        Dim bFromAccountingSystem As Boolean

        If iSelectedProfile = 0 Then
            MsgBox(LRS(60042), MsgBoxStyle.Information)
        Else

            oNewSetup = New BabelSetup.vbBabelSetup

            oNewSetup.Profile = (oProfile)
            oNewSetup.Filesetup_ID = iSelectedProfile

            oLicense = New valdeNia.License()
            sAvailServices = oLicense.LicServicesAvailable
            oLicense = Nothing

            If InStr(sAvailServices, "T") > 0 Or InStr(sAvailServices, "DNBX") > 0 Then

                For Each oFilesetup In oProfile.FileSetups
                    If oFilesetup.FileSetup_ID = iSelectedProfile Then
                        If oFilesetup.FromAccountingSystem Then
                            bFromAccountingSystem = True
                        Else
                            bFromAccountingSystem = False
                        End If
                        If bFromAccountingSystem Then
                            bReturnValue = oNewSetup.Start_ZenmeTro_TBIW_SendProfile()
                        Else
                            bReturnValue = oNewSetup.Setup()
                        End If

                    End If

                Next

            Else
                bReturnValue = oNewSetup.Setup()
            End If


            If bReturnValue Then
                oProfile = oNewSetup.Profile
                oProfile.Save(CShort(1))
                oProfile.Load(CShort(1), False)
                FillListboxes()
            Else
                oProfile.Load(CShort(1), False)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Edits the selected setup through Setup() only, with no licence check, then saves or reloads
    ''' like the other profile handlers.
    ''' </summary>
    Private Sub ChangeProfile()
        Dim oNewSetup As Object
        Dim bReturnValue As Boolean

        If iSelectedProfile = 0 Then
            MsgBox(LRS(60042), MsgBoxStyle.Information)
        Else

            oNewSetup = New BabelSetup.vbBabelSetup

            oNewSetup.Profile = (oProfile)
            oNewSetup.Filesetup_ID = iSelectedProfile

            bReturnValue = oNewSetup.Setup()

            If bReturnValue Then
                oProfile = oNewSetup.Profile
                oProfile.Save(CShort(1))
                oProfile.Load(CShort(1), False)
                FillListboxes()
            Else
                oProfile.Load(CShort(1), False)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs the selected setup once through ImportExport, with its short name as the only action;
    ''' an empty sSelectedShortname shows a message instead.
    ''' </summary>
    Private Sub cmdRun_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRun.Click
        Dim FilesSetupID As Object
        Dim bImportWorked As Boolean
        Dim objBabelFiles As valdeNia.BabelFiles
        Dim aSpecialActionsArray() As String
        Dim bReturnValue As Boolean

        If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = "20201019" Then
            KARTest(oProfile, 2)
        End If
        If sSelectedShortname = "" Then

            MsgBox(LRS(60042), MsgBoxStyle.Information)
        Else
            ' The button is disabled before ImportExport runs, and this handler does not re-enable
            ' it.
            cmdRun.Enabled = False

            ReDim Preserve aSpecialActionsArray(0)
            aSpecialActionsArray(0) = sSelectedShortname

            ' When bVismaIntegrator is True, nothing is run from this handler.
            If bVismaIntegrator Then

            Else

                ' Compared with the export calls, the fourth argument is True and the twelfth
                ' False.
                bReturnValue = ImportExport(aSpecialActionsArray, oProfile, 1, True, True, Nothing, False, False, False, Me, "", False, True, True)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Reuses the MatchingClients handler with a fresh EventArgs.
    ''' </summary>
    Private Sub cmdClients_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClients.Click
        MatchingClients_Click(MatchingClients, New System.EventArgs())
    End Sub
    ''' <summary>
    ''' Prepares and shows manual matching. It passes the profile's archive and ERP settings, takes
    ''' TreatSpecial and MatchOCR from the file setups, and supplies a BabelFiles collection if none
    ''' exists. The form is shown modally only when Startmatching returns True, otherwise
    ''' ExitManual(False, False) runs. Either way the form is closed and frmMATCH_Manual and
    ''' oBabelFiles are cleared.
    ''' </summary>
    Public Sub ManualMatching_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ManualMatching.Click
        Dim sOldProfilePaymentmode As String
        Dim sOldProfileInvoicemode As String
        Dim sOldProfileAccountmode As String
        Dim sOldProfileFreetextmode As String
        Dim iLastProfileID As Short
        Dim aSpecialActionsArray(,) As String
        Dim oClientFilesetupOut As valdeNia.FileSetup

        Dim bMatchOCR As Boolean
        Dim bReturnValue As Boolean
        bReturnValue = bb_utils.BBdbTooLarge(True, "")

        'UPGRADE_WARNING: Screen property Screen.Cursor has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AC8D-476B-9D41-1CC845929A63"'
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' 16.02.2017 - Sett ArchiveType i matching 
        bReturnValue = frmMATCH_Manual.SetUseArchive(oProfile.UseArchive)
        ' 02.07.2019
        bReturnValue = frmMATCH_Manual.setManMatchFromERP(oProfile.ManMatchFromERP)
        ' Every setup is paired with every setup. A pair counts when the first one's FileSetupOut
        ' equals the second's ID and the second has AutoMatch. The outgoing setup's TreatSpecial
        ' wins over the incoming one's, and because all pairs are visited, the last qualifying
        ' pair sets the final values. The loop variable is not local, so the shared oFilesetup is
        ' left at the last setup.
        For Each oFilesetup In oProfile.FileSetups
            For Each oClientFilesetupOut In oProfile.FileSetups
                If oFilesetup.FileSetupOut = oClientFilesetupOut.FileSetup_ID Then
                    If oClientFilesetupOut.AutoMatch Then
                        If Not vb_Utils.EmptyString(oClientFilesetupOut.TreatSpecial) Then
                            bReturnValue = frmMATCH_Manual.SetSpecial(oClientFilesetupOut.TreatSpecial)
                        Else
                            If Not vb_Utils.EmptyString((oFilesetup.TreatSpecial)) Then
                                bReturnValue = frmMATCH_Manual.SetSpecial((oFilesetup.TreatSpecial))
                            End If
                        End If
                        bReturnValue = frmMATCH_Manual.SetAlsoMatchOCR(oFilesetup.MatchOCR)
                        bMatchOCR = oFilesetup.MatchOCR
                    End If
                End If
            Next
        Next

        frmMATCH_Manual.SetSaveBabelFiles(False)

        ' An existing collection is reused as it is, without its MATCH_MatchOCR being updated.
        If oBabelFiles Is Nothing Then
            ' make a new containers
            oBabelFiles = New valdeNia.BabelFiles
            oBabelFiles.VB_Profile = oProfile
            oBabelFiles.MATCH_MatchOCR = bMatchOCR
            frmMATCH_Manual.SetBabelFiles(oBabelFiles)
        End If

        If frmMATCH_Manual.Startmatching Then
            VB6.ShowForm(frmMATCH_Manual, 1, Me) ' VB6.FormShowConstants.Modal)
            'UPGRADE_WARNING: Screen property Screen.Cursor has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AC8D-476B-9D41-1CC845929A63"'
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            'UPGRADE_NOTE: Unload was removed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="8AD118BA-9C24-47F9-8370-1640C9DF68FE"'
            frmMATCH_Manual.Close()
            frmMATCH_Manual = Nothing
        Else
            'UPGRADE_NOTE: Unload was removed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="8AD118BA-9C24-47F9-8370-1640C9DF68FE"'
            frmMATCH_Manual.ExitManual(False, False)
            'UPGRADE_WARNING: Screen property Screen.Cursor has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE1-AC8D-476B-9D41-1CC845929A63"'
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            'UPGRADE_NOTE: Unload was removed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="8AD118BA-9C24-47F9-8370-1640C9DF68FE"'
            frmMATCH_Manual.Close()
            frmMATCH_Manual = Nothing
        End If
        ' Clearing the reference makes the next call build a new collection carrying the current
        ' MatchOCR value.
        If Not oBabelFiles Is Nothing Then
            oBabelFiles = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Shows the unlock form modally.
    ''' </summary>
    Public Sub MatchUnlock_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MatchUnlock.Click
        ' New 08.02.2012
        frmUnlock.ShowDialog()
    End Sub
    ''' <summary>
    ''' Delegates to BB_Statistics.
    ''' </summary>
    Public Sub MatchStatistics_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MatchStatistics.Click
        BB_Statistics()
    End Sub

End Class
