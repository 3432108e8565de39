' Merges a tab-separated account list into a profile, deletes exported files, reads and writes
' rows of the ImportInformation table, clears an in-progress flag in ImportedFiles, and filters
' grouped interchange files down to complete sets. The record arrays keep fields in the first
' dimension and records in the second, because ReDim Preserve can only grow the last dimension.
' RetrieveImportInformation and SaveImportInformation use the same column order for fields 0 to
' 11, so rows read by one can be written back by the other. Each database routine opens its own
' DAL, closes it in Finally, and rethrows errors prefixed with its own name.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility
Imports valdeNia

Partial Module Start

    ''' <summary>
    ''' Runs only when the license services contain "T" and the list file exists in the profile's
    ''' AccountsFile folder. Listed accounts that match existing accounts update their SWIFT and
    ''' currency values, and the rest are added as new accounts. The file is then moved to the
    ''' backup folder or deleted. The profile is saved and reloaded on every path that does not
    ''' raise, including when nothing was imported.
    ''' </summary>
    Public Function CheckDnBTBIW_AccountsFile(ByVal oProfile As Profile) As Object
        On Error GoTo ErrorHandler

        Dim oFilesetup As valdeNia.FileSetup
        Dim oClient As valdeNia.Client
        Dim oAccount As valdeNia.Account
        Dim sImportFile As String
        ' Row 0 is the account, row 1 the SWIFT address, row 2 the currency code, row 3 the match
        ' state ("NotUpdated" or "OK") and row 4 the client chosen for an unmatched row. Column 0
        ' exists before any line is read.
        Dim aDebAcc(4, 0) As String
        Dim aClients(0) As String
        Dim sLine As String
        Dim iFileNo As Integer
        ' Counts one ahead of the filled columns. The first record uses the preallocated column 0,
        ' and after n records this holds n+1.
        Dim dNoOfRecords As Double = 1
        Dim sOldBackupDate As String
        Dim sOldBackupTime As String
        Dim lCounter As Long
        Dim lMaxAccount_ID As Long
        Dim bReturnValue As Boolean = True
        Dim bFound As Boolean
        ' Candidate for the next free client number, advanced while scanning existing clients.
        Dim sLastClient As String = "TBI1"
        Dim iCurrentClientIndex As Integer
        Dim oLicense As valdeNia.License = New valdeNia.License
        Dim aBBClients(,) As String

        If InStr(oLicense.LicServicesAvailable, "T") <> 0 Then

            sImportFile = Trim(oProfile.AccountsFile) & "\" & "DEBACCLIST.DAT"

            If Dir(sImportFile) = "" Then
                'Do nothing
            Else

                ' Reading goes ahead only when CheckFolder returns a value below 11. Otherwise the
                ' current Err values are raised again under this function's name.
                If CheckFolder(sImportFile, ErrorMessageType.Use_MsgBox, True, "Check ZenmeTro TBI Accountslist", True, False) < 11 Then

                    If oProfile.FileSetups.Count > 0 Then
                        iFileNo = FreeFile()
                        FileOpen(iFileNo, sImportFile, OpenMode.Input)
                        Do While Not EOF(iFileNo)
                            sLine = LineInput(iFileNo)
                            If Len(sLine) > 0 Then

                                ' Each record after the first widens both arrays by one column.
                                ' aClients only keeps the same length as the list, and its entries
                                ' stay empty.
                                If dNoOfRecords > 1 Then
                                    ReDim Preserve aDebAcc(4, dNoOfRecords - 1)
                                    ReDim Preserve aClients(dNoOfRecords - 1)
                                End If
                                ' Every non-empty line must contain a tab. Otherwise error 16004
                                ' is raised, and the handler closes the file.
                                If InStr(sLine, vbTab) > 0 Then

                                    aDebAcc(0, dNoOfRecords - 1) = xDelim(sLine, vbTab, 1, "", "", "")
                                    aDebAcc(1, dNoOfRecords - 1) = xDelim(sLine, vbTab, 2, "", "", "")
                                    aDebAcc(2, dNoOfRecords - 1) = xDelim(sLine, vbTab, 3, "", "", "")
                                    aDebAcc(3, dNoOfRecords - 1) = "NotUpdated"
                                    aDebAcc(4, dNoOfRecords - 1) = ""
                                    dNoOfRecords = dNoOfRecords + 1
                                Else
                                    ' not tab-deliminated
                                    Err.Raise(16004, "CheckDnBTBIW_AccountsFile", LRS(16004, sImportFile, Nothing, Nothing))
                                End If
                            End If
                        Loop
                        FileClose(iFileNo)
                        ' Resetting the number stops the error handler from closing the file a
                        ' second time.
                        iFileNo = 0

                        ' Find highest Current Client Counter
                        For Each oFilesetup In oProfile.FileSetups
                            ' Matches are checked in collection order, and the candidate only
                            ' advances on an exact match. For example, clients TBI1 then TBI2 give
                            ' TBI3. Trim$ removes the leading space that Str puts before a
                            ' positive number.
                            For Each oClient In oFilesetup.Clients
                                If sLastClient = oClient.ClientNo Then
                                    sLastClient = "TBI" & Trim$(Str(Val(Mid$(sLastClient, 4)) + 1))
                                End If
                            Next
                        Next

                        ' ----------------------------------
                        ' check in BBClients
                        ' May be that Clients are already updated with Accounts during Special
                        '   avoid duplicate Account
                        aBBClients = GetClients(1)
                        For Each oFilesetup In oProfile.FileSetups
                            ' Or does not short-circuit, so FileSetups(FileSetupOut) is looked up
                            ' for every filesetup, and FileSetupOut must index an existing one. A
                            ' filesetup qualifies when it, or its output filesetup, has Enum_ID 15
                            ' or 71.
                            If oFilesetup.Enum_ID = 15 Or oProfile.FileSetups(oFilesetup.FileSetupOut).Enum_ID = 15 Or oFilesetup.Enum_ID = 71 Or oProfile.FileSetups(oFilesetup.FileSetupOut).Enum_ID = 71 Then
                                oFilesetup.Status = valdeNia.Profile.CollectionStatus.Changed
                                oProfile.Status = valdeNia.Profile.CollectionStatus.NewCol
                                If oFilesetup.Clients.Count = 0 Then
                                    ' A qualifying filesetup with no clients is given one using
                                    ' the next free client number and the company name and number.
                                    UpdateProfileWithClient(oProfile, oFilesetup, sLastClient, oProfile.CompanyName, aClients, "", "", oProfile.CompanyNo, "", oFilesetup.FileSetupOut, bReturnValue, -1, -1, -1, -1)
                                    bReturnValue = Not bReturnValue
                                End If

                                For Each oClient In oFilesetup.Clients
                                    ' Existing clients are reset to NoChange. Clients that are new
                                    ' in this session keep their NewCol status.
                                    If oClient.Status <> valdeNia.Profile.CollectionStatus.NewCol Then
                                        oClient.Status = valdeNia.Profile.CollectionStatus.NoChange
                                    End If
                                    For Each oAccount In oClient.Accounts
                                        bFound = True
                                        ' Every list row is compared, not just the first match. If
                                        ' the list repeats an account, the last matching row's
                                        ' SWIFT and currency values win, and each matching row is
                                        ' marked "OK".
                                        For lCounter = 0 To UBound(aDebAcc, 2)

                                            ' Store values in Account if found account in List from 2076 (aDebAcc)
                                            If oAccount.Account = aDebAcc(0, lCounter) Or Trim$(oAccount.ConvertedAccount) = aDebAcc(0, lCounter) Then
                                                oAccount.SWIFTAddress = aDebAcc(1, lCounter)
                                                oAccount.CurrencyCode = aDebAcc(2, lCounter)
                                                oAccount.Status = Profile.CollectionStatus.NoChange
                                                aDebAcc(3, lCounter) = "OK"
                                                bFound = False
                                            End If
                                        Next lCounter

                                    Next
                                Next
                            End If

                        Next

                        ' ---------- check if any OLD ACCOUNTS to be added to Profile------------
                        For lCounter = 0 To UBound(aDebAcc, 2)
                            ' Rows still "NotUpdated" matched no account in a qualifying
                            ' filesetup. They are added as new accounts. Rows left from an empty
                            ' file never carry this state, so they are skipped.
                            If aDebAcc(3, lCounter) = "NotUpdated" Then
                                ' not found in profile/Client, add as client/account
                                If Not Array_IsEmpty(aBBClients) Then
                                    If UBound(aBBClients, 2) > 0 Then
                                        If iCurrentClientIndex = -1 Then
                                            ' stop
                                            Exit For
                                        End If
                                    Else
                                        ' When GetClients returns exactly one column, its row 1
                                        ' value is the client for every unmatched row.
                                        aDebAcc(4, lCounter) = aBBClients(1, 0)
                                        iCurrentClientIndex = 0
                                    End If
                                    sLastClient = aBBClients(1, iCurrentClientIndex)
                                Else
                                    ' With no clients from GetClients, unmatched rows go to the
                                    ' free client number found above.
                                    aDebAcc(4, lCounter) = sLastClient
                                    iCurrentClientIndex = 0
                                End If

                                For Each oFilesetup In oProfile.FileSetups
                                    For Each oClient In oFilesetup.Clients
                                        ' Every client with this number gets the account, in any
                                        ' filesetup, including clients that were not in a
                                        ' qualifying filesetup. If no client has this number, the
                                        ' row stays "NotUpdated" and nothing is added.
                                        If oClient.ClientNo = sLastClient Then
                                            ' Find highest Account_ID
                                            lMaxAccount_ID = 0
                                            For Each oAccount In oClient.Accounts
                                                If oAccount.Account_ID > lMaxAccount_ID Then
                                                    lMaxAccount_ID = oAccount.Account_ID
                                                End If
                                            Next oAccount
                                            ' Add receives the highest existing Account_ID as
                                            ' text. Str puts a space before it, so IDs 1, 2 and 3
                                            ' give " 3", and an empty client gives " 0".
                                            oAccount = oClient.Accounts.Add(Str(lMaxAccount_ID))
                                            oAccount.Account = aDebAcc(0, lCounter)
                                            oAccount.SWIFTAddress = aDebAcc(1, lCounter)
                                            oAccount.CurrencyCode = aDebAcc(2, lCounter)
                                            oAccount.Status = Profile.CollectionStatus.NewCol
                                            aDebAcc(3, lCounter) = "OK"
                                        End If
                                    Next
                                Next
                            End If
                        Next

                        ' ---------- Update backupfile with date and time ------------
                        If Len(Trim$(oProfile.BackupPath)) > 0 Then


                            ' The backup name is the current date as yyyyMMdd, an underscore, the
                            ' time as HHmm, then _DEBACCLIST.DAT.
                            sOldBackupDate = Format(Now, "yyyyMMdd")
                            sOldBackupTime = Format(Now, "HHmm")

                            ' In every branch the list file leaves the accounts folder, so the
                            ' same list is not merged again on the next run. It is kept only when
                            ' the backup directory exists.
                            If Dir(oProfile.BackupPath, FileAttribute.Directory) <> "" Then
                                Rename(sImportFile, oProfile.BackupPath & "\" & sOldBackupDate & "_" & sOldBackupTime & "_DEBACCLIST.DAT")
                            Else
                                Kill(sImportFile)
                            End If
                        Else
                            Kill(sImportFile)
                        End If

                    End If

                Else
                    Err.Raise(Err.Number, "CheckDnBTBIW_AccountsFile", Err.Description)
                End If
            End If

        End If
        oLicense = Nothing

        oProfile.Save(1)
        oProfile.Load(1, False)

        Exit Function

ErrorHandler:
        ' Closes the list file if a read failed part way, then raises the error again with this
        ' function as its source.
        If iFileNo <> 0 Then FileClose(iFileNo)
        Err.Raise(Err.Number, "CheckDnBTBIW_AccountsFile", Err.Description)

    End Function
    ''' <summary>
    ''' Deletes the files listed in aExportInformation, from column 0 up to the shared count
    ''' iNoOfFilesExported. Row 0 holds the filesetup index, row 1 a marker, and row 3 the file
    ''' name. Any error is swallowed, so some files may stay in place.
    ''' </summary>
    Public Function CleanupExportfiles(ByRef aExportInformation(,) As String, ByRef oLocalprofile As Profile) As Boolean
        Dim i As Short
        Dim sFilename As String
        Dim fsFiles As Scripting.FileSystemObject

        Try
            fsFiles = New Scripting.FileSystemObject
            If (iNoOfFilesExported > -1) Then
                ' Holds the shared count to the array's last column. This write also changes the
                ' value seen by other code in the module.
                If (iNoOfFilesExported > UBound(aExportInformation, 2)) Then
                    iNoOfFilesExported = CShort(UBound(aExportInformation, 2))
                End If
                For i = 0 To iNoOfFilesExported
                    ' Rows whose row 1 is "999" are skipped and their files stay in place.
                    If Trim(aExportInformation(1, i)) <> "999" Then
                        ' Must loop because of several files because of the 450 records rule;
                        Dim bContinue As Boolean = True
                        Dim nCounter As Short
                        Dim nExtPos As Short
                        sFilename = ""
                        nCounter = 0
                        Do While bContinue
                            ' With SplitAfter450 the parts are numbered before the extension,
                            ' "out.txt" giving out1.txt, out2.txt and so on. Deleting stops at
                            ' the first missing number, so parts after a gap stay. A name without
                            ' a dot keeps its parts in that same name.
                            If oLocalprofile.FileSetups(Val(aExportInformation(0, i))).SplitAfter450 And InStr(aExportInformation(3, i), ".") > 0 Then
                                nCounter = nCounter + 1
                                nExtPos = CShort(InStrRev(aExportInformation(3, i), "."))
                                ' InStrRev finds the last dot. With nCounter = 1, "out.txt" gives
                                ' "out" & "1" & ".txt", and "a.b.txt" gives "a.b1.txt". Trim
                                ' removes the space that Str puts before the number.
                                sFilename = Left(aExportInformation(3, i), nExtPos - 1) & Trim(Str(nCounter)) & Mid(aExportInformation(3, i), nExtPos)
                            Else
                                sFilename = aExportInformation(3, i)
                                bContinue = False
                            End If
                            ' A missing file ends the loop in the same way as a single name that
                            ' has been handled.
                            If fsFiles.FileExists(sFilename) = True Then
                                Kill(sFilename)
                            Else
                                bContinue = False
                            End If
                        Loop
                    End If
                Next i
            End If
        Catch
            ' Do nothing
        Finally
            If Not fsFiles Is Nothing Then
                fsFiles = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Deletes one file if it exists. When the file is absent, nothing happens and no error is
    ''' raised.
    ''' </summary>
    Public Function Visma_CleanupExportfiles(ByVal sFilenameToDelete As String) As Boolean
        Dim fsFiles As Scripting.FileSystemObject

        fsFiles = New Scripting.FileSystemObject
        If fsFiles.FileExists(sFilenameToDelete) = True Then
            fsFiles.DeleteFile(sFilenameToDelete)
        Else
            ' no file to delete
        End If
        fsFiles = Nothing

    End Function

    ''' <summary>
    ''' Loads every row of ImportInformation, whatever its Company_ID, in the order the reader
    ''' returns them. Each row fills one column of a 14-row array. Returns Nothing when the table
    ''' has no rows.
    ''' </summary>
    Public Function RetrieveImportInformation() As String(,)
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim lNoOfRecords As Integer = -1
        Dim aImportInfo(,) As String = Nothing

        Try

            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            sSQL = "SELECT * FROM ImportInformation"
            oMyDal.SQL = sSQL

            If oMyDal.Reader_Execute(-1) Then
                Do While oMyDal.Reader_ReadRecord
                    lNoOfRecords = lNoOfRecords + 1

                    ' The array grows by one column per record, so lNoOfRecords is the highest
                    ' index and starts at -1.
                    ReDim Preserve aImportInfo(13, lNoOfRecords)

                    aImportInfo(0, lNoOfRecords) = oMyDal.Reader_GetString("Formattype", True)
                    aImportInfo(1, lNoOfRecords) = oMyDal.Reader_GetString("Importfilename", True)
                    aImportInfo(2, lNoOfRecords) = oMyDal.Reader_GetString("Filesetup_ID", True)
                    aImportInfo(3, lNoOfRecords) = oMyDal.Reader_GetString("ReportToPrint", True)
                    aImportInfo(4, lNoOfRecords) = oMyDal.Reader_GetString("ReportToScreen", True)
                    aImportInfo(5, lNoOfRecords) = oMyDal.Reader_GetString("FileNameInNo", True)
                    aImportInfo(6, lNoOfRecords) = oMyDal.Reader_GetString("ClientNo", True)
                    aImportInfo(7, lNoOfRecords) = oMyDal.Reader_GetString("Version", True)
                    aImportInfo(8, lNoOfRecords) = oMyDal.Reader_GetString("TreatSpecial", True)
                    aImportInfo(9, lNoOfRecords) = oMyDal.Reader_GetString("Bank", True)
                    aImportInfo(10, lNoOfRecords) = oMyDal.Reader_GetString("Automatch", True)
                    aImportInfo(11, lNoOfRecords) = oMyDal.Reader_GetString("MatchOCR", True)
                    ' Rows 12 and 13 are not stored in the table. They start as an empty string
                    ' and "False" on each record.
                    aImportInfo(12, lNoOfRecords) = ""
                    aImportInfo(13, lNoOfRecords) = "False"
                Loop
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If


            ' The DAL is closed here, and again in Finally only if still set, before the error is
            ' rethrown with the function name in front.
            Throw New Exception("Function: RetrieveImportInformation" & vbCrLf & ex.Message)

        Finally
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
        End Try

        Return aImportInfo

    End Function
    ''' <summary>
    ''' Inserts one ImportInformation row for each column of aImportInfo. Fields 0 to 11 are
    ''' written, and the column index becomes IIIndex. An empty array inserts nothing and returns
    ''' True.
    ''' </summary>
    Public Function SaveImportInformation(ByRef aImportInfo(,) As String, ByRef iCompany_ID As Short) As Boolean
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim i As Integer
        Dim bReturnValue As Boolean = True

        Try

            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            If Not Array_IsEmpty(aImportInfo) Then
                For i = 0 To UBound(aImportInfo, 2)

                    sSQL = "INSERT INTO ImportInformation (Company_ID, IIIndex, FormatType, Importfilename, Filesetup_ID, ReportToPrint, ReportToScreen, FileNameInNo, ClientNo, Version, TreatSpecial, Bank, AutoMatch, MatchOCR) "
                    ' Single quotes in each value are doubled so the value stays inside its SQL
                    ' string literal. Company_ID and IIIndex are written as bare numbers.
                    sSQL = sSQL & "VALUES(" & iCompany_ID.ToString & ", " & i.ToString & ", '" & Replace(aImportInfo(0, i), "'", "''") & "', '" & Replace(aImportInfo(1, i), "'", "''") & "', '" & Replace(aImportInfo(2, i), "'", "''") & "', '"
                    sSQL = sSQL & Replace(aImportInfo(3, i), "'", "''") & "', '" & Replace(aImportInfo(4, i), "'", "''") & "', '" & Replace(aImportInfo(5, i), "'", "''") & "', '"
                    sSQL = sSQL & Replace(aImportInfo(6, i), "'", "''") & "', '" & Replace(aImportInfo(7, i), "'", "''") & "', '" & Replace(aImportInfo(8, i), "'", "''") & "', '"
                    sSQL = sSQL & Replace(aImportInfo(9, i), "'", "''") & "', '" & Replace(aImportInfo(10, i), "'", "''") & "', '" & Replace(aImportInfo(11, i), "'", "''") & "')"

                    oMyDal.SQL = sSQL

                    If oMyDal.ExecuteNonQuery Then
                        ' Each insert must report exactly one affected row. Otherwise the whole
                        ' call fails, and rows inserted before it are not removed here.
                        If oMyDal.RecordsAffected = 1 Then
                            bReturnValue = True
                        Else
                            Throw New Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
                        End If
                    Else
                        Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                    End If

                Next i
            End If


        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            bReturnValue = False

            Throw New Exception("Function: SaveImportInformation" & vbCrLf & ex.Message)

        Finally
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
        End Try

        Return bReturnValue

    End Function
    ''' <summary>
    ''' Deletes the company's ImportInformation rows for one filesetup, or all of the company's rows
    ''' in the special case below. The filesetup ID is compared as quoted text.
    ''' </summary>
    Public Function DeleteImportInformation(ByRef iCompany_ID As Short, ByRef sFilesetup_ID As String, ByVal sSpecial As String) As Boolean
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim bReturnValue As Boolean = True

        Try

            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            ' Left(sSpecial, 12) equals the 8-character "EVRITOR" only when sSpecial is
            ' exactly that. In that case every row of the company is deleted, whatever the
            ' filesetup.
            If Left(sSpecial, 12) = "EVRITOR" Then
                sSQL = "DELETE FROM ImportInformation WHERE Company_ID = " & iCompany_ID.ToString
            Else
                sSQL = "DELETE FROM ImportInformation WHERE Company_ID = " & iCompany_ID.ToString & " AND FileSetup_ID = '" & Replace(sFilesetup_ID, "'", "''") & "'"
            End If

            oMyDal.SQL = sSQL

            If oMyDal.ExecuteNonQuery Then
                ' Deleting zero rows is not an error, so the result is True whenever the statement
                ' runs.
                If oMyDal.RecordsAffected > 0 Then
                    bReturnValue = True
                Else
                    ' Everyting fine
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            Throw New Exception("Function: DeleteImportInformation" & vbCrLf & ex.Message)

        Finally
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
        End Try

        Return bReturnValue

    End Function
    ''' <summary>
    ''' Clears InProgress on every ImportedFiles row for this company and filesetup. Any number of
    ''' affected rows, including none, counts as success.
    ''' </summary>
    Public Function SetInProgressFlaggToFalse(ByRef iCompany_ID As Short, ByRef iFileSetup_ID As Short) As Boolean
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim bReturnValue As Boolean = True

        Try

            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            sSQL = "UPDATE ImportedFiles SET InProgress = False WHERE Company_ID = " & iCompany_ID.ToString & " AND FileSetup_ID = " & iFileSetup_ID.ToString

            oMyDal.SQL = sSQL

            If oMyDal.ExecuteNonQuery Then
                'OK
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            Throw New Exception("Function: SetInProgressFlaggToFalse" & vbCrLf & ex.Message)

        Finally
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
        End Try

        Return bReturnValue

    End Function
    Private Sub VersionHistory()

    End Sub

    ''' <summary>
    ''' Used only when the first row's format code is 505. Otherwise the input is returned as a
    ''' copy. Rows 6, 8 and 12 of the caller's array are overwritten with values parsed from each
    ''' file.
    ''' </summary>
    Public Function PrepareImportVismaFokus(ByRef oProfile As Profile, ByRef aFromPrepareImport(,) As String) As String(,)
        ' Files that belong together carry the same identification in the UCI-segment,
        '   together with the total number of files and the number of each file.
        ' Only groups where all files are present are passed on.

        Dim fsPrepare As Scripting.FileSystemObject
        Dim f As Scripting.TextStream
        Dim aNewArray(,) As String
        Dim aDistinctCompanysOrDepartments(,) As String

        On Error GoTo ErrorHandler

        Dim j As Short, i As Short, k As Short
        Dim sMyString As String, sUNB As String, sCompanyOrDepartment As String
        Dim iNoOfFiles As Short, iFilesFound As Short
        Dim bFound As Boolean, bFileFound As Boolean
        Dim sFileNo As String
        Dim iArrayUBound As Short, iNewArrayCounter As Short

        If Not Array_IsEmpty(aFromPrepareImport) Then
            If Val(aFromPrepareImport(0, 0)) = 505 Then

                fsPrepare = New Scripting.FileSystemObject
                iArrayUBound = CShort(UBound(aFromPrepareImport, 1))
                iNewArrayCounter = -1

                ' pick up identification, total number of files and number of this file from UCI+
                For i = 0 To UBound(aFromPrepareImport, 2)
                    ' Row 1 holds the path. The file is opened read-only as non-Unicode text, and
                    ' line breaks are removed so the segment search spans lines.
                    f = fsPrepare.OpenTextFile(aFromPrepareImport(1, i), Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)
                    sMyString = ""
                    sMyString = f.ReadAll()
                    sMyString = Replace(sMyString, vbCrLf, "")

                    sUNB = Mid(sMyString, InStr(1, sMyString, "'UCI+") + 1)
                    ' The search for "+" starts at position 5, past the plus in "UCI+", so sUNB
                    ' keeps "UCI+" and the next field. For "UCI+ABC001003", row 6 gets "003" as
                    ' the total file count, row 8 gets "001" as this file's number, and row 12
                    ' gets "UCI+ABC" as the group identification.
                    sUNB = Left(sUNB, InStr(5, sUNB, "+") - 1)
                    aFromPrepareImport(6, i) = Right(sUNB, 3)
                    aFromPrepareImport(8, i) = Mid(sUNB, Len(sUNB) - 5, 3)
                    aFromPrepareImport(12, i) = Left(sUNB, Len(sUNB) - 6)

                    f.Close()

                Next

                f = Nothing
                fsPrepare = Nothing

                ' Find distinct identifications, and check if all files are present
                For i = 0 To UBound(aFromPrepareImport, 2)
                    bFound = False
                    sCompanyOrDepartment = aFromPrepareImport(12, i)
                    If Not Array_IsEmpty(aDistinctCompanysOrDepartments) Then
                        For j = 0 To UBound(aDistinctCompanysOrDepartments, 2)
                            If sCompanyOrDepartment = aDistinctCompanysOrDepartments(0, j) Then
                                bFound = True
                            End If
                        Next j
                    End If
                    ' Each group is checked once, when first seen. Its expected file count comes
                    ' from that first file.
                    If Not bFound Then
                        iNoOfFiles = CShort(Val(aFromPrepareImport(6, i)))
                        iFilesFound = 0
                        ' Looks for file numbers 1 up to the count and stops at the first missing
                        ' one. A group with total 3 and files 001 and 003 stops at 2 and is marked
                        ' ERROR. A count of 0 finds nothing yet matches, and is marked OK.
                        For j = 1 To iNoOfFiles
                            bFileFound = False
                            sFileNo = PadLeft(Str(j), 3, "0")
                            For k = 0 To UBound(aFromPrepareImport, 2)
                                If sCompanyOrDepartment = aFromPrepareImport(12, k) Then
                                    If sFileNo = aFromPrepareImport(8, k) Then
                                        bFileFound = True
                                        Exit For
                                    End If
                                End If
                            Next k
                            If bFileFound Then
                                iFilesFound = iFilesFound + 1
                            Else
                                Exit For
                            End If
                        Next j
                        If Not Array_IsEmpty(aDistinctCompanysOrDepartments) Then
                            ReDim Preserve aDistinctCompanysOrDepartments(1, UBound(aDistinctCompanysOrDepartments, 2) + 1)
                        Else
                            ReDim Preserve aDistinctCompanysOrDepartments(1, 0)
                        End If
                        aDistinctCompanysOrDepartments(0, UBound(aDistinctCompanysOrDepartments, 2)) = sCompanyOrDepartment
                        If iFilesFound = iNoOfFiles Then
                            aDistinctCompanysOrDepartments(1, UBound(aDistinctCompanysOrDepartments, 2)) = "OK"
                        Else
                            aDistinctCompanysOrDepartments(1, UBound(aDistinctCompanysOrDepartments, 2)) = "ERROR"
                        End If
                    End If
                Next i

                ' Pass on the files of complete groups only
                For i = 0 To UBound(aDistinctCompanysOrDepartments, 2)
                    sCompanyOrDepartment = aDistinctCompanysOrDepartments(0, i)
                    If aDistinctCompanysOrDepartments(1, i) = "OK" Then
                        For j = 0 To UBound(aFromPrepareImport, 2)
                            If sCompanyOrDepartment = aFromPrepareImport(12, j) Then
                                iNewArrayCounter = iNewArrayCounter + 1
                                ' Output rows have the input's first-dimension size. Groups appear
                                ' in first-seen order, and files within a group in input order.
                                ReDim Preserve aNewArray(iArrayUBound, iNewArrayCounter)
                                For k = 0 To iArrayUBound
                                    ' Rows 6 and 12 are cleared and row 8 is set to a fixed format
                                    ' tag. All other rows are copied unchanged.
                                    Select Case k
                                        Case 6
                                            aNewArray(6, iNewArrayCounter) = ""
                                        Case 8
                                            aNewArray(8, iNewArrayCounter) = "VISMA_FOKUS"
                                        Case 12
                                            aNewArray(12, iNewArrayCounter) = ""
                                        Case Else
                                            aNewArray(k, iNewArrayCounter) = aFromPrepareImport(k, j)
                                    End Select
                                Next k
                            End If
                        Next j
                    End If
                Next i

            Else
                ' use value from PrepareImport
                aNewArray = CType(VB6.CopyArray(aFromPrepareImport), String(,))
            End If

        Else
            aNewArray = CType(VB6.CopyArray(aFromPrepareImport), String(,))
        End If

        ' When no group is complete, a single blank record of 14 rows is returned instead of an
        ' empty array.
        If Array_IsEmpty(aNewArray) Then
            ' Just to make sure we get value on enum, which does not fetch from setup
            ReDim aNewArray(13, 0)
            aNewArray(11, 0) = "False"
        End If

CloseDown:
        ' Reached after normal processing, when f is already Nothing, so this close only runs as a
        ' guard.
        If Not f Is Nothing Then
            f.Close()
            f = Nothing
        End If
        If Not fsPrepare Is Nothing Then
            fsPrepare = Nothing
        End If
        Return CType(VB6.CopyArray(aNewArray), String(,))

ErrorHandler:
        ' A failure while reading leaves the current file open, so it is closed here before the
        ' error is raised again under this function's name.
        If Not f Is Nothing Then
            f.Close()
            f = Nothing
        End If

        If Not fsPrepare Is Nothing Then
            fsPrepare = Nothing
        End If
        Err.Raise(Err.Number, "PrepareImportVismaFokus", Err.Description)

    End Function


End Module
