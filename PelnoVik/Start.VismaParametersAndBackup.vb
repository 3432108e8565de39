' Sets up Visma-related processing in four steps. It picks a group of boolean settings per format
' ID. For a few export formats it copies profile parameters from the bbParameter table onto a
' BabelFile. It groups payments by their ExtraD1 value and marks fully treated groups with status
' 99. It copies export and import files into a Backup folder beside them. The parameter reader
' uses a valdeNia.DAL whose SQL is set before Reader_Execute and whose reader is closed after the
' rows are read; on failure the whole DAL is closed instead. The payment grouping uses the
' DoNotShow flag as temporary working state and clears it on every payment before returning, while
' both backup functions leave the copy and old-file cleanup to valdeNia.BabelFileHandling.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Reflection
Imports System.IO
Imports System.Data.SqlClient
Imports System.ServiceModel


Partial Module Start


    ''' <summary>
    ''' Each of the 74 flags starts False, as VB initialises Boolean locals, and one branch sets a
    ''' fixed subset to True by iFormatID. The ElseIf branches are tested in order and only the
    ''' first match applies. For example, format 10 turns on flags 01, 20 and 21 to 26 and leaves
    ''' every other flag False. An ID that matches no branch leaves all flags False.
    ''' </summary>
    Private Sub Visma_CreateParameters(ByVal iFormatID As Integer, ByVal oMyDal As valdeNia.DAL)
        ' Create some basic parameters for the "FormatID"
        Dim bSetting01, bSetting02, bSetting03, bSetting04, bSetting05, bSetting06, bSetting07, bSetting08, bSetting09, bSetting10 As Boolean
        Dim bSetting11, bSetting12, bSetting13, bSetting14, bSetting15, bSetting16, bSetting17, bSetting18, bSetting19, bSetting20 As Boolean
        Dim bSetting21, bSetting22, bSetting23, bSetting24, bSetting25, bSetting26, bSetting27, bSetting28, bSetting29, bSetting30 As Boolean
        Dim bSetting31, bSetting32, bSetting33, bSetting34, bSetting35, bSetting36, bSetting37, bSetting38, bSetting39, bSetting40 As Boolean
        Dim bSetting41, bSetting42, bSetting43, bSetting44, bSetting45, bSetting46, bSetting47, bSetting48, bSetting49, bSetting50 As Boolean
        Dim bSetting51, bSetting52, bSetting53, bSetting54, bSetting55, bSetting56, bSetting57, bSetting58, bSetting59, bSetting60 As Boolean
        Dim bSetting61, bSetting62, bSetting63, bSetting64, bSetting65, bSetting66, bSetting67, bSetting68, bSetting69, bSetting70 As Boolean
        Dim bSetting71, bSetting72, bSetting73, bSetting74 As Boolean

        '**************************************
        '--
        '-- Settings
        '--
        If (iFormatID = 33) Then
            ' Format 33 turns on the first twenty flags, 01 to 20.
            bSetting01 = True
            bSetting02 = True
            bSetting03 = True
            bSetting04 = True
            bSetting05 = True
            bSetting06 = True
            bSetting07 = True
            bSetting08 = True
            bSetting09 = True
            bSetting10 = True
            bSetting11 = True
            bSetting12 = True
            bSetting13 = True
            bSetting14 = True
            bSetting15 = True
            bSetting16 = True
            bSetting17 = True
            bSetting18 = True
            bSetting19 = True
            bSetting20 = True

        ElseIf (iFormatID = 10) Then
            bSetting01 = True
            bSetting21 = True
            bSetting22 = True
            bSetting23 = True
            bSetting24 = True
            bSetting25 = True
            bSetting26 = True
            bSetting20 = True

        ElseIf (iFormatID = 35 Or iFormatID = 36) Then
            ' Formats 35 and 36 share one set; flags 20 and 24 are also part of the format 10 set.
            bSetting02 = True
            bSetting24 = True
            bSetting27 = True
            bSetting28 = True
            bSetting29 = True
            bSetting30 = True
            bSetting31 = True
            bSetting20 = True
            bSetting32 = True
            bSetting33 = True

        ElseIf (iFormatID = 3 Or iFormatID = 1 Or iFormatID = 2 Or iFormatID = 102) Then
            bSetting41 = True
            bSetting42 = True
            bSetting43 = True
            bSetting44 = True
            bSetting45 = True
            bSetting46 = True
            bSetting47 = True
            bSetting48 = True
            bSetting49 = True
            bSetting50 = True
            bSetting51 = True
            bSetting52 = True
            bSetting07 = True
            bSetting53 = True
            bSetting54 = True
            bSetting55 = True
            bSetting56 = True
            bSetting57 = True
            bSetting58 = True

        ElseIf (iFormatID = 101 Or iFormatID = 1 Or iFormatID = 2 Or iFormatID = 102) Then
            bSetting20 = True
            bSetting59 = True
            bSetting60 = True
            bSetting61 = True
            bSetting62 = True
            bSetting63 = True
            bSetting64 = True
            bSetting65 = True
            bSetting66 = True
            bSetting67 = True
            bSetting32 = True
            bSetting33 = True
            bSetting68 = True
            bSetting69 = True
            bSetting70 = True
            bSetting24 = True
            bSetting23 = True
            bSetting71 = True
            bSetting25 = True
            bSetting72 = True
            bSetting73 = True
            bSetting20 = True
            bSetting74 = True
            bSetting24 = True
            bSetting23 = True
            bSetting71 = True
            bSetting25 = True
            bSetting72 = True
            bSetting73 = True
            bSetting20 = True
            bSetting74 = True
        End If

        If bSetting01 Then
        End If
        If bSetting02 Then
        End If
        If bSetting03 Then
        End If
        If bSetting04 Then
        End If
        If bSetting05 Then
        End If
        If bSetting06 Then
        End If
        If bSetting07 Then
        End If
        If bSetting08 Then
        End If
        If bSetting09 Then
        End If
        If bSetting10 Then
        End If
        If bSetting11 Then
        End If
        If bSetting12 Then
        End If
        If bSetting13 Then
        End If
        If bSetting14 Then
        End If
        If bSetting15 Then
        End If
        If bSetting16 Then
        End If
        If bSetting17 Then
        End If
        If bSetting18 Then
        End If
        If bSetting19 Then
        End If
        If bSetting20 Then
        End If
        If bSetting21 Then
        End If
        If bSetting22 Then
        End If
        If bSetting23 Then
        End If
        If bSetting24 Then
        End If
        If bSetting25 Then
        End If
        If bSetting26 Then
        End If
        If bSetting27 Then
        End If
        If bSetting28 Then
        End If
        If bSetting29 Then
        End If
        If bSetting30 Then
        End If
        If bSetting31 Then
        End If
        If bSetting32 Then
        End If
        If bSetting33 Then
        End If
        If bSetting34 Then
        End If
        If bSetting35 Then
        End If
        If bSetting36 Then
        End If
        If bSetting37 Then
        End If
        If bSetting38 Then
        End If
        If bSetting39 Then
        End If
        If bSetting40 Then
        End If
        If bSetting41 Then
        End If
        If bSetting42 Then
        End If
        If bSetting43 Then
        End If
        If bSetting44 Then
        End If
        If bSetting45 Then
        End If
        If bSetting46 Then
        End If
        If bSetting47 Then
        End If
        If bSetting48 Then
        End If
        If bSetting49 Then
        End If
        If bSetting50 Then
        End If
        If bSetting51 Then
        End If
        If bSetting52 Then
        End If
        If bSetting53 Then
        End If
        If bSetting54 Then
        End If
        If bSetting55 Then
        End If
        If bSetting56 Then
        End If
        If bSetting57 Then
        End If
        If bSetting58 Then
        End If
        If bSetting59 Then
        End If
        If bSetting60 Then
        End If
        If bSetting61 Then
        End If
        If bSetting62 Then
        End If
        If bSetting64 Then
        End If
        If bSetting65 Then
        End If
        If bSetting66 Then
        End If
        If bSetting67 Then
        End If
        If bSetting68 Then
        End If
        If bSetting69 Then
        End If
        If bSetting70 Then
        End If
        If bSetting71 Then
        End If
        If bSetting72 Then
        End If
        If bSetting73 Then
        End If
        If bSetting74 Then
        End If

    End Sub

    ''' <summary>
    ''' Reads the profile's rows from bbParameter in the database named by sBBDatabase and copies
    ''' selected values onto oBabel, chosen by oBabel.ExportFormat. Formats not listed in the Select
    ''' Case run no query and still succeed. The method returns True when the selected work
    ''' finishes. Any failure, including a DAL execute error, is rethrown with the method name, so
    ''' False is not handed back to the caller.
    ''' </summary>
    Private Function Visma_TreatSpecificFormats(oBabel As valdeNia.BabelFile, ByRef iLocalPelnoVikCancel As Integer, ByVal oMyDal As valdeNia.DAL, ByVal sSystemDatabase As String, ByVal sUser As String, ByVal sBBDatabase As String) As Boolean
        Dim sSQL As String
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim sInitgNm, sClientName As String
        Dim sInitgPty, sSenderCountryCode As String
        Dim sSenderID As String
        Dim sPayType As String
        Dim bReturn As Boolean

        ' Starts False so that only reaching the end of the Try yields True.
        bReturn = False

        Try

            '-------------------------------------------
            ' First; look for mapping in the LRS_ID-field in bbParameterTable for certain formats, but
            ' some can be found in the table Imports according to different fields
            ' spesific for the formats.
            '-------------------------------------------

            Select Case oBabel.ExportFormat

                Case valdeNia.BabelFiles.FileType.BgMaxStandard
                    ' Str puts a leading space before a non-negative number and Trim$ removes it;
                    ' for ProfileID 12 the query ends with "ProfileID = 12".
                    sSQL = "SELECT * FROM " & sBBDatabase & ".dbo.bbParameter WHERE ProfileID = " & Trim$(Str(oBabel.Visma_ProfileID))
                    oMyDal.SQL = sSQL
                    ' A False result from Reader_Execute is treated as a database error and
                    ' thrown, and the Catch below wraps it again with the SQL text.
                    If oMyDal.Reader_Execute() Then
                        If oMyDal.Reader_HasRows Then
                            ' Each row is one parameter; when the same LRS_ID appears in several
                            ' rows, the later row overwrites the value set by the earlier one.
                            Do While oMyDal.Reader_ReadRecord
                                ' With Option Strict Off, the upper-cased LRS_ID text is compared
                                ' with the numeric Case labels after conversion to a number.
                                Select Case oMyDal.Reader_GetString("LRS_ID", True).ToUpper

                                    Case 60160     ' Sender umbrella
                                        sInitgNm = oMyDal.Reader_GetString("Value", True)
                                        oBabel.Visma_ISO20022InitgNm = sInitgNm
                                        ' vbBabel will be responsible for this, and we'll allow for the customer to mind a value in this field too.

                                    Case 35019     ' Bank SenderID
                                        ' Only use if no value from clientfile - client file overrules this
                                        If vb_Utils.EmptyString(oBabel.IDENT_Sender) Then
                                            oBabel.IDENT_Sender = oMyDal.Reader_GetString("Value", True)
                                        End If
                                        sSenderID = oBabel.IDENT_Sender

                                    Case 35293     ' Default PayType
                                        sPayType = oMyDal.Reader_GetString("Value", True)

                                    Case 60391     ' ISO-flag
                                        sInitgPty = oMyDal.Reader_GetString("Value", True)

                                    Case 35018     ' Bank no
                                        sSenderCountryCode = oMyDal.Reader_GetString("Value", True)
                                        ' BankByCode is replaced only while it is still 0, so a
                                        ' bank already set on the file wins; the profile text is
                                        ' mapped to a bank code by Visma_BankNameToeBank.
                                        If oBabel.BankByCode = 0 Or oBabel.BankByCode = 0 Then
                                            oBabel.BankByCode = valdeNia.bb_utils.Visma_BankNameToeBank(sSenderCountryCode)
                                        End If

                                    Case 35041     ' Default currency
                                        sClientName = oMyDal.Reader_GetString("Value", True)

                                    Case 62095     ' Use Returnfiles
                                        ' The value is upper-cased before comparison, so ja, Yes
                                        ' or x also switch return files on. Any other text,
                                        ' including an empty value, switches them off and
                                        ' overrides whatever the file had before.
                                        If oMyDal.Reader_GetString("Value", True).ToUpper = "JA" Or oMyDal.Reader_GetString("Value", True).ToUpper = "YES" Or oMyDal.Reader_GetString("Value", True).ToUpper = "X" Then
                                            oBabel.UseReturnFiles = True
                                        Else
                                            oBabel.UseReturnFiles = False
                                        End If

                                    Case 35020     ' Branch
                                        ' The profile value fills only batches whose I_Branch is
                                        ' empty, leaving branches already present on a batch
                                        ' untouched.
                                        For Each oBatch In oBabel.Batches
                                            If vb_Utils.EmptyString(oBatch.I_Branch) Then
                                                oBatch.I_Branch = oMyDal.Reader_GetString("Value", True)
                                            End If
                                        Next oBatch

                                End Select
                            Loop
                        Else
                            ' no records match
                        End If
                    Else    ' database error
                        Throw New Exception(vb_Utils.LRSCommon(45002) & oMyDal.ErrorMessage)
                    End If

                    ' Reached only on the normal path; when an exception is thrown, the Catch
                    ' closes the whole DAL instead.
                    oMyDal.Reader_Close()

                ' These three formats take only the Use Returnfiles parameter from the same
                ' profile query; all other rows are read and ignored.
                Case valdeNia.BabelFiles.FileType.NorwegianGiro, valdeNia.BabelFiles.FileType.FinvoiceIso20022Pain002, valdeNia.BabelFiles.FileType.Pain008nb
                    sSQL = "SELECT * FROM " & sBBDatabase & ".dbo.bbParameter WHERE ProfileID = " & Trim$(Str(oBabel.Visma_ProfileID))
                    oMyDal.SQL = sSQL
                    If oMyDal.Reader_Execute() Then
                        If oMyDal.Reader_HasRows Then
                            Do While oMyDal.Reader_ReadRecord
                                Select Case oMyDal.Reader_GetString("LRS_ID", True).ToUpper

                                    Case 62095     ' Use Returnfiles
                                        If oMyDal.Reader_GetString("Value", True).ToUpper = "JA" Or oMyDal.Reader_GetString("Value", True).ToUpper = "YES" Or oMyDal.Reader_GetString("Value", True).ToUpper = "X" Then
                                            oBabel.UseReturnFiles = True
                                        Else
                                            oBabel.UseReturnFiles = False
                                        End If

                                End Select
                            Loop
                        Else
                            ' no records match
                        End If
                    Else    ' database error
                        Throw New Exception(vb_Utils.LRSCommon(45002) & oMyDal.ErrorMessage)
                    End If

                    oMyDal.Reader_Close()

            End Select

            bReturn = True

        Catch ex As Exception
            bReturn = False
            ' The DAL is closed so no open reader is left behind. Setting oMyDal to Nothing clears
            ' only this method's ByVal copy of the reference, and the caller still holds the same
            ' object on which Close was just called.
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            ' The SQL text is appended only when a query was built, so a failure before any query
            ' reports just the method name and the original message.
            If Not vb_Utils.EmptyString(sSQL) Then
                Throw New Exception("Visma_TreatSpecificFormats" & vbCrLf & ex.Message & vbCrLf & "SQL: " & sSQL)
            Else
                Throw New Exception("Visma_TreatSpecificFormats" & vbCrLf & ex.Message)
            End If

        End Try

        Return bReturn

    End Function

    ''' <summary>
    ''' Groups the payments of each file by their ExtraD1 value. For a group whose invoices all have
    ''' status 97, 98 or 99 and carry no error objects, it sets Visma_StatusCode to "99" on every
    ''' payment of that group. DoNotShow marks payments already grouped, so a payment hidden on
    ''' entry is skipped during grouping, and at the end every payment is made visible again.
    ''' Example: a group with invoices at 98 and 99 and no errors gets 99 on both payments, while a
    ''' single invoice at 00 leaves the whole group unchanged.
    ''' </summary>
    Private Sub Visma_CheckIfAllPaymentlinesAreUnselected(ByVal oVismaBabelFiles As valdeNia.BabelFiles)
        Dim oVismaBabel As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim sIDCode As String = ""
        Dim bOneOrMoreOpen As Boolean = False
        Dim bShowError As Boolean
        Dim nNoOfPayments As Long
        Dim bOneOrMoreFinished As Boolean = False
        Dim bOneOrMoreErrors As Boolean

        Try

            ' Mark all payments that are PART of finished checks
            For Each oVismaBabel In oVismaBabelFiles
                ' Each pass takes the ExtraD1 of the first visible payment as the group ID and
                ' hides every payment with that ID. The loop stops on the first pass that finds no
                ' visible payment. It always ends, because the first visible payment in a pass
                ' matches its own ID and is hidden.
                Do While True
                    bOneOrMoreOpen = False
                    For Each oBatch In oVismaBabel.Batches
                        For Each oPayment In oBatch.Payments
                            If Not oPayment.DoNotShow Then
                                ' Simplest; use statuscode 98 on all lines
                                bOneOrMoreOpen = True

                                ' The group ID is fixed by the first visible payment met in this
                                ' pass and kept for the rest of the pass.
                                If vb_Utils.EmptyString(sIDCode) Then
                                    sIDCode = oPayment.ExtraD1
                                End If
                                ' find payments with same IDCode
                                If oPayment.ExtraD1 = sIDCode Then

                                    ' Hiding the payment removes it from later passes, which moves
                                    ' the outer loop on to the next group.
                                    oPayment.DoNotShow = True

                                    ' If ANY non-finished invoices, there is no point in changing statuscodes!
                                    For Each oInvoice In oPayment.Invoices
                                        ' cancel this import if 97-98-99
                                        If oInvoice.Visma_StatusCode = "97" Or oInvoice.Visma_StatusCode = "98" Or oInvoice.Visma_StatusCode = "99" Then
                                            ' keep existing status
                                        Else
                                            ' One invoice outside 97 to 99 marks the whole group.
                                            ' The flag stays set for the rest of the pass, so
                                            ' later payments of the group cannot clear it.
                                            bOneOrMoreFinished = True
                                            Exit For
                                        End If
                                    Next oInvoice

                                    If bOneOrMoreFinished Then
                                        ' We can't change statuscode yet.
                                    Else
                                        ' Let's not do a  thing now; this checking is at the start of the
                                        ' import-function, and we destroy for ourselves....
                                        ' But everything is in place, so we can change the Donotshow to statuscode later on, in the update_df_visma code.
                                    End If
                                End If

                            End If
                        Next oPayment
                    Next oBatch

                    ' bOneOrMoreOpen is True exactly when this pass found a visible payment, that
                    ' is, when a new group was formed.
                    If bOneOrMoreOpen Then
                        If bOneOrMoreFinished Then
                            ' canot do a thing
                        Else
                            ' Check if we have any errors inside this paymentgroup (IDCode)
                            ' If not, then change all statuscodes to 99
                            bOneOrMoreErrors = False
                            ' A second scan over the same group checks each invoice's
                            ' ErrorObjects; a single invoice with any error blocks the status
                            ' change for all payments of the group.
                            For Each oBatch In oVismaBabel.Batches
                                For Each oPayment In oBatch.Payments
                                    If oPayment.ExtraD1 = sIDCode Then
                                        For Each oInvoice In oPayment.Invoices
                                            If oInvoice.ErrorObjects.Count > 0 Then
                                                bOneOrMoreErrors = True
                                            End If
                                        Next oInvoice
                                    End If
                                Next oPayment
                            Next oBatch
                            ' Only when no payment of the group has errors are they all changed
                            If Not bOneOrMoreErrors Then
                                For Each oBatch In oVismaBabel.Batches
                                    For Each oPayment In oBatch.Payments
                                        If oPayment.ExtraD1 = sIDCode Then
                                            ' change code to 99 for treated payments in this check
                                            oPayment.Visma_StatusCode = "99"
                                        End If
                                    Next oPayment
                                Next oBatch
                            End If
                        End If
                    Else
                        ' gone through this vismababel file. Next VismaBabel object
                        Exit Do
                    End If

                    ' reset variables and let's go in for more 1 for each file/paymentgroup/check
                    sIDCode = ""
                    ' Resetting both values lets the next pass take a new group ID from the next
                    ' visible payment and judge that group from scratch.
                    bOneOrMoreFinished = False

                Loop
            Next oVismaBabel

            ' Last; ensure that the payments from finished checks are shown again
            For Each oVismaBabel In oVismaBabelFiles
                ' Clears the working marker on every payment of every file, including payments
                ' hidden before this method ran, so callers see all payments again.
                For Each oBatch In oVismaBabel.Batches
                    For Each oPayment In oBatch.Payments
                        oPayment.DoNotShow = False
                    Next oPayment
                Next oBatch
            Next oVismaBabel

        Catch ex As Exception
            Throw New Exception("Visma_RetrieveFileSetupInfo" & vbCrLf & ex.Message)

        End Try

    End Sub


    ''' <summary>
    ''' Copies the export file sFilenameOut into a Backup subfolder of its own folder through
    ''' BabelFileHandling and keeps the original. When iDelDays is positive, it first removes old
    ''' backups. sTmpString holds a message for the current step, so the error handler can prefix
    ''' any raised error with that context. The function returns True on the normal path, and any
    ''' runtime error jumps to ErrorHandling, which re-raises it with the same number.
    ''' </summary>
    Public Function Visma_BackupExport(sFilenameOut As String, iDelDays As Integer, sClient As String, bLog As Boolean, oBabelLog As vbLog.vbLogging) As Boolean
        '--------------------------------------------------------
        ' May 2014
        ' Copied from the PelnoVik Standardlib-object
        ' Creates a backup of the original importfile, stores it in a FOLDER "Backup" under the
        ' Folder where we store the original filename
        'Original Input param:  MEMBER OF Property oClient.Backup = True / False
        ' Used for BACS/SCI-imports.
        '--------------------------------------------------------
        Dim fso As Scripting.FileSystemObject
        Dim oBabelFileHandling As valdeNia.BabelFileHandling
        Dim bReturnValue As Boolean

        Dim sNewPath As String
        Dim sTmpString As String


        fso = New Scripting.FileSystemObject
        On Error GoTo ErrorHandling

        'As a general rule; copy the file to arch-folder in HostPath if a client is present !!
        'Client from clientfile had property .ARCHIVE = True

        oBabelFileHandling = New valdeNia.BabelFileHandling

        ' For C:\Out\pay.txt the target folder is C:\Out\Backup.
        sNewPath = fso.GetParentFolderName(sFilenameOut) & "\Backup"  'Management
        sTmpString = LRS(60348, sNewPath) 'Add new backupfolder to PelnoVik.SYS%

        ' A missing folder is created; if it still does not exist afterwards, the backup goes to
        ' the file's own folder instead. An exception from CreateFolder jumps to ErrorHandling
        ' with the folder-creation message in sTmpString.
        If Not fso.FolderExists(sNewPath) Then
            sTmpString = LRS(60010) 'Could not create new folder: ???
            fso.CreateFolder(sNewPath)
            If Not fso.FolderExists(sNewPath) Then
                sTmpString = LRS(60010) 'Could not create new folder: ???
                sNewPath = fso.GetParentFolderName(sFilenameOut)
            End If
        End If

        oBabelFileHandling.BackupPath = sNewPath
        fso = Nothing

        ' Cleanup runs only for a positive day count. A cleanup failure is shown in a message box
        ' and, when logging is on, written to the log with event code 4. The backup still proceeds
        ' afterwards.
        If iDelDays > 0 Then
            '... then RemoveOldFiles
            If Not oBabelFileHandling.RemoveOldFiles(iDelDays) Then
                MsgBox(oBabelFileHandling.Message, MsgBoxStyle.Information, LRS(60032)) 'Feltet som ble kontrollert (Se profil) inneholder feil!
                If bLog Then
                    oBabelLog.Heading = "Visma Payment (PelnoVik) Warning: " & LRS(60032) 'Feltet som ble kontrollert (Se profil) inneholder feil!
                    oBabelLog.AddLogEvent(oBabelFileHandling.Message, 4)
                End If
            End If
        End If

        sTmpString = LRS(60032) & vbCrLf & sFilenameOut
        'Try to copy the originalfile to the archivepath
        'Then you need to send the client itsel to the backup-object
        oBabelFileHandling.SourceFile = sFilenameOut
        ' Do not delete - too late
        oBabelFileHandling.DeleteOriginalFile = False
        ' Four settings differ between this method and Visma_BackupImport: the source file, the
        ' delete flag, the client and InOut, which is "O" here and "I" there; all other settings
        ' match.
        oBabelFileHandling.FilesetupID = 1
        oBabelFileHandling.InOut = "O"
        oBabelFileHandling.FilenameNo = "1"
        oBabelFileHandling.Client = sClient
        oBabelFileHandling.AddOrigToFileName = False
        oBabelFileHandling.BankAccounting = "A"

        bReturnValue = oBabelFileHandling.CreateBackup
        oBabelFileHandling = Nothing

        ' Returning here keeps the normal path from falling into the ErrorHandling label below.
        Return True

ErrorHandling:
        Visma_BackupExport = False
        ' Err.Raise keeps the original error number and puts sTmpString before the description, so
        ' the message names the step that failed, such as folder creation or the file being backed
        ' up.
        Err.Raise(Err.Number, "Visma_BackupExport", sTmpString & vbCrLf & Err.Description)
    End Function

    ''' <summary>
    ''' Walks the two-dimensional string array one entry per second-dimension index. Index 0 of an
    ''' entry holds the file path and index 5 its backup flag. Each flagged file is backed up into a
    ''' Backup folder beside it, and BabelFileHandling deletes the original afterwards. The function
    ''' returns True after the loop; runtime errors are re-raised with the same number and the last
    ''' context message.
    ''' </summary>
    Public Function Visma_BackupImport(aVismaImportArray(,) As String, iDelDays As Integer, bLog As Boolean, oBabelLog As vbLog.vbLogging) As Boolean
        Dim fso As Scripting.FileSystemObject
        Dim oBabelFileHandling As valdeNia.BabelFileHandling
        Dim bReturnValue As Boolean
        Dim sFilenameIn As String
        Dim iCounter As Integer
        Dim sTmpString As String
        Dim sNewPath As String

        fso = New Scripting.FileSystemObject
        On Error GoTo ErrorHandling

        'As a general rule; copy the file to arch-folder in HostPath if a client is present !!
        'Client from clientfile had property .ARCHIVE = True

        For iCounter = 0 To UBound(aVismaImportArray, 2)
            ' The flag is compared as text, so only the string True enables backup for the entry;
            ' any other value skips it entirely.
            If aVismaImportArray(5, iCounter) = "True" Then ' Check if this Filesetup/ClientNo "has backup"

                sFilenameIn = aVismaImportArray(0, iCounter)
                ' A fresh BabelFileHandling is created for each entry, so settings from the
                ' previous file do not carry over.
                oBabelFileHandling = New valdeNia.BabelFileHandling

                sNewPath = fso.GetParentFolderName(sFilenameIn) & "\Backup"  'Management
                sTmpString = LRS(60348, sNewPath) 'Add new backupfolder to PelnoVik.SYS%

                ' Uses the same folder rule as Visma_BackupExport: create Backup, or else fall
                ' back to the file's own folder.
                If Not fso.FolderExists(sNewPath) Then
                    sTmpString = LRS(60010) 'Could not create new folder: ???
                    fso.CreateFolder(sNewPath)
                    If Not fso.FolderExists(sNewPath) Then
                        sTmpString = LRS(60010) 'Could not create new folder: ???
                        sNewPath = fso.GetParentFolderName(sFilenameIn)
                    End If
                End If

                oBabelFileHandling.BackupPath = sNewPath

                ' The Backup folder is prepared even when the source file is missing; for such an
                ' entry only the cleanup and the copy are skipped.
                If fso.FileExists(sFilenameIn) Then
                    If iDelDays > 0 Then
                        '... then RemoveOldFiles
                        If Not oBabelFileHandling.RemoveOldFiles(iDelDays) Then
                            MsgBox(oBabelFileHandling.Message, MsgBoxStyle.Information, LRS(60032)) 'Feltet som ble kontrollert (Se profil) inneholder feil!
                            If bLog Then
                                oBabelLog.Heading = "Visma Payment (PelnoVik) Warning: " & LRS(60032) 'Feltet som ble kontrollert (Se profil) inneholder feil!
                                oBabelLog.AddLogEvent(oBabelFileHandling.Message, 4)
                            End If
                        End If
                    End If

                    sTmpString = LRS(60032) & vbCrLf & sFilenameIn   'LRS(Line no outside Function!)
                    'Try to copy the originalfile to the archivepath
                    'Then you need to send the client itsel to the backup-object
                    oBabelFileHandling.SourceFile = sFilenameIn
                    ' Unlike the export backup, the source file is removed after copying, and no
                    ' client name is given.
                    oBabelFileHandling.DeleteOriginalFile = True
                    oBabelFileHandling.FilesetupID = 1
                    oBabelFileHandling.InOut = "I"
                    oBabelFileHandling.FilenameNo = "1"
                    oBabelFileHandling.Client = ""
                    oBabelFileHandling.AddOrigToFileName = False
                    oBabelFileHandling.BankAccounting = "A"

                    bReturnValue = oBabelFileHandling.CreateBackup
                End If
                oBabelFileHandling = Nothing
            End If
        Next iCounter

        fso = Nothing

        ' As in the export function, this Return keeps the normal path out of ErrorHandling.
        Return True

ErrorHandling:
        Visma_BackupImport = False
        Err.Raise(Err.Number, "Visma_BackupImport", sTmpString & vbCrLf & Err.Description)
    End Function

End Module
