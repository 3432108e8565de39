' Handles five menu commands of the start form. The compaction handler asks the user to confirm
' and backs up the Access database. It then moves the database aside, compacts it with the JRO
' engine into a new file and moves that file back under the original name. On any error it
' restores the original file and raises the error again. The client import reads its settings from
' a modal dialog and passes them to TreatSpecial.ImportClientInfoFromVelvirel. The import and
' matching handlers work from the profile in oProfile: one passes the file setups whose output
' setup has AutoMatch set to ImportExport, the other loads stored payments into oExportBabelFiles,
' undoes earlier matches, drops payments no longer open in ERP, runs AutoMatching and saves the
' result, with an optional archive copy.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports Scripting
Imports valdeNia
Partial Friend Class frmStart
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' On SQL Server nothing is compacted and only a message is shown. For Access, a leftover lock
    ''' file or a failed backup stops the work before any file is moved.
    ''' </summary>
    Public Sub CompressDB_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CompressDB.Click

        Dim oFs As Scripting.FileSystemObject
        ' aDBpath and sFileSrc start empty so the error handler can tell whether both paths were
        ' set before the error happened.
        Dim aDBpath As String = ""
        Dim sFileSrc As String = ""

        On Error GoTo Err_CompressDB_Click

        If BB_UseSQLServer() Then
            MsgBox(LRS(60431), MsgBoxStyle.Information + MsgBoxStyle.OkOnly, LRS(50101))
        Else

            Dim oEngine As JRO.JetEngine, sFileDst As String, FileLenFrom As Integer, FileLenTo As Integer
            Dim iAnswer As Short


            ' Any answer other than Yes ends the method and leaves the database unchanged.
            iAnswer = MsgBox(LRS(60224), MsgBoxStyle.YesNo + MsgBoxStyle.Question, LRS(50101))
            If iAnswer <> vbYes Then
                Exit Sub
            End If

            aDBpath = BB_DatabasePath(False, True, True)
            If BB_UseAccess2016() Then

                ' The temporary names are built by cutting the last four characters off the
                ' database path. Both files are deleted first if they are left over, since
                ' MoveFile and CompactDatabase fail when their target already exists.
                sFileSrc = VB.Left(aDBpath, Len(aDBpath) - 4) & "_repairing.accdb"
                sFileDst = VB.Left(aDBpath, Len(aDBpath) - 4) & "_repaired.accdb"

                oFs = New Scripting.FileSystemObject
                If oFs.FileExists(sFileSrc) Then
                    Kill(sFileSrc)
                End If
                If oFs.FileExists(sFileDst) Then
                    Kill(sFileDst)
                End If
                ' Six characters are cut here to strip the extension, so a path ending in
                ' Base.accdb is checked for Base.laccdb and Base.mdb. An existing lock file means
                ' the database is open, and a sibling .mdb also blocks the compaction.
                If oFs.FileExists(VB.Left(aDBpath, Len(aDBpath) - 6) & ".laccdb") Or oFs.FileExists(VB.Left(aDBpath, Len(aDBpath) - 6) & ".mdb") Then
                    MsgBox(LRS(60220), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRS(60221))
                    Exit Sub
                End If
                ' A backup is taken before anything is moved. If it fails, the text from
                ' Err.Description goes into the message and no file is touched.
                If MakeACopyOfBBDB(Nothing, False, valdeNia.BabelFiles.BackupType.Unknown, False, "", 5, False) Then

                    ' The lock file is checked again after the backup, right before the move, so a
                    ' database opened while the backup ran is not moved away.
                    If oFs.FileExists(VB.Left(aDBpath, Len(aDBpath) - 6) & ".laccdb") Then
                        MsgBox(LRS(60220), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRS(60221))
                        Exit Sub
                    Else
                        Me.Cursor = Windows.Forms.Cursors.WaitCursor
                        ' From this move until the move back, the live database exists only under
                        ' the _repairing name, so on an error in between the handler moves it
                        ' back to the original path.
                        oFs.MoveFile(aDBpath, sFileSrc)
                        ' The size before compaction is read from the moved file so the final
                        ' message can compare it with the size of the result.
                        FileLenFrom = FileLen(sFileSrc)
                        oEngine = New JRO.JetEngine
                        ' Both connection strings use the same ACE provider and engine type, so
                        ' the compacted copy is written in the same format as the source.
                        oEngine.CompactDatabase("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sFileSrc & ";Jet OLEDB:Engine Type=5", "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sFileDst & ";Jet OLEDB:Engine Type=5")
                        oEngine = Nothing

                        ' The compacted file takes the original name first, and only then is the
                        ' renamed original deleted, so the database path is missing only between
                        ' the two moves.
                        oFs.MoveFile(sFileDst, aDBpath)
                        Kill(sFileSrc)

                        Me.Cursor = Windows.Forms.Cursors.Default
                        ' Str puts a leading space before non-negative numbers and Trim removes
                        ' it, so the message receives the two byte counts as plain digits.
                        MsgBox(LRS(60225, Trim(Str(FileLenFrom)), Trim(Str(FileLen(aDBpath)))), MsgBoxStyle.Information + MsgBoxStyle.OkOnly, LRS(50101))
                    End If

                Else
                    MsgBox(LRS(60222, Err.Description), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRS(60221))
                End If

            Else

                ' For an .mdb path the last four characters are the extension, so C:\Data\Base.mdb
                ' gives C:\Data\Base_repairing.mdb and C:\Data\Base_repaired.mdb, and the lock
                ' file checked below is C:\Data\Base.ldb.
                sFileSrc = VB.Left(aDBpath, Len(aDBpath) - 4) & "_repairing.mdb"
                sFileDst = VB.Left(aDBpath, Len(aDBpath) - 4) & "_repaired.mdb"

                oFs = New Scripting.FileSystemObject
                If oFs.FileExists(sFileSrc) Then
                    Kill(sFileSrc)
                End If
                If oFs.FileExists(sFileDst) Then
                    Kill(sFileDst)
                End If
                If oFs.FileExists(VB.Left(aDBpath, Len(aDBpath) - 4) & ".ldb") Then
                    MsgBox(LRS(60220), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRS(60221))
                    Exit Sub
                End If
                If MakeACopyOfBBDB(Nothing, False, valdeNia.BabelFiles.BackupType.Unknown, False, "", 5, False) Then

                    If oFs.FileExists(VB.Left(aDBpath, Len(aDBpath) - 4) & ".ldb") Then
                        MsgBox(LRS(60220), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRS(60221))
                        Exit Sub
                    Else
                        Me.Cursor = Windows.Forms.Cursors.WaitCursor
                        oFs.MoveFile(aDBpath, sFileSrc)
                        FileLenFrom = FileLen(sFileSrc)
                        oEngine = New JRO.JetEngine
                        ' The Jet 4.0 provider handles the .mdb format. The steps around the call
                        ' match the Access 2016 branch.
                        oEngine.CompactDatabase("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sFileSrc, "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sFileDst)
                        oEngine = Nothing

                        oFs.MoveFile(sFileDst, aDBpath)
                        Kill(sFileSrc)

                        Me.Cursor = Windows.Forms.Cursors.Default
                        MsgBox(LRS(60225, Trim(Str(FileLenFrom)), Trim(Str(FileLen(aDBpath)))), MsgBoxStyle.Information + MsgBoxStyle.OkOnly, LRS(50101))

                    End If

                Else
                    MsgBox(LRS(60222, Err.Description), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRS(60221))
                End If

            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End If

        On Error GoTo 0
        Exit Sub

Err_CompressDB_Click:
        ' Recovery runs only once both paths are known: if the database is missing under its own
        ' name but the _repairing file exists, the move had happened, so the file is renamed back.
        If aDBpath <> "" AndAlso sFileSrc <> "" Then
            If Not System.IO.File.Exists(aDBpath) AndAlso System.IO.File.Exists(sFileSrc) Then
                Rename(sFileSrc, aDBpath)
            End If
        End If
        If Not oFs Is Nothing Then
            oFs = Nothing
        End If
        ' The cursor is reset here because the wait cursor set before the move would otherwise
        ' stay after the error.
        Me.Cursor = Windows.Forms.Cursors.Default

        ' The error goes on to the caller with this method named as its source, so nothing is
        ' reported here.
        Err.Raise(Err.Number, "CompressDB_Click", Err.Description)

    End Sub

    ''' <summary>
    ''' The dialog is modal. Its text boxes are read before the form reference is cleared, and the
    ''' import runs only when the dialog was not cancelled.
    ''' </summary>
    Public Sub Velvirel_ClientImport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Velvirel_ClientImport.Click

        frmClientImport.ShowDialog()
        If frmClientImport.bCancelled = False Then
            Dim sKlientFilePath As String = frmClientImport.txtFormatIn.Text
            Dim sImportFilePath As String = frmClientImport.txtFormatOut.Text
            Dim sObsAccount As String = frmClientImport.txtObservationAccount.Text
            Dim sPattern As String = frmClientImport.txtPattern.Text
            Dim sReminderNo As String = frmClientImport.txtReminderNo.Text
            Dim nAllowedDifference As Double

            ' An empty or non-numeric allowed difference becomes 0. Otherwise the value is
            ' multiplied by 100 and made positive, so an entry of 5 is passed as 500.
            If Not EmptyString(frmClientImport.txtAllowedDifference.Text) Then
                If vbIsNumeric(frmClientImport.txtAllowedDifference.Text, "0123456789") Then
                    nAllowedDifference = Math.Abs(Val(frmClientImport.txtAllowedDifference.Text) * 100)
                Else
                    nAllowedDifference = 0
                End If
            Else
                nAllowedDifference = 0
            End If

            frmClientImport = Nothing

            Dim sErrorString As String = ""
            ' The import reports failure through its return value and fills sErrorString, which is
            ' shown to the user on failure.
            If TreatSpecial.ImportClientInfoFromVelvirel(sKlientFilePath, sImportFilePath, sObsAccount, sPattern, nAllowedDifference, sReminderNo, sErrorString) = True Then
                MsgBox("Oppdatering vellykket!", MsgBoxStyle.OkOnly, "Oppdatering av klientinformasjon")
            Else
                MsgBox("En uventet feil oppstod ved oppdatering av klientinformasjon." & vbCrLf & "Feil: " & vbCrLf & sErrorString, MsgBoxStyle.OkOnly, "Oppdatering av klientinformasjon")
            End If

        Else
            frmClientImport = Nothing

        End If

    End Sub

    Public Sub mnuImportFiles_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuImportFiles.Click

        Dim aExportFilesetups() As String
        Dim oFs As FileSetup
        Dim sTreatSpecial As String = ""
        Dim bFound As Boolean = False

        ' Finds the first file setup, in profile order, whose FileSetupOut names another setup,
        ' and takes the TreatSpecial of that output setup. bFound stops the outer loop at this
        ' first hit, and sTreatSpecial stays empty when no setup has such a link.
        For Each oFilesetup In oProfile.FileSetups
            For Each oFs In oProfile.FileSetups
                If oFilesetup.FileSetupOut = oFs.FileSetup_ID Then
                    sTreatSpecial = oFs.TreatSpecial
                    bFound = True
                    Exit For
                End If
            Next oFs

            If bFound Then
                Exit For
            End If

        Next oFilesetup

        ' The import runs only when the profile does not match manually from ERP, or when the
        ' special treatment found above is NFR. Otherwise an error message is shown.
        If Not oProfile.ManMatchFromERP Or sTreatSpecial = "NFR" Then
            For Each oFilesetup In oProfile.FileSetups
                For Each oFs In oProfile.FileSetups
                    If oFilesetup.FileSetupOut = oFs.FileSetup_ID Then

                        If oFs.AutoMatch Then
                            ' The array grows by one element per hit. A setup is added once for
                            ' each setup in the inner loop whose FileSetup_ID equals its
                            ' FileSetupOut and whose AutoMatch is set.
                            If Array_IsEmpty(aExportFilesetups) Then
                                ReDim aExportFilesetups(0)
                            Else
                                ReDim Preserve aExportFilesetups(UBound(aExportFilesetups) + 1)
                            End If
                            aExportFilesetups(UBound(aExportFilesetups)) = oFilesetup.ShortName
                        End If
                    End If
                Next oFs
            Next oFilesetup

            ' The count passed is the number of collected names, or 0 when none were found. Three
            ' names give UBound 2 and a count of 3.
            ImportExport(aExportFilesetups, oProfile, If(Array_IsEmpty(aExportFilesetups), 0, UBound(aExportFilesetups) + 1), True, True, Nothing, True, True, True, Me, "", False, True, True)
        Else
            MsgBox(LRS(16008), MsgBoxStyle.Critical, LRS(16001))
        End If

    End Sub

    Public Sub mnuDEBUG_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDEBUG.Click

        ' Midlertidig trace-redigering:
        VB6.ShowForm(frmDebug, 1, Me)

    End Sub

    ''' <summary>
    ''' Runs automatic matching on payments already stored by an earlier import. Any locked payment
    ''' blocks the whole run.
    ''' </summary>
    Public Sub AutomaticMatching_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AutomaticMatching.Click

        Dim bContinue As Boolean
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim sErrorString As String
        Dim paymentArray(,) As Object
        Dim bReturnValue As Boolean
        Dim oClient As Client
        Dim oaccount As Account
        Dim iFormat_ID As Short
        Dim bMultiformats As Boolean
        Dim bOK As Boolean
        Dim lCounter As Long
        Dim lCounter2 As Long
        Dim lCounter3 As Long
        Dim iClient_Id As Integer
        Dim bAccountNumberFound As Boolean
        Dim bPaymentsFromERPtoBeRemoved As Boolean
        Dim bRet As Boolean
        Dim aStrings() As String
        Dim sTreatSpecial As String
        Dim bAutoMatch As Short
        Dim sClientAccount As String = ""
        Dim ainvClientNo As String
        Dim oArchive As vbArchive.Archive

        ' If there is locked payments, don't allow AutoMatch
        paymentArray = frmMATCH_Manual.FindPaymentsLocked(True, False)
        bReturnValue = Array_IsEmpty(paymentArray)
        If Not bReturnValue Then
            MsgBox(LRS(17512) & vbCrLf & vbCrLf & LRS(17513, Replace(LRS(50707), "&", ""), Replace(LRS(50700), "&", "")), MsgBoxStyle.Information + MsgBoxStyle.OkOnly, LRS(19505))
            Exit Sub
        End If

        ' Matching is following a fileimport and the BabelCollection is filled with data
        oExportBabelFiles = New BabelFiles
        oExportBabelFiles.VB_Profile = oProfile

        ' iFormat_ID starts at -1 to mean that no file setup has been seen yet. After the first
        ' file it holds that file's VB_FileSetupID and bMultiformats is True, so any later file
        ' with another ID stops the run. For IDs 3, 3, 5 the third file aborts; for 3, 3, 3
        ' iFormat_ID ends as 3 and is passed to AutoMatching.
        iFormat_ID = -1
        bMultiformats = False
        bContinue = True
        If oExportBabelFiles.MATCH_RetrieveData(True, 1, False, False, False, 0, 0, 0) Then

            If oExportBabelFiles.Count > 0 Then
                For Each oBabel In oExportBabelFiles
                    If oBabel.VB_FileSetupID <> iFormat_ID Then
                        If iFormat_ID <> -1 Then
                            If bMultiformats Then
                                ' change of format_id;
                                MsgBox(LRS(19506), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRS(19505))
                                MsgBox("The payments to be matched originates from two different profiles. Contact Your dealer.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRS(17508))
                                bContinue = False
                                Exit For
                            End If
                        End If
                        iFormat_ID = oBabel.VB_FileSetupID
                        bMultiformats = True
                    End If
                Next oBabel
            Else
                ' With no stored files there is nothing to match, so bContinue is cleared and only
                ' the message is shown.
                MsgBox(LRS(19507), MsgBoxStyle.Information + MsgBoxStyle.OkOnly, LRS(19505))
                bContinue = False

            End If

            If bContinue Then

                oExportBabelFiles.VB_Profile = oProfile
                bOK = oExportBabelFiles.SetProfileInUndelyingCollections

                bPaymentsFromERPtoBeRemoved = False

                For Each oBabel In oExportBabelFiles

                    ' sTreatSpecial is overwritten for each file, so after the loop it holds the
                    ' Special value of the last file, and that value picks the AutoMatching call
                    ' below.
                    sTreatSpecial = oBabel.Special
                    For Each oBatch In oBabel.Batches

                        For Each oPayment In oBatch.Payments

                            ' Payments whose ExtraD1 is RTV are skipped: they get no ERP check, no
                            ' undo of their match and no status reset.
                            If oPayment.ExtraD1 <> "RTV" Then
                                If oProfile.ManMatchFromERP Then
                                    ' sClientAccount caches the last account found, so consecutive
                                    ' payments to the same account reuse oClient without searching
                                    ' all setups, clients and accounts again.
                                    If Not oPayment.I_Account = sClientAccount Then
                                        bAccountNumberFound = False
                                        For Each oFilesetup In oProfile.FileSetups
                                            For Each oClient In oFilesetup.Clients
                                                For Each oaccount In oClient.Accounts
                                                    If oPayment.I_Account = Trim(oaccount.Account) Then
                                                        bAccountNumberFound = True
                                                        sClientAccount = oPayment.I_Account
                                                        Exit For
                                                    End If
                                                Next oaccount
                                                If bAccountNumberFound Then
                                                    Exit For
                                                End If
                                            Next oClient
                                            If bAccountNumberFound Then
                                                Exit For
                                            End If
                                        Next oFilesetup
                                        ' A For Each that ends without Exit For leaves its
                                        ' variable on the last item, so oClient is cleared here
                                        ' when no account matched.
                                        If Not bAccountNumberFound Then
                                            oClient = Nothing
                                            sClientAccount = ""
                                        End If
                                    End If
                                    ' The ERP check value from GetCheckAgainstERPSQL is fetched
                                    ' only when the client changes, which iClient_Id tracks.
                                    If Not oClient Is Nothing AndAlso Not oClient.Client_ID = iClient_Id Then
                                        iClient_Id = oClient.Client_ID
                                        ainvClientNo = GetCheckAgainstERPSQL(oProfile.Company_ID, oClient.DBProfile_ID)
                                    End If

                                    If Not oClient Is Nothing AndAlso Not EmptyString(ainvClientNo) Then
                                        ' The ERP identifier is passed only when the payment has
                                        ' one. In both cases a payment that is not found open in
                                        ' ERP is flagged with ToSpecialReport and removed below.
                                        If oPayment.Unique_ERPID = "" Then
                                            If CheckIfPaymentIsOpenInERP(oPayment, oClient, ainvClientNo, True, True, "", oPayment.MON_InvoiceAmount) Then
                                            Else
                                                bPaymentsFromERPtoBeRemoved = True
                                                oPayment.ToSpecialReport = True
                                            End If
                                        Else
                                            If CheckIfPaymentIsOpenInERP(oPayment, oClient, ainvClientNo, True, True, oPayment.Unique_ERPID, oPayment.MON_InvoiceAmount) Then
                                            Else
                                                bPaymentsFromERPtoBeRemoved = True
                                                oPayment.ToSpecialReport = True
                                            End If
                                        End If
                                    End If
                                End If

                                ' Earlier matches with status 1 or 2 are undone before rematching.
                                ' Status 3 keeps its match, and the split freetext status is reset
                                ' only for payments not at 3.
                                If oPayment.MATCH_Matched = 2 Then
                                    oPayment.MATCH_Undo()
                                Else
                                    If oPayment.MATCH_Matched = 1 Then
                                        oPayment.MATCH_Undo()
                                    End If
                                End If

                                If Not oPayment.MATCH_Matched = 3 Then
                                    oPayment.StatusSplittedFreetext = 0
                                End If
                            End If
                        Next ' oPayment In oBatch.Payments
                    Next ' oBatch In oBabel.Batches
                Next oBabel

                ' Remove the payments that are no longer open in the ERP system
                If bPaymentsFromERPtoBeRemoved Then

                    ' All three levels are walked from the last index down, so removing an item
                    ' does not shift the indices still to be visited. The flag is reset for each
                    ' file and records whether that file lost payments.
                    For lCounter = oExportBabelFiles.Count To 1 Step -1
                        bPaymentsFromERPtoBeRemoved = False
                        oBabel = oExportBabelFiles.Item(lCounter)
                        If Not oBabel.Batches Is Nothing Then
                            For lCounter2 = oBabel.Batches.Count To 1 Step -1
                                oBatch = oBabel.Batches.Item(lCounter2)
                                For lCounter3 = oBatch.Payments.Count To 1 Step -1
                                    If oBatch.Payments.Item(lCounter3).ToSpecialReport Then
                                        oBatch.Payments.Remove(lCounter3)
                                        bPaymentsFromERPtoBeRemoved = True
                                    End If
                                Next lCounter3
                                ' Batches left empty are removed. A file with no batches left is
                                ' removed, and a file that lost payments but still has batches
                                ' gets its totals recalculated.
                                If oBatch.Payments.Count = 0 Then
                                    oBabel.Batches.Remove((lCounter2))
                                End If
                            Next lCounter2

                            'Recalculate
                            If oBabel.Batches.Count = 0 Then
                                oExportBabelFiles.Remove((lCounter))
                            Else
                                If bPaymentsFromERPtoBeRemoved Then
                                    oBabel.CalculateTotals(False, False, False)
                                End If
                            End If

                        End If
                    Next lCounter

                End If

                ' New 11.02.2010 - add progressBar
                ProgressStart(False)
                ProgressText(LRS(50708))
                ProgressPos(0)
                ShowProgressBar2()
                ShowProgressBar3()
                ProgressText2(LRS(60066))
                ProgressText3(LRS(60067))
                Pause(1)
                ' end 11.02.2010

                Me.Cursor = Windows.Forms.Cursors.WaitCursor 'DO IT !!!

                ' ODIN sets MATCH_MatchOCR before matching. The ninth AutoMatching argument is
                ' True only outside the ODIN and ALNETRO specials.
                If sTreatSpecial = "ODIN" Then
                    oExportBabelFiles.MATCH_MatchOCR = True
                    bAutoMatch = AutoMatching(oExportBabelFiles, iFormat_ID, 1, True, 100, oProfile.Company_ID, sErrorString, "", False, False)
                ElseIf sTreatSpecial = "ALNETRO" Or sTreatSpecial = "ALNETRO_UK" Then
                    bAutoMatch = AutoMatching(oExportBabelFiles, iFormat_ID, 1, True, 100, oProfile.Company_ID, sErrorString, "", False, False)
                Else
                    bAutoMatch = AutoMatching(oExportBabelFiles, iFormat_ID, 1, True, 100, oProfile.Company_ID, sErrorString, "", True, False)
                End If
                ' The wait cursor lasts only for the AutoMatching call; the progress display is
                ' closed right after.
                Me.Cursor = Windows.Forms.Cursors.Default

                ProgressStop()

                ' AutoMatching returns -1 on failure and puts the reason in sErrorString. In that
                ' case nothing is archived or saved.
                If bAutoMatch = -1 Then
                    MsgBox(sErrorString, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRS(19501))
                Else

                    If oProfile.UseArchive Then
                        ' GetArchiveInfo supplies the archive connection: element 0 as text and
                        ' element 1 read as a number through Val. The data is copied to the
                        ' archive before the save, but not yet committed.
                        aStrings = GetArchiveInfo(oProfile.Company_ID)
                        oArchive = New vbArchive.Archive
                        oArchive.InitiateAndConnect(aStrings(0), Val(aStrings(1)))
                        bRet = oArchive.CopyDataToArchiveDB(oExportBabelFiles, False, False, False, "")
                    End If

                    ' For GARDAVEX_OP, MATCH_MatchOCR is set only at save time, after matching.
                    If sTreatSpecial = "GARDAVEX_OP" Then
                        ' For GARDAVEX_OP, MATCH_MatchOCR is set after matching and before the
                        ' save.
                        oExportBabelFiles.MATCH_MatchOCR = True
                    End If
                    bReturnValue = oExportBabelFiles.MATCH_SaveData(True, True, False, False, "", False, False)  'Covers MatchedPayments and MatchedInvoices

                    ' The archive copy is committed only when MATCH_SaveData succeeded and is
                    ' rolled back otherwise.
                    If oProfile.UseArchive Then
                        If bReturnValue Then
                            oArchive.CommitCopiedDataToArchiveDB(True)
                        Else
                            oArchive.RollbackCopiedDataToArchiveDB()
                        End If
                        oArchive = Nothing
                    End If

                End If

            End If 'If bContinue Then

        Else
            ' When retrieving the stored data fails, MATCH_ErrorText holds the reason and no
            ' matching is attempted.
            MsgBox(oExportBabelFiles.MATCH_ErrorText, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRS(19501))
        End If

    End Sub
End Class
