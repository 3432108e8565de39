' Backs up the PelnoVik database, checks its size against a configured limit, names reports,
' writes export flags back to the database and prompts the user for an account number. Backup
' takes one of two paths. Under SQL Server, the database name is parsed out of the connection
' string and a BACKUP DATABASE statement writes a time-stamped .bak file. Under Access, numbered
' xprofile copies are shifted up one generation and the live file becomes copy 1. The database
' routines each open their own valdeNia.DAL connection of type BBDB and close it on both the error
' path and the normal path. Most failures become a Boolean result, a log entry or returned message
' text rather than an exception.
Option Strict Off
Option Explicit On

Imports Scripting
Imports System.IO
Imports System.Data.SqlClient
Imports System.Security.Cryptography.X509Certificates
Imports System.Runtime.InteropServices

Partial Module bb_utils

    ''' <summary>
    ''' Returns True after a successful backup, and also when no backup folder is given and no
    ''' Access database path is found, or under SQL Server. sBackUpPath is ByRef: it may be filled
    ''' with the database folder and comes back without a trailing backslash. On failure the error
    ''' is logged when bLog is set, rethrown with the backup type label when bShowError is set, and
    ''' otherwise gives False.
    ''' </summary>
    Function MakeACopyOfBBDB(ByRef oLog As vbLog.vbLogging, ByVal bLog As Boolean, ByVal eTypeOfBackup As valdeNia.BabelFiles.BackupType, Optional ByRef bShowError As Boolean = False, Optional ByRef sBackUpPath As String = "", Optional ByRef iGenerations As Short = 5, Optional ByRef bSilent As Boolean = False) As Boolean
        ' new function 11.02.2007
        ' Will make a copy of current PelnoVik database
        ' If bSilent = True then no msgboxes will appear
        Dim fs As Scripting.FileSystemObject = Nothing
        ' Stays 0 under SQL Server, because CheckFolder is only called for Access; under Access a
        ' value of 8 or more stops the copy.
        Dim lCheckFolder As Short
        Dim sDatabase As String
        Dim iCounter As Short
        Dim sBackupSQL As String = ""
        Dim sConnString As String = ""
        Dim sMySQL As String = ""
        Dim sSQLServerDB As String = ""
        Dim iPos As String

        Dim sDBExtension As String = ".mdb"
        Dim oDal As valdeNia.DAL = Nothing

        Try

            fs = New Scripting.FileSystemObject

            ' Holds the full database file path at this point; an empty result means no Access
            ' file is known.
            sDatabase = BB_DatabasePath(False, True, True)
            If BB_UseSQLServer() Then
                If EmptyString(sBackUpPath) Then
                    MakeACopyOfBBDB = True
                    Exit Function
                End If
            Else
                If Not EmptyString(sDatabase) Then
                    ' 04.05.2020 - Changed from InStr to InStrRev because the database has 2 embedded folders "\Access\" and the final "db_ins"
                    sDatabase = Left(sDatabase, InStrRev(sDatabase, "\") - 1)
                    If BB_UseAccess2016() Then
                        sDBExtension = ".accdb"
                    Else
                        sDBExtension = ".mdb"
                    End If
                    ' A db_ins subfolder, when present, becomes the default backup location
                    ' instead of the database folder itself.
                    If fs.FolderExists(sDatabase & "\" & "db_ins") Then
                        sDatabase = sDatabase & "\" & "db_ins"
                    End If
                    ' The default applies only when the caller gave no folder; the chosen folder
                    ' flows back to the caller through the ByRef argument.
                    If sBackUpPath = "" Then
                        sBackUpPath = sDatabase
                    End If
                Else
                    If EmptyString(sBackUpPath) Then
                        MakeACopyOfBBDB = True
                        Exit Function
                    End If
                End If
            End If

            ' A trailing backslash is added for CheckFolder and then stripped again below, so that
            ' later concatenations with "\" do not produce a doubled separator.
            If Right(sBackUpPath, 1) <> "\" Then
                sBackUpPath = sBackUpPath & "\"
            End If

            If BB_UseSQLServer() = False Then 'Folder must exist in Access-situations
                ' Silent mode only swaps the message type to Dont_Show; the folder check itself is
                ' the same.
                If bSilent Then
                    lCheckFolder = CheckFolder(sBackUpPath, vb_Utils.ErrorMessageType.Dont_Show, True, LRSCommon(15007, Nothing, Nothing, Nothing), False, bSilent) 'Folder cannot be found - The finace-backup folder cannot be found. Backup cannot be made. (BB shuts down.)
                Else
                    lCheckFolder = CheckFolder(sBackUpPath, vb_Utils.ErrorMessageType.Use_MsgBox, True, LRSCommon(15007, Nothing, Nothing, Nothing), False, bSilent) 'Folder cannot be found - The finace-backup folder cannot be found. Backup cannot be made. (BB shuts down.)
                End If
            End If
            If Right(sBackUpPath, 1) = "\" Then
                sBackUpPath = Left(sBackUpPath, Len(sBackUpPath) - 1)
            End If

            If BB_UseSQLServer() Then
                ' Because of "Or 1 = 1" the test is always true, so SQL Server backups go ahead
                ' without reference to lCheckFolder.
                If lCheckFolder < 8 Or 1 = 1 Then
                    ' Upper-casing lets the keyword searches ignore case, so the parsed database
                    ' name is also upper case.
                    sConnString = FindBBConnectionString(True).ToUpper

                    ' Finds the value after INITIAL CATALOG by skipping spaces and "=" and taking
                    ' text up to ";". Example: ";INITIAL CATALOG = PELNO;USER ID=X" leaves
                    ' "PELNO;USER ID=X", ";" is at index 5, and the result is "PELNO".
                    iPos = sConnString.IndexOf("INITIAL CATALOG")
                    sSQLServerDB = ""
                    If iPos >= 0 Then
                        sMySQL = sConnString.Substring(iPos + "INITIAL CATALOG".Length)
                        iPos = 0
                        While iPos < sMySQL.Length
                            If sMySQL.Substring(iPos, 1) = " " Or sMySQL.Substring(iPos, 1) = "=" Then
                                iPos += 1
                            Else
                                Exit While
                            End If
                        End While
                        sMySQL = sMySQL.Substring(CInt(iPos))
                        iPos = sMySQL.IndexOf(";")
                        ' A ";" at index 0 means an empty value, so the name stays empty; with no
                        ' ";" at all, the trimmed remainder is the name.
                        If iPos > 0 Then
                            sSQLServerDB = sMySQL.Substring(0, CInt(iPos))
                        ElseIf iPos < 0 Then
                            sSQLServerDB = Trim(sMySQL)
                        End If
                    End If
                    ' Falls back to the DATABASE keyword with the same parsing when INITIAL
                    ' CATALOG gave no name.
                    If EmptyString(sSQLServerDB) Then
                        iPos = sConnString.IndexOf("DATABASE")
                        If iPos >= 0 Then
                            sMySQL = sConnString.Substring(iPos + "DATABASE".Length)
                            iPos = 0
                            While iPos < sMySQL.Length
                                If sMySQL.Substring(iPos, 1) = " " Or sMySQL.Substring(iPos, 1) = "=" Then
                                    iPos += 1
                                Else
                                    Exit While
                                End If
                            End While
                            sMySQL = sMySQL.Substring(CInt(iPos))
                            iPos = sMySQL.IndexOf(";")
                            If iPos > 0 Then
                                sSQLServerDB = sMySQL.Substring(0, CInt(iPos))
                            ElseIf iPos < 0 Then
                                sSQLServerDB = Trim(sMySQL)
                            End If
                        End If
                    End If
                    If Not EmptyString(sSQLServerDB) Then
                        oDal = New valdeNia.DAL
                        oDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
                        If Not oDal.ConnectToDB() Then
                            Throw New Exception(oDal.ErrorMessage)
                        End If
                        ' The name is bracket-quoted with "]" doubled, and the path is put in
                        ' single quotes with "'" doubled. For database PELNO and folder D:\Bak the
                        ' target is D:\Bak\PELNO__ followed by the ReplaceDateTimeStamp result for
                        ' %YMD_hms% and .bak. BACKUP TO DISK resolves the path on the SQL Server
                        ' machine.
                        sBackupSQL = "BACKUP DATABASE [" & sSQLServerDB.Replace("]", "]]") & "] TO DISK = '" & (sBackUpPath & "\" & ReplaceDateTimeStamp(sSQLServerDB & "__" & "%YMD_hms%.bak", False)).Replace("'", "''") & "'"
                        oDal.SQL = sBackupSQL
                        If oDal.ExecuteNonQuery Then
                            MakeACopyOfBBDB = True
                        Else
                            Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDal.ErrorMessage)
                        End If
                        ' On this normal path the connection is closed here; on the Throw paths it
                        ' is closed by the Catch block.
                        oDal.Close()
                        oDal = Nothing
                        MakeACopyOfBBDB = True
                    Else
                        ' The message includes the upper-cased connection string so the user can
                        ' see why no database name was found.
                        Throw New Exception(LRSCommon(25006, sConnString, Nothing, Nothing))
                    End If
                Else
                    Throw New Exception(LRSCommon(25007, sBackUpPath, Nothing, Nothing)) ' "Backup-directory cannot be found : '"
                End If
            Else
                If lCheckFolder < 8 Then
                    ' Shifts generations from the top down so no copy is overwritten before it is
                    ' moved. With iGenerations = 5: _4 to _5, _3 to _4, _2 to _3, _1 to _2. The
                    ' old _5 is lost, and missing files are skipped. When iGenerations is below 2
                    ' the loop does not run and only _1 is replaced.
                    For iCounter = iGenerations To 2 Step -1
                        If fs.FileExists(sBackUpPath & "\xprofile_" & Trim(Str(iCounter - 1)) & sDBExtension) Then
                            fs.CopyFile(sBackUpPath & "\xprofile_" & Trim(Str(iCounter - 1)) & sDBExtension, sBackUpPath & "\xprofile_" & Trim(Str(iCounter)) & sDBExtension, True)
                        End If
                    Next iCounter
                    ' BB_DatabasePath is called again because sDatabase now holds a folder, not
                    ' the file.
                    fs.CopyFile(BB_DatabasePath(False, True, True), sBackUpPath & "\xprofile_1" & sDBExtension, True)
                    MakeACopyOfBBDB = True
                Else
                    Throw New Exception(LRSCommon(25007, sBackUpPath, Nothing, Nothing)) ' "Backup-directory cannot be found : '"
                End If
            End If
            If Not fs Is Nothing Then
                fs = Nothing
            End If

        Catch ex As Exception

            ' Releases the FileSystemObject and any open DAL connection before reporting.
            If Not fs Is Nothing Then
                fs = Nothing
            End If

            If Not oDal Is Nothing Then
                oDal.Close()
                oDal = Nothing
            End If

            ' sMySQL is reused as a label naming the backup type for the log entry and the
            ' rethrown message.
            sMySQL = ""
            Select Case eTypeOfBackup
                Case valdeNia.BabelFiles.BackupType.AfterExport
                    sMySQL = "AfterExport"
                Case valdeNia.BabelFiles.BackupType.BeforeExport
                    sMySQL = "BeforeExport"
                Case valdeNia.BabelFiles.BackupType.BeforeImport
                    sMySQL = "BeforeImport"
                Case valdeNia.BabelFiles.BackupType.FromSetup
                    sMySQL = "FromSetup"
                Case Else
                    sMySQL = ""
            End Select
            If bLog Then
                oLog.Heading = "PelnoVik warning: "
                ' Logged with level 4 under the "PelnoVik warning" heading.
                oLog.AddLogEvent("MakeACopyOfBBDB_" & sMySQL & " - " & ex.Message, 4)
            End If
            If bShowError Then
                ' When the caller asked for errors, the exception escapes and the False assignment
                ' below is not reached.
                Throw New Exception("MakeACopyOfBBDB_" & sMySQL & vbCrLf & ex.Message)
            End If
            MakeACopyOfBBDB = False
        End Try
    End Function
    ''' <summary>
    ''' Checks only Access databases; under SQL Server it returns False. The limit is MaxSizeDB in
    ''' megabytes from the Company row with ID 1, and 0 there means 50. The file size divides bytes
    ''' by 1,000,000: 60,500,000 bytes gives 60.5, which is over 50, so the result is True. Any
    ''' error also returns True, so a failed check counts as too large.
    ''' </summary>
    Public Function BBdbTooLarge(Optional ByRef bShowMessage As Boolean = True, Optional ByRef sMessageString As String = "") As Boolean
        Dim oDal As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim nMaxSize As Integer = 0
        Dim bReturnValue As Boolean = False

        Try

            If Not BB_UseSQLServer() Then
                Dim i As Integer = 1

                oDal = New valdeNia.DAL
                oDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
                If Not oDal.ConnectToDB() Then
                    Throw New Exception(oDal.ErrorMessage)
                End If
                ' The company row is fixed at Company_ID 1.
                sMySQL = "SELECT MaxSizeDB FROM Company WHERE Company_ID = " & i.ToString
                oDal.SQL = sMySQL

                If oDal.Reader_Execute(-1) Then
                    ' If several rows come back, the last one wins. If none come back, nMaxSize
                    ' stays 0 without the 50 default, so any non-empty file counts as too large.
                    Do While oDal.Reader_ReadRecord
                        ' The string value is converted to Integer implicitly under Option Strict
                        ' Off; a value that cannot be converted throws and lands in the Catch,
                        ' giving True.
                        nMaxSize = oDal.Reader_GetString("MaxSizeDB", True)
                        If nMaxSize = 0 Then
                            nMaxSize = 50 'Default to 50 MB
                        End If
                    Loop
                    If (FileLen(BB_DatabasePath(False, True, True)) / 1000000) > nMaxSize Then
                        bReturnValue = True
                        ' bShowMessage chooses between showing the text now and handing it back
                        ' through sMessageString.
                        If bShowMessage Then
                            MsgBox(LRS(60218, LRSCommon(40001, Nothing, Nothing, Nothing), Nothing, Nothing), MsgBoxStyle.Exclamation, LRS(60219, Nothing, Nothing, Nothing)) 'stopp uten å vise frem "helpmessage"
                        Else
                            sMessageString = LRS(60218, LRSCommon(40001, Nothing, Nothing, Nothing), Nothing, Nothing)
                        End If
                    End If
                Else
                    'Could not execute SQL
                    Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDal.ErrorMessage)
                End If
            End If

        Catch ex As Exception
            If Not oDal Is Nothing Then
                oDal.Close()
                oDal = Nothing
            End If
            If bShowMessage Then
                MsgBox(ex.Message, MsgBoxStyle.Critical, "BBdbTooLarge")
                bReturnValue = True
            Else
                ' Err.Description carries the same text as the caught exception here.
                sMessageString = Err.Description
                bReturnValue = True
            End If
        End Try
        ' Closes the connection on the normal path; the Catch already set oDal to Nothing, so
        ' there is no double close.
        If Not oDal Is Nothing Then
            oDal.Close()
            oDal = Nothing
        End If
        Return bReturnValue
    End Function

    ''' <summary>
    ''' Maps a report number to its Norwegian display name. Numbers 1–6 cover payments and incoming
    ''' payments, 5xx reconciliation reports, 60x night safe and 9xx miscellaneous lists. Any other
    ''' value gives "Ukjent rapportnavn".
    ''' </summary>
    Public Function ReportName(ByRef iReportNO As Object) As String

        Select Case iReportNO

            Case 1
                ReportName = "Betalinger, sumrapport (001)"
            Case 2
                ReportName = "Betalinger, pr linje"
            Case 3
                ReportName = "Betalinger, fakturanivå"

            Case 4
                ReportName = "Innbetalinger OCR"
            Case 5
                ReportName = "Innbetalinger FIK"
            Case 6
                ReportName = "Innbetalinger, UDUS"

            Case 503
                ReportName = "Innbetalinger, uavstemte"
            Case 504
                ReportName = "Innbetalinger, avstemte"
            Case 505
                ReportName = "Innbetalinger, kontrollrapport"
            Case 506
                ReportName = "Innbetalinger, sumrapporter"
            Case 507
                ReportName = "Innbetalinger, aKonto"
            Case 508
                ReportName = "Innbetalinger, til hovedbok"
            Case 509
                ReportName = "Innbetalinger, åpne poster"
            Case 510
                ReportName = "Innbetalinger, dagtotaler"

            Case 601
                ReportName = "Nattsafe, totalrapport"
            Case 602
                ReportName = "Nattsafe, differanser"

            Case 901
                ReportName = "Korreksjoner"
            Case 902
                ReportName = "Avvik"
            Case 911
                ReportName = "Importerte filer"
            Case 912
                ReportName = "Filtrerte og slettede"
            Case 950
                ReportName = "Spesialrapport"
            Case 990
                ReportName = "Klientoversikt"
            Case Else
                ReportName = "Ukjent rapportnavn"
        End Select

    End Function

    ''' <summary>
    ''' Writes the Exported flag back for each exported payment, keyed by PaymentCounter and the
    ''' file's VB_DBBabelFileIndex. Only payments with Exported set are written, so this never
    ''' clears a flag. An update touching other than exactly one row is counted and makes the result
    ''' False, but processing continues. A failed statement throws and aborts the remaining
    ''' payments; no transaction is started here, so earlier updates remain.
    ''' </summary>
    Function SaveExportstatus(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef sErrorText As String) As Boolean
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oDal As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim bReturnValue As Boolean = True
        Dim nNumberOfNONupdatedRecords As Double = 0

        Try

            'Open connection to database
            '------------------------------
            oDal = New valdeNia.DAL
            oDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oDal.ConnectToDB() Then
                Throw New Exception(oDal.ErrorMessage)
            End If

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.Exported Then
                            'Use the BabelFile_ID + Payment_ID as key, BabelFile_ID is kalled VB_DBBabelFileIndex
                            'and Payment_ID is called VB_DBPaymentIndex
                            sMySQL = "UPDATE Payment SET Exported = " & Str(oPayment.Exported)
                            sMySQL = sMySQL & " WHERE PaymentCounter = "
                            sMySQL = sMySQL & oPayment.PaymentCounter.ToString & " AND BabelFile_ID = " & oBabelFile.VB_DBBabelFileIndex.ToString

                            oDal.SQL = sMySQL
                            If oDal.ExecuteNonQuery Then
                                If oDal.RecordsAffected = 1 Then
                                    'This is OK
                                Else
                                    nNumberOfNONupdatedRecords = nNumberOfNONupdatedRecords + 1
                                    bReturnValue = False
                                End If
                            Else
                                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDal.ErrorMessage)
                            End If
                        End If
                    Next 'Payment in object
                Next 'Batch in object
            Next 'BabelFile in object

            If nNumberOfNONupdatedRecords > 0 Then
                ' The message includes the count of payments whose row was not matched exactly
                ' once.
                sErrorText = LRSCommon(45006, nNumberOfNONupdatedRecords.ToString, Nothing, Nothing)
            End If

        Catch ex As Exception
            If Not oDal Is Nothing Then
                oDal.Close()
                oDal = Nothing
            End If
            ' Replaces any earlier count message with the general error text plus the exception
            ' message.
            sErrorText = LRS(48013, Nothing, Nothing, Nothing) & vbCrLf & ex.Message
            bReturnValue = False
        End Try

        If Not oDal Is Nothing Then
            oDal.Close()
            oDal = Nothing
        End If

        SaveExportstatus = bReturnValue

    End Function
    ''' <summary>
    ''' Prompts repeatedly until the entry passes the checks or the user cancels, and returns the
    ''' trimmed account, or "" on an empty entry or cancel. When the FileSetup holds exactly one
    ''' distinct account across all clients, that account overrides sDefaultAccount as the prompt
    ''' default. "SeveralAccounts" is the sentinel for more than one distinct account.
    ''' </summary>
    Function AskForFromAccount(Optional ByRef sDefaultAccount As String = "", Optional ByRef oFilesetup As valdeNia.FileSetup = Nothing, Optional ByRef iExactLength As Short = 0, Optional ByRef sCDV As String = "") As String

        Dim sError As String
        Dim bOK As Boolean
        Dim oClient As valdeNia.Client
        Dim oAccount As valdeNia.Account
        Dim sAccountDefault As String

        ' Find default-account if Only ONE from-account exists

        If Not oFilesetup Is Nothing Then
            For Each oClient In oFilesetup.Clients

                For Each oAccount In oClient.Accounts

                    If EmptyString(sAccountDefault) Then
                        sAccountDefault = oAccount.Account
                    Else
                        If sAccountDefault <> oAccount.Account Then
                            sAccountDefault = "SeveralAccounts"
                            ' This only leaves the account loop; the check after it leaves the
                            ' client loop as well.
                            Exit For
                        End If
                    End If
                Next
                If sAccountDefault = "SeveralAccounts" Then
                    Exit For
                End If

            Next
        End If
        If sAccountDefault <> "SeveralAccounts" And Not EmptyString(sAccountDefault) Then
            sDefaultAccount = sAccountDefault
        End If
        ' End with lookup Default-account

        Do While Not bOK
            bOK = True
            ' InputBox returns an empty string on Cancel, so Cancel and a blank entry both end the
            ' prompt with "".
            sError = Trim(InputBox(LRSCommon(20027, Nothing, Nothing, Nothing), "PelnoVik", sDefaultAccount)) 'Kontonr ?
            If Len(sError) = 0 Then
                Exit Do
            Else
                ' With an exact length of 11, a 13-character entry containing dots is normalized.
                ' For example, "1234.56.78903" becomes "12345678903", and the dot-free form is
                ' what gets returned.
                If iExactLength = 11 And Len(sError) = 13 And InStr(sError, ".") > 0 Then
                    ' new 11.07.2007 Normalized norwegian bankaccounts allows a "." in the account number
                    sError = sError.Replace(".", "")
                End If
                If iExactLength = 0 Then
                    ' Without an exact length, at least 5 characters are required. OK re-prompts
                    ' because bOK is False, while Cancel returns "".
                    If Len(Trim(sError)) < 5 Then
                        bOK = False
                        If MsgBox(LRSCommon(20028, Nothing, Nothing, Nothing), MsgBoxStyle.OkCancel, "PelnoVik") = MsgBoxResult.Cancel Then 'Sjekk at du har skrevet inn riktig kontonr !
                            sError = ""
                            Exit Do
                        End If
                    End If
                Else
                    If Not Len(Trim(sError)) = iExactLength Then
                        bOK = False
                        If MsgBox(LRSCommon(20028, Nothing, Nothing, Nothing), MsgBoxStyle.OkCancel, "PelnoVik") = MsgBoxResult.Cancel Then 'Sjekk at du har skrevet inn riktig kontonr !
                            sError = ""
                            Exit Do
                        End If
                    End If
                End If

                'Check CDV
                If sCDV = "10" Then
                    'Check Modulus10
                    If Not IsModulus10(sError) Then
                        bOK = False
                        If MsgBox(LRSCommon(20029, Nothing, Nothing, Nothing), MsgBoxStyle.OkCancel, "PelnoVik") = MsgBoxResult.Cancel Then 'Sjekk at du har skrevet inn riktig kontonr !
                            sError = ""
                            Exit Do
                        End If
                    End If
                ElseIf sCDV = "11" Then
                    'Check Modulus11
                    If Not IsModulus11(sError) Then
                        bOK = False
                        If MsgBox(LRSCommon(20029, Nothing, Nothing, Nothing), MsgBoxStyle.OkCancel, "PelnoVik") = MsgBoxResult.Cancel Then 'Sjekk at du har skrevet inn riktig kontonr !
                            sError = ""
                            Exit Do
                        End If
                    End If
                End If
            End If

        Loop
        AskForFromAccount = sError

    End Function
End Module
