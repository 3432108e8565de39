' Holds the backup, size-check, export-status and account-prompt helpers of a database-backed
' payment program. MakeACopyOfBBDB either runs a BACKUP DATABASE through the DAL on SQL Server,
' taking the database name from the connection string, or keeps rotating numbered copies of the
' Access file in a backup folder. BBdbTooLarge compares the Access file size with a per-company
' limit from the Company table. SaveExportstatus writes each exported payment's flag back one row
' at a time, and AskForFromAccount repeats an input box until an account passes its length and
' check-digit rules or the user cancels. Each function that uses the DAL opens its own connection
' and closes it on both the success path and the error path, and Option Compare Text makes string
' comparisons such as the GL account matching case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Text
Partial Module bb_utils
    ''' <summary>
    ''' Backs up the PelnoVik database: a BACKUP DATABASE on SQL Server, or rotating file copies
    ''' for Access. Returns True when done and also when there is nothing to back up. On failure it
    ''' logs if bLog is set, throws if bShowError is set, and otherwise returns False. sBackUpPath
    ''' is ByRef and comes back without a trailing backslash.
    ''' </summary>
    Public Function MakeACopyOfBBDB(ByRef oLog As vbLog.vbLogging, ByVal bLog As Boolean, ByVal eTypeOfBackup As BabelFiles.BackupType, Optional ByRef bShowError As Boolean = False, Optional ByRef sBackUpPath As String = "", Optional ByRef iGenerations As Short = 5, Optional ByRef bSilent As Boolean = False) As Boolean
        ' - SQL-server - make a backup with the SQL server backup-command
        ' - Access - copy the database file where PelnoVik.mdb is

        'Returns TRUE if ok
        'Returns FALSE if not ok

        Dim oFs As Scripting.FileSystemObject
        Dim oDALbb As DAL
        Dim bReturnValue As Boolean
        Dim iError As Short
        Dim sTxt As String = ""
        Dim sPath As String
        Dim i As Short
        Dim sBBString As String
        Dim sConString As String = ""
        Dim sMyConString As String = ""
        Dim sDB As String = ""
        Dim sNewSuffix As String = ".mdb"


        Try
            oFs = New Scripting.FileSystemObject
            ' sPath is the full path of the database file. In the Access branch the file name is
            ' cut off so that only its folder remains.
            sPath = BB_DatabasePath(False, True, True)

            ' On SQL Server an empty backup path means no backup is wanted, so the function
            ' returns True without contacting the server.
            If BB_UseSQLServer() Then
                If EmptyString(sBackUpPath) Then
                    'Changed 27.09.2011
                    bReturnValue = True
                    Return bReturnValue
                End If
            Else
                'One Access-database
                If Not EmptyString(sPath) Then
                    'Remove profile.mdb:
                    sPath = Left$(sPath, InStrRev(sPath, "\", , CompareMethod.Text) - 1)

                    ' The rotated copies get the same extension as the database format in use.
                    If BB_UseAccess2016() Then
                        sNewSuffix = ".accdb"
                    Else
                        sNewSuffix = ".mdb"
                    End If

                    'XNET - 04.12.2014
                    'If the databasefile is in db_ins - used in Standard version, copy to DB_ins
                    If oFs.FolderExists(sPath & "\" & "db_ins") Then
                        ' When a db_ins subfolder sits beside the database file, that subfolder
                        ' becomes the folder used as the default backup location.
                        sPath = sPath & "\" & "db_ins"
                    End If

                    'XNET - 03.01.2013
                    If sBackUpPath = "" Then
                        ' Example: a database at C:\Data\profile.mdb with no db_ins folder and an
                        ' empty sBackUpPath gives the backup folder C:\Data.
                        sBackUpPath = sPath
                    End If
                Else
                    'Changed 27.09.2011
                    If EmptyString(sBackUpPath) Then
                        ' Access with no database path and no backup path counts as nothing to
                        ' back up, so it returns True.
                        bReturnValue = True
                        Return bReturnValue
                    End If
                End If

            End If

            ' The trailing backslash is added only so CheckFolder gets a folder path. It is
            ' removed again below so that the later "\" joins do not double it.
            If Right$(sBackUpPath, 1) <> "\" Then
                sBackUpPath = sBackUpPath & "\"
            End If


            'First make bakup-directory if necessary
            If Not BB_UseSQLServer() Then
                ' CheckFolder may create the folder. Its result goes into iError, and the Access
                ' copy only runs when that result is below 8. On SQL Server CheckFolder is not
                ' called and iError stays 0.
                If bSilent Then
                    iError = CheckFolder(sBackUpPath, ErrorMessageType.Dont_Show, True, LRSCommon(15007), False, bSilent)
                Else
                    iError = CheckFolder(sBackUpPath, ErrorMessageType.Use_MsgBox, True, LRSCommon(15007), False, bSilent)
                End If
            End If
            If Right$(sBackUpPath, 1) = "\" Then
                sBackUpPath = Left$(sBackUpPath, Len(sBackUpPath) - 1)
            End If

            If BB_UseSQLServer() Then
                If iError < 8 Or True Then
                    'Updated 08.04.2013
                    'Use SQL server backup-commands

                    sTxt = FindBBConnectionString(True).ToUpper
                    'We want to find the databasename
                    sBBString = CStr(sTxt.IndexOf("INITIAL CATALOG"))
                    'If there is no databasename then the default will be the same as username

                    sMyConString = ""
                    ' The connection string was upper-cased, so the name found here is upper case.
                    ' Example: "DATA SOURCE=SRV;INITIAL CATALOG = Payments;USER ID=X" becomes
                    ' "PAYMENTS". sBBString is reused as a numeric index stored as text.
                    If CDbl(sBBString) >= 0 Then
                        'Databasename exists;
                        sConString = sTxt.Substring(CInt(CDbl(sBBString) + "INITIAL CATALOG".Length))
                        sBBString = CStr(0)
                        ' This loop skips every space and "=" between the keyword and the value,
                        ' so "INITIAL CATALOG=X" and "INITIAL CATALOG = X" both give X.
                        Do While CDbl(sBBString) < sConString.Length
                            If sConString.Substring(CInt(sBBString), 1) = " " Or sConString.Substring(CInt(sBBString), 1) = "=" Then
                                'Do nothing
                            Else
                                Exit Do
                            End If
                            sBBString = CStr(CDbl(sBBString) + 1)
                        Loop
                        sConString = sConString.Substring(CInt(sBBString))
                        sBBString = CStr(sConString.IndexOf(";"))
                        ' The name runs to the next ";", or to the end of the string when it is the last entry.
                        If CDbl(sBBString) > 0 Then
                            ' An index of exactly 0, as in "INITIAL CATALOG=;", matches neither
                            ' branch. The name stays empty, so the DATABASE keyword is tried next.
                            sMyConString = sConString.Substring(0, CInt(sBBString))
                        ElseIf CDbl(sBBString) < 0 Then
                            sMyConString = sConString
                        End If
                    End If
                    'If Not found in INITIAL CATALOG then try with DATABASE-keyword;
                    If EmptyString(sMyConString) Then
                        ' This fallback parses the same way, starting at the first occurrence of
                        ' DATABASE anywhere in the upper-cased connection string.
                        sBBString = CStr(sTxt.IndexOf("DATABASE"))
                        If CDbl(sBBString) >= 0 Then
                            sConString = sTxt.Substring(CInt(CDbl(sBBString) + "DATABASE".Length))
                            sBBString = CStr(0)
                            Do While CDbl(sBBString) < sConString.Length
                                If sConString.Substring(CInt(sBBString), 1) = " " Or sConString.Substring(CInt(sBBString), 1) = "=" Then
                                    'Do nothing
                                Else
                                    Exit Do
                                End If
                                sBBString = CStr(CDbl(sBBString) + 1)
                            Loop
                            sConString = sConString.Substring(CInt(sBBString))
                            sBBString = CStr(sConString.IndexOf(";"))
                            If CDbl(sBBString) > 0 Then
                                sMyConString = sConString.Substring(0, CInt(sBBString))
                            ElseIf CDbl(sBBString) < 0 Then
                                sMyConString = sConString
                            End If
                        End If
                    End If

                    If Not EmptyString(sMyConString) Then
                        ' A separate DAL connection to the program database runs the BACKUP
                        ' statement.
                        oDALbb = New DAL
                        oDALbb.TypeOfDB = DAL.DatabaseType.BBDB
                        If Not oDALbb.ConnectToDB() Then
                            Throw New System.Exception(oDALbb.ErrorMessage)
                        End If

                        ' The name is bracketed with any "]" doubled, and the file path is quoted
                        ' with any "'" doubled, so these characters stay inside one identifier or
                        ' literal. The file name is the database name followed by a timestamp that
                        ' ReplaceDateTimeStamp expands from the %YMD_hms% pattern.
                        sDB = "BACKUP DATABASE [" & Trim(sMyConString).Replace("]", "]]") & "] TO DISK = '" & (sBackUpPath & "\" & ReplaceDateTimeStamp(sMyConString & "__%YMD_hms%.bak", False)).Replace("'", "''") & "'"
                        oDALbb.SQL = sDB
                        If oDALbb.ExecuteNonQuery Then
                            bReturnValue = True
                        Else
                            Throw New System.Exception(LRSCommon(45002) & oDALbb.ErrorMessage)
                        End If
                        oDALbb.Close()
                        oDALbb = Nothing
                        bReturnValue = True
                    Else
                        ' Any PASSWORD or PWD value is replaced with ***** before the connection
                        ' string is put into the error text.
                        Throw New System.Exception(LRSCommon(25006, System.Text.RegularExpressions.Regex.Replace(sTxt, "(PASSWORD|PWD)\s*=[^;]*", "$1=*****")))
                    End If
                Else
                    Throw New System.Exception(LRSCommon(25007, sBackUpPath))
                End If
            Else

                'Running Access;
                'Check if selected oDir is ok
                If iError < 8 Then
                    ' XokNET 01.11.2011 - change from .mdb to .accdb
                    For i = iGenerations To 2 Step -1
                        'VB changes not necessary but AppPath is incorrect. Hence this new code:
                        If oFs.FileExists(sBackUpPath & "\xprofile_" & Trim(Str(i - 1)) & sNewSuffix) Then
                            ' Example with iGenerations = 5: copies 4→5, 3→4, 2→3 and 1→2
                            ' overwrite their targets. The descending order moves each copy on
                            ' before it is overwritten. With iGenerations below 2 the loop does
                            ' not run and only xprofile_1 is written.
                            oFs.CopyFile(sBackUpPath & "\xprofile_" & Trim(Str(i - 1)) & sNewSuffix, sBackUpPath & "\xprofile_" & Trim(Str(i)) & sNewSuffix, True)
                        End If
                    Next i
                    ' The database path is read again here because sPath was cut down to its
                    ' folder. The live file always becomes generation 1.
                    oFs.CopyFile(BB_DatabasePath(False, True, True), sBackUpPath & "\xprofile_1" & sNewSuffix, True)
                    bReturnValue = True
                Else
                    Throw New System.Exception(LRSCommon(25007, sBackUpPath))
                End If
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        Catch exc As Exception
            'Save runtime error string
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

            ' The connection is closed here as well, because an exception can be thrown after
            ' ConnectToDB has succeeded.
            If Not oDALbb Is Nothing Then
                oDALbb.Close()
                oDALbb = Nothing
            End If

            sTxt = ""
            ' This tag names the backup type in the log entry or exception, for example
            ' "MakeACopyOfBBDB_BeforeExport - " followed by the message.
            Select Case eTypeOfBackup
                Case BabelFiles.BackupType.AfterExport
                    sTxt = "AfterExport"
                Case BabelFiles.BackupType.BeforeExport
                    sTxt = "BeforeExport"
                Case BabelFiles.BackupType.BeforeImport
                    sTxt = "BeforeImport"
                Case BabelFiles.BackupType.FromSetup
                    sTxt = "FromSetup"
                Case Else
                    ' do nothing
                    sTxt = ""
            End Select
            If bLog Then
                oLog.Heading = "PelnoVik warning: "
                oLog.AddLogEvent("MakeACopyOfBBDB_" & sTxt & " - " & exc.Message, 4)
            End If

            If bShowError Then
                ' With bShowError set, a new exception carrying the tag and the original message
                ' replaces the caught one, and the False result below is never reached.
                Throw New System.Exception("MakeACopyOfBBDB_" & sTxt & vbCrLf & exc.Message)
            End If
            bReturnValue = False
        End Try

        MakeACopyOfBBDB = bReturnValue
    End Function
    ''' <summary>
    ''' Returns True when the Access database file is over its size limit, and also whenever any
    ''' error occurs. On SQL Server it returns False without any check. The message is shown in a
    ''' box or handed back in sMessageString, depending on bShowMessage.
    ''' </summary>
    Public Function BBdbTooLarge(Optional ByRef bShowMessage As Boolean = True, Optional ByRef sMessageString As String = "") As Boolean
        Dim oDAL As DAL = Nothing
        Dim sSQL As String = ""
        Dim iSize As Integer = 0
        Dim bReturnValue As Boolean = False

        Try

            'Check on Access only
            If Not BB_UseSQLServer() Then
                ' Only the limit stored for company 1 is read.
                Dim iCompanyNo As Integer = 1

                oDAL = New DAL
                oDAL.TypeOfDB = DAL.DatabaseType.BBDB
                If Not oDAL.ConnectToDB() Then
                    Throw New System.Exception(oDAL.ErrorMessage)
                End If

                sSQL = "SELECT MaxSizeDB FROM Company WHERE Company_ID = " & iCompanyNo.ToString
                oDAL.SQL = sSQL

                If oDAL.Reader_Execute(-1) Then

                    ' MaxSizeDB is read as a string and converted to Integer under Option Strict
                    ' Off. A stored 0 means a default of 50. With several rows the last one wins.
                    ' With no rows iSize stays 0, so any file of at least one byte counts as too
                    ' large.
                    Do While oDAL.Reader_ReadRecord()
                        iSize = oDAL.Reader_GetString("MaxSizeDB", True)
                        If iSize = 0 Then iSize = 50
                    Loop

                    ' The size is counted in units of 1,000,000 bytes. Example: a limit of 50 and
                    ' a file of 62,000,000 bytes gives 62 > 50, so the result is True.
                    If FileSystem.FileLen(BB_DatabasePath(False, True, True)) / 1000000 > iSize Then
                        bReturnValue = True
                        If bShowMessage Then
                            MsgBox(LRS(60218, LRSCommon(40001)), MsgBoxStyle.Exclamation, LRS(60219))
                        Else
                            sMessageString = LRS(60218, LRSCommon(40001))
                        End If
                    End If

                Else
                    Throw New System.Exception(LRSCommon(45002) & oDAL.ErrorMessage)
                End If
            End If

        Catch exc As Exception
            If Not oDAL Is Nothing Then
                oDAL.Close()
                oDAL = Nothing
            End If
            If bShowMessage Then
                MsgBox(exc.Message, MsgBoxStyle.Critical, "BBdbTooLarge")
                bReturnValue = True
            Else
                sMessageString = Err.Description
                bReturnValue = True
            End If
        End Try

        ' This closes the connection on the normal path, because the Catch block only runs after
        ' an error.
        If Not oDAL Is Nothing Then
            oDAL.Close()
            oDAL = Nothing
        End If

        BBdbTooLarge = bReturnValue

    End Function
    ''' <summary>
    ''' Maps a report number to its Norwegian display name. iReportNO is an Object, so numeric
    ''' values of any type match the Case values, and unknown numbers get "Ukjent rapportnavn".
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
    ''' Writes the Exported flag back for every payment marked as exported. Payments not marked are
    ''' skipped. Each UPDATE must touch exactly one row. Other row counts are counted and make the
    ''' result False but do not stop the loop. A failed statement throws and ends the whole run.
    ''' </summary>
    Public Function SaveExportstatus(ByRef oBabelFiles As BabelFiles, ByRef sErrorText As String) As Boolean

        Dim oDal As DAL = Nothing
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim sSQL As String = ""
        Dim bReturnValue As Boolean = True
        Dim nErrorCount As Double = 0

        Try

            oDal = New DAL
            oDal.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oDal.ConnectToDB() Then
                Throw New System.Exception(oDal.ErrorMessage)
            End If

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.Exported Then
                            ' The DAL writes True as 1 on SQL Server.
                            sSQL = "UPDATE Payment SET Exported = " & Str(oPayment.Exported)
                            sSQL = sSQL & " WHERE PaymentCounter = "
                            ' A payment row is identified by its PaymentCounter together with the
                            ' database index of its file.
                            sSQL = sSQL & oPayment.PaymentCounter.ToString & " AND BabelFile_ID = " & oBabelFile.VB_DBBabelFileIndex.ToString
                            oDal.SQL = sSQL
                            If oDal.ExecuteNonQuery Then
                                ' Zero or several affected rows both count as one mismatch.
                                If oDal.RecordsAffected = 1 Then
                                    'OK
                                Else
                                    nErrorCount = nErrorCount + 1
                                    bReturnValue = False
                                End If
                            Else
                                Throw New System.Exception(LRSCommon(45002) & oDal.ErrorMessage)
                            End If
                        End If

                    Next
                Next
            Next

            ' sErrorText is only set when mismatches occurred. Otherwise it keeps whatever the
            ' caller passed in, unless the Catch block overwrites it.
            If nErrorCount > 0 Then
                'Text for logg.
                sErrorText = LRSCommon(45006, nErrorCount.ToString)
            End If

        Catch exc As Exception
            If Not oDal Is Nothing Then
                oDal.Close()
                oDal = Nothing
            End If
            ' A DAL error replaces any earlier text with the general message plus the exception
            ' text.
            sErrorText = LRS(48013) & vbCrLf & exc.Message
            bReturnValue = False

        End Try

        If Not oDal Is Nothing Then
            oDal.Close()
            oDal = Nothing
        End If

        SaveExportstatus = bReturnValue

    End Function
    ''' <summary>
    ''' Asks the user for a from-account and returns the trimmed entry, or "" when the user cancels.
    ''' </summary>
    Public Function AskForFromAccount(Optional ByRef sDefaultAccount As String = "", Optional ByRef oFilesetup As FileSetup = Nothing, Optional ByRef iExactLength As Short = 0, Optional ByRef sCDV As String = "") As String
        Dim sStreng As String
        Dim bOK As Boolean
        Dim oClient As Client
        Dim oAccount As Account
        Dim sAccount As String

        ' All accounts of all clients are scanned. If they share one GLAccount it becomes the
        ' default. The first differing value sets the marker "SeveralAccounts", which leaves the
        ' caller's default unchanged.
        If Not oFilesetup Is Nothing Then
            For Each oClient In oFilesetup.Clients
                For Each oAccount In oClient.Accounts
                    If EmptyString(sAccount) Then
                        sAccount = oAccount.GLAccount
                    Else
                        If sAccount <> oAccount.GLAccount Then
                            sAccount = "SeveralAccounts"
                            Exit For
                        End If
                    End If

                Next oAccount
                ' Exit For above only leaves the accounts loop, so the marker is checked again
                ' here to leave the clients loop too.
                If sAccount = "SeveralAccounts" Then
                    Exit For
                End If
            Next oClient
        End If

        If sAccount <> "SeveralAccounts" And Not EmptyString(sAccount) Then
            sDefaultAccount = sAccount
        End If

        bOK = False

        'Changed from Outlook to PelnoVik - because of A-prosess-converter
        'A-prosess-converter may seriously slow down the process of response on calls
        'Even if the content of the text bloxes are changed in inputboxall on top of each other, then it is very slow

        Do While Not bOK
            ' Each pass starts as accepted. A failed check that the user confirms with OK sets bOK
            ' to False and shows the prompt again.
            bOK = True
            sStreng = Trim(InputBox(LRSCommon(20027), "PelnoVik", sDefaultAccount))

            ' InputBox returns an empty string on Cancel, so an empty or all-blank entry is
            ' treated as Cancel.
            If Len(sStreng) = 0 Then
                'User pressed Cancel
                Exit Do
            End If

            ' Example: with iExactLength = 11, the dotted entry "1234.56.78901" has 13 characters
            ' and becomes "12345678901", which has 11.
            If iExactLength = 11 And Len(sStreng) = 13 And InStr(sStreng, ".") > 0 Then
                sStreng = sStreng.Replace(".", "")
            End If
            ' With no exact length required, any entry shorter than 5 characters is rejected.
            If iExactLength = 0 Then
                If Len(Trim(sStreng)) < 5 Then
                    bOK = False
                    If MsgBox(LRSCommon(20028), MsgBoxStyle.OkCancel, "PelnoVik") = MsgBoxResult.Cancel Then
                        sStreng = ""
                        Exit Do
                    End If
                End If
            Else
                If Not Len(Trim(sStreng)) = iExactLength Then
                    bOK = False
                    If MsgBox(LRSCommon(20028), MsgBoxStyle.OkCancel, "PelnoVik") = MsgBoxResult.Cancel Then
                        sStreng = ""
                        Exit Do
                    End If
                End If
            End If
            ' The check-digit test runs even after the length test has failed. So one bad entry
            ' can bring up two message boxes before the prompt appears again.
            If sCDV = "10" Then
                If Not IsModulus10(sStreng) Then
                    bOK = False
                    If MsgBox(LRSCommon(20029), MsgBoxStyle.OkCancel, "PelnoVik") = MsgBoxResult.Cancel Then
                        sStreng = ""
                        Exit Do
                    End If
                End If
            ElseIf sCDV = "11" Then
                If Not IsModulus11(sStreng) Then
                    bOK = False
                    If MsgBox(LRSCommon(20029), MsgBoxStyle.OkCancel, "PelnoVik") = MsgBoxResult.Cancel Then
                        sStreng = ""
                        Exit Do
                    End If
                End If
            End If
        Loop
        ' Every cancel path clears sStreng first, so the caller gets an empty string after a
        ' cancel.
        AskForFromAccount = sStreng

    End Function

End Module
