' Reads account attributes, the manual matching setup, backup settings and ERP database profiles
' with their stored queries from the application's own database. Every function creates its own
' valdeNia.DAL object of type BBDB, runs one or more SELECT statements built as strings, and
' copies the values it reads into its return value or its ByRef parameters. The DAL object is
' closed in the Catch block before rethrowing, or after End Try on the normal path. No state is
' shared between calls, so the functions can be called in any order. Each failure is rethrown as a
' new exception whose message starts with the function name, so a failure in a nested call carries
' a chain of names.
Option Strict Off
Option Explicit On

Partial Module bb_utils

    ''' <summary>
    ''' Returns the SWIFTAddr of the company 1 account whose Account or ConvertedAccount equals
    ''' sAccountNo. An unknown account number gives an empty string rather than an error; only a
    ''' connection or execution failure throws.
    ''' </summary>
    Public Function dbSelectAccountSWIFT(ByRef sAccountNo As String) As String
        Dim oDB As valdeNia.DAL
        Dim sSQL As String
        ' Starts empty, so both the no-row branch and a record with no value give back "".
        Dim sSWIFTAddr As String = ""

        Dim sCompany_ID As String = ""

        Try

            ' The company is fixed to 1 and is concatenated without quotes, so it must stay
            ' numeric text.
            sCompany_ID = "1"
            oDB = New valdeNia.DAL
            oDB.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            ' ConnectToDB reports failure by returning False rather than throwing, so its
            ' ErrorMessage is raised here to reach the Catch that closes the object.
            If Not oDB.ConnectToDB() Then
                Throw New System.Exception(oDB.ErrorMessage)
            End If

            ' Each single quote in the account number is doubled before it is placed between
            ' quotes, so input 12'34 becomes '12''34' and stays one literal. The same value is
            ' tested against both columns, so an account stored under its converted number is
            ' found too.
            sSQL = "SELECT * FROM Account WHERE Company_ID = " & sCompany_ID & " AND (Account = '" & Replace(sAccountNo, "'", "''") & "' OR ConvertedAccount = '" & Replace(sAccountNo, "'", "''") & "')"

            oDB.SQL = sSQL
            ' Reader_Execute returns False only when the statement fails; a statement that runs
            ' but finds nothing is handled by the Reader_HasRows branch instead.
            If oDB.Reader_Execute(-1) Then
                If oDB.Reader_HasRows Then
                    ' The loop leaves after the first record, so only one row is used. The query
                    ' has no ORDER BY, so the database decides which matching row comes first.
                    Do While oDB.Reader_ReadRecord
                        sSWIFTAddr = oDB.Reader_GetString("SWIFTAddr", True)
                        Exit Do
                    Loop

                Else
                    sSWIFTAddr = ""
                End If
            Else
                ' The message from vb_Utils.LRSCommon(45002) is followed directly by the DAL error
                ' text, and the Catch below adds the function name in front.
                Throw New System.Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oDB.ErrorMessage)
            End If

        Catch ex As Exception
            ' The cleanup after End Try does not run when an exception propagates, so the object
            ' is closed here first. oDB can still be Nothing if the failure happened before it was
            ' assigned.
            If Not oDB Is Nothing Then
                oDB.Close()
                oDB = Nothing
            End If

            Throw New System.Exception("Function: dbSelectAccountSWIFT" & vbCrLf & ex.Message)
        End Try

        ' Normal-path cleanup; each call opens and closes its own connection.
        If Not oDB Is Nothing Then
            oDB.Close()
            oDB = Nothing
        End If

        dbSelectAccountSWIFT = sSWIFTAddr

    End Function
    ''' <summary>
    ''' Same lookup as dbSelectAccountSWIFT, matching Account or ConvertedAccount in company 1, but
    ''' returns CurrencyCode. It returns an empty string when no account matches.
    ''' </summary>
    Public Function dbSelectAccountCurrency(ByRef sAccountNo As String) As String
        Dim oDB As valdeNia.DAL
        Dim sSQL As String
        Dim sCurrency As String = ""

        Dim sCompany_ID As String = ""

        Try

            sCompany_ID = "1"
            oDB = New valdeNia.DAL
            oDB.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oDB.ConnectToDB() Then
                Throw New System.Exception(oDB.ErrorMessage)
            End If

            ' Early versions of BB may not include Currency in account
            sSQL = "SELECT * FROM Account WHERE Company_ID = " & sCompany_ID & " AND (Account = '" & Replace(sAccountNo, "'", "''") & "' OR ConvertedAccount = '" & Replace(sAccountNo, "'", "''") & "')"

            oDB.SQL = sSQL
            ' Only the first row read is used, as in the SWIFT lookup.
            If oDB.Reader_Execute(-1) Then
                If oDB.Reader_HasRows Then
                    Do While oDB.Reader_ReadRecord
                        sCurrency = oDB.Reader_GetString("CurrencyCode", True)
                        Exit Do
                    Loop

                Else
                    sCurrency = ""
                End If
            Else
                Throw New System.Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oDB.ErrorMessage)
            End If

        Catch ex As Exception
            If Not oDB Is Nothing Then
                oDB.Close()
                oDB = Nothing
            End If

            Throw New System.Exception("Function: dbSelectAccountCurrency" & vbCrLf & ex.Message)
        End Try

        If Not oDB Is Nothing Then
            oDB.Close()
            oDB = Nothing
        End If

        dbSelectAccountCurrency = sCurrency

    End Function
    ''' <summary>
    ''' Returns the AvtaleGiroID of a company 1 account. Unlike the SWIFT and currency lookups, it
    ''' compares only the Account column, so a number stored only as ConvertedAccount gives an empty
    ''' string.
    ''' </summary>
    Public Function dbSelectAvtaleGiroID(ByRef sAccountNo As String) As String
        Dim oDB As valdeNia.DAL
        Dim sSQL As String
        Dim sAvtaleGiroID As String = ""

        Dim sCompany_ID As String = ""

        Try

            sCompany_ID = "1"
            oDB = New valdeNia.DAL
            oDB.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oDB.ConnectToDB() Then
                Throw New System.Exception(oDB.ErrorMessage)
            End If

            ' 13.03.2012
            ' Legg til sjekk p AvtaleGiro11 / 19
            sSQL = "SELECT AvtaleGiroID FROM Account WHERE Company_ID = " & sCompany_ID & " AND Account = '" & Replace(sAccountNo, "'", "''") & "'"

            ' The SELECT names only AvtaleGiroID, so this is the single column read below.
            oDB.SQL = sSQL
            If oDB.Reader_Execute(-1) Then
                If oDB.Reader_HasRows Then
                    Do While oDB.Reader_ReadRecord
                        sAvtaleGiroID = oDB.Reader_GetString("AvtaleGiroID", True)
                        Exit Do
                    Loop

                Else
                    sAvtaleGiroID = ""
                End If
            Else
                Throw New System.Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oDB.ErrorMessage)
            End If

        Catch ex As Exception
            If Not oDB Is Nothing Then
                oDB.Close()
                oDB = Nothing
            End If

            Throw New System.Exception("Function: dbSelectAvtaleGiroID" & vbCrLf & ex.Message)
        End Try

        If Not oDB Is Nothing Then
            oDB.Close()
            oDB = Nothing
        End If

        dbSelectAvtaleGiroID = sAvtaleGiroID

    End Function

    ''' <summary>
    ''' Finds the Konto value mapped for a title, currency, region and client number in the account
    ''' mapping table of company 1. It returns an empty string when no row matches.
    ''' </summary>
    Public Function db_SOLVETRO_KontoTilVisma(ByVal sTittel As String, ByVal sValuta As String, ByVal sRegion As String, ByVal sClientNo As String) As String
        Dim oDB As valdeNia.DAL
        Dim sSQL As String
        Dim sNewKonto As String = ""
        Dim sCompany_ID As String = ""

        Try

            sCompany_ID = "1"
            oDB = New valdeNia.DAL
            oDB.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oDB.ConnectToDB() Then
                Throw New System.Exception(oDB.ErrorMessage)
            End If

            ' For this one hardcoded client number, only Tittel and ClientNo filter the rows, and
            ' sValuta and sRegion are ignored. Every other client must match Tittel, Region and
            ' ClientNo exactly, and also either the given currency or a row whose Valuta is the
            ' text All.
            If sClientNo = "F14015" Then
                ' It is not nice to hardcode a client by its number.
                ' Is supposed to be used until the client goes live on new accounts / currency codes
                sSQL = "SELECT * FROM SOLVETRO_KontiTilVisma WHERE Company_ID = " & sCompany_ID & " AND Tittel = '" & Replace(sTittel, "'", "''") & "'"
                sSQL = sSQL & " AND ClientNo = '" & Replace(sClientNo, "'", "''") & "'"

            Else
                sSQL = "SELECT * FROM SOLVETRO_KontiTilVisma WHERE Company_ID = " & sCompany_ID & " AND Tittel = '" & Replace(sTittel, "'", "''") & "'"
                ' Example: with sValuta "EUR" and sRegion "N", rows with Valuta EUR or All and
                ' Region N both qualify. If both exist, only the first row the reader returns is
                ' used, because the loop below stops after one record.
                sSQL = sSQL & " AND (Valuta = '" & Replace(sValuta, "'", "''") & "'  OR Valuta = 'All') AND Region = '" & Replace(sRegion, "'", "''") & "' AND ClientNo = '" & Replace(sClientNo, "'", "''") & "'"
            End If

            oDB.SQL = sSQL
            If oDB.Reader_Execute(-1) Then
                If oDB.Reader_HasRows Then
                    Do While oDB.Reader_ReadRecord
                        sNewKonto = oDB.Reader_GetString("Konto", True)
                        Exit Do
                    Loop

                Else
                    sNewKonto = ""
                End If
            Else
                ' An execution failure throws, while a mapping that is not found returns "".
                ' Callers must treat the empty string as not found.
                Throw New System.Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oDB.ErrorMessage)
            End If

        Catch ex As Exception
            If Not oDB Is Nothing Then
                oDB.Close()
                oDB = Nothing
            End If

            Throw New System.Exception("Function: db_SOLVETRO_KontoTilVisma" & vbCrLf & ex.Message)
        End Try

        If Not oDB Is Nothing Then
            oDB.Close()
            oDB = Nothing
        End If

        db_SOLVETRO_KontoTilVisma = sNewKonto

    End Function
    ''' <summary>
    ''' Returns the number of rows in DB_Profile. The query has no company filter, so profiles of
    ''' all companies are counted.
    ''' </summary>
    Public Function dbNoOfConnections() As Integer
        Dim oDB As valdeNia.DAL
        Dim sSQL As String
        Dim iNo As Integer = 0
        Dim sCompany_ID As String = ""

        Try

            sCompany_ID = "1"
            oDB = New valdeNia.DAL
            oDB.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oDB.ConnectToDB() Then
                Throw New System.Exception(oDB.ErrorMessage)
            End If

            sSQL = "SELECT Count(*) AS NoOfConnections FROM DB_Profile"

            oDB.SQL = sSQL
            If oDB.Reader_Execute(-1) Then
                If oDB.Reader_HasRows Then
                    Do While oDB.Reader_ReadRecord
                        ' The count is read as text and converted with CInt. COUNT(*) always
                        ' yields one row, so iNo stays 0 only if the reader reports no rows.
                        iNo = CInt(oDB.Reader_GetString("NoOfConnections", True))
                        Exit Do
                    Loop
                End If
            Else
                Throw New System.Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & "dbNoOfConnections" & vbCrLf & oDB.ErrorMessage)
            End If

        Catch ex As Exception
            If Not oDB Is Nothing Then
                oDB.Close()
                oDB = Nothing
            End If

            Throw New System.Exception("Function: dbNoOfConnections" & vbCrLf & ex.Message)
        End Try

        If Not oDB Is Nothing Then
            oDB.Close()
            oDB = Nothing
        End If

        dbNoOfConnections = iNo

    End Function
    ''' <summary>
    ''' Loads the manual matching setup from MATCH_Manual and the ERP flags from Company, and
    ''' returns everything through ByRef parameters. The function's own return value is never
    ''' assigned. Any parameter that a branch does not set keeps the value the caller passed in, or
    ''' its optional default.
    ''' </summary>
    Public Function RestoreManualSetup(ByRef bJumpToNext As Boolean, ByRef sMatchedColumns As String, ByRef sColumnsToEnterData As String, ByRef bOmitPayments As Boolean, ByRef bDeductMatched As Boolean, ByRef bAllowDifferenceInCurrency As Boolean, Optional ByRef sERPPaymentID As String = "", Optional ByRef bManMatchFromERP As Boolean = False, Optional ByRef bExportOnlyMacthedPayments As Boolean = True, Optional ByRef bActivateStatistics As Boolean = False, Optional ByRef sPWStatistics As String = "", Optional ByRef seMailSubject As String = "", Optional ByRef seMailAddress As String = "", Optional ByRef beMailAttachment As Boolean = False, Optional ByRef bCalledFromSetup As Boolean = False, Optional ByRef bValidateMatching As Boolean = True, Optional ByRef bReportDeviations As Boolean = True, Optional ByRef bUnDoDoubleMatched As Boolean = False, Optional ByRef bUnDoAllDoubleMatched As Boolean = False, Optional ByRef sHistoryDays As String = "")

        Dim oDB As valdeNia.DAL
        Dim sSQL As String
        Dim sSQLError As String = ""
        Dim sCompany_ID As String = ""

        Try

            oDB = New valdeNia.DAL
            oDB.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oDB.ConnectToDB() Then
                Throw New System.Exception(oDB.ErrorMessage)
            End If

            ' Only the first MATCH_Manual row is used, because the loop leaves after one record.
            sSQL = "Select * FROM MATCH_Manual"
            oDB.SQL = sSQL
            If oDB.Reader_Execute(-1) Then
                If oDB.Reader_HasRows Then
                    Do While oDB.Reader_ReadRecord
                        ' With Option Strict Off, the text read back is converted to Boolean
                        ' implicitly. "True", "False" and numeric text such as "0" or "1" convert;
                        ' other text raises an InvalidCastException, which the Catch wraps.
                        bJumpToNext = oDB.Reader_GetString("JumpToNext", True)
                        sMatchedColumns = oDB.Reader_GetString("MatchedColumns", True)
                        sColumnsToEnterData = oDB.Reader_GetString("ColumnsToEnterData", True)
                        seMailSubject = oDB.Reader_GetString("eMailSubject", True)
                        If seMailSubject = "" Then
                            ' An empty stored subject is replaced by the lrs_BBExe.LRS resource
                            ' text, so the subject returned is never empty when a row exists.
                            seMailSubject = lrs_BBExe.LRS(61004, Nothing, Nothing, Nothing)    'PelnoVik; Resultat fra import og matching
                        End If
                        seMailAddress = oDB.Reader_GetString("eMailAddress", True)
                        beMailAttachment = oDB.Reader_GetString("eMailAttachment", True)
                        bOmitPayments = oDB.Reader_GetString("ActivateOmit", True)
                        bDeductMatched = oDB.Reader_GetString("DeductMatched", True)
                        bAllowDifferenceInCurrency = oDB.Reader_GetString("AllowDifferenceInCurrency", True)
                        bActivateStatistics = oDB.Reader_GetString("ActivateStatistics", True)
                        bValidateMatching = oDB.Reader_GetString("ValidateMatching", True)
                        bReportDeviations = oDB.Reader_GetString("ReportDeviations", True)
                        'Her m vi legge inn en logic som sjekker om vi har en gammel oppstillingsstreng (+/- ndring i Setup-delen
                        If Len(sMatchedColumns) = 8 Then
                            ' First addition, between InvoiceDate and CustNo, one more column
                            sMatchedColumns = Left$(sMatchedColumns, 6) & "0" & Mid$(sMatchedColumns, 7)
                        End If
                        ' Together with the length 8 check above, these checks run in sequence,
                        ' and each leaves the string at the length the next one expects, so an old
                        ' stored layout is widened step by step. Trace from 8: a zero inserted at
                        ' position 7 (9), again (10), "00" appended (12), "000" (15), a leading
                        ' "0" (16), a zero at position 11 (17), a zero at position 12 (18), 15
                        ' zeros (33), "00" (35), "0" (36).
                        If Len(sMatchedColumns) = 9 Then
                            ' 2nd addition, between InvoiceDate and CustNo, one more column
                            sMatchedColumns = Left$(sMatchedColumns, 6) & "0" & Mid$(sMatchedColumns, 7)
                        End If
                        If Len(sMatchedColumns) = 10 Then
                            ' Third addition, last 2 columns
                            sMatchedColumns = sMatchedColumns & "00"
                        End If
                        If Len(sMatchedColumns) = 12 Then
                            ' 4. addition, after InvoiceNo 2 columns added
                            sMatchedColumns = sMatchedColumns & "000"
                            ' From this step onward, both strings are padded at the same
                            ' positions, so a flag at a given index refers to the same column in
                            ' both.
                            sColumnsToEnterData = sColumnsToEnterData & "000"
                        End If
                        If Len(sMatchedColumns) = 15 Then
                            ' A leading zero shifts every existing flag one place to the right, so
                            ' the new column becomes the first one and starts off.
                            sMatchedColumns = "0" & sMatchedColumns
                            sColumnsToEnterData = "0" & sColumnsToEnterData
                        End If
                        If Len(sMatchedColumns) = 16 Then
                            ' The first 10 flags are kept and the rest move one place right, which
                            ' opens position 11 for the new column.
                            sMatchedColumns = Left$(sMatchedColumns, 10) & "0" & Mid$(sMatchedColumns, 11)
                        End If
                        If Len(sMatchedColumns) = 17 Then
                            ' Here both strings get the new flag at position 12, taking
                            ' sMatchedColumns from 17 to 18 characters.
                            sMatchedColumns = Left$(sMatchedColumns, 11) & "0" & Mid$(sMatchedColumns, 12)
                            sColumnsToEnterData = Left$(sColumnsToEnterData, 11) & "0" & Mid$(sColumnsToEnterData, 12)
                        End If
                        sPWStatistics = oDB.Reader_GetString("PWStatistics", True)
                        ' Legg til kontogruppering
                        If Len(sMatchedColumns) = 18 Then
                            ' Fifteen zero flags are appended to both strings, taking the length
                            ' from 18 to 33, so all the added columns start off.
                            sMatchedColumns = sMatchedColumns & "000000000000000"
                            sColumnsToEnterData = sColumnsToEnterData & "000000000000000"
                        End If

                        ' FIKS 2011.06.10
                        ' Ny kolonne for interntegning
                        If Len(sMatchedColumns) = 33 Then
                            ' Takes 33 to 35 for the next two columns.
                            sMatchedColumns = sMatchedColumns & "00"
                            sColumnsToEnterData = sColumnsToEnterData & "00"
                        End If
                        ' Ny kolonne for Nets/MasterCard/ClientInfo
                        If Len(sMatchedColumns) = 35 Then
                            ' Takes 35 to 36, the last length in the chain. Lengths not in the
                            ' chain, such as 11, 13 or anything above 36, pass through unchanged.
                            sMatchedColumns = sMatchedColumns & "0"
                            sColumnsToEnterData = sColumnsToEnterData & "0"
                        End If
                        ' HistoryDays is returned as the stored text, with no conversion.
                        sHistoryDays = oDB.Reader_GetString("HistoryDays", True)

                        Exit Do
                    Loop
                Else
                    ' When MATCH_Manual has no row, fixed defaults are used. sPWStatistics,
                    ' sHistoryDays, bActivateStatistics, bValidateMatching and bReportDeviations
                    ' are not set in this branch and keep whatever the caller passed.
                    bJumpToNext = True
                    ' Both column strings start from the same default flag pattern.
                    sMatchedColumns = "0111111111001000000000000000000000"
                    sColumnsToEnterData = "0111111111001000000000000000000000"
                    seMailSubject = "PelnoVik"
                    seMailAddress = "@"
                    beMailAttachment = False
                    bOmitPayments = False
                    bDeductMatched = True
                    bAllowDifferenceInCurrency = False
                End If
            Else
                Throw New System.Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oDB.ErrorMessage & vbCrLf & vbCrLf & "SQL:" & sSQL)
            End If

            ' This query has no WHERE and its loop has no Exit Do, so with several Company rows
            ' the last row read wins. With no rows, the five ERP parameters keep their incoming
            ' values.
            sSQL = "Select ERPPaymentID, ManMatchFromERP, ExportOnlyMatchedPayments, UnDoDoubleMatched, UnDoAllDoubleMatched FROM Company"
            oDB.SQL = sSQL
            If oDB.Reader_Execute(-1) Then
                If oDB.Reader_HasRows Then
                    Do While oDB.Reader_ReadRecord
                        sERPPaymentID = oDB.Reader_GetString("ERPPaymentID", True)
                        ' CBool makes the conversion explicit here: "True", "False" and numeric
                        ' text convert, and other text throws into the Catch.
                        bManMatchFromERP = CBool(oDB.Reader_GetString("ManMatchFromERP", True))
                        bExportOnlyMacthedPayments = CBool(oDB.Reader_GetString("ExportOnlyMatchedPayments", True))
                        bUnDoDoubleMatched = CBool(oDB.Reader_GetString("UnDoDoubleMatched", True))
                        bUnDoAllDoubleMatched = CBool(oDB.Reader_GetString("UnDoAllDoubleMatched", True))
                    Loop
                Else
                    ' Do nothing
                End If
            Else
                ' Failure of the second query also goes through the Catch, which closes the
                ' connection opened for the first query.
                Throw New System.Exception("Feilmelding" & vbCrLf & vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oDB.ErrorMessage)
            End If


        Catch ex As Exception
            If Not oDB Is Nothing Then
                oDB.Close()
                oDB = Nothing
            End If
            Throw New System.Exception("Function: RestoreManualSetup" & vbCrLf & ex.Message)
        End Try

        If Not oDB Is Nothing Then
            oDB.Close()
            oDB = Nothing
        End If

    End Function
    ''' <summary>
    ''' Reads the backup settings of company 1 into the ByRef parameters. The Object return value is
    ''' never assigned, so only the parameters carry results.
    ''' </summary>
    Public Function GetBBExportBackupInfo(ByRef bCreateBackup As Boolean, ByRef bBckBeforeImport As Boolean, ByRef bBckBeforeExport As Boolean, ByRef bBckAfterExport As Boolean, ByRef sExportBackuppath As String, ByRef iExportBackupGenerations As Short) As Object

        Dim oDB As valdeNia.DAL
        Dim sSQL As String = ""

        Try

            oDB = New valdeNia.DAL
            oDB.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oDB.ConnectToDB() Then
                Throw New System.Exception(oDB.ErrorMessage)
            End If

            sSQL = "Select CreateBackup, BckBeforeImport, BckBeforeExport, BckAfterExport, ExportBackuppath, ExportBackupGenerations FROM Company WHERE Company_ID = 1"

            oDB.SQL = sSQL
            ' There is no Reader_HasRows check. If company 1 has no row, the loop body never runs
            ' and every parameter keeps its incoming value.
            If oDB.Reader_Execute(-1) Then
                Do While oDB.Reader_ReadRecord
                    ' Each flag is converted from text to Boolean implicitly under Option Strict
                    ' Off, as in RestoreManualSetup.
                    bCreateBackup = oDB.Reader_GetString("CreateBackup", True)
                    bBckBeforeImport = oDB.Reader_GetString("BckBeforeImport", True)
                    bBckBeforeExport = oDB.Reader_GetString("BckBeforeExport", True)
                    bBckAfterExport = oDB.Reader_GetString("BckAfterExport", True)
                    sExportBackuppath = oDB.Reader_GetString("ExportBackuppath", True)
                    ' Val reads the leading number of the text and gives 0 for non-numeric text.
                    ' The Double result is then narrowed to Short, so "3" gives 3, "abc" gives 0,
                    ' and a value outside -32768 to 32767 raises an overflow that the Catch wraps.
                    iExportBackupGenerations = Val(oDB.Reader_GetString("ExportBackupGenerations", True))

                    Exit Do
                Loop
            Else
                Throw New System.Exception("Feilmelding" & vbCrLf & vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oDB.ErrorMessage)
            End If


        Catch ex As Exception
            If Not oDB Is Nothing Then
                oDB.Close()
                oDB = Nothing
            End If
            Throw New System.Exception("Function: GetBBExportBackupInfo" & vbCrLf & ex.Message)
        End Try

        If Not oDB Is Nothing Then
            oDB.Close()
            oDB = Nothing
        End If

    End Function
    ''' <summary>
    ''' lCompanyNo and iMatchType select the rows. The result is Nothing when the company has no
    ''' DB_Profile rows, because aERPFields is only created inside the record loop.
    ''' </summary>
    Public Function GetERPDBInfo(ByRef lCompanyNo As Integer, ByRef iMatchType As Short, Optional ByVal iDBProfile_ID As Integer = -1) As String(,,)

        ' This Function returns an array with info in DB_Profile and corresponding info in ERPQuery
        ' If more than 1 DB_profile is recordered for a company, all ERPQuery, we will include the iDBProfile_id
        ' In the array, so that we can find ERPQuery for each DB_Profile
        ' The array will be built up like this:
        ' First dimension:
        ' A new dimension for each DB_Profile recordered for this company
        ' Second dimension:
        ' The following info for each DB_Profile
        '       (,,0);
        ' 0 = ConString1 & ConString2
        ' 1 = UID
        ' 2 = PWD (decrypted)
        ' 3 = DBProfile_ID
        ' 4 = Name
        ' 5 - 10 = RetrieveRSWithOpen, CursorType, LockType, CursorLocation, ProviderType, DatabaseType
        ' Third dimension:
        ' From 1 and up, one for each ERPQuery recordered for the DB_Profile, with the query and its settings


        Dim oDB As valdeNia.DAL = Nothing
        Dim oERPDB As valdeNia.DAL = Nothing
        Dim oERPQLDB As valdeNia.DAL = Nothing
        Dim sSQL As String
        Dim sQueryLine As String = vbNullString
        Dim i1 As Integer, i2 As Integer, i3 As Integer
        Dim iArrayNo As Integer
        Dim iERPQLNo As Short
        Dim iDBEncryp As Short
        Dim sTmpConstring As String
        ' aArraySource only holds the previous array while the first dimension grows.
        Dim aArraySource(,,) As String = Nothing
        Dim aERPFields(,,) As String
        Dim bQueryFound As Boolean

        Try

            oDB = New valdeNia.DAL
            oDB.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oDB.ConnectToDB() Then
                Throw New System.Exception(oDB.ErrorMessage)
            End If

            ' Str puts a leading space before a non-negative number, so Str(7) is " 7"; Trim$
            ' removes it so the SQL reads Company_ID = 7.
            sSQL = "Select Constring1, Constring2, UID, PWD, DBProfile_ID, Name, RetrieveRSWithOpen, CursorType, LockType, CursorLocation, ProviderType, DatabaseType FROM DB_Profile" & " WHERE Company_ID = " & Trim$(Str(lCompanyNo))

            oDB.SQL = sSQL
            If oDB.Reader_Execute(-1) Then
                ' Starts at -1 so that the first record moves it to 0, the first profile index.
                iArrayNo = -1
                If oDB.Reader_HasRows Then

                    Do While oDB.Reader_ReadRecord
                        iArrayNo = iArrayNo + 1
                        ' ReDim Preserve can only change the last dimension of a multi-dimensional
                        ' array. It is therefore used only while the first dimension stays at 0;
                        ' for later profiles, a new array one row larger in the first dimension is
                        ' allocated and filled by hand.
                        If iArrayNo = 0 Then
                            ' Redim in a separate way like this if an existing array is to be redimmed;
                            ReDim Preserve aERPFields(iArrayNo, 14, 0)
                        Else
                            ' First, get old content in array
                            If Not aArraySource Is Nothing Then
                                aArraySource = Nothing
                                ReDim aArraySource(aERPFields.GetUpperBound(0), aERPFields.GetUpperBound(1), aERPFields.GetUpperBound(2))
                            End If
                            ' aArraySource takes over the reference to the old array, so its
                            ' contents survive when aERPFields is set to Nothing and created
                            ' again.
                            aArraySource = aERPFields

                            ' Then, resize the original array
                            aERPFields = Nothing
                            ' The third bound is copied from the old array, so every later profile
                            ' gets as many query slots as the first profile ended with. Example: a
                            ' first profile with 3 queries leaves bounds (0,14,3), and growing for
                            ' the second profile gives (1,14,3).
                            ReDim aERPFields(aArraySource.GetUpperBound(0) + 1, aArraySource.GetUpperBound(1), aArraySource.GetUpperBound(2))

                            ' Then, put old content back into the resized array
                            For i1 = 0 To aArraySource.GetUpperBound(0)
                                For i2 = 0 To aArraySource.GetUpperBound(1)
                                    For i3 = 0 To aArraySource.GetUpperBound(2)
                                        aERPFields(i1, i2, i3) = aArraySource(i1, i2, i3)
                                    Next i3
                                Next i2
                            Next i1

                        End If
                        iDBEncryp = 0
                        ' Slot 0 of the third dimension holds the profile itself, and query
                        ' entries start at slot 1.
                        aERPFields(iArrayNo, 0, 0) = oDB.Reader_GetString("Constring1", True) & oDB.Reader_GetString("Constring2", True)
                        aERPFields(iArrayNo, 1, 0) = oDB.Reader_GetString("UID", True)
                        aERPFields(iArrayNo, 2, 0) = vb_Utils.BBDecrypt(oDB.Reader_GetString("PWD", True), 3, False)
                        aERPFields(iArrayNo, 3, 0) = oDB.Reader_GetString("DBProfile_ID", True) 'Will be used in the onward retrieval of Queries;
                        aERPFields(iArrayNo, 4, 0) = oDB.Reader_GetString("Name", True) 'Will be used in the onward retrieval of Queries;
                        aERPFields(iArrayNo, 5, 0) = oDB.Reader_GetString("RetrieveRSWithOpen", True)
                        aERPFields(iArrayNo, 6, 0) = oDB.Reader_GetString("CursorType", True)
                        aERPFields(iArrayNo, 7, 0) = oDB.Reader_GetString("LockType", True)
                        aERPFields(iArrayNo, 8, 0) = oDB.Reader_GetString("CursorLocation", True)
                        aERPFields(iArrayNo, 9, 0) = oDB.Reader_GetString("ProviderType", True)
                        aERPFields(iArrayNo, 10, 0) = oDB.Reader_GetString("DatabaseType", True)

                        ' A separate DAL object reads the ERPQuery rows while oDB stays positioned
                        ' on the current profile record. It is opened here for each profile and
                        ' closed at the end of the pass.
                        oERPDB = New valdeNia.DAL
                        oERPDB.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
                        If Not oERPDB.ConnectToDB() Then
                            Err.Raise(Err.Number, "GetERPDBInfo", oDB.ErrorMessage)
                        End If

                        ' The query counter restarts for each profile, so every profile's queries
                        ' fill slots 1, 2 and so on.
                        iERPQLNo = 0
                        bQueryFound = False

                        sSQL = "SELECT Type, SpecialMatch, DescGroup, Name, ERPQuery_ID, "
                        sSQL = sSQL & "Roundings, IncludeOCR, KIDStartCustomerNo, KIDLengthCustomerNo, UseAdjustment, ProposeMatch, UseAdjustmentFinal, CustomerNoSearch "
                        ' DBProfile_ID is taken from the current oDB record and concatenated
                        ' without quotes, so it must be numeric text.
                        sSQL = sSQL & "FROM ERPQuery WHERE Company_ID = " & Trim$(Str(lCompanyNo)) & " AND DBProfile_ID = " & oDB.Reader_GetString("DBProfile_ID", True)
                        sSQL = sSQL & " AND MatchType = " & Trim(Str(iMatchType))
                        ' Only queries with Qorder above zero and the requested MatchType are
                        ' included, sorted by Qorder, so slot 1 holds the query with the lowest
                        ' Qorder. Queries with Qorder 0 or less are left out.
                        sSQL = sSQL & " AND Qorder > 0 ORDER BY Qorder"



                        oERPDB.SQL = sSQL
                        If oERPDB.Reader_Execute(-1) Then
                            If oERPDB.Reader_HasRows Then
                                ' A new query-line reader is created for each profile that has
                                ' queries. The previous one is closed first, and the last one is
                                ' closed after the Try block.
                                If Not oERPQLDB Is Nothing Then
                                    oERPQLDB.Close()
                                End If
                                oERPQLDB = New valdeNia.DAL
                                oERPQLDB.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
                                If Not oERPQLDB.ConnectToDB() Then
                                    Err.Raise(Err.Number, "GetERPDBInfo", oDB.ErrorMessage)
                                End If

                                Do While oERPDB.Reader_ReadRecord
                                    iERPQLNo = iERPQLNo + 1
                                    ' For the first profile, each new query extends the third
                                    ' dimension with ReDim Preserve. For later profiles that bound
                                    ' is already fixed. Example: a first profile with 2 queries
                                    ' fixes the bound at 2, so a third query on the second profile
                                    ' makes iERPQLNo 3, which is above 2 and raises 20052. A
                                    ' profile with fewer queries leaves its remaining slots
                                    ' Nothing.
                                    If iArrayNo > 0 Then
                                        ' New dimension only for new fields, for new ERPQuery (new Line in array)
                                        If iERPQLNo > aERPFields.GetUpperBound(2) Then
                                            Err.Raise(20052, "GetERPDBInfo", vb_Utils.LRSCommon(20052, Nothing, Nothing, Nothing)) ' Array AERPFields line no %1 for DBProfile %2 is out of bounds
                                        End If
                                    Else
                                        ReDim Preserve aERPFields(iArrayNo, 14, iERPQLNo)
                                    End If

                                    'Get all the QueryLines
                                    sSQL = "SELECT QueryLine "
                                    sSQL = sSQL & "FROM ERPQueryLine WHERE Company_ID = " & lCompanyNo.ToString & " AND DBProfile_ID = " & oDB.Reader_GetString("DBProfile_ID", True)
                                    sSQL = sSQL & " AND ERPQuery_ID = " & oERPDB.Reader_GetString("ERPQuery_ID", True) & _
                                        " ORDER BY ERPQueryLine_ID"


                                    ' Reset for each query, so a query without lines stores an
                                    ' empty string rather than the previous query's text.
                                    sQueryLine = String.Empty
                                    oERPQLDB.SQL = sSQL
                                    If oERPQLDB.Reader_Execute(-1) Then
                                        If oERPQLDB.Reader_HasRows Then
                                            sQueryLine = String.Empty
                                            Do While oERPQLDB.Reader_ReadRecord
                                                ' Lines are joined in ERPQueryLine_ID order with no
                                                ' separator, so a query text split across several
                                                ' rows is rejoined exactly.
                                                sQueryLine = sQueryLine & oERPQLDB.Reader_GetString("QueryLine", False)
                                            Loop
                                            ' 03.07.2018 ! untagged 21.06.2017 unencrypt
                                            sTmpConstring = Replace(sQueryLine, "@?@", "'")
                                            ' Every "@?@" in the joined text is turned back into a
                                            ' single quote, and then the whole text is decrypted
                                            ' once, not line by line.
                                            sQueryLine = vb_Utils.BBDecrypt(sTmpConstring, 3, False)
                                        End If
                                    End If

                                    ' For query entries, slot 0 holds the query text and slots 1
                                    ' to 14 hold its settings. Slot 12 gets IncludeOCR again, the
                                    ' same value as slot 7.
                                    aERPFields(iArrayNo, 0, iERPQLNo) = sQueryLine
                                    aERPFields(iArrayNo, 1, iERPQLNo) = oERPDB.Reader_GetString("Type", True) 'Will be used in the onward retrieval of Queries;
                                    aERPFields(iArrayNo, 2, iERPQLNo) = oERPDB.Reader_GetString("SpecialMatch", True)
                                    aERPFields(iArrayNo, 3, iERPQLNo) = oERPDB.Reader_GetString("DescGroup", True)
                                    aERPFields(iArrayNo, 4, iERPQLNo) = oERPDB.Reader_GetString("Name", True)
                                    aERPFields(iArrayNo, 5, iERPQLNo) = oERPDB.Reader_GetString("ERPQuery_ID", True)
                                    aERPFields(iArrayNo, 6, iERPQLNo) = oERPDB.Reader_GetString("Roundings", True)
                                    aERPFields(iArrayNo, 7, iERPQLNo) = oERPDB.Reader_GetString("IncludeOCR", True)
                                    aERPFields(iArrayNo, 12, iERPQLNo) = oERPDB.Reader_GetString("IncludeOCR", True)
                                    aERPFields(iArrayNo, 8, iERPQLNo) = oERPDB.Reader_GetString("KIDStartCustomerNo", True)
                                    aERPFields(iArrayNo, 9, iERPQLNo) = oERPDB.Reader_GetString("KIDLengthCustomerNo", True)
                                    aERPFields(iArrayNo, 10, iERPQLNo) = oERPDB.Reader_GetString("UseAdjustment", True)
                                    aERPFields(iArrayNo, 11, iERPQLNo) = oERPDB.Reader_GetString("ProposeMatch", True)
                                    aERPFields(iArrayNo, 13, iERPQLNo) = oERPDB.Reader_GetString("UseAdjustmentFinal", True)
                                    aERPFields(iArrayNo, 14, iERPQLNo) = oERPDB.Reader_GetString("CustomerNoSearch", True)
                                Loop
                            End If
                        End If
                        ' Closed after each profile, so the next profile record opens a fresh
                        ' object.
                        If Not oERPDB Is Nothing Then
                            oERPDB.Close()
                            oERPDB = Nothing
                        End If
                    Loop
                Else
                End If
            Else
                Throw New System.Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oDB.ErrorMessage)
            End If


        Catch ex As Exception
            ' All three objects are closed here. Any of them can be Nothing, depending on where
            ' the failure happened.
            If Not oDB Is Nothing Then
                oDB.Close()
                oDB = Nothing
            End If
            If Not oERPDB Is Nothing Then
                oERPDB.Close()
                oERPDB = Nothing
            End If
            If Not oERPQLDB Is Nothing Then
                oERPQLDB.Close()
                oERPQLDB = Nothing
            End If

            Throw New System.Exception("Function: <GetERPDBInfo>" & vbCrLf & ex.Message)
        End Try

        If Not oDB Is Nothing Then
            oDB.Close()
            oDB = Nothing
        End If
        If Not oERPDB Is Nothing Then
            oERPDB.Close()
            oERPDB = Nothing
        End If
        If Not oERPQLDB Is Nothing Then
            oERPQLDB.Close()
            oERPQLDB = Nothing
        End If
        ' This is Nothing when the company has no profiles, and otherwise has bounds (profiles −
        ' 1, 14, highest query count of the first profile).
        GetERPDBInfo = aERPFields
    End Function
    ''' <summary>
    ''' Returns the decrypted query text stored for the named ERPQuery of one company, profile and
    ''' match type. It returns an empty string when no query lines are found.
    ''' </summary>
    Public Function GetSQLFromName(ByVal lCompanyNo As Long, ByRef sSQLName As String, ByRef iDBProfile_ID As Integer, ByRef iMatchType As Integer) As String

        ' This Function returns the QueryLines corresponding to
        ' the SQL-Name sSQLName in DB_Profile, ERPQuery and ERPQueryLine

        Dim oDB As valdeNia.DAL
        Dim sSQL As String = ""
        Dim sQuery As String
        Dim sQueryLine As String = ""
        Dim bFound As Boolean

        Try

            oDB = New valdeNia.DAL
            oDB.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oDB.ConnectToDB() Then
                Throw New System.Exception(oDB.ErrorMessage)
            End If

            bFound = False
            ' 03.07.2018 Added blank after sSQLName
            sSQL = "SELECT QueryLine FROM ERPQuery E, ERPQueryLine EL " & _
            " WHERE E.Company_ID = " & lCompanyNo.ToString() & " AND E.DBProfile_ID = " & iDBProfile_ID.ToString() & _
            " AND E.MatchType = " & Trim(Str(iMatchType)) & _
            " AND E.Name = '" & Replace(sSQLName, "'", "''") & " '" & _
            " AND E.Company_ID = EL.Company_ID AND E.DBProfile_ID = EL.DBProfile_ID AND E.ERPQuery_ID = EL.ERPQuery_ID"

            sQueryLine = ""

            ' The name literal ends with one space after sSQLName, so for sSQLName X the condition
            ' reads E.Name = 'X '. The join on Company_ID, DBProfile_ID and ERPQuery_ID attaches
            ' each query line to its query.
            oDB.SQL = sSQL
            If oDB.Reader_Execute(-1) Then
                If oDB.Reader_HasRows Then
                    Do While oDB.Reader_ReadRecord
                        ' Lines are joined in the order the reader returns them, because this
                        ' query has no ORDER BY. GetERPDBInfo, by contrast, sorts by
                        ' ERPQueryLine_ID.
                        sQueryLine = sQueryLine & oDB.Reader_GetString("QueryLine", True)
                    Loop
                    ' 03.07.2018 ! untagged 13.01.2017 unencrypt
                End If
            Else
                ' Will never enter here, has already been tested on;
                Throw New System.Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oDB.ErrorMessage)
            End If
            ' Decryption runs only when text was found, so an unknown name returns "" without
            ' calling BBDecrypt. As in GetERPDBInfo, "@?@" is turned back into a single quote
            ' first.
            If Not vb_Utils.EmptyString(sQueryLine) Then
                Dim sTmpConstring As String = Replace(sQueryLine, "@?@", "'")
                sQueryLine = vb_Utils.BBDecrypt(sTmpConstring, 3, False)
            End If

        Catch ex As Exception
            ' If decryption or the query fails, the connection is closed here before the wrapped
            ' exception is thrown.
            If Not oDB Is Nothing Then
                oDB.Close()
                oDB = Nothing
            End If
            Throw New System.Exception("Function: <GetSQLFromName>" & vbCrLf & ex.Message)

        End Try

        If Not oDB Is Nothing Then
            oDB.Close()
            oDB = Nothing
        End If

        GetSQLFromName = sQueryLine
    End Function

End Module
