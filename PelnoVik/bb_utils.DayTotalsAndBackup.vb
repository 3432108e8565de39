' Keeps per-account daily totals in the DayTotals table and copies the database file to a backup
' folder. dbUpDayTotals either rebuilds rows (bNew) by deleting and inserting one row per matching
' account, or updates existing rows by setting or adding to the column named by sType. When the
' amount is zero for IB or UNMATCHED_BB, it asks GetDBTotal for the sum of Payment amounts on the
' account. Each routine opens its own DAL connections and closes them on success and on failure,
' and rethrows errors with the function name prefixed.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module bb_utils

    Private _CertificateName As Security.Cryptography.X509Certificates.X509Certificate2

    ''' <summary>
    ''' Returns True on success and throws on every failure, so it never returns False. All
    ''' parameters are ByRef, so when GetDBTotal supplies the amount, the caller's dAmount holds the
    ''' last fetched total afterwards. sCompanyID is placed unquoted into the SQL, so it is expected
    ''' to be numeric text such as "1".
    ''' </summary>
    Public Function dbUpDayTotals(ByRef bNew As Boolean, ByRef sDate As String, ByRef dAmount As Double, ByRef sType As String, ByRef sAccount As String, Optional ByRef sCompanyID As String = "1") As Boolean

        Dim oDb As valdeNia.DAL = Nothing
        Dim oDbb As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim sSQLUpd As String = ""
        Dim sSQLBB As String = ""
        Dim sZeroColumns As String
        Dim sZeroValues As String
        Dim sZeroColumn As String
        Dim bAccountFound As Boolean = False
        Dim bGetBB As Boolean = True 'Var GetDBTotal

        Dim iCounter As Short = -1
        Dim iClient_ID As Short = -1
        Dim sAccount_To_Read As String
        Dim sConvertedAccount As String
        Dim bNoAverageBB As Boolean = False

        Try

            ' A zero amount means the caller has no value, so IB and UNMATCHED_BB fall back to the
            ' Payment sum. Other types then write 0 or add 0.
            If dAmount = 0 Then
                bGetBB = True
            Else
                bGetBB = False
            End If

            ' Accepts only eight characters starting with "20". For example, "20110701" passes,
            ' while "110701" and "19991231" are rejected. The characters after the prefix are not
            ' checked.
            If Not Len(sDate) = 8 Or Left$(sDate, 2) <> "20" Then
                'Feil dato, skriv en feilmelding
                iCounter = 15017
                Throw New Exception(LRS(15017))
            End If

            'Find account
            oDb = New valdeNia.DAL
            ' oDb runs the account SELECT in both branches. oDbb, a separate connection, runs the
            ' DELETE, INSERT and UPDATE statements while oDb's reader is still being read.
            oDb.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If oDb.ConnectToDB() = False Then
                Throw New Exception(oDb.ErrorMessage)
            End If

            ' Rebuild path: each account of the company, or only sAccount, gets its DayTotals rows
            ' replaced by one fresh row.
            If bNew Then
                'First find all IB accounts, delete only those DayTotals before inserting IB
                sSQL = "SELECT C.Client_ID, C.ClientNo, A.Account, A.ConvertedAccount FROM Client C, Account A WHERE C.Client_ID = A.Client_ID AND C.Company_ID = A.Company_ID AND "
                If sAccount = "" Then
                    'Do nothing, get all accounts
                Else
                    'Tkle med alle innbetalinger til denne kontoen
                    sSQL = sSQL & "A.Account = '" & Replace(Trim$(sAccount), "'", "''") & "' AND "
                End If
                ' With an empty sAccount no account filter is added, so every account of the
                ' company is processed.
                sSQL = sSQL & "A.Company_ID = " & sCompanyID

                oDb.SQL = sSQL
                ' A failed query throws instead of being treated as having no accounts.
                If oDb.Reader_Execute Then
                    oDbb = New valdeNia.DAL
                    oDbb.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
                    If oDbb.ConnectToDB() = False Then
                        Throw New Exception(oDbb.ErrorMessage)
                    End If

                    Do While oDb.Reader_ReadRecord = True

                        ' CShort fails for a Client_ID above 32767, and that failure ends in the
                        ' Catch below like the other errors.
                        iClient_ID = CShort(oDb.Reader_GetString("Client_ID"))
                        If iClient_ID < 1 Then
                            Throw New Exception(LRSCommon(45003)) 'Should never be here
                        End If

                        If oDb.Reader_GetString("ClientNo") = "" Then
                            Throw New Exception(LRSCommon(45004))
                        End If

                        sConvertedAccount = ""
                        sConvertedAccount = oDb.Reader_GetString("ConvertedAccount")

                        ' ConvertedAccount, when present, takes precedence over Account as the key
                        ' stored in DayTotals.AccountNo.
                        If EmptyString(sConvertedAccount) Then
                            sAccount_To_Read = oDb.Reader_GetString("Account")
                        Else
                            sAccount_To_Read = sConvertedAccount
                        End If

                        If sAccount_To_Read = "" Then
                            Throw New Exception(LRSCommon(45005))
                        End If

                        'First delete the current DayTotals record for this account if we have some already
                        sSQLUpd = "DELETE FROM DayTotals WHERE AccountNo = '" & Replace(sAccount_To_Read, "'", "''") & "'"

                        ' The DELETE matches on AccountNo only, so rows for every date and company
                        ' with that account number are removed before the single new row is
                        ' inserted.
                        oDbb.SQL = sSQLUpd
                        If oDbb.ExecuteNonQuery Then
                            'OK - Do nothing
                        Else
                            Throw New Exception(LRSCommon(45002) & oDbb.ErrorMessage)
                        End If

                        sSQLUpd = "INSERT INTO DayTotals(Company_ID, ProdDate, "
                        ' Only the first value column depends on sType. The others of Imported,
                        ' Matched_BB, Ocr and Matched_GL that follow are inserted as 0.
                        Select Case UCase(sType)

                            ' IB and UNMATCHED_BB fetch the Payment sum per account when bGetBB is
                            ' set, so each account gets its own total. The other types insert the
                            ' caller's dAmount for every account.
                            Case "IB"
                                If bGetBB Then
                                    'Get BB total from Payment if we don't have the value from client
                                    dAmount = GetDBTotal(sCompanyID, sAccount_To_Read)
                                End If
                                sSQLUpd = sSQLUpd & "IB"

                            Case "IMPORTED"
                                sSQLUpd = sSQLUpd & "Imported"

                            Case "OCR"
                                sSQLUpd = sSQLUpd & "Ocr"

                            Case "MATCHED_BB"
                                sSQLUpd = sSQLUpd & "Matched_BB"

                            Case "UNMATCHED_BB"
                                If bGetBB Then
                                    'Get BB total from Payment if we don't have the value from client
                                    dAmount = GetDBTotal(sCompanyID, sAccount_To_Read)
                                End If
                                sSQLUpd = sSQLUpd & "UnMatched_BB"

                            Case "MATCHED_GL"
                                sSQLUpd = sSQLUpd & "Matched_GL"

                            Case Else
                                iCounter = 15016
                                ' Err.Raise throws as well, so an unknown sType ends in the same
                                ' Catch as the other errors.
                                Err.Raise(15016, "dbUpDayTotals", LRS(15016))

                        End Select
                        sZeroColumns = ""
                        sZeroValues = ""
                        ' Adds each of the four columns that is not the chosen one, so the first
                        ' column is never listed twice. For example, sType "OCR" yields ",
                        ' Imported, Matched_BB, Matched_GL" and ", 0, 0, 0", while "IB" or
                        ' "UNMATCHED_BB" get all four columns zeroed.
                        For Each sZeroColumn In New String() {"Imported", "Matched_BB", "Ocr", "Matched_GL"}
                            If UCase(sZeroColumn) <> UCase(sType) Then
                                sZeroColumns = sZeroColumns & ", " & sZeroColumn
                                sZeroValues = sZeroValues & ", 0"
                            End If
                        Next sZeroColumn

                        sSQLUpd = sSQLUpd & ", AccountNo, Client_ID" & sZeroColumns
                        ' Values follow the column order Company_ID, ProdDate, amount, AccountNo,
                        ' Client_ID, then the zeros. InvariantCulture keeps a dot as the decimal
                        ' separator, so 1234.5 is written as "1234.5" rather than "1234,5".
                        sSQLUpd = sSQLUpd & ") VALUES( " & sCompanyID & ", '" & Replace(sDate, "'", "''") & "', " & dAmount.ToString(System.Globalization.CultureInfo.InvariantCulture) & ", '" & Replace(sAccount_To_Read, "'", "''") & "', " & iClient_ID.ToString & sZeroValues & ")"

                        oDbb.SQL = sSQLUpd
                        If oDbb.ExecuteNonQuery Then
                            'OK - Do nothing
                            If oDbb.RecordsAffected = 0 Then
                                ' An insert that reports no affected rows is treated as a failure.
                                iCounter = 20025
                                Throw New Exception(LRSCommon(20025) & vbCrLf & oDbb.ErrorMessage)
                            End If
                        Else
                            Throw New Exception(LRSCommon(45002) & oDbb.ErrorMessage)
                        End If

                    Loop


                Else
                    Throw New Exception(LRSCommon(45002) & oDb.ErrorMessage)
                End If
            Else
                'Update values
                oDbb = New valdeNia.DAL
                ' Update path: existing rows are changed in place. A missing row makes the update
                ' affect 0 rows, which throws, so a call with bNew set must have created the row
                ' first.
                oDbb.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
                If oDbb.ConnectToDB() = False Then
                    Throw New Exception(oDbb.ErrorMessage)
                End If

                'Must spesify fields for UPDATE statement
                sSQLUpd = "UPDATE DayTotals SET "
                ' IB and Imported overwrite the stored value, while OCR, MATCHED_BB and MATCHED_GL
                ' add dAmount to it. Neither this nor the WHERE below filters on ProdDate, so
                ' sDate is only validated in this branch.
                Select Case UCase(sType)

                    Case "IB"
                        sSQLUpd = sSQLUpd & "IB = "

                    Case "IMPORTED"
                        sSQLUpd = sSQLUpd & "Imported = "

                    Case "OCR"
                        sSQLUpd = sSQLUpd & "Ocr = Ocr + "

                    Case "MATCHED_BB"
                        sSQLUpd = sSQLUpd & "Matched_BB = Matched_BB + "

                    Case "UNMATCHED_BB"
                        'Fetch amount from DB instead
                        'Get all possible accounts from this company and this specific account
                        sSQL = "SELECT C.Client_ID, C.ClientNo, A.Account, A.ConvertedAccount FROM Client C, Account A WHERE C.Client_ID = A.Client_ID AND C.Company_ID = A.Company_ID AND "
                        ' Here sAccount may match either the raw or the converted account number,
                        ' and each matching account is updated with its own statement.
                        If sAccount = "" Then
                            'Do nothing, get all accounts
                        Else
                            'Tkle med alle innbetalinger til denne kontoen
                            'Added 01.07.2011, takles med to kontonumre fra konvertering
                            sSQL = sSQL & "(A.Account = '" & Replace(Trim$(sAccount), "'", "''") & "' OR A.ConvertedAccount = '" & Replace(Trim$(sAccount), "'", "''") & "') AND "
                        End If
                        sSQL = sSQL & "A.Company_ID = " & sCompanyID

                        ' Reuses the oDb connection opened at the top of the function.
                        oDb.SQL = sSQL
                        If oDb.Reader_Execute Then
                            'Lets find a account to use
                            Do While oDb.Reader_ReadRecord = True

                                iClient_ID = CShort(oDb.Reader_GetString("Client_ID"))
                                If iClient_ID < 1 Then
                                    Throw New Exception(LRSCommon(45003)) 'Should never be here
                                End If

                                If oDb.Reader_GetString("ClientNo") = "" Then
                                    Throw New Exception(LRSCommon(45004))
                                End If

                                sConvertedAccount = ""
                                sConvertedAccount = oDb.Reader_GetString("ConvertedAccount")

                                If EmptyString(sConvertedAccount) Then
                                    sAccount_To_Read = oDb.Reader_GetString("Account")
                                Else
                                    sAccount_To_Read = sConvertedAccount
                                End If

                                If sAccount_To_Read = "" Then
                                    Throw New Exception(LRSCommon(45005))
                                End If

                                'Must spesify fields for UPDATE statement
                                sSQLBB = "UPDATE DayTotals SET "

                                'Get BB total from Payment instead
                                If bGetBB Then
                                    ' Recomputed for each account, because bGetBB stays set even
                                    ' after the first fetch has overwritten dAmount.
                                    dAmount = GetDBTotal(sCompanyID, sAccount_To_Read)
                                End If

                                'Update with Unmatched_BB
                                sSQLBB = sSQLBB & "UnMatched_BB = "
                                ' UnMatched_BB is overwritten, not added to, unlike the OCR and
                                ' MATCHED_* updates.
                                sSQLBB = sSQLBB & dAmount.ToString(System.Globalization.CultureInfo.InvariantCulture)

                                sSQLBB = sSQLBB & " WHERE Company_ID = " & sCompanyID & " AND "
                                ' Keys the row on the converted account when there is one,
                                ' matching the AccountNo the insert path stored.
                                sSQLBB = sSQLBB & "AccountNo = '" & Replace(Trim$(sAccount_To_Read), "'", "''") & "'"

                                oDbb.SQL = sSQLBB
                                If oDbb.ExecuteNonQuery Then
                                    'OK - Do nothing
                                    If oDbb.RecordsAffected = 0 Then
                                        iCounter = 20025
                                        Throw New Exception(LRSCommon(20025) & vbCrLf & oDbb.ErrorMessage)
                                    End If
                                Else
                                    Throw New Exception(LRSCommon(45002) & vbCrLf & oDbb.ErrorMessage)
                                End If

                            Loop
                            ' Set after the loop even when the reader returned no rows, which
                            ' stops the generic update below from running.
                            bAccountFound = True
                        Else
                            Throw New Exception(LRSCommon(45002) & vbCrLf & oDb.ErrorMessage)
                        End If

                    Case "MATCHED_GL"
                        sSQLUpd = sSQLUpd & "Matched_GL = Matched_GL + "

                    Case Else
                        iCounter = 15016
                        Throw New Exception(LRS(15016))

                End Select

                'Always add Total (except for UNMATCHED_BB)
                sSQLUpd = sSQLUpd & dAmount.ToString(System.Globalization.CultureInfo.InvariantCulture)

                ' For UNMATCHED_BB this statement has no column name before the amount, but it is
                ' never run because bAccountFound is True.
                sSQLUpd = sSQLUpd & " WHERE Company_ID = " & sCompanyID & " AND "
                ' Unlike the insert path, the account here is sAccount as given, trimmed, not the
                ' ConvertedAccount.
                sSQLUpd = sSQLUpd & "AccountNo = '" & Replace(Trim$(sAccount), "'", "''") & "'"

                If bAccountFound = False Then
                    'Moved here 20.05.2007 because of UnMatched_BB
                    oDbb.SQL = sSQLUpd
                    If oDbb.ExecuteNonQuery Then
                        'OK - Do nothing
                        If oDbb.RecordsAffected = 0 Then
                            iCounter = 20025
                            Throw New Exception(LRSCommon(20025) & vbCrLf & oDbb.ErrorMessage)
                        End If
                    Else
                        Throw New Exception(LRSCommon(45002) & vbCrLf & oDbb.ErrorMessage)
                    End If
                End If

            End If

        Catch ex As Exception

            ' Both connections are closed here because the rethrow skips the closing code after
            ' the Try. The new exception puts the function name before the inner message, so
            ' nested failures read as a chain, for example GetDBTotal's text under dbUpDayTotals.
            If Not oDb Is Nothing Then
                oDb.Close()
                oDb = Nothing
            End If

            If Not oDbb Is Nothing Then
                oDbb.Close()
                oDbb = Nothing
            End If

            Throw New Exception("Function: dbUpDayTotals" & vbCrLf & ex.Message)

        End Try

        'Close the DB-object
        If Not oDb Is Nothing Then
            oDb.Close()
            oDb = Nothing
        End If

        If Not oDbb Is Nothing Then
            oDbb.Close()
            oDbb = Nothing
        End If

        ' Reached only when no exception was thrown.
        dbUpDayTotals = True

    End Function

    ''' <summary>
    ''' Returns the SUM of MON_InvoiceAmount over Payment rows for the given company and I_Account,
    ''' using its own connection that is closed on both exits.
    ''' </summary>
    Private Function GetDBTotal(ByRef sCompanyID As String, ByRef sAccountNo As String) As Double
        Dim oDb As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim iNoOfRecords As Integer = 0
        Dim dTotalAmount As Double = 0

        Try

            oDb = New valdeNia.DAL
            oDb.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If oDb.ConnectToDB() = False Then
                Throw New Exception(oDb.ErrorMessage)
            End If

            'Sum of all payments to this account
            sSQL = "SELECT SUM(MON_InvoiceAmount) as TotalAmount FROM Payment" & " " & _
            "WHERE Company_ID = " & sCompanyID & _
            " AND I_Account = '" & Replace(sAccountNo, "'", "''") & "'"

            oDb.SQL = sSQL
            If oDb.Reader_Execute Then
                Do While oDb.Reader_ReadRecord = True
                    iNoOfRecords = iNoOfRecords + 1
                    dTotalAmount = CDbl(oDb.Reader_GetString("TotalAmount"))
                Loop
                ' An aggregate without GROUP BY yields exactly one row, so any other count is
                ' reported as an error instead of returning a value.
                If iNoOfRecords <> 1 Then
                    dTotalAmount = 0
                    Throw New Exception("Feil under uthenting av åpningsbalanse")
                End If
            Else
                Throw New Exception(LRSCommon(45002) & oDb.ErrorMessage)
            End If

        Catch ex As Exception

            If Not oDb Is Nothing Then
                oDb.Close()
                oDb = Nothing
            End If

            ' Prefixes the function name so callers such as dbUpDayTotals can show where the
            ' failure arose.
            Throw New Exception("Function: GetDBTotal" & vbCrLf & ex.Message)

        End Try

        'Close the DB-object
        If Not oDb Is Nothing Then
            oDb.Close()
            oDb = Nothing
        End If

        'Return values
        GetDBTotal = dTotalAmount

    End Function

    ''' <summary>
    ''' Copies the database file located by BB_DatabasePath into sBackUpPath through
    ''' BabelFileHandling, keeps the original file, and returns CreateBackup's result. The other
    ''' properties are fixed values that do not depend on the arguments.
    ''' </summary>
    Public Function BackupDatabase(ByRef sBackUpPath As String) As Boolean
        Dim oBackup As valdeNia.BabelFileHandling
        Dim bReturnvalue As Boolean
        oBackup = New valdeNia.BabelFileHandling
        oBackup.BackupPath = sBackUpPath
        oBackup.SourceFile = BB_DatabasePath(False, True, True)
        oBackup.DeleteOriginalFile = False
        oBackup.FilesetupID = 0
        oBackup.InOut = "I"
        oBackup.FilenameNo = 0
        oBackup.Client = ""
        oBackup.TheFilenameHasACounter = False
        oBackup.BankAccounting = "P"
        bReturnvalue = oBackup.CreateBackup
        oBackup = Nothing
        Return bReturnvalue
    End Function

End Module
