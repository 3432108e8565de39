' Copies a run's input and output files to backup folders, renames input files that are not backed
' up to .old, and offers helpers for finding clients and accounts, building file names and
' reporting unexported payments. Backup and BB_Rename read the same import table: column 1 holds a
' file path, column 2 a file setup ID, and column 3 must be non-blank for a row to be handled.
' Backup first makes sure a backup folder exists, then reuses one BabelFileHandling object,
' resetting its properties before each CreateBackup call. Option Strict Off lets Val results,
' message-box answers and payment fields convert implicitly.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Linq
Imports Microsoft.VisualBasic.Compatibility

Partial Module Start

    ''' <summary>
    ''' Returns True once a usable backup folder was found or created, and False after a cancel, a
    ''' missing profile path or a failed folder creation. The results of the individual CreateBackup
    ''' calls never reach the return value. The ByRef flags are only read, never changed.
    ''' </summary>
    Public Function Backup(ByRef aImportInformation(,) As String, ByRef aExportInformation(,) As String, ByRef oProfile As valdeNia.Profile, _
        ByRef bSilent As Boolean, ByRef bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging, Optional ByRef bMakeBackupOfImportInformation As Boolean = True, _
        Optional ByRef bMakeBackupOfExportInformation As Boolean = True, Optional ByRef bDeleteOriginalImportFilename As Boolean = True, _
        Optional ByRef bAddOrigToFilename As Boolean = False, Optional ByRef sSpecial As String = "") As Boolean

        Dim iFileSetup_Index As Short, iCounter As Short
        Dim bOK As Boolean
        Dim oBabelFileHandling As valdeNia.BabelFileHandling
        Dim iAnswer As Short

        Dim bCancel As Boolean = False

        oBabelFileHandling = New valdeNia.BabelFileHandling


        If Not Array_IsEmpty(aImportInformation) Then
            'Backup of all files to bank:
            For iFileSetup_Index = 0 To UBound(aImportInformation, 2)
                ' Each import row is checked against the backup path of the output setup that its
                ' input setup points to through FileSetupOut. bOK is overwritten by every row, so
                ' after the loop it holds the outcome for the last row only. If that row has a
                ' blank path, control falls through to the profile-level check below.
                If Len(Trim$(oProfile.FileSetups(oProfile.FileSetups(Val(aImportInformation(2, iFileSetup_Index))).FileSetupOut).BackupPath)) = 0 Then
                    '14.05.2014 - Don't check BBPath any more
                    ' XNET 13.01.2011 - Rewritten this part, mayor code changes
                    bOK = False
                Else
                    oBabelFileHandling.BackupPath = Trim$(oProfile.FileSetups(oProfile.FileSetups(Val(aImportInformation(2, iFileSetup_Index))).FileSetupOut).BackupPath)
                    ' BackupPathExists leaves prompt text in message, which is asked as a yes/no
                    ' question. In silent mode the answer is taken as yes, so creating the folder
                    ' is always attempted.
                    If Not oBabelFileHandling.BackupPathExists Then
                        If Not bSilent Then

                            iAnswer = MsgBox(oBabelFileHandling.message, MsgBoxStyle.Question + MsgBoxStyle.YesNo, LRS(60010))
                        Else
                            iAnswer = vbYes
                        End If
                        If iAnswer = vbYes Then
                            'Try to create the folder
                            If oBabelFileHandling.CreateFolderOK > 0 Then
                                If Not bSilent Then MsgBox(oBabelFileHandling.message & vbCrLf & LRS(60011), MsgBoxStyle.OkOnly, LRS(60012))
                                If bLog Then
                                    oBabelLog.Heading = "*****##### PelnoVik Error: #####*****" & LRS(60012)
                                    oBabelLog.AddLogEvent(oBabelFileHandling.message & LRS(60011), 2)
                                End If
                                bOK = False
                            Else
                                bOK = True
                            End If
                        Else
                            ' Declining here stops all checking: bCancel skips the profile
                            ' fallback and every copy, so the function returns False without
                            ' backing anything up.
                            bOK = False
                            bCancel = True
                            Exit For
                        End If
                    Else
                        bOK = True
                    End If
                End If
            Next iFileSetup_Index
        End If


        ' XNET 12.01.2011
        If bCancel = False Then
            'Backup of all files to bank at profilelevel:
            If Not bOK Then
                ' Reached when the per-setup check did not end with bOK set. The profile's own
                ' BackupPath is then tried with the same exists-then-create steps. A blank profile
                ' path gives a warning, and nothing is copied.
                If Len(Trim$(oProfile.BackupPath)) = 0 And Not bOK Then
                    If Not bSilent Then MsgBox(LRS(60013), MsgBoxStyle.OkOnly, LRS(60010))
                    If bLog Then
                        oBabelLog.Heading = "PelnoVik Warning: " & LRS(60010) '"Advarsel (BabelFilFeil.)"
                        oBabelLog.AddLogEvent(LRS(60013), 4) ''Kunne ikke ta backup da kataloget for å sikkerhetskopiere filer ikke er oppgitt"
                    End If
                    bOK = False
                Else

                    '14.05.2014 - Don't check BBPath any more
                    oBabelFileHandling.BackupPath = oProfile.BackupPath
                    If Not oBabelFileHandling.BackupPathExists Then
                        If Not bSilent Then
                            iAnswer = MsgBox(oBabelFileHandling.message, MsgBoxStyle.Question + MsgBoxStyle.YesNo, LRS(60010))
                        Else
                            iAnswer = vbYes
                        End If
                        If iAnswer = vbYes Then
                            'Try to create the patch
                            If oBabelFileHandling.CreateFolderOK > 0 Then
                                If Not bSilent Then MsgBox(oBabelFileHandling.message & vbCrLf & LRS(60011), MsgBoxStyle.OkOnly, LRS(60012))
                                If bLog Then
                                    oBabelLog.Heading = "*****##### PelnoVik Error: #####*****" & LRS(60012)
                                    oBabelLog.AddLogEvent(oBabelFileHandling.message & LRS(60011), 2)
                                End If
                                bOK = False
                            Else
                                bOK = True
                            End If
                        Else
                            ' Declining to create the profile folder only clears bOK and does not
                            ' set bCancel. The result is the same, though: the copy block below is
                            ' skipped and False is returned.
                            bOK = False
                        End If
                    Else
                        bOK = True
                    End If
                End If
            End If
            If bOK Then

                '25.01.2016 - Borrowed codelines from Start.vb - CheckAndPrepareFiles... to make history available
                'Before we create a new backupfile we will delete all backupfiles older than x days
                If oProfile.DelDays > 0 Then
                    ' RemoveOldFiles runs once, before any copy, with the profile's day count. At
                    ' that point the handler still holds the last BackupPath set during the
                    ' checks. A failure only produces a warning and does not stop the backups.
                    If oBabelFileHandling.RemoveOldFiles(oProfile.DelDays) = False Then
                        If Not bSilent Then MsgBox(oBabelFileHandling.message, MsgBoxStyle.Information, LRS(60032)) '60032-Backup
                        If bLog Then
                            oBabelLog.Heading = "PelnoVik Warning: " & LRS(60032)
                            oBabelLog.AddLogEvent(oBabelFileHandling.message, 4) ' Kunne ikke slette backupfiler eldre enn %1 dager.") '
                        End If
                    End If
                End If

                ' Only rows with a non-blank column 3 whose input setup has BackupIn set are
                ' copied; BB_Rename treats the rows without BackupIn. This loop reads UBound
                ' directly, so the import table must have been dimensioned. Columns 5 and 6 give
                ' the filename number and the client, and CShort raises an error if column 5 is
                ' not numeric.
                If bMakeBackupOfImportInformation Then
                    'Backup of all Input files
                    For iFileSetup_Index = 0 To UBound(aImportInformation, 2)
                        If Trim$(aImportInformation(3, iFileSetup_Index)) <> "" Then
                            If oProfile.FileSetups(Val(aImportInformation(2, iFileSetup_Index))).BackupIn = True Then
                                'This part should be rewittne bye copying the file in,. not calling the .Export-procedure
                                oBabelFileHandling.SourceFile = aImportInformation(1, iFileSetup_Index)
                                ' DeleteOriginalFile is set on every row, either True or False, so
                                ' a value left on the shared handler by an earlier row never
                                ' carries over.
                                If bDeleteOriginalImportFilename Then
                                    oBabelFileHandling.DeleteOriginalFile = True
                                Else
                                    oBabelFileHandling.DeleteOriginalFile = False
                                End If
                                oBabelFileHandling.FilesetupID = Val(aImportInformation(2, iFileSetup_Index))
                                oBabelFileHandling.InOut = "I"
                                oBabelFileHandling.FilenameNo = CShort(aImportInformation(5, iFileSetup_Index))
                                oBabelFileHandling.Client = aImportInformation(6, iFileSetup_Index)
                                If oProfile.FileSetups(Val(aImportInformation(2, iFileSetup_Index))).FromAccountingSystem Then
                                    oBabelFileHandling.BankAccounting = "A"
                                Else
                                    oBabelFileHandling.BankAccounting = "B"
                                End If

                                '21.04.2016
                                If bAddOrigToFilename Then
                                    ' AddOrigToFileName is only ever set to True. Because the
                                    ' parameter does not change during the call, every row gets
                                    ' the same setting on the shared handler.
                                    oBabelFileHandling.AddOrigToFileName = True
                                End If

                                '26.08.2011
                                If Len(Trim$(Trim$(oProfile.FileSetups(oProfile.FileSetups(Val(aImportInformation(2, iFileSetup_Index))).FileSetupOut).BackupPath))) = 0 Then
                                    '14.05.2014 - Don't check BBPath any more
                                    oBabelFileHandling.BackupPath = oProfile.BackupPath
                                Else
                                    '14.05.2014 - Don't check BBPath any more
                                    oBabelFileHandling.BackupPath = Trim$(oProfile.FileSetups(oProfile.FileSetups(Val(aImportInformation(2, iFileSetup_Index))).FileSetupOut).BackupPath)
                                End If
                                ' The path chosen just above mirrors the first check: the linked
                                ' output setup's folder, or the profile folder when that is blank.
                                ' bOK keeps CreateBackup's result only until the next row
                                ' overwrites it.
                                bOK = oBabelFileHandling.CreateBackup
                            End If
                        End If
                    Next
                End If

                If bMakeBackupOfExportInformation Then
                    'Backup of all Outputfiles
                    If Not Array_IsEmpty(aExportInformation) Then
                        For iFileSetup_Index = 0 To UBound(aExportInformation, 2)
                            If Len(Trim$(aExportInformation(3, iFileSetup_Index))) > 0 Then
                                ' Export rows use the setup ID in column 0 and the file path in
                                ' column 3. The setup's own BackupOut flag decides whether the
                                ' file is copied, and the original output file is never deleted.
                                If oProfile.FileSetups(Val(aExportInformation(0, iFileSetup_Index))).BackupOut = True Then
                                    'This part should be rewitten by copying the file out, not calling the .Export-procedure
                                    oBabelFileHandling.SourceFile = aExportInformation(3, iFileSetup_Index)
                                    oBabelFileHandling.DeleteOriginalFile = False
                                    oBabelFileHandling.FilesetupID = Val(aExportInformation(0, iFileSetup_Index))
                                    oBabelFileHandling.InOut = "O"
                                    ' Column 8 holds the filename number and, like column 5 above,
                                    ' must convert to a Short. In column 9, a client value
                                    ' starting with F\ or K\ loses those two characters, so
                                    ' "F\1234" is stored as "1234"; any other value is used as it
                                    ' is.
                                    oBabelFileHandling.FilenameNo = CShort(aExportInformation(8, iFileSetup_Index))
                                    'Special code for Visma.net clients
                                    If Left$(aExportInformation(9, iFileSetup_Index), 2) = "F\" Or Left$(aExportInformation(9, iFileSetup_Index), 2) = "K\" Then
                                        'FileSetupId of Visma.Net must start with F\ (%K)
                                        oBabelFileHandling.Client = Mid$(aExportInformation(9, iFileSetup_Index), 3)
                                    Else
                                        oBabelFileHandling.Client = aExportInformation(9, iFileSetup_Index)
                                    End If

                                    '21.04.2016
                                    If bAddOrigToFilename Then
                                        oBabelFileHandling.AddOrigToFileName = True
                                    End If

                                    If oProfile.FileSetups(Val(aExportInformation(0, iFileSetup_Index))).FromAccountingSystem Then
                                        oBabelFileHandling.BankAccounting = "A"
                                    Else
                                        oBabelFileHandling.BankAccounting = "B"
                                    End If
                                    ' Unlike the import rows, the folder here comes from the
                                    ' export setup's own BackupPath, not through a FileSetupOut
                                    ' link. The profile path is again the fallback.
                                    If Len(Trim$(oProfile.FileSetups(Val(aExportInformation(0, iFileSetup_Index))).BackupPath)) = 0 Then
                                        '14.05.2014 - Don't check BBPath any more
                                        oBabelFileHandling.BackupPath = oProfile.BackupPath
                                    Else
                                        '14.05.2014 - Don't check BBPath any more
                                        oBabelFileHandling.BackupPath = Trim$(oProfile.FileSetups(Val(aExportInformation(0, iFileSetup_Index))).BackupPath)
                                    End If
                                    bOK = oBabelFileHandling.CreateBackup
                                End If
                            End If
                        Next
                    End If
                End If
                ' Forces success once the folder checks have passed, so a failed CreateBackup on
                ' any row is not reported to the caller.
                bOK = True
            End If

        End If

        oBabelFileHandling = Nothing
        Backup = bOK

    End Function
    ''' <summary>
    ''' Renames the file of each used import row whose setup has BackupIn cleared; rows with
    ''' BackupIn set are left to Backup. It returns True whenever it finishes, and a failing Delete
    ''' or Move raises an exception instead.
    ''' </summary>
    Public Function BB_Rename(ByRef aImportInformation(,) As String, ByRef oProfile As valdeNia.Profile) As Boolean

        Dim iCounter As Short
        Dim sExistingFilename, sNewFilename As String

        For iCounter = 0 To UBound(aImportInformation, 2)
            If Trim$(aImportInformation(3, iCounter)) <> "" Then
                If Not oProfile.FileSetups(Val(aImportInformation(2, iCounter))).BackupIn Then
                    sExistingFilename = aImportInformation(1, iCounter)
                    sNewFilename = aImportInformation(1, iCounter)

                    'Let the suffix .Xxx be .old instead
                    If InStr(InStrRev(sNewFilename, "\") + 1, sNewFilename, ".") > 0 Then
                        ' The name is cut at the first dot in the file name part and "old"
                        ' is appended. For example, "C:\in\pay.2.txt" becomes "C:\in\pay.old".
                        sNewFilename = Left$(sNewFilename, InStr(InStrRev(sNewFilename, "\") + 1, sNewFilename, ".")) & "old"
                    Else
                        ' The dot search starts after the last backslash, so dots in folder names
                        ' are ignored. Without a dot in the file name part, ".old" is appended, so
                        ' "C:\in\pay" becomes "C:\in\pay.old".
                        sNewFilename = sNewFilename & ".old"
                    End If
                    ' An existing file with the target name is deleted first, because File.Move
                    ' raises an exception when the destination already exists.
                    If Len(Dir$(sNewFilename)) > 0 Then
                        System.IO.File.Delete(sNewFilename)
                    End If
                    System.IO.File.Move(sExistingFilename, sNewFilename)
                End If
            End If
        Next iCounter
        BB_Rename = True

    End Function
    'Function to find the clients
    'Use this function to decide if there is something special in
    '   the special field in order to find the client
    'There will be specialized versions to read for clients (like the two below
    Public Function FindClient(ByRef oProfile As valdeNia.Profile, ByRef iFileSetup_ID As Short, ByRef sAccountNo As String, ByRef sFileNameIn As String, ByRef iFilenameInNo As Short, Optional ByRef bAllowNewClient As Boolean = True) As valdeNia.Client

        ' Returns the client, in the setup matching iFileSetup_ID, that owns an account whose
        ' Account or trimmed ConvertedAccount equals sAccountNo. Only the first setup with that ID
        ' is searched. It returns Nothing when no setup has the ID or when that setup has no such
        ' account.
        Dim aAccounts(1) As String
        Dim sI_Account As String = ""
        Dim oClient As valdeNia.Client
        Dim oAccount As valdeNia.Account
        Dim bFoundClient As Boolean
        Dim bFoundAccount As Boolean
        Dim bOKClientName As Boolean
        Dim sTxt As String
        Dim bAccountFound As Boolean
        Dim bClientFound As Boolean
        Dim sRecipient As String = ""
        Dim bContinue As Boolean
        Dim bConvertedA As Boolean
        Dim sConvertedAccount As String
        Dim sCompanyNo As String
        Dim sSpecial As String
        Dim bFoundFileSetupID As Boolean
        Dim sMySQL As String = ""
        Dim oFileSetup As valdeNia.FileSetup

        sSpecial = ""
        bContinue = False
        ' The loop body runs only once: either a match sets bContinue and the loop ends, or one of
        ' the Return statements leaves the function.
        Do While Not bContinue

            bFoundAccount = False

            For Each oFileSetup In oProfile.FileSetups
                ' The ID is compared as a number after Val, so a text form such as "07" compares
                ' equal to 7.
                If Val(CStr(oFileSetup.FileSetup_ID)) = iFileSetup_ID Then

                    For Each oClient In oFileSetup.Clients
                        For Each oAccount In oClient.Accounts
                            If oAccount.Account = sAccountNo Or Trim$(oAccount.ConvertedAccount) = sAccountNo Then
                                bFoundAccount = True
                                ' This Exit For leaves only the account loop. The test below then
                                ' leaves the client loop, which keeps oClient on the matched
                                ' client.
                                Exit For
                            End If
                        Next oAccount
                        If bFoundAccount = True Then
                            bContinue = True
                            Exit For
                        End If
                    Next oClient

                    If Not bFoundAccount Then
                        'Handel the client not set up yet
                        '01.12.2009 - Rewrote parts of the function due to make it more logical and cleaner!
                        aAccounts(0) = sAccountNo
                        ' We will run this function FindClient later on
                        Return Nothing
                    End If
                    Exit For

                End If
            Next oFileSetup
            If Not bContinue Then Return Nothing

        Loop

        ' After an Exit For, a For Each variable still holds the item where the loop stopped, and
        ' that client is returned.
        Return oClient

    End Function


    ''' <summary>
    ''' Imports sFilename with the format iEnumID and returns each distinct I_Account in order of
    ''' first appearance. For example, accounts A, B, A give {"A", "B"}. A file with no batches
    ''' gives {"EMPTY FILE"}, and payments with no non-blank account give a single empty string.
    ''' </summary>
    Public Function FindNewAccounts(ByRef sFilename As String, ByRef iEnumID As Short, ByVal sSpecial As String) As String()
        'Read into BabelFiles
        Dim oBabelFiles As valdeNia.BabelFiles
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim bOK As Boolean
        Dim sAccounts() As String
        Dim iNoOfAccounts As Short
        Dim sMyAccount As String
        Dim iCounter As Short
        Dim bMultiFiles As Boolean

        oBabelFiles = New valdeNia.BabelFiles

        oBabelFile = oBabelFiles.Add("1")
        oBabelFile.ImportFormat = iEnumID
        oBabelFile.FilenameIn = sFilename
        bOK = oBabelFile.Import()

        ' sAccounts always ends in one empty slot. The next new account fills that slot before the
        ' array grows by one, and the trim at the end removes the leftover slot.
        ReDim Preserve sAccounts(0)

        For Each oBabelFile In oBabelFiles
            If Not oBabelFile.Batches Is Nothing Then
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' For this special value, the batch's branch replaces each payment's
                        ' I_Account before comparing. This changes the imported payment objects
                        ' themselves.
                        If sSpecial = "BUTIKKDRIFT_TELLER" Then
                            oPayment.I_Account = oBatch.I_Branch
                        End If
                        bMultiFiles = False
                        ' The linear search also compares against the empty trailing slot. A
                        ' payment with a blank account therefore matches that slot and is never
                        ' added.
                        For iCounter = 0 To UBound(sAccounts)
                            If oPayment.I_Account = sAccounts(iCounter) Then
                                bMultiFiles = True
                                Exit For
                            End If
                        Next iCounter
                        If Not bMultiFiles Then
                            sAccounts(UBound(sAccounts)) = oPayment.I_Account
                            ReDim Preserve sAccounts(UBound(sAccounts) + 1)
                        End If
                    Next oPayment
                Next oBatch

            Else
                'Empty file; i.e. only accounttotals
                sAccounts(0) = "EMPTY FILE"
            End If
        Next
        ' Drops the trailing empty slot unless it is the only element, so a file with no accounts
        ' still returns a one-element array.
        If sAccounts(UBound(sAccounts)) = "" Then
            If UBound(sAccounts) > 0 Then
                ReDim Preserve sAccounts(UBound(sAccounts) - 1)
            End If
        End If


        oBabelFile = Nothing
        oBabelFiles = Nothing
        FindNewAccounts = VB6.CopyArray(sAccounts)

    End Function

    ''' <summary>
    ''' Replaces the run of § characters in the template sFilenameMal with sClientNo. For example,
    ''' "pay§§§§.txt" with "1234": the run starts at position 4 and is 4 long. The result is "pay"
    ''' plus "1234" plus the last 11-4-4+1 = 4 characters ".txt", which gives "pay1234.txt".
    ''' </summary>
    Public Function NewFilename(ByRef sFilenameMal As String, ByRef sClientNo As String) As String
        'Make the exact filename wi inserting the client no
        Dim bFinished As Boolean
        Dim iStartPos As Short
        Dim iLenOfProfilesNo As Short
        Dim sNewFilename As String

        'First find position of profilesnumber
        bFinished = True
        iLenOfProfilesNo = 0
        ' Counts the consecutive § characters from the first one; Mid$ past the end returns an
        ' empty string, which ends the loop. The template must contain §, because a start position
        ' of 0 makes Mid$ raise an error.
        iStartPos = InStr(sFilenameMal, "§")
        Do While bFinished
            If Mid$(sFilenameMal, iStartPos + iLenOfProfilesNo, 1) = "§" Then
                iLenOfProfilesNo = iLenOfProfilesNo + 1
            Else
                bFinished = False
            End If
        Loop

        'Replace the number in the filename
        'Check the new profileno for length and number
        ' Added in 9.9. 02
        If Len(sClientNo) = iLenOfProfilesNo Or ((Left$(sClientNo, 2) = "F\" Or Left$(sClientNo, 2) = "K\") And Len(sClientNo) = 13) Then
            'OK
            sNewFilename = Left$(sFilenameMal, iStartPos - 1)
            ' Reached when the client number has the same length as the run, or when it starts
            ' with F\ or K\ and is 13 characters long. In the second case all 13 characters,
            ' prefix included, replace the run whatever its length.
            sNewFilename = sNewFilename & sClientNo
            sNewFilename = sNewFilename & Right$(sFilenameMal, Len(sFilenameMal) - iStartPos - iLenOfProfilesNo + 1)
            ' For any other length, error 17009 is raised instead of returning a name. The
            ' template and the run length are filled into the %3 and %4 places of the LRS(17009)
            ' text.
            NewFilename = sNewFilename
        Else
            'raise error
            Err.Raise(17009, "NewFilename", Replace(Replace(LRS(17009, sClientNo, Trim$(Str(Len(sClientNo)))), "%3", sFilenameMal), "%4", Trim$(Str(iLenOfProfilesNo))))
            'Feil: Lengden på kundens ID (%1) er %2, mens lengden på %3 er %4.")
        End If

    End Function
    ''' <summary>
    ''' Collects every payment that is neither Exported nor has StatusCode "-1". Unless running
    ''' silently, it shows one message per payment. It returns True when no such payment exists and
    ''' False otherwise, whatever the user answers.
    ''' </summary>
    Public Function ExportCheck(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef bSilent As Boolean, ByRef bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging) As Boolean
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim iNunberOfNotExported As Short
        ' The first dimension holds the file name, payment date, beneficiary and amount in that
        ' order. Only the last dimension grows, since that is the only one ReDim Preserve may
        ' resize.
        Dim sExportArray(3, 0) As String
        Dim iCounter As Short
        Dim sMessage As String
        Dim sTmp As String
        Dim sTitle As String
        Dim iAnswer As Short
        Dim bCancel As Boolean

        iNunberOfNotExported = 0

        For Each oBabelFile In oBabelFiles
            If Not oBabelFile.Batches Is Nothing Then
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If Not oPayment.Exported Then
                        If oPayment.StatusCode <> "-1" Then
                            'Fill up the array
                            ReDim Preserve sExportArray(3, iNunberOfNotExported)
                            sExportArray(0, iNunberOfNotExported) = oBabelFile.FilenameIn
                            sExportArray(1, iNunberOfNotExported) = oPayment.DATE_Payment
                            sExportArray(2, iNunberOfNotExported) = oPayment.E_Name
                            sExportArray(3, iNunberOfNotExported) = oPayment.MON_InvoiceAmount
                            iNunberOfNotExported = iNunberOfNotExported + 1
                        End If
                    End If
                Next oPayment
            Next oBatch
            End If
        Next oBabelFile

        If iNunberOfNotExported > 0 Then
            'Warn the user
            'The following % payments from %1 have not been exported to PelnoVik.
            'The number of payments that are not exported %2 has to be the same as the accounttotal in the file %3.
            bCancel = False
            sMessage = LRS(15004) & vbCrLf & vbCrLf
            sMessage = sMessage & LRS(17502) & vbCrLf ' %1 utbetalingar har ikkje blitt eksportert til PelnoVik.
            For iCounter = 0 To UBound(sExportArray, 2)
                sTmp = ""
                sTitle = ""
                ' Each message starts again from the same header text, so every box repeats the
                ' header before that payment's own lines.
                sTmp = sMessage
                'Reason: The following payments have not been exported to PelnoVik:
                '   Filename: 
                '   Date: 
                '   Beneficiary: 
                '   Amount: 99 999,99
                sTmp = sTmp & LRS(17503) & vbTab & sExportArray(0, iCounter) & vbCrLf
                sTmp = sTmp & LRS(17504) & vbTab & sExportArray(1, iCounter) & vbCrLf
                sTmp = sTmp & LRS(17505) & vbTab & sExportArray(2, iCounter) & vbCrLf
                ' The stored amount is divided by 100 before formatting. For example, 1234567
                ' shows as 12,345.67 where the culture uses comma grouping and a point for
                ' decimals.
                sTmp = sTmp & LRS(17506) & vbTab & VB6.Format(Val(sExportArray(3, iCounter)) / 100, "##,##0.00") & vbCrLf & vbCrLf
                ' The log entry is written before the closing LRS(17507) text is added. It is
                ' written for each listed payment, in silent mode too, until the user answers No.
                If bLog Then
                    oBabelLog.AddLogEvent("17503 " & sTmp, 2) ' Fil/batch
                End If
                sTmp = sTmp & LRS(17507)
                sTitle = LRS(17508) & Space(10) & LRS(17509) 'Forbigå/eksporter IKKE - Total??
                ' The title counts from 1, so the second of five payments shows " 2 /  5"; Str
                ' adds a leading space to positive numbers.
                sTitle = sTitle & Str(iCounter + 1) & " / " & Str(iNunberOfNotExported)
                ' &, Exit , %1 % Utaf %2
                'Rethink the next msgbox selection
                If Not bSilent Then
                    iAnswer = MsgBox(sTmp, MsgBoxStyle.Question + MsgBoxStyle.YesNo, sTitle)
                    ' Answering No stops the remaining messages and log entries, but it does not
                    ' change the return value.
                    If iAnswer = MsgBoxResult.No Then
                        Exit For
                    End If
                End If
            Next iCounter
            ExportCheck = bCancel
        Else
            ExportCheck = True
        End If

        oBabelFile = Nothing
        oBatch = Nothing
        oPayment = Nothing

    End Function

End Module
