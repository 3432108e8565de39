' Replaces one folder path with another inside the stored path and file-name columns of the
' Company, Filesetup, Filesetup2, Reports and Swapfiles tables, all limited to company 1. Two
' database helper objects are opened against the same database. The first reads each table's rows
' with a reader. The second runs one UPDATE for each row in which at least one column contained
' the old path. A running count of changed column values carries across all five tables and can be
' shown in a closing message. Any failure closes both connections and rethrows with the method
' name prepended to the message.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports System.Net.Mail
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports valdeNia.BabelFiles

Partial Module Start

    ''' <summary>
    ''' sFilepathFrom is trimmed and then matched without regard to case, while sFilepathTo is
    ''' inserted exactly as passed. bShowMsg only controls the summary box at the end. Error and
    ''' warning boxes still appear when it is False.
    ''' </summary>
    Public Sub ChangeAllFoldersInPelnoVik(ByVal sFilepathFrom As String, ByVal sFilepathTo As String, Optional ByVal bShowMsg As Boolean = True)
        Dim oDBBackToPelnoVikHelpDatabase As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim oUpdateBackToPelnoVikHelpDatabase As valdeNia.DAL = Nothing
        Dim sMySQLUpdate As String = ""
        Dim sCompanyNo As String
        ' Counts changed column values, not rows. A Filesetup row whose FileNameIn1 and
        ' LogFilename both contain the old path adds 2.
        Dim lCounter As Long = 0
        Dim bNONQuery As Boolean = False
        Dim bUpdate As Boolean = False
        Dim sUpdateString As String = "", sTmp As String = ""

        ' new 22.11.2020 v3.1.46
        ' Needed to change backup, archive and import/export folders for PelnoVik Plus

        Try
            ' Every SELECT and UPDATE below filters on this fixed company number, so rows
            ' belonging to other companies are never touched.
            sCompanyNo = "1"
            ' The trimmed value is used both in the InStr tests and in Replace, so a path passed
            ' as " C:\Data " matches stored "C:\Data\..." as if it had no spaces.
            sFilepathFrom = Trim(sFilepathFrom)

            oDBBackToPelnoVikHelpDatabase = New valdeNia.DAL
            oDBBackToPelnoVikHelpDatabase.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If oDBBackToPelnoVikHelpDatabase.ConnectToDB() = False Then
                Throw New Exception(oDBBackToPelnoVikHelpDatabase.ErrorMessage)
            End If

            ' A second connection is used for the UPDATEs. The first object's reader stays open
            ' while its rows are being walked, and each UPDATE runs before the next row is read.
            oUpdateBackToPelnoVikHelpDatabase = New valdeNia.DAL
            oUpdateBackToPelnoVikHelpDatabase.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If oUpdateBackToPelnoVikHelpDatabase.ConnectToDB() = False Then
                Throw New Exception(oUpdateBackToPelnoVikHelpDatabase.ErrorMessage)
            End If


            '*******   COMPANY ********
            ' -----------------------------------
            ' Change all pathnames in Company-table
            sMySQL = "SELECT BackUpPath, Custom1Value, Custom2Value, Custom3Value, Custom4Value, ExportBackuppath FROM Company "
            ' The company number is concatenated directly into the SQL text, and the same is done
            ' with every key in the WHERE clauses below.
            sMySQL = sMySQL & "WHERE Company_ID = " & sCompanyNo
            oDBBackToPelnoVikHelpDatabase.SQL = sMySQL
            If oDBBackToPelnoVikHelpDatabase.Reader_Execute() Then

                ' Company is filtered by its key, so this loop runs at most once per matching row.
                ' The same read-check-update pattern repeats for each of the other tables.
                Do While oDBBackToPelnoVikHelpDatabase.Reader_ReadRecord

                    ' The SET fragment and the update flag are reset for each row, so columns
                    ' matched in one row never spill into the next row's UPDATE.
                    sUpdateString = ""
                    bUpdate = False
                    sTmp = oDBBackToPelnoVikHelpDatabase.Reader_GetString("BackUpPath")
                    If Not EmptyString(sTmp) Then
                        ' InStr with CompareMethod.Text does a case-insensitive substring search.
                        ' Under Option Strict Off its position result converts to a Boolean, and
                        ' any non-zero position counts as a match. The match is a plain substring,
                        ' so "C:\Data" also matches "C:\Data2\Out".
                        If InStr(1, sTmp, Trim(sFilepathFrom), CompareMethod.Text) Then
                            ' The inner Replace swaps every occurrence case-insensitively. The
                            ' outer Replace then doubles single quotes so the result fits inside a
                            ' SQL string literal. Example: old "C:\Data", new "E:\Pelno", stored
                            ' "c:\data\O'Brien" gives "E:\Pelno\O''Brien" in the SQL text.
                            sUpdateString = sUpdateString & " BackupPath = '" & Replace(Replace(sTmp, sFilepathFrom, sFilepathTo, , , CompareMethod.Text), "'", "''") & "', "
                            ' The counter goes up once per matched column, even if Replace changed
                            ' several occurrences inside that column.
                            lCounter = lCounter + 1
                            bUpdate = True
                        End If
                    End If

                    sTmp = oDBBackToPelnoVikHelpDatabase.Reader_GetString("Custom1Value")
                    If Not EmptyString(sTmp) Then
                        If InStr(1, sTmp, Trim(sFilepathFrom), CompareMethod.Text) Then
                            sUpdateString = sUpdateString & " Custom1Value = '" & Replace(Replace(sTmp, sFilepathFrom, sFilepathTo, , , CompareMethod.Text), "'", "''") & "', "
                            lCounter = lCounter + 1
                            bUpdate = True
                        End If
                    End If

                    sTmp = oDBBackToPelnoVikHelpDatabase.Reader_GetString("Custom2Value")
                    If Not EmptyString(sTmp) Then
                        If InStr(1, sTmp, Trim(sFilepathFrom), CompareMethod.Text) Then
                            sUpdateString = sUpdateString & " Custom2Value = '" & Replace(Replace(sTmp, sFilepathFrom, sFilepathTo, , , CompareMethod.Text), "'", "''") & "', "
                            lCounter = lCounter + 1
                            bUpdate = True
                        End If
                    End If

                    sTmp = oDBBackToPelnoVikHelpDatabase.Reader_GetString("Custom3Value")
                    If Not EmptyString(sTmp) Then
                        If InStr(1, sTmp, Trim(sFilepathFrom), CompareMethod.Text) Then
                            sUpdateString = sUpdateString & " Custom3Value = '" & Replace(Replace(sTmp, sFilepathFrom, sFilepathTo, , , CompareMethod.Text), "'", "''") & "', "
                            lCounter = lCounter + 1
                            bUpdate = True
                        End If
                    End If

                    sTmp = oDBBackToPelnoVikHelpDatabase.Reader_GetString("Custom4Value")
                    If Not EmptyString(sTmp) Then
                        If InStr(1, sTmp, Trim(sFilepathFrom), CompareMethod.Text) Then
                            ' This fragment has no leading space. It still forms valid SQL because
                            ' either the previous fragment ends in ", " or "UPDATE Company SET "
                            ' already ends with a space.
                            sUpdateString = sUpdateString & "Custom4Value = '" & Replace(Replace(sTmp, sFilepathFrom, sFilepathTo, , , CompareMethod.Text), "'", "''") & "', "
                            lCounter = lCounter + 1
                            bUpdate = True
                        End If
                    End If


                    sTmp = oDBBackToPelnoVikHelpDatabase.Reader_GetString("ExportBackuppath")
                    If Not EmptyString(sTmp) Then
                        If InStr(1, sTmp, Trim(sFilepathFrom), CompareMethod.Text) Then
                            sUpdateString = sUpdateString & "ExportBackuppath = '" & Replace(Replace(sTmp, sFilepathFrom, sFilepathTo, , , CompareMethod.Text), "'", "''") & "', "
                            lCounter = lCounter + 1
                            bUpdate = True
                        End If
                    End If

                    ' No UPDATE is sent for a row in which no column contained the old path.
                    If bUpdate Then
                        ' Every fragment ends with ", ", so the last separator is cut off before
                        ' the WHERE clause is appended. Example: " BackupPath = 'E:\x',
                        ' Custom1Value = 'E:\y', " becomes " BackupPath = 'E:\x',  Custom1Value =
                        ' 'E:\y'".
                        If Right(sUpdateString, 2) = ", " Then
                            sUpdateString = Left(sUpdateString, Len(sUpdateString) - 2)
                        End If

                        ' Only the matched columns appear in SET. Columns without the old path
                        ' keep their stored values.
                        sMySQLUpdate = "UPDATE Company SET " & sUpdateString
                        sMySQLUpdate = sMySQLUpdate & " WHERE Company_ID = " & sCompanyNo

                        oUpdateBackToPelnoVikHelpDatabase.SQL = sMySQLUpdate
                        ' ExecuteNonQuery returning False means the statement itself failed, and
                        ' that is treated as fatal. Succeeding while affecting zero rows is only a
                        ' warning, and the loop moves on to the next row.
                        If oUpdateBackToPelnoVikHelpDatabase.ExecuteNonQuery Then
                            If oUpdateBackToPelnoVikHelpDatabase.RecordsAffected > 0 Then
                                'ok, but do nothing
                            Else
                                ' The warning text is a localized resource string that takes the
                                ' table name as its parameter. The caption comes from a separate
                                ' resource.
                                MsgBox(LRS(15028, "Company"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, LRS(15029))
                                bNONQuery = True
                            End If
                        Else
                            ' Thrown from inside the loop, this abandons the remaining rows and
                            ' tables. The Catch below closes both connections and adds the method
                            ' name to this message.
                            Throw New Exception(LRSCommon(45002) & vbCrLf & oUpdateBackToPelnoVikHelpDatabase.ErrorMessage)
                        End If

                    End If

                Loop
            Else
                ' Reaching this Else means the SELECT itself could not be run, so nothing in this
                ' table or the later tables is processed.
                Throw New Exception(LRSCommon(45002) & oDBBackToPelnoVikHelpDatabase.ErrorMessage)
            End If

            ' ------------------------------------------
            ' Change all pathnames in Filesetup-table
            sMySQL = "SELECT FileNameIn1, FileNameIn2, FileNameIn3, FileNameOut1, FileNameOut2, FileNameOut3, FileNameOut4, LogFilename, Filesetup_ID FROM Filesetup "
            sMySQL = sMySQL & "WHERE Company_ID = " & sCompanyNo
            oDBBackToPelnoVikHelpDatabase.SQL = sMySQL
            If oDBBackToPelnoVikHelpDatabase.Reader_Execute() Then

                Do While oDBBackToPelnoVikHelpDatabase.Reader_ReadRecord

                    ' Nothing works like an empty string here, because VB string concatenation
                    ' treats a Nothing operand as "".
                    sUpdateString = Nothing
                    bUpdate = False

                    sTmp = oDBBackToPelnoVikHelpDatabase.Reader_GetString("FileNameIn1")
                    If Not EmptyString(sTmp) Then
                        If InStr(1, sTmp, Trim(sFilepathFrom), CompareMethod.Text) Then
                            sUpdateString = sUpdateString & " FileNameIn1 = '" & Replace(Replace(sTmp, sFilepathFrom, sFilepathTo, , , CompareMethod.Text), "'", "''") & "', "
                            lCounter = lCounter + 1
                            bUpdate = True
                        End If
                    End If

                    sTmp = oDBBackToPelnoVikHelpDatabase.Reader_GetString("FileNameIn2")
                    If Not EmptyString(sTmp) Then
                        If InStr(1, sTmp, Trim(sFilepathFrom), CompareMethod.Text) Then
                            sUpdateString = sUpdateString & " FileNameIn2 = '" & Replace(Replace(sTmp, sFilepathFrom, sFilepathTo, , , CompareMethod.Text), "'", "''") & "', "
                            lCounter = lCounter + 1
                            bUpdate = True
                        End If
                    End If

                    sTmp = oDBBackToPelnoVikHelpDatabase.Reader_GetString("FileNameIn3")
                    If Not EmptyString(sTmp) Then
                        If InStr(1, sTmp, Trim(sFilepathFrom), CompareMethod.Text) Then
                            sUpdateString = sUpdateString & " FileNameIn3 = '" & Replace(Replace(sTmp, sFilepathFrom, sFilepathTo, , , CompareMethod.Text), "'", "''") & "', "
                            lCounter = lCounter + 1
                            bUpdate = True
                        End If
                    End If

                    sTmp = oDBBackToPelnoVikHelpDatabase.Reader_GetString("FileNameOut1")
                    If Not EmptyString(sTmp) Then
                        If InStr(1, sTmp, Trim(sFilepathFrom), CompareMethod.Text) Then
                            sUpdateString = sUpdateString & " FileNameOut1 = '" & Replace(Replace(sTmp, sFilepathFrom, sFilepathTo, , , CompareMethod.Text), "'", "''") & "', "
                            lCounter = lCounter + 1
                            bUpdate = True
                        End If
                    End If

                    sTmp = oDBBackToPelnoVikHelpDatabase.Reader_GetString("FileNameOut2")
                    If Not EmptyString(sTmp) Then
                        If InStr(1, sTmp, Trim(sFilepathFrom), CompareMethod.Text) Then
                            sUpdateString = sUpdateString & " FileNameOut2 = '" & Replace(Replace(sTmp, sFilepathFrom, sFilepathTo, , , CompareMethod.Text), "'", "''") & "', "
                            lCounter = lCounter + 1
                            bUpdate = True
                        End If
                    End If

                    sTmp = oDBBackToPelnoVikHelpDatabase.Reader_GetString("FileNameOut3")
                    If Not EmptyString(sTmp) Then
                        If InStr(1, sTmp, Trim(sFilepathFrom), CompareMethod.Text) Then
                            sUpdateString = sUpdateString & " FileNameOut3 = '" & Replace(Replace(sTmp, sFilepathFrom, sFilepathTo, , , CompareMethod.Text), "'", "''") & "', "
                            lCounter = lCounter + 1
                            bUpdate = True
                        End If
                    End If

                    sTmp = oDBBackToPelnoVikHelpDatabase.Reader_GetString("FileNameOut4")
                    If Not EmptyString(sTmp) Then
                        If InStr(1, sTmp, Trim(sFilepathFrom), CompareMethod.Text) Then
                            sUpdateString = sUpdateString & " FileNameOut4 = '" & Replace(Replace(sTmp, sFilepathFrom, sFilepathTo, , , CompareMethod.Text), "'", "''") & "', "
                            lCounter = lCounter + 1
                            bUpdate = True
                        End If
                    End If

                    sTmp = oDBBackToPelnoVikHelpDatabase.Reader_GetString("LogFilename")
                    If Not EmptyString(sTmp) Then
                        If InStr(1, sTmp, Trim(sFilepathFrom), CompareMethod.Text) Then
                            sUpdateString = sUpdateString & " LogFilename = '" & Replace(Replace(sTmp, sFilepathFrom, sFilepathTo, , , CompareMethod.Text), "'", "''") & "', "
                            lCounter = lCounter + 1
                            bUpdate = True
                        End If
                    End If

                    If bUpdate Then
                        If Right(sUpdateString, 2) = ", " Then
                            sUpdateString = Left(sUpdateString, Len(sUpdateString) - 2)
                        End If

                        ' There is no space after SET in this statement. The space comes from the
                        ' leading blank in each column fragment above.
                        sMySQLUpdate = "UPDATE Filesetup SET" & sUpdateString
                        ' The row key is read from the reader's current record. That is valid
                        ' because the update runs before Reader_ReadRecord advances to the next
                        ' row.
                        sMySQLUpdate = sMySQLUpdate & " WHERE Company_ID = " & sCompanyNo & " AND FileSetup_ID = " & oDBBackToPelnoVikHelpDatabase.Reader_GetString("Filesetup_ID")

                        oUpdateBackToPelnoVikHelpDatabase.SQL = sMySQLUpdate
                        If oUpdateBackToPelnoVikHelpDatabase.ExecuteNonQuery Then
                            If oUpdateBackToPelnoVikHelpDatabase.RecordsAffected > 0 Then
                                'ok, but do nothing
                            Else
                                MsgBox(LRS(15028, "Filesetup"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, LRS(15029))
                                bNONQuery = True
                            End If
                        Else
                            Throw New Exception(LRSCommon(45002) & vbCrLf & oUpdateBackToPelnoVikHelpDatabase.ErrorMessage)
                        End If

                    End If

                Loop
            Else
                Throw New Exception(LRSCommon(45002) & oDBBackToPelnoVikHelpDatabase.ErrorMessage)
            End If

            ' ------------------------------------------
            ' Change all pathnames in Filesetup2-table
            sMySQL = "SELECT BackupPath, MappingFileName, FileNameSignalfile, FileNameSignalfileError, Filesetup_ID2 FROM Filesetup2 "
            sMySQL = sMySQL & "WHERE Company_ID = " & sCompanyNo
            oDBBackToPelnoVikHelpDatabase.SQL = sMySQL
            If oDBBackToPelnoVikHelpDatabase.Reader_Execute() Then

                Do While oDBBackToPelnoVikHelpDatabase.Reader_ReadRecord

                    sUpdateString = ""
                    bUpdate = False

                    sTmp = oDBBackToPelnoVikHelpDatabase.Reader_GetString("BackupPath")
                    If Not EmptyString(sTmp) Then
                        If InStr(1, sTmp, Trim(sFilepathFrom), CompareMethod.Text) Then
                            sUpdateString = sUpdateString & " BackupPath = '" & Replace(Replace(sTmp, sFilepathFrom, sFilepathTo, , , CompareMethod.Text), "'", "''") & "', "
                            lCounter = lCounter + 1
                            bUpdate = True
                        End If
                    End If

                    sTmp = oDBBackToPelnoVikHelpDatabase.Reader_GetString("MappingFileName")
                    If Not EmptyString(sTmp) Then
                        If InStr(1, sTmp, Trim(sFilepathFrom), CompareMethod.Text) Then
                            sUpdateString = sUpdateString & " MappingFileName = '" & Replace(Replace(sTmp, sFilepathFrom, sFilepathTo, , , CompareMethod.Text), "'", "''") & "', "
                            lCounter = lCounter + 1
                            bUpdate = True
                        End If
                    End If

                    sTmp = oDBBackToPelnoVikHelpDatabase.Reader_GetString("FileNameSignalfile")
                    If Not EmptyString(sTmp) Then
                        If InStr(1, sTmp, Trim(sFilepathFrom), CompareMethod.Text) Then
                            sUpdateString = sUpdateString & " FilenameSignalFile = '" & Replace(Replace(sTmp, sFilepathFrom, sFilepathTo, , , CompareMethod.Text), "'", "''") & "', "
                            lCounter = lCounter + 1
                            bUpdate = True
                        End If
                    End If

                    sTmp = oDBBackToPelnoVikHelpDatabase.Reader_GetString("FileNameSignalfileError")
                    If Not EmptyString(sTmp) Then
                        If InStr(1, sTmp, Trim(sFilepathFrom), CompareMethod.Text) Then
                            sUpdateString = sUpdateString & " FilenameSignalFileError = '" & Replace(Replace(sTmp, sFilepathFrom, sFilepathTo, , , CompareMethod.Text), "'", "''") & "', "
                            lCounter = lCounter + 1
                            bUpdate = True
                        End If
                    End If

                    If bUpdate Then
                        If Right(sUpdateString, 2) = ", " Then
                            sUpdateString = Left(sUpdateString, Len(sUpdateString) - 2)
                        End If

                        sMySQLUpdate = "UPDATE Filesetup2 SET" & sUpdateString
                        ' Filesetup2 rows are identified by company plus Filesetup_ID2, read from
                        ' the same reader row whose path columns were just checked.
                        sMySQLUpdate = sMySQLUpdate & " WHERE Company_ID = " & sCompanyNo & " AND FileSetup_ID2 = " & oDBBackToPelnoVikHelpDatabase.Reader_GetString("Filesetup_ID2")

                        oUpdateBackToPelnoVikHelpDatabase.SQL = sMySQLUpdate
                        If oUpdateBackToPelnoVikHelpDatabase.ExecuteNonQuery Then
                            If oUpdateBackToPelnoVikHelpDatabase.RecordsAffected > 0 Then
                                'ok, but do nothing
                            Else
                                MsgBox(LRS(15028, "Filesetup2"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, LRS(15029))
                                bNONQuery = True
                            End If
                        Else
                            Throw New Exception(LRSCommon(45002) & vbCrLf & oUpdateBackToPelnoVikHelpDatabase.ErrorMessage)
                        End If

                    End If

                Loop
            Else
                Throw New Exception(LRSCommon(45002) & oDBBackToPelnoVikHelpDatabase.ErrorMessage)
            End If

            ' ------------------------------------------
            ' Change all pathnames in Reports-table
            sMySQL = "SELECT ExportFilename, FileSetup_ID, Report_ID FROM Reports "
            sMySQL = sMySQL & "WHERE Company_ID = " & sCompanyNo
            oDBBackToPelnoVikHelpDatabase.SQL = sMySQL
            If oDBBackToPelnoVikHelpDatabase.Reader_Execute() Then

                Do While oDBBackToPelnoVikHelpDatabase.Reader_ReadRecord

                    sUpdateString = ""
                    bUpdate = False

                    sTmp = oDBBackToPelnoVikHelpDatabase.Reader_GetString("ExportFilename")
                    If Not EmptyString(sTmp) Then
                        If InStr(1, sTmp, Trim(sFilepathFrom), CompareMethod.Text) Then
                            sUpdateString = sUpdateString & " ExportFilename = '" & Replace(Replace(sTmp, sFilepathFrom, sFilepathTo, , , CompareMethod.Text), "'", "''") & "', "
                            lCounter = lCounter + 1
                            bUpdate = True
                        End If
                    End If

                    If bUpdate Then
                        If Right(sUpdateString, 2) = ", " Then
                            sUpdateString = Left(sUpdateString, Len(sUpdateString) - 2)
                        End If

                        sMySQLUpdate = "UPDATE Reports SET" & sUpdateString
                        ' Reports rows need three values to identify them: company, FileSetup_ID
                        ' and Report_ID. All three are taken from the row that was read.
                        sMySQLUpdate = sMySQLUpdate & " WHERE Company_ID = " & sCompanyNo & " AND FileSetup_ID = " & oDBBackToPelnoVikHelpDatabase.Reader_GetString("FileSetup_ID") & " AND Report_ID = " & oDBBackToPelnoVikHelpDatabase.Reader_GetString("Report_ID")

                        oUpdateBackToPelnoVikHelpDatabase.SQL = sMySQLUpdate
                        If oUpdateBackToPelnoVikHelpDatabase.ExecuteNonQuery Then
                            If oUpdateBackToPelnoVikHelpDatabase.RecordsAffected > 0 Then
                                'ok, but do nothing
                            Else
                                MsgBox(LRS(15028, "Report"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, LRS(15029))
                                bNONQuery = True
                            End If
                        Else
                            Throw New Exception(LRSCommon(45002) & vbCrLf & oUpdateBackToPelnoVikHelpDatabase.ErrorMessage)
                        End If

                    End If

                Loop
            Else
                Throw New Exception(LRSCommon(45002) & oDBBackToPelnoVikHelpDatabase.ErrorMessage)
            End If

            ' ------------------------------------------
            ' Change all pathnames in Swapfiles-table
            sMySQL = "SELECT Filename, FormatID, Swapfile_ID FROM Swapfiles "
            sMySQL = sMySQL & "WHERE Company_ID = " & sCompanyNo
            oDBBackToPelnoVikHelpDatabase.SQL = sMySQL
            If oDBBackToPelnoVikHelpDatabase.Reader_Execute() Then

                Do While oDBBackToPelnoVikHelpDatabase.Reader_ReadRecord

                    sUpdateString = ""
                    bUpdate = False

                    sTmp = oDBBackToPelnoVikHelpDatabase.Reader_GetString("Filename")
                    If Not EmptyString(sTmp) Then
                        If InStr(1, sTmp, Trim(sFilepathFrom), CompareMethod.Text) Then
                            sUpdateString = sUpdateString & " Filename = '" & Replace(Replace(sTmp, sFilepathFrom, sFilepathTo, , , CompareMethod.Text), "'", "''") & "', "
                            lCounter = lCounter + 1
                            bUpdate = True
                        End If
                    End If

                    If bUpdate Then
                        If Right(sUpdateString, 2) = ", " Then
                            sUpdateString = Left(sUpdateString, Len(sUpdateString) - 2)
                        End If

                        sMySQLUpdate = "UPDATE Swapfiles SET" & sUpdateString
                        ' Swapfiles rows are keyed by company, FormatID and Swapfile_ID. FormatID
                        ' and Swapfile_ID are inserted into the SQL as read, without quotes.
                        sMySQLUpdate = sMySQLUpdate & " WHERE Company_ID = " & sCompanyNo & " AND FormatID = " & oDBBackToPelnoVikHelpDatabase.Reader_GetString("FormatID") & " AND Swapfile_ID = " & oDBBackToPelnoVikHelpDatabase.Reader_GetString("Swapfile_ID")

                        oUpdateBackToPelnoVikHelpDatabase.SQL = sMySQLUpdate
                        If oUpdateBackToPelnoVikHelpDatabase.ExecuteNonQuery Then
                            If oUpdateBackToPelnoVikHelpDatabase.RecordsAffected > 0 Then
                                'ok, but do nothing
                            Else
                                MsgBox(LRS(15028, "Swapfiles"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, LRS(15029))
                                bNONQuery = True
                            End If
                        Else
                            Throw New Exception(LRSCommon(45002) & vbCrLf & oUpdateBackToPelnoVikHelpDatabase.ErrorMessage)
                        End If

                    End If

                Loop
            Else
                Throw New Exception(LRSCommon(45002) & oDBBackToPelnoVikHelpDatabase.ErrorMessage)
            End If

        Catch ex As Exception

            ' Both connections are closed here because the rethrow below skips the normal cleanup
            ' after End Try. Either object may still be Nothing if the failure came before it was
            ' created.
            If Not oDBBackToPelnoVikHelpDatabase Is Nothing Then
                oDBBackToPelnoVikHelpDatabase.Close()
                oDBBackToPelnoVikHelpDatabase = Nothing
            End If
            If Not oUpdateBackToPelnoVikHelpDatabase Is Nothing Then
                oUpdateBackToPelnoVikHelpDatabase.Close()
                oUpdateBackToPelnoVikHelpDatabase = Nothing
            End If

            ' A new exception is thrown carrying only the prefixed message, so the caller sees
            ' "Function: ChangeAllFoldersInPelnoVik" followed by the original text, but not the
            ' original exception object.
            Throw New Exception("Function: ChangeAllFoldersInPelnoVik" & vbCrLf & ex.Message)

        End Try

        ' This cleanup runs only after all five tables have finished without an exception. The
        ' error path has already closed both objects itself.
        If Not oDBBackToPelnoVikHelpDatabase Is Nothing Then
            oDBBackToPelnoVikHelpDatabase.Close()
            oDBBackToPelnoVikHelpDatabase = Nothing
        End If
        If Not oUpdateBackToPelnoVikHelpDatabase Is Nothing Then
            oUpdateBackToPelnoVikHelpDatabase.Close()
            oUpdateBackToPelnoVikHelpDatabase = Nothing
        End If

        ' The summary passes the total count of changed column values, as text, to a localized
        ' message. It can show 0 when no stored path contained sFilepathFrom.
        If bShowMsg = True Then
            MsgBox(LRS(15026, lCounter.ToString), MsgBoxStyle.Information + MsgBoxStyle.OkOnly, LRS(15027))
        End If

    End Sub

End Module
