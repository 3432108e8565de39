' Converts bank-file text between character encodings, tracks imported files in the ImportedFiles
' table of the BBDB database, reads licensed service codes and turns month abbreviations into
' numbers. The import check is meant to run twice per import: first with bEndOfProfile False, to
' register a new InProgress row and report whether the same identifier and bank were seen before,
' then with bEndOfProfile True, to mark the newest matching row as succeeded or delete it.
' AddToImportedfiles and SwapFileBackup work as a pair: the first registers a file under the fixed
' identifier SWAPFILEREMOVEATEXPORT, and the second backs up every such file and then deletes
' those rows. Each database function opens two connections, closes both on every exit path and
' rethrows errors prefixed with its own name.
Option Strict Off
Option Explicit On

Imports System
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports valdeNia
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module bb_utils

    ''' <summary>
    ''' Rewrites the ASCII characters [ \ ] as Ä Ö Å and { | } as ä ö å, then folds Æ/æ into Ä/ä;
    ''' for example "H{lsa" becomes "Hälsa" and "Æ" becomes "Ä".
    ''' </summary>
    Public Function ConvertCharactersForNordeaeGateway_FI(ByVal sString As String) As String

        sString = Replace(sString, Chr(&H5B), "Ä")
        sString = Replace(sString, Chr(&H5C), "Ö")
        sString = Replace(sString, Chr(&H5D), "Å")
        sString = Replace(sString, Chr(&H7B), "ä")
        sString = Replace(sString, Chr(&H7C), "ö")
        sString = Replace(sString, Chr(&H7D), "å")

        'Changed 28.01.2019 (Align with MT940)
        sString = Replace(sString, "Æ", "Ä")
        sString = Replace(sString, "æ", "ä")

        ConvertCharactersForNordeaeGateway_FI = sString

    End Function

    ''' <summary>
    ''' Repairs text whose UTF-8 bytes were read as single-byte characters, so that pairs beginning
    ''' with Ã become one letter, and also folds some plain letters into their Norwegian
    ''' counterparts. The order of the Replace calls matters.
    ''' </summary>
    Public Function ConvertCharactersFromUTF8ToANSI_NO(ByVal sString As String) As String

        sString = Replace(sString, "Ã¦", "æ")
        ' A plain ä is turned into æ before the Ã¤ pair is repaired, so repaired letters are not
        ' folded again: "Ã¤ ä" becomes "Ã¤ æ" here and then "ä æ" on the next line. The ö/Ã¶, Ö/Ã–
        ' and ü/Ã¼ pairs follow the same order.
        sString = Replace(sString, "ä", "æ")
        sString = Replace(sString, "Ã¤", "ä")
        sString = Replace(sString, "Ã¸", "ø")
        sString = Replace(sString, "ö", "ø")
        sString = Replace(sString, "Ã¶", "ö")
        sString = Replace(sString, "Ã¥", "å")
        sString = Replace(sString, "Ã˜", "Ø")
        sString = Replace(sString, "Ö", "Ø")
        sString = Replace(sString, "Ã†", "Æ")
        sString = Replace(sString, "Ä", "Æ")
        sString = Replace(sString, "Ã…", "Å")
        sString = Replace(sString, "é", "é")
        sString = Replace(sString, "è", "é")
        ' Plain ü becomes u, while the Ã¼ pair repaired on a later line stays ü.
        sString = Replace(sString, "ü", "u")
        sString = Replace(sString, "Ã¼", "ü")
        sString = Replace(sString, "Ã©", "é")
        sString = Replace(sString, "Ã¨", "é")
        sString = Replace(sString, "Ã" & Chr(148), "Ô")
        sString = Replace(sString, "Ã«", "ë")
        sString = Replace(sString, "Ã–", "Ö")
        sString = Replace(sString, "Ã¡", "á")
        sString = Replace(sString, "Ã°", "ð")

        ConvertCharactersFromUTF8ToANSI_NO = sString

    End Function

    ''' <summary>
    ''' Returns True when no row in ImportedFiles already has this company, file setup, identifier
    ''' and bank, and False when one does. In that case sDate receives that row's DateImported. With
    ''' bEndOfProfile False it also inserts a new InProgress row. With bEndOfProfile True it
    ''' finalises the newest matching row according to bBBEndedSuccessfully and returns True. An
    ''' empty sIdentifier skips all database work and returns True.
    ''' </summary>
    Public Function CheckForDoubleImport(ByRef iCompany_ID As Short, ByRef iFileSetup_ID As Short, ByRef sIdentifier As String, ByRef sBank As String, ByRef iFormat As Short, ByRef sFilename As String, ByRef bEndOfProfile As Boolean, ByRef bBBEndedSuccessfully As Boolean, ByRef sDate As String) As Boolean

        Dim oMyDal As DAL = Nothing
        Dim oMyDal1 As DAL = Nothing

        Dim sMySQL As String = ""
        Dim bReturnValue As Boolean = True
        Dim sFile_ID As String = ""
        Dim nRecordsAffected As Double = 0
        Dim nRecordsImported As Double = 0
        Dim sTestDate As String = ""
        Dim sLoopCounter As String = CStr(0)

        Try

            If Not EmptyString(sIdentifier) Then

                oMyDal = New valdeNia.DAL
                oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
                If Not oMyDal.ConnectToDB() Then
                    Throw New System.Exception(oMyDal.ErrorMessage)
                End If

                ' The second connection carries the writes, so oMyDal can keep a reader open while
                ' oMyDal1 deletes or inserts.
                oMyDal1 = New valdeNia.DAL
                oMyDal1.TypeOfDB = DAL.DatabaseType.BBDB
                If Not oMyDal1.ConnectToDB() Then
                    Throw New System.Exception(oMyDal1.ErrorMessage)
                End If

                ' End-of-profile pass: it works only on the row added by the earlier call for the
                ' same identifier and bank.
                If bEndOfProfile Then

                    '25.04.2018 - changed to check bBBEndedSuccessfully
                    '-- Used to be Succeeded = true
                    sMySQL = "SELECT * FROM ImportedFiles WHERE Company_ID = " & iCompany_ID.ToString & " AND FileSetup_ID = " & iFileSetup_ID.ToString & " AND Identifier = '" & Replace(sIdentifier, "'", "''") & "' AND Bank = '" & Replace(sBank, "'", "''") & "' ORDER BY DateImported DESC"

                    oMyDal.SQL = sMySQL

                    If oMyDal.Reader_Execute(-1) Then

                        'No need to loop - just to get the fileID from the most recent import to IMPORTEDFILES
                        If oMyDal.Reader_HasRows = True Then
                            ' The query sorts newest first, so only the first row is read to take
                            ' its File_ID.
                            Do While oMyDal.Reader_ReadRecord
                                sFile_ID = oMyDal.Reader_GetString("File_ID", True)
                                Exit Do
                            Loop
                            oMyDal.Reader_Close()

                            ' On success the row is kept and flagged Succeeded. Otherwise it is
                            ' deleted, so a later retry of the same file is not reported as a
                            ' double import. If no matching row exists, neither step runs and the
                            ' result stays True.
                            If bBBEndedSuccessfully Then
                                sMySQL = "UPDATE ImportedFiles SET Succeeded = True" & " WHERE Company_ID = " & iCompany_ID.ToString & " AND FileSetup_ID = " & iFileSetup_ID.ToString & " AND File_ID = " & sFile_ID & " AND Identifier = '" & Replace(sIdentifier, "'", "''") & "' AND Bank = '" & Replace(sBank, "'", "''") & "'"

                                oMyDal1.SQL = sMySQL

                                If oMyDal1.ExecuteNonQuery Then
                                    ' Exactly one row must change. Zero rows, or several rows
                                    ' sharing that File_ID, identifier and bank, raise an error.
                                    If oMyDal1.RecordsAffected = 1 Then
                                        bReturnValue = True
                                    Else
                                        Throw New System.Exception("No records affected" & vbCrLf & oMyDal1.ErrorMessage)
                                    End If
                                Else
                                    Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal1.ErrorMessage)
                                End If
                            Else

                                sMySQL = "DELETE FROM ImportedFiles" & " WHERE Company_ID = " & Trim(Str(iCompany_ID)) & " AND FileSetup_ID = " & Trim(Str(iFileSetup_ID)) & " AND File_ID = " & sFile_ID & " AND Identifier = '" & Replace(sIdentifier, "'", "''") & "' AND Bank = '" & Replace(sBank, "'", "''") & "'"

                                oMyDal1.SQL = sMySQL

                                If oMyDal1.ExecuteNonQuery Then
                                    If oMyDal1.RecordsAffected = 1 Then
                                        bReturnValue = True
                                    Else
                                        Throw New System.Exception("No records affected" & vbCrLf & oMyDal1.ErrorMessage)
                                    End If
                                Else
                                    Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal1.ErrorMessage)
                                End If
                            End If

                        End If

                    Else
                        Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyDal.ErrorMessage)
                    End If

                Else

                    '23.03.2015 - Added a delete of entries when the number of entries per company/fileSetup is gt 500
                    sMySQL = "SELECT COUNT(*) AS Occurance FROM ImportedFiles WHERE Company_ID = " & Trim(Str(iCompany_ID)) & " AND FileSetup_ID = " & Trim(Str(iFileSetup_ID)) & " AND Bank = '" & Replace(sBank, "'", "''") & "'"
                    ' The count is filtered by bank, but the trimming below is not.
                    oMyDal.SQL = sMySQL
                    If oMyDal.Reader_Execute(-1) Then
                        Do While oMyDal.Reader_ReadRecord
                            nRecordsAffected = CDbl(oMyDal.Reader_GetString("Occurance", True))
                        Loop
                    Else
                        Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyDal.ErrorMessage)
                    End If

                    ' Once more than 500 rows exist, the oldest entries for this company and file
                    ' setup are removed across all banks.
                    If nRecordsAffected > 500 Then

                        sMySQL = "SELECT DateImported FROM ImportedFiles WHERE Company_ID = " & iCompany_ID.ToString & " AND FileSetup_ID = " & iFileSetup_ID.ToString & " ORDER BY DateImported ASC"
                        oMyDal.SQL = sMySQL
                        If oMyDal.Reader_Execute(-1) Then
                            ' VB's And evaluates both sides, so ReadRecord still runs on the pass
                            ' where the counter has reached 101. With 600 rows the loop reads rows
                            ' 1 to 101, counting up to 101, then reads row 102 and stops with the
                            ' reader on it. That 102nd-oldest date becomes the cut-off.
                            Do While oMyDal.Reader_ReadRecord And CDbl(sLoopCounter) < 101
                                sLoopCounter = CStr(CDbl(sLoopCounter) + 1)
                            Loop

                            sTestDate = oMyDal.Reader_GetString("DateImported", True)
                        Else
                            Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyDal.ErrorMessage)
                        End If

                        ' DateImported is stored as a YYYYMMDD string, so the string comparison
                        ' with < follows calendar order. Rows dated the same day as the cut-off
                        ' are kept.
                        sTestDate = oMyDal.Reader_GetString("DateImported", True)
                        sMySQL = "DELETE FROM ImportedFiles WHERE Company_ID = " & iCompany_ID.ToString & " AND FileSetup_ID = " & iFileSetup_ID.ToString & " AND DateImported < '" & sTestDate & "'"
                        oMyDal1.SQL = sMySQL
                        If oMyDal1.ExecuteNonQuery Then
                            'OK
                        Else
                            Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal1.ErrorMessage)
                        End If
                    End If

                    ' File_ID is assigned here rather than by the database: the highest File_ID
                    ' for this company and file setup plus one. For example, a maximum of 37 gives
                    ' 38 to the new row.
                    sMySQL = "SELECT MAX(File_ID) AS MaxFileID FROM ImportedFiles WHERE Company_ID = " & iCompany_ID.ToString & " AND FileSetup_ID = " & iFileSetup_ID.ToString
                    oMyDal.SQL = sMySQL
                    If oMyDal.Reader_Execute(-1) Then
                        Do While oMyDal.Reader_ReadRecord
                            nRecordsImported = CDbl(oMyDal.Reader_GetString("MaxFileID", True))
                        Loop
                    Else
                        Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyDal.ErrorMessage)
                    End If

                    ' Looks for an earlier import of the same identifier and bank for this company
                    ' and file setup, newest first.
                    sMySQL = "SELECT * FROM ImportedFiles WHERE Company_ID = " & iCompany_ID.ToString & " AND FileSetup_ID = " & iFileSetup_ID.ToString & " AND Identifier = '" & Replace(sIdentifier, "'", "''") & "' AND Bank = '" & Replace(sBank, "'", "''") & "' ORDER BY DateImported DESC"
                    oMyDal.SQL = sMySQL
                    If oMyDal.Reader_Execute(-1) Then
                        If oMyDal.Reader_HasRows = True Then
                            Do While oMyDal.Reader_ReadRecord
                                ' Only the newest earlier import's date is passed back to the
                                ' caller through sDate.
                                sDate = oMyDal.Reader_GetString("DateImported", True)
                                Exit Do
                            Loop

                            '20.10.2015 - Make sure this row is inserted with File_ID and not as autoincrementing field
                            sMySQL = "INSERT INTO ImportedFiles (Company_ID, FileSetup_ID, File_ID, Identifier, Bank, Format, Name, DateImported, TimeImported, Succeeded, InProgress, bbUser)" _
                            & " VALUES(" & iCompany_ID.ToString & ", " & iFileSetup_ID.ToString & ", " & (nRecordsImported + 1).ToString & ", '" & Replace(sIdentifier, "'", "''") _
                            & "', '" & Replace(sBank, "'", "''") & "', " & iFormat.ToString & ", '" & Replace(sFilename, "'", "''") & "', '" & VB6.Format(Now, "YYYYMMDD") _
                            & "', '" & VB6.Format(Now, "hhmmss") _
                            & "', " & "False, True, '" & Replace(Left$(Environ("Username"), 40), "'", "''") & "')"
                            oMyDal1.SQL = sMySQL

                            If oMyDal1.ExecuteNonQuery Then
                                nRecordsAffected = nRecordsAffected + oMyDal1.RecordsAffected
                            Else
                                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal1.ErrorMessage)
                            End If

                            ' A new row is still inserted for the repeated file. The False result
                            ' tells the caller it was imported before.
                            bReturnValue = False
                        Else
                            '20.10.2015 - Make sure this row is inserted with File_ID and not as autoincrementing field
                            sMySQL = "INSERT INTO ImportedFiles (Company_ID, FileSetup_ID, File_ID, Identifier, Bank, Format, Name, DateImported, TimeImported, Succeeded, InProgress, bbUser)" _
                            & " VALUES(" & Trim(Str(iCompany_ID)) & ", " & Trim(Str(iFileSetup_ID)) & ", " & Trim(Str(nRecordsImported + 1)) & ", '" & Replace(sIdentifier, "'", "''") _
                            & "', '" & Replace(sBank, "'", "''") & "', " & Trim(Str(iFormat)) & ", '" & Replace(sFilename, "'", "''") & "', '" & VB6.Format(Now, "YYYYMMDD") _
                            & "', '" & VB6.Format(Now, "hhmmss") _
                            & "', " & "False, True, '" & Replace(Left$(Environ("Username"), 40), "'", "''") & "')"
                            oMyDal1.SQL = sMySQL

                            If oMyDal1.ExecuteNonQuery Then
                                nRecordsAffected = nRecordsAffected + oMyDal1.RecordsAffected
                            Else
                                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal1.ErrorMessage)
                            End If
                        End If
                    Else
                        Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyDal.ErrorMessage)
                    End If

                End If

            End If

        Catch ex As Exception

            ' Both connections are closed before rethrowing, because the code after the Try block
            ' is skipped on error.
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            If Not oMyDal1 Is Nothing Then
                oMyDal1.Close()
                oMyDal1 = Nothing
            End If

            Throw New System.Exception("Function: CheckForDoubleImport" & vbCrLf & ex.Message)

        End Try

        ' Normal exit: the same cleanup as in the Catch block.
        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        If Not oMyDal1 Is Nothing Then
            oMyDal1.Close()
            oMyDal1 = Nothing
        End If

        CheckForDoubleImport = bReturnValue

    End Function
    ''' <summary>
    ''' Registers sFilename under the marker identifier SWAPFILEREMOVEATEXPORT with an empty bank,
    ''' Succeeded False and InProgress True. It uses the same max-plus-one File_ID scheme as the
    ''' import check, so SwapFileBackup can find the row later. It returns True whenever no
    ''' exception occurs.
    ''' </summary>
    Public Function AddToImportedfiles(ByRef iCompany_ID As Short, ByRef iFileSetup_ID As Short, ByRef iFormat As Short, ByRef sFilename As String, ByRef sDate As String) As Boolean

        Dim oMyDal As DAL = Nothing
        Dim oMyDal1 As DAL = Nothing

        Dim sMySQL As String = ""
        Dim bReturnValue As Boolean = True
        Dim sFile_ID As String = ""
        Dim nRecordsAffected As Double = 0
        Dim nRecordsImported As Double = 0
        Dim sTestDate As String = ""
        Dim sLoopCounter As String = CStr(0)

        Try

            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            oMyDal1 = New valdeNia.DAL
            oMyDal1.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oMyDal1.ConnectToDB() Then
                Throw New System.Exception(oMyDal1.ErrorMessage)
            End If


            ' 20.02.2020
            sMySQL = "SELECT MAX(File_ID) AS MaxFileID FROM ImportedFiles WHERE Company_ID = " & iCompany_ID.ToString & " AND FileSetup_ID = " & iFileSetup_ID.ToString
            ' The highest existing File_ID for this company and file setup sets the new row's
            ' File_ID below.
            oMyDal.SQL = sMySQL
            If oMyDal.Reader_Execute(-1) Then
                Do While oMyDal.Reader_ReadRecord
                    nRecordsImported = CDbl(oMyDal.Reader_GetString("MaxFileID", True))
                Loop
            Else
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyDal.ErrorMessage)
            End If

            ' 20.02.2020
            '20.10.2015 - Make sure this row is inserted with File_ID and not as aitoincrementing field
            sMySQL = "INSERT INTO ImportedFiles (Company_ID, FileSetup_ID, File_ID, Identifier, Bank, Format, Name, DateImported, TimeImported, Succeeded, InProgress, bbUser)" _
            & " VALUES(" & Trim(Str(iCompany_ID)) & ", " & Trim(Str(iFileSetup_ID)) & ", " & Trim(Str(nRecordsImported + 1)) & ", '" & "SWAPFILEREMOVEATEXPORT" _
            & "', ''," & Trim(Str(iFormat)) & ", '" & Replace(sFilename, "'", "''") & "', '" & VB6.Format(Now, "YYYYMMDD") _
            & "', '" & VB6.Format(Now, "hhmmss") _
            & "', " & "False, True, '" & Replace(Left$(Environ("Username"), 40), "'", "''") & "')"
            ' The username is cut to 40 characters and its quotes are doubled, as in the import
            ' check.
            oMyDal1.SQL = sMySQL

            If oMyDal1.ExecuteNonQuery Then
                nRecordsAffected = nRecordsAffected + oMyDal1.RecordsAffected
            Else
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal1.ErrorMessage)
            End If

        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            If Not oMyDal1 Is Nothing Then
                oMyDal1.Close()
                oMyDal1 = Nothing
            End If

            Throw New System.Exception("Function: AddToImportedFiles" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        If Not oMyDal1 Is Nothing Then
            oMyDal1.Close()
            oMyDal1 = Nothing
        End If

        AddToImportedfiles = bReturnValue

    End Function
    ''' <summary>
    ''' Backs up every file registered under the marker identifier, across all companies and file
    ''' setups, into sBackupFolder with the original deleted. It then removes all marker rows. Every
    ''' backup uses the same fixed file setup 99, direction "I", client "0" and file number
    ''' settings.
    ''' </summary>
    Public Function SwapFileBackup(ByVal sBackupFolder As String) As Boolean

        Dim oMyDal As DAL = Nothing
        Dim oMyDal1 As DAL = Nothing

        Dim sMySQL As String = ""
        Dim bReturnValue As Boolean = True
        Dim oBabelFileHandling As New valdeNia.BabelFileHandling
        Dim bBackupCreated As Boolean

        Try

            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            oMyDal1 = New valdeNia.DAL
            oMyDal1.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oMyDal1.ConnectToDB() Then
                Throw New System.Exception(oMyDal1.ErrorMessage)
            End If

            sMySQL = "SELECT Name AS FileName FROM ImportedFiles WHERE Identifier = 'SWAPFILEREMOVEATEXPORT'"
            oMyDal.SQL = sMySQL
            If oMyDal.Reader_Execute(-1) Then
                Do While oMyDal.Reader_ReadRecord
                    oBabelFileHandling.SourceFile = oMyDal.Reader_GetString("FileName", True)
                    oBabelFileHandling.BackupPath = sBackupFolder
                    oBabelFileHandling.DeleteOriginalFile = True
                    oBabelFileHandling.FilesetupID = 99
                    oBabelFileHandling.InOut = "I"
                    oBabelFileHandling.FilenameNo = 1
                    oBabelFileHandling.Client = "0"
                    oBabelFileHandling.BankAccounting = "S"
                    ' Each loop pass overwrites bBackupCreated, so only the last file's backup
                    ' result reaches the caller.
                    bBackupCreated = oBabelFileHandling.CreateBackup()
                Loop
            Else
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyDal.ErrorMessage)
            End If

            ' The marker rows are deleted whether or not the individual backups succeeded.
            sMySQL = "DELETE FROM ImportedFiles WHERE Identifier = 'SWAPFILEREMOVEATEXPORT'"
            oMyDal1.SQL = sMySQL

            If Not oMyDal1.ExecuteNonQuery Then
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal1.ErrorMessage)
            End If

        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            If Not oMyDal1 Is Nothing Then
                oMyDal1.Close()
                oMyDal1 = Nothing
            End If

            Throw New System.Exception("Function: SwapFileBackup" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        If Not oMyDal1 Is Nothing Then
            oMyDal1.Close()
            oMyDal1 = Nothing
        End If

        ' With no marker rows the loop never runs and the default False is returned.
        SwapFileBackup = bBackupCreated

    End Function
    ''' <summary>
    ''' Returns False without reading the license when no license file exists at BB_LicensePath.
    ''' Otherwise it checks the licensed service codes.
    ''' </summary>
    Public Function IsThisVismaIntegrator() As Boolean

        If Dir(BB_LicensePath()) <> "" Then

            Dim oLicense As New valdeNia.License

            ' InStr is a substring test, so any service string containing the letter V, anywhere,
            ' gives True.
            If InStr(oLicense.LicServicesAvailable, "V") = 0 Then
                IsThisVismaIntegrator = False
            Else
                IsThisVismaIntegrator = True
            End If
            oLicense = Nothing

        Else

            IsThisVismaIntegrator = False

        End If

    End Function
    ''' <summary>
    ''' Unlike the check above, this one reads the license without first checking that the license
    ''' file exists.
    ''' </summary>
    Public Function IsThisSEBIntegrator() As Boolean

        Dim oLicense As New valdeNia.License

        If InStr(oLicense.LicServicesAvailable, "SEB") = 0 Then
            IsThisSEBIntegrator = False
        Else
            IsThisSEBIntegrator = True
        End If
        oLicense = Nothing

    End Function
    Public Function IsThisZENMETROIntegrator() As Boolean

        Dim oLicense As New valdeNia.License

        ' Returns True when either code appears. Because it is a substring test, any occurrence of
        ' the letter T is enough.
        If InStr(oLicense.LicServicesAvailable, "T") = 0 And InStr(oLicense.LicServicesAvailable, "DNBX") = 0 Then
            IsThisZENMETROIntegrator = False
        Else
            IsThisZENMETROIntegrator = True
        End If
        oLicense = Nothing

    End Function

    ''' <summary>
    ''' Returns True when the licensed service string contains "DNBX" anywhere.
    ''' </summary>
    Public Function IsThisDNBXMLIntegrator() As Boolean

        Dim oLicense As New valdeNia.License

        If InStr(oLicense.LicServicesAvailable, "DNBX") > 0 Then
            IsThisDNBXMLIntegrator = True
        Else
            IsThisDNBXMLIntegrator = False
        End If
        oLicense = Nothing

    End Function

    ''' <summary>
    ''' Matches a three-letter month abbreviation in any letter case and returns its two-digit
    ''' number; MAI, OKT and DES are accepted as alternative spellings.
    ''' </summary>
    Function MonthFrom3Letters(ByVal sMonth As String) As String

        Dim sReturnValue As String = ""

        Select Case UCase(sMonth)

            Case "JAN"
                sReturnValue = "01"
            Case "FEB"
                sReturnValue = "02"
            Case "MAR"
                sReturnValue = "03"
            Case "APR"
                sReturnValue = "04"
            Case "MAY", "MAI"
                sReturnValue = "05"
            Case "JUN"
                sReturnValue = "06"
            Case "JUL"
                sReturnValue = "07"
            Case "AUG"
                sReturnValue = "08"
            Case "SEP"
                sReturnValue = "09"
            Case "OCT", "OKT"
                sReturnValue = "10"
            Case "NOV"
                sReturnValue = "11"
            Case "DEC", "DES"
                sReturnValue = "12"
        End Select

        ' Any unrecognised input, including an empty string, returns an empty string.
        MonthFrom3Letters = sReturnValue

    End Function

End Module
