' Keeps per-account daily totals in the DayTotals table and makes a backup copy of the database
' file. dbUpDayTotals either rebuilds DayTotals rows (delete, then insert) or updates one column
' of existing rows. It finds accounts through a join of Client and Account. It calls GetDBTotal to
' sum Payment amounts when a zero IB or UnMatched_BB amount is passed. Each function opens its own
' DAL connection to BBDB, closes it on success and on failure, and rethrows errors with the
' function name prefixed. Option Compare Text makes the plain string comparisons below
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports vbLog

Partial Module bb_utils

    ' New 18.02.05
    Public Function dbUpDayTotals(ByRef bNew As Boolean, ByRef sDate As String, ByRef dAmount As Double, ByRef sType As String, ByRef sAccount As String, Optional ByRef sCompanyID As String = "1") As Boolean
        ' Returns True only when every statement succeeds. Any failure, including an unknown
        ' sType, leaves through the Catch as a new exception, so callers never receive False. With
        ' bNew it recreates DayTotals rows for each matching account; otherwise it changes one
        ' column of rows that must already exist.
        Dim oClientDb As DAL = Nothing
        Dim oConverterDb As DAL = Nothing
        Dim sMySQL As String = ""
        Dim sDelete As String = ""
        Dim sInsert As String = ""
        Dim sUpdate As String = ""
        Dim sZeroColumns As String
        Dim sZeroValues As String
        Dim sZeroColumn As String
        Dim bInsertDone As Boolean = False
        Dim bCalcTotal As Boolean = True
        Dim lErrorNumber As Short = -1
        Dim iClient_ID As Short = -1

        Try
            ' A zero amount asks for the total to be computed from Payment through GetDBTotal, but
            ' only the IB and UNMATCHED_BB cases read this flag. The flag is fixed here, so even
            ' after GetDBTotal overwrites dAmount inside a loop, every later account is still
            ' recalculated instead of reusing the first total.
            If dAmount = 0 Then
                bCalcTotal = True
            Else
                bCalcTotal = False
            End If
            ' sDate must be eight characters starting with "20", e.g. "20180205". Values such as
            ' "180205" or "19991231" raise error 15017. Only the length and the prefix are
            ' checked.
            If Len(sDate) <> 8 Or Left(sDate, 2) <> "20" Then
                lErrorNumber = 15017
                Throw New Exception(LRS(15017))
            End If

            oClientDb = New DAL
            oClientDb.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oClientDb.ConnectToDB() Then
                Throw New Exception(oClientDb.ErrorMessage)
            End If

            Dim sAccountNo As String
            Dim sConvertedAccount As String
            If bNew = True Then

                ' With an empty sAccount the query has no account filter, so every account of the
                ' company gets a fresh DayTotals row in one call.
                sMySQL = "SELECT C.Client_ID, C.ClientNo, A.Account, A.ConvertedAccount FROM Client C, Account A " & _
                "WHERE C.Client_ID = A.Client_ID AND C.Company_ID = A.Company_ID AND "
                If sAccount = "" Then
                Else
                    sMySQL = sMySQL & "A.Account = '" & Replace(Trim$(sAccount), "'", "''") & "' AND " 'Double to single
                End If
                sMySQL = sMySQL & "A.Company_ID = " & sCompanyID
                oClientDb.SQL = sMySQL
                If oClientDb.Reader_Execute() Then
                    oConverterDb = New DAL
                    oConverterDb.TypeOfDB = DAL.DatabaseType.BBDB
                    If Not oConverterDb.ConnectToDB() Then
                        Throw New Exception(oConverterDb.ErrorMessage)
                    End If
                    Do While oClientDb.Reader_ReadRecord()

                        ' Every row needs a positive Client_ID and a non-blank ClientNo, or the
                        ' whole call aborts; rows already written for earlier accounts stay
                        ' written.
                        iClient_ID = CShort(oClientDb.Reader_GetString("Client_ID"))
                        If iClient_ID < 1 Then
                            Throw New Exception(LRSCommon(45003))
                        End If
                        If oClientDb.Reader_GetString("ClientNo") = "" Then
                            Throw New Exception(LRSCommon(45004))
                        End If
                        sConvertedAccount = ""
                        sConvertedAccount = oClientDb.Reader_GetString("ConvertedAccount")
                        ' A non-empty ConvertedAccount takes precedence over Account. The chosen
                        ' value becomes the AccountNo key used by the delete, by GetDBTotal and by
                        ' the insert.
                        If EmptyString(sConvertedAccount) Then
                            sAccountNo = oClientDb.Reader_GetString("Account")
                        Else
                            sAccountNo = sConvertedAccount
                        End If
                        If sAccountNo = "" Then
                            Throw New Exception(LRSCommon(45005))
                        End If

                        ' The delete filters on AccountNo only, not on Company_ID or ProdDate.
                        ' This removes every earlier row of the account, so after the insert the
                        ' account has exactly one row.
                        sDelete = "DELETE FROM DayTotals WHERE AccountNo = '" & Replace(sAccountNo, "'", "''") & "'"
                        oConverterDb.SQL = sDelete
                        If oConverterDb.ExecuteNonQuery Then
                            ' We don't care if no records are deleted
                        Else
                            Throw New Exception(LRSCommon(45002) & oConverterDb.ErrorMessage)
                        End If
                        sInsert = "INSERT INTO DayTotals(Company_ID, ProdDate, "
                        ' dAmount is ByRef, so a total computed by GetDBTotal also overwrites the
                        ' caller's variable. After the loop it holds the last account's total.
                        Select Case UCase(sType)
                            Case "IB"
                                If bCalcTotal = True Then
                                    dAmount = GetDBTotal(sCompanyID, sAccountNo)
                                End If
                                sInsert = sInsert & "IB"
                            Case "IMPORTED"
                                sInsert = sInsert & "Imported"
                            Case "OCR"
                                sInsert = sInsert & "Ocr"
                            Case "MATCHED_BB"
                                sInsert = sInsert & "Matched_BB"
                            Case "UNMATCHED_BB"
                                If bCalcTotal = True Then
                                    dAmount = GetDBTotal(sCompanyID, sAccountNo)
                                End If
                                sInsert = sInsert & "UnMatched_BB"
                            Case "MATCHED_GL"
                                sInsert = sInsert & "Matched_GL"
                            Case Else
                                lErrorNumber = 15016
                                ' In .NET Err.Raise throws, so an unknown type reaches the Catch
                                ' below like the other failures.
                                Err.Raise(15016, "dbUpDayTotals", LRS(15016))
                        End Select
                        sZeroColumns = ""
                        sZeroValues = ""
                        ' Example: sType "Ocr" gives sZeroColumns ", Imported, Matched_BB,
                        ' Matched_GL" and sZeroValues ", 0, 0, 0". For "IB" or "UNMATCHED_BB" none
                        ' of the four names match, so all four are zeroed.
                        For Each sZeroColumn In New String() {"Imported", "Matched_BB", "Ocr", "Matched_GL"}
                            If UCase(sZeroColumn) <> UCase(sType) Then
                                sZeroColumns = sZeroColumns & ", " & sZeroColumn
                                sZeroValues = sZeroValues & ", 0"
                            End If
                        Next sZeroColumn
                        ' The column chosen by sType takes dAmount. The others of Imported,
                        ' Matched_BB, Ocr and Matched_GL are set to 0 here.
                        sInsert = sInsert & ", AccountNo, Client_ID" & sZeroColumns & ") VALUES( " & sCompanyID & ", '" & Replace(sDate, "'", "''") & "', " & dAmount.ToString(System.Globalization.CultureInfo.InvariantCulture) & ", '" & Replace(sAccountNo, "'", "''") & "', " & iClient_ID.ToString & sZeroValues & ")"
                        ' With company "1", date "20180205", amount 12.5 and Client_ID 3, the Ocr
                        ' values become ( 1, '20180205', 12.5, 'acct', 3, 0, 0, 0). The amount is
                        ' formatted with the invariant culture, so a local decimal comma cannot
                        ' split it into two SQL values.
                        oConverterDb.SQL = sInsert
                        If oConverterDb.ExecuteNonQuery Then
                            ' An insert that reports no affected row counts as failure 20025.
                            If oConverterDb.RecordsAffected = 0 Then
                                lErrorNumber = 20025
                                Throw New Exception(LRSCommon(20025) & vbCrLf & oConverterDb.ErrorMessage)
                            End If
                        Else
                            Throw New Exception(LRSCommon(45002) & oConverterDb.ErrorMessage)
                        End If

                    Loop
                Else
                    ' This branch runs only when the account query fails. A query that matches no
                    ' accounts is not an error: the loop ends at once and True is returned.
                    Throw New Exception(LRSCommon(45002) & oClientDb.ErrorMessage)
                End If

            Else
                oConverterDb = New DAL
                oConverterDb.TypeOfDB = DAL.DatabaseType.BBDB
                If Not oConverterDb.ConnectToDB() Then
                    Throw New Exception(oConverterDb.ErrorMessage)
                End If

                sUpdate = "UPDATE DayTotals SET "
                ' IB and Imported replace the stored value. Ocr, Matched_BB and Matched_GL add
                ' dAmount to it, so repeated calls accumulate in those three columns.
                Select Case UCase(sType)
                    Case "IB"
                        sUpdate = sUpdate & "IB = "
                    Case "IMPORTED"
                        sUpdate = sUpdate & "Imported = "
                    Case "OCR"
                        sUpdate = sUpdate & "Ocr = Ocr + "
                    Case "MATCHED_BB"
                        sUpdate = sUpdate & "Matched_BB = Matched_BB + "
                    Case "UNMATCHED_BB"
                        'HERE WE MUST FIND WHAT IS UNMATCHED ON THIS DAY
                        sMySQL = "SELECT C.Client_ID, C.ClientNo, A.Account, A.ConvertedAccount FROM Client C, Account A " & _
                        "WHERE C.Client_ID = A.Client_ID AND C.Company_ID = A.Company_ID AND "
                        ' Here sAccount may equal either the raw or the converted number, unlike
                        ' the bNew query, which checks Account only. oClientDb was connected
                        ' before the branch, so it can run this query.
                        If sAccount = "" Then
                        Else
                            sMySQL = sMySQL & "(A.Account = '" & Replace(Trim$(sAccount), "'", "''") & "' OR A.ConvertedAccount = '" & Replace(Trim$(sAccount), "'", "''") & "') AND " 'Double to single
                        End If
                        sMySQL = sMySQL & "A.Company_ID = " & sCompanyID
                        oClientDb.SQL = sMySQL
                        If oClientDb.Reader_Execute() Then
                            Do While oClientDb.Reader_ReadRecord()
                                iClient_ID = CShort(oClientDb.Reader_GetString("Client_ID"))
                                If iClient_ID < 1 Then
                                    Throw New Exception(LRSCommon(45003))
                                End If
                                If oClientDb.Reader_GetString("ClientNo") = "" Then
                                    Throw New Exception(LRSCommon(45004))
                                End If
                                sConvertedAccount = ""
                                sConvertedAccount = oClientDb.Reader_GetString("ConvertedAccount")
                                If EmptyString(sConvertedAccount) Then
                                    sAccountNo = oClientDb.Reader_GetString("Account")
                                Else
                                    sAccountNo = sConvertedAccount
                                End If
                                If sAccountNo = "" Then
                                    Throw New Exception(LRSCommon(45005))
                                End If

                                ' Each account gets its own UPDATE. When the caller passed zero,
                                ' the amount is recomputed for that account.
                                sUpdate = "UPDATE DayTotals SET "
                                If bCalcTotal = True Then
                                    dAmount = GetDBTotal(sCompanyID, sAccountNo)
                                End If
                                sUpdate = sUpdate & "UnMatched_BB = "
                                sUpdate = sUpdate & dAmount.ToString(System.Globalization.CultureInfo.InvariantCulture)

                                sUpdate = sUpdate & " WHERE Company_ID = " & sCompanyID & " AND "
                                sUpdate = sUpdate & "AccountNo = '" & Replace(Trim$(sAccountNo), "'", "''") & "'"

                                oConverterDb.SQL = sUpdate
                                If oConverterDb.ExecuteNonQuery Then
                                    ' A missing DayTotals row for any matched account aborts with
                                    ' 20025. The UnMatched_BB values already set for earlier
                                    ' accounts are kept.
                                    If oConverterDb.RecordsAffected = 0 Then
                                        lErrorNumber = 20025
                                        Throw New Exception(LRSCommon(20025) & vbCrLf & oConverterDb.ErrorMessage)
                                    End If
                                Else
                                    Throw New Exception(LRSCommon(45002) & vbCrLf & oConverterDb.ErrorMessage)
                                End If

                            Loop
                        Else
                            Throw New Exception(LRSCommon(45002) & vbCrLf & oClientDb.ErrorMessage)
                        End If


                        ' This flag skips the generic UPDATE built below. For this case it would
                        ' hold only the SET prefix followed by the amount, without a column name.
                        bInsertDone = True
                    Case "MATCHED_GL"
                        sUpdate = sUpdate & "Matched_GL = Matched_GL + "
                    Case Else
                        lErrorNumber = 15016
                        Throw New Exception(LRS(15016))
                End Select
                ' The generic update keys on the trimmed sAccount exactly as passed, not on a
                ' converted number, and on Company_ID. It changes only rows stored under that
                ' AccountNo.
                sUpdate = sUpdate & dAmount.ToString(System.Globalization.CultureInfo.InvariantCulture)
                sUpdate = sUpdate & " WHERE Company_ID = " & sCompanyID & " AND "
                sUpdate = sUpdate & "AccountNo = '" & Replace(Trim$(sAccount), "'", "''") & "'"

                If Not bInsertDone Then
                    oConverterDb.SQL = sUpdate
                    If oConverterDb.ExecuteNonQuery Then
                        ' No matching row means the day was never initialised by a bNew call, and
                        ' the call fails with 20025.
                        If oConverterDb.RecordsAffected = 0 Then
                            lErrorNumber = 20025
                            Throw New Exception(LRSCommon(20025) & vbCrLf & oConverterDb.ErrorMessage)
                        End If
                    Else
                        Throw New Exception(LRSCommon(45002) & vbCrLf & oConverterDb.ErrorMessage)
                    End If
                End If

            End If

        Catch ex As Exception

            ' Both connections are closed before rethrowing. The new exception keeps only the
            ' original message text, with the function name prefixed.
            If Not oClientDb Is Nothing Then
                oClientDb.Close()
                oClientDb = Nothing
            End If
            If Not oConverterDb Is Nothing Then
                oConverterDb.Close()
                oClientDb = Nothing
            End If
            Throw New Exception("Function: dbUpDayTotals" & vbCrLf & ex.Message)

        End Try

        ' On success both connections are closed here, after the Try block.
        If Not oClientDb Is Nothing Then
            oClientDb.Close()
            oClientDb = Nothing
        End If
        If Not oConverterDb Is Nothing Then
            oConverterDb.Close()
            oConverterDb = Nothing
        End If

        dbUpDayTotals = True

    End Function
    ''' <summary>
    ''' Sums MON_InvoiceAmount over the Payment rows whose Company_ID and I_Account match, on a
    ''' separate connection. The result is returned as a Double.
    ''' </summary>
    Private Function GetDBTotal(ByRef sCompanyID As String, ByRef sAccountNo As String) As Double
        Dim oClientDb As DAL = Nothing
        Dim sMySQL As String = ""
        Dim lCounter As Integer = 0
        Dim nTotAmount As Double = 0

        Try

            oClientDb = New DAL
            oClientDb.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oClientDb.ConnectToDB() Then
                Throw New Exception(oClientDb.ErrorMessage)
            End If

            ' Quotes in the account number are doubled. sCompanyID is inserted unquoted, so it is
            ' compared as a numeric literal.
            sMySQL = "SELECT SUM(MON_InvoiceAmount) as TotalAmount FROM Payment WHERE Company_ID = " & sCompanyID & " AND I_Account = '" & Replace(sAccountNo, "'", "''") & "'"

            oClientDb.SQL = sMySQL
            If oClientDb.Reader_Execute() Then
                Do While oClientDb.Reader_ReadRecord()
                    lCounter = lCounter + 1
                    nTotAmount = CDbl(oClientDb.Reader_GetString("TotalAmount"))
                Loop
                ' A SUM without GROUP BY yields one row. Any other row count is treated as an
                ' error, and the function throws instead of returning zero.
                If lCounter <> 1 Then
                    nTotAmount = 0
                    Throw New Exception("Feil under uthenting av åpningsbalanse")
                End If
            Else
                Throw New Exception(LRSCommon(45002) & oClientDb.ErrorMessage)
            End If

        Catch ex As Exception

            If Not oClientDb Is Nothing Then
                oClientDb.Close()
                oClientDb = Nothing
            End If
            ' Like dbUpDayTotals, it closes its connection and rethrows with the function name
            ' prefixed. Inside dbUpDayTotals the message therefore carries both function names.
            Throw New Exception("Function: GetDBTotal" & vbCrLf & ex.Message)

        End Try

        If Not oClientDb Is Nothing Then
            oClientDb.Close()
            oClientDb = Nothing
        End If

        GetDBTotal = nTotAmount

    End Function
    ''' <summary>
    ''' Copies the database file located by BB_DatabasePath to sBackUpPath using BabelFileHandling.
    ''' It returns whatever CreateBackup reports. The other properties are fixed: no file setup, no
    ''' client, no filename counter, InOut "I" and BankAccounting "P".
    ''' </summary>
    Public Function BackupDatabase(ByRef sBackUpPath As String) As Boolean
        Dim oBabelFileHandling As valdeNia.BabelFileHandling = New valdeNia.BabelFileHandling()

        oBabelFileHandling.BackupPath = sBackUpPath
        ' The source is read on every call, so the copy follows wherever BB_DatabasePath currently
        ' points.
        oBabelFileHandling.SourceFile = BB_DatabasePath(False, True, True)
        oBabelFileHandling.DeleteOriginalFile = False 'property not in use yet
        oBabelFileHandling.FilesetupID = 0
        oBabelFileHandling.InOut = "I"
        oBabelFileHandling.FilenameNo = 0
        oBabelFileHandling.Client = ""
        oBabelFileHandling.TheFilenameHasACounter = False
        oBabelFileHandling.BankAccounting = "P"

        BackupDatabase = oBabelFileHandling.CreateBackup()

        oBabelFileHandling = Nothing

    End Function

End Module
