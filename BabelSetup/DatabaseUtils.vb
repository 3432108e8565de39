' Reads and writes the BBDB database through valdeNia.DAL, with every query tied to Company_ID 1.
' FetchBanks, SaveNewBankToDatabase and dbUpdateDnBNORTBINotification each create and connect
' their own DAL, close it on both the success and the error path, and rethrow any failure as a new
' exception whose message starts with the function name. The other routines take a DAL the caller
' has already connected, set its SQL and call Reader_Execute, leaving the open reader for the
' caller to walk with Reader_ReadRecord and to close. Those routines throw when execution fails,
' and every statement is built by string concatenation.
Option Strict On
Option Explicit On


Imports valdeNia
Imports valdeNia.Loader
Imports Microsoft.Win32
Imports valdeNia.BabelFiles

Module DatabaseUtils

    ''' <summary>
    ''' Returns a two-row array: row 0 holds bank names and row 1 holds Bank_ID, with one column per
    ''' bank in name order. With no rows the array keeps its initial single column, whose entries
    ''' are Nothing.
    ''' </summary>
    Function FetchBanks() As String(,)
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim sBanks(,) As String

        Try

            ' The bank index goes in the second dimension because ReDim Preserve can only resize
            ' the last dimension of a multidimensional array.
            ReDim sBanks(1, 0)

            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            sMySQL = "Select Name, Bank_ID from bank order by name"

            oMyDal.SQL = sMySQL

            If Not oMyDal.Reader_Execute Then
                Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

            ' loop bru resultsettet
            Dim lCounter As Int16 = 0
            Do While oMyDal.Reader_ReadRecord()
                ' On the first record lCounter is 0, so the array keeps its (1,0) shape, and each
                ' later record adds one column. Three banks end with bounds (1,2).
                ReDim Preserve sBanks(1, lCounter)
                sBanks(0, lCounter) = oMyDal.Reader_GetString("Name")
                sBanks(1, lCounter) = oMyDal.Reader_GetString("Bank_ID")
                ' lCounter is an Int16, so a result with more than 32767 rows makes CShort
                ' overflow and lands in the Catch.
                lCounter = CShort(lCounter + 1)
            Loop


        Catch ex As Exception
            ' The connection is closed before rethrowing. The new exception carries only the
            ' function name and the original message, not the original exception object.
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New System.Exception("Function: FetchBanks" & vbCrLf & ex.Message)

        End Try
        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If
        Return sBanks

    End Function
    ''' <summary>
    ''' Inserts one Bank row with the given ID and name and Country fixed at 1. It returns True only
    ''' when exactly one row is affected and throws in every other case, so it never returns False.
    ''' Neither ByRef argument is changed.
    ''' </summary>
    Function SaveNewBankToDatabase(ByRef iID As Int16, ByRef sName As String) As Boolean
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""

        Dim bReturnValue As Boolean = True

        Try

            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            ' Single quotes in the name are doubled to keep the SQL literal intact, so O'Neil is
            ' sent as 'O''Neil'.
            sMySQL = "INSERT INTO Bank(Bank_ID, Name, Country) " & _
                "VALUES (" & iID.ToString & ", '" & Replace(sName, "'", "''") & "', 1 )"

            oMyDal.SQL = sMySQL
            If oMyDal.ExecuteNonQuery Then
                If oMyDal.RecordsAffected = 1 Then
                    bReturnValue = True
                Else
                    Throw New System.Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
                End If
            Else
                Throw New System.Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
            End If


        Catch ex As Exception
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New System.Exception("Function: SaveNewBankToDatabase" & vbCrLf & ex.Message)
        End Try
        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If
        Return bReturnValue

    End Function
    Function dbUpdateDnBNORTBINotification(ByRef aTmp() As String) As Boolean
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""

        Dim bReturnValue As Boolean = True

        Try
            Dim sCompanyNo As String = "1"
            Dim iCounter As Int16
            Dim iNotification_ID As Int16 = 0

            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            'Delete all DnBNORTBINotifications
            sMySQL = "DELETE * FROM Notification WHERE DnBNORTBI= True"
            ' The delete has no Company_ID condition, so it removes flagged rows for every
            ' company, while the maximum ID below is read for company 1 only.
            oMyDal.SQL = sMySQL

            If oMyDal.ExecuteNonQuery Then
            Else
                Throw New System.Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
            End If

            sMySQL = "SELECT MAX(Notification_ID) AS MaxID FROM Notification " & _
                "WHERE Company_ID =" & sCompanyNo
            oMyDal.SQL = sMySQL

            iNotification_ID = 0
            If oMyDal.Reader_Execute Then
                Do While oMyDal.Reader_ReadRecord()
                    ' When company 1 has no notifications, MaxID comes back empty and
                    ' iNotification_ID stays 0, so the first new ID is 1. Otherwise the text is
                    ' converted through Double to Int16, for example "7" to 7.
                    If Not String.IsNullOrEmpty(oMyDal.Reader_GetString("MaxID")) Then
                        iNotification_ID = CShort(CDbl(oMyDal.Reader_GetString("MaxID")))
                    End If
                Loop
            Else
                Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If
            iNotification_ID = CShort(iNotification_ID + 1)

            ' An empty array has UBound -1, so the loop runs zero times and only the delete takes
            ' effect.
            For iCounter = 0 To CShort(UBound(aTmp))

                If InStr(aTmp(iCounter), "@") > 0 Then
                    sMySQL = "INSERT INTO Notification(Company_ID,Notification_ID,EMail_Adress,DnBNORTBI) " & _
                        "VALUES("
                    sMySQL = sMySQL & sCompanyNo & ", " & iNotification_ID & ", '" & Replace(aTmp(iCounter), "'", "''") & "', True)"

                ElseIf Not EmptyString(aTmp(iCounter)) Then
                    sMySQL = "INSERT INTO Notification(Company_ID,Notification_ID,Name,DnBNORTBI) " & _
                        "VALUES("
                    sMySQL = sMySQL & sCompanyNo & ", " & iNotification_ID & ", '" & Replace(aTmp(iCounter), "'", "''") & "', True)"

                End If

                ' The same non-empty test guards execution, so an empty entry neither consumes an
                ' ID nor re-runs the SQL left in sMySQL from the previous entry.
                If Not EmptyString(aTmp(iCounter)) Then

                    iNotification_ID = CShort(iNotification_ID + 1)

                    oMyDal.SQL = sMySQL

                    If oMyDal.ExecuteNonQuery Then
                    Else
                        Throw New System.Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
                    End If
                End If

            Next

        Catch ex As Exception
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New System.Exception("Function: dbUpdateDnBNORTBINotification" & vbCrLf & ex.Message)
        End Try
        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If
        Return bReturnValue

    End Function
    ''' <summary>
    ''' Opens a reader on Client rows of company 1: all clients ordered by ClientNo when iClient_ID
    ''' is 0, otherwise only that client. It returns True or throws, and the caller reads the
    ''' records.
    ''' </summary>
    Function dbGetClients(ByRef oMyDal As valdeNia.DAL, Optional ByRef iClient_ID As Int16 = 0) As Boolean

        'Look at dbGetClients to get values from database, and if not find the value in the database
        'get it from the company structure
        Dim sCompanyNo As String
        Dim sMySQL As String

        Try

            'Set to default company values
            sCompanyNo = CStr(1)

            If iClient_ID = 0 Then
                sMySQL = "SELECT * FROM Client WHERE Company_ID = " & sCompanyNo & " ORDER BY ClientNo"
            Else
                sMySQL = "SELECT * FROM Client WHERE Company_ID = " & sCompanyNo & " AND Client_ID = " & iClient_ID.ToString
            End If

            oMyDal.SQL = sMySQL

            If Not oMyDal.Reader_Execute Then
                Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception

            Throw New System.Exception("Function: dbGetClients" & vbCrLf & ex.Message)

        End Try

        Return True

    End Function
    ''' <summary>
    ''' The join on FormatIn limits the result to file setups the client uses as an import format,
    ''' sorted by ShortName. Errors are not wrapped with the routine name here.
    ''' </summary>
    Sub dbGetProfiles(ByRef oMyDal As valdeNia.DAL, ByRef iClient_ID As Int16)

        Dim sCompanyNo As String
        Dim sMySQL As String

        'Set to default company values
        sCompanyNo = "1"

        'Using this SQL we get only those formats setting up as import formats
        'We also go much faster towards SQL-server
        sMySQL = "Select Filesetup_ID, ShortName, FromAccountingSys, " & _
            "FilesetupOut, FormatOutID1, FormatOutId2, FormatOutId3, FormatOutId4, AutoMatch " & _
            "FROM ClientFormat CF, FileSetup F " & _
            "WHERE CF.Company_ID = " & sCompanyNo & _
            " AND CF.Client_ID = " & iClient_ID & _
            " AND cf.FormatIn = f.Filesetup_ID " & _
            "ORDER BY F.Shortname"

        oMyDal.SQL = sMySQL

        If Not oMyDal.Reader_Execute Then
            Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
        End If

    End Sub
    ''' <summary>
    ''' Picks one of three queries. Client 0 lists every notification of company 1. With
    ''' bExcludeClient set, it lists the notifications not yet linked to the client. Otherwise it
    ''' lists the linked ones together with Client_ID. bExcludeClient has no effect when iClient_ID
    ''' is 0.
    ''' </summary>
    Sub dbGetClientNotifications(ByRef oMyDal As valdeNia.DAL, ByRef iClient_ID As Int16, Optional ByVal bExcludeClient As Boolean = False)

        Dim sMySQL As String = ""
        Dim sCompanyNo As String = "1"

        If iClient_ID = 0 Then
            'Read from the Notification table
            sMySQL = "Select Name, EMail_Adress, Notification_ID FROM Notification "
            sMySQL = sMySQL & "WHERE Company_ID=" & sCompanyNo
            sMySQL = sMySQL & " ORDER BY Name"

        ElseIf bExcludeClient Then

            'Read from the Notification table
            sMySQL = "Select Name, EMail_Adress, Notification_ID "
            sMySQL = sMySQL & "FROM Notification WHERE Company_ID = " & sCompanyNo & " AND Notification_ID NOT IN ("
            sMySQL = sMySQL & "Select CN.Notification_ID FROM ClientNotifications CN, Notification N "
            sMySQL = sMySQL & "WHERE CN.Company_ID = " & sCompanyNo
            sMySQL = sMySQL & " AND CN.Company_ID = N.Company_ID"
            sMySQL = sMySQL & " AND CN.Notification_ID = N.Notification_ID"
            sMySQL = sMySQL & " AND CN.Client_ID = " & iClient_ID.ToString & ") "
            sMySQL = sMySQL & "ORDER BY Name"

        Else
            'All existing clients
            sMySQL = "Select CN.Client_ID, CN.Notification_ID, "
            sMySQL = sMySQL & "N.Name, N.EMail_Adress FROM ClientNotifications CN, Notification N "
            sMySQL = sMySQL & "WHERE CN.Company_ID = " & sCompanyNo
            sMySQL = sMySQL & " AND CN.Company_ID = N.Company_ID"
            sMySQL = sMySQL & " AND CN.Notification_ID = N.Notification_ID"
            sMySQL = sMySQL & " AND CN.Client_ID = " & iClient_ID.ToString & " ORDER BY N.Name"

        End If

        oMyDal.SQL = sMySQL

        If Not oMyDal.Reader_Execute Then
            Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
        End If

    End Sub
    ''' <summary>
    ''' Returns the file setups with at least one input filename that are not already an import
    ''' format for the client. This is the set left over after dbGetProfiles for that client.
    ''' </summary>
    Sub dbGetAllProfiles(ByRef oMyDal As valdeNia.DAL, ByRef iClient_ID As Int16)
        Dim sCompanyNo As String
        Dim sMySQL As String

        'Set to default company values
        sCompanyNo = "1"

        sMySQL = ""

        sMySQL = "Select Filesetup_ID, ShortName, FromAccountingSys, " & _
            "FilesetupOut, FormatOutID1, FormatOutId2, FormatOutId3, FormatOutId4, AutoMatch "

        sMySQL = sMySQL & "FROM FileSetup WHERE Company_ID = " & sCompanyNo & _
            " AND (FilenameIn1 <> '' OR FilenameIn2 <> '' OR FilenameIn3 <> '') AND Filesetup_ID NOT IN " & _
            "(Select DISTINCT FormatIn from ClientFormat CF, FileSetup F WHERE CF.Company_ID = " & sCompanyNo & " AND CF.Client_ID = " & iClient_ID.ToString & " AND cf.FormatIn = f.Filesetup_ID) ORDER BY Shortname"

        oMyDal.SQL = sMySQL

        If Not oMyDal.Reader_Execute Then
            Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
        End If

    End Sub
    ''' <summary>
    ''' Opens a reader on the client's Account rows for company 1, sorted by Account.
    ''' </summary>
    Sub dbGetAccounts(ByRef oMyDal As valdeNia.DAL, ByRef iClient_ID As Int16)

        Dim sCompanyNo As String
        Dim sMySQL As String

        'Set to default company values
        sCompanyNo = "1"

        sMySQL = "SELECT * FROM Account WHERE Company_ID=" & sCompanyNo & _
            " AND Client_ID = " & iClient_ID.ToString & " ORDER BY Account"

        oMyDal.SQL = sMySQL

        If Not oMyDal.Reader_Execute Then
            Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
        End If

    End Sub
    ''' <summary>
    ''' Runs two queries on one DAL. The first reads the highest MatchDiff_ID into iNext_ID. The
    ''' second opens the Match_Diff rows of the diff account, sorted by Currency, and leaves that
    ''' reader for the caller. The maximum must be read first because the second Reader_Execute
    ''' replaces the reader.
    ''' </summary>
    Sub dbGetMatch_Diff(ByRef oMyDal As valdeNia.DAL, ByRef iDiffAccount_ID As Int16, ByRef iNext_ID As Int16)

        Dim sCompanyNo As String
        Dim sMySQL As String

        'Set to default company values
        sCompanyNo = "1"

        iNext_ID = 0
        sMySQL = "SELECT MAX(MatchDiff_ID) AS MaxID FROM Match_Diff " & _
            "WHERE Company_ID =" & sCompanyNo
        oMyDal.SQL = sMySQL
        If oMyDal.Reader_Execute Then
            Do While oMyDal.Reader_ReadRecord()
                If Not String.IsNullOrEmpty(oMyDal.Reader_GetString("MaxID")) Then
                    ' Unlike dbUpdateDnBNORTBINotification, the text goes straight to Int16, so a
                    ' value with a decimal part would be rounded by CShort.
                    iNext_ID = CShort(oMyDal.Reader_GetString("MaxID"))
                End If
            Loop
        Else
            Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
        End If

        sMySQL = "SELECT * FROM Match_Diff WHERE Company_ID = " & sCompanyNo & _
            " AND MATCH_DiffaccountID = " & iDiffAccount_ID.ToString & _
            " ORDER BY Currency"

        oMyDal.SQL = sMySQL

        If Not oMyDal.Reader_Execute Then
            Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
        End If

        ' The increment runs only after both queries succeed, so a maximum of 12 yields 13 and an
        ' empty table yields 1. If the second query throws, iNext_ID is left at the raw maximum.
        iNext_ID = CShort(iNext_ID + 1)

    End Sub
    ''' <summary>
    ''' Lists the flagged rows written by dbUpdateDnBNORTBINotification, sorted by EMail_Adress.
    ''' </summary>
    Sub dbGetDnBNORTBINotifications(ByRef oMyDal As valdeNia.DAL)

        Dim sCompanyNo As String
        Dim sMySQL As String

        'Set to default company values
        sCompanyNo = "1"

        sMySQL = "SELECT * FROM Notification WHERE Company_ID = " & sCompanyNo & _
            " AND DnBNORTBI = True ORDER BY EMail_Adress"

        oMyDal.SQL = sMySQL

        If Not oMyDal.Reader_Execute Then
            Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
        End If

    End Sub
    ''' <summary>
    ''' Opens a reader on the client's MATCH_DiffAccounts rows, sorted by Name.
    ''' </summary>
    Sub dbGetDiffAccounts(ByRef oMyDal As valdeNia.DAL, ByRef iClient_ID As Int16)

        Dim sCompanyNo As String
        Dim sMySQL As String

        'Set to default company values
        sCompanyNo = "1"

        sMySQL = "SELECT * FROM MATCH_DiffAccounts WHERE Company_ID = " & sCompanyNo & _
            " AND Client_ID = " & iClient_ID.ToString & " ORDER BY Name"

        oMyDal.SQL = sMySQL

        If Not oMyDal.Reader_Execute Then
            Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
        End If

    End Sub
    ''' <summary>
    ''' An iAutoBook_ID above 0 narrows the result to that one AutoBook row. Zero or a negative
    ''' value returns all of the client's rows, sorted by AutoBook_ID.
    ''' </summary>
    Sub dbGetAutoBook(ByRef oMyDal As valdeNia.DAL, ByRef iClient_ID As Int16, Optional ByVal iAutoBook_ID As Int16 = 0)

        Dim sCompanyNo As String
        Dim sMySQL As String

        'Set to default company values
        sCompanyNo = "1"

        sMySQL = "SELECT AutoBook_ID, Name, ToAccount, BookText, Type, Active, ProposeMatch, VATCode FROM AutoBook WHERE Company_ID = " & sCompanyNo & _
            " AND Client_ID = " & iClient_ID.ToString
        If iAutoBook_ID > 0 Then
            sMySQL = sMySQL & " AND AutoBook_ID = " & iAutoBook_ID.ToString
        End If
        sMySQL = sMySQL & " ORDER BY AutoBook_ID"
        oMyDal.SQL = sMySQL

        If Not oMyDal.Reader_Execute Then
            Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
        End If

    End Sub
    ''' <summary>
    ''' Works like dbGetAutoBook one level down: the rows are limited to one AutoBook of the client,
    ''' and an iAutoBookDetail_ID above 0 picks a single detail row.
    ''' </summary>
    Sub dbGetAutoBookDetail(ByRef oMyDal As valdeNia.DAL, ByRef iClient_ID As Int16, ByRef iAutoBook_ID As Int16, Optional ByVal iAutoBookDetail_ID As Int16 = 0)

        Dim sCompanyNo As String
        Dim sMySQL As String

        'Set to default company values
        sCompanyNo = "1"

        sMySQL = "SELECT AutoBookDetail_ID, SelectOnField, ValueInField FROM AutoBookDetail WHERE Company_ID = " & sCompanyNo & _
            " AND Client_ID = " & iClient_ID.ToString & " AND AutoBook_ID = " & iAutoBook_ID.ToString
        If iAutoBookDetail_ID > 0 Then
            sMySQL = sMySQL & " AND AutoBookDetail_ID = " & iAutoBookDetail_ID.ToString
        End If
        sMySQL = sMySQL & " ORDER BY AutoBookDetail_ID"
        oMyDal.SQL = sMySQL

        If Not oMyDal.Reader_Execute Then
            Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
        End If

    End Sub
    ''' <summary>
    ''' Filters belong to a file setup, not a client. An iFilter_ID of 0 returns every filter of
    ''' that setup, sorted by Filter_ID.
    ''' </summary>
    Sub dbGetFilter(ByRef oMyDal As valdeNia.DAL, ByRef iFileSetup_ID As Int16, Optional ByVal iFilter_ID As Int16 = 0)

        Dim sCompanyNo As String
        Dim sMySQL As String

        'Set to default company values
        sCompanyNo = "1"

        sMySQL = "SELECT * FROM Filter WHERE Company_ID = " & sCompanyNo & " AND Filesetup_ID = " & iFileSetup_ID.ToString
        If iFilter_ID > 0 Then
            sMySQL = sMySQL & " AND Filter_ID = " & iFilter_ID.ToString
        End If
        sMySQL = sMySQL & " ORDER BY Filter_ID"
        oMyDal.SQL = sMySQL

        If Not oMyDal.Reader_Execute Then
            Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
        End If

    End Sub

    ''' <summary>
    ''' Opens a reader on every DB_Profile row of company 1, in no set order.
    ''' </summary>
    Sub dbGetDBProfiles(ByRef oMyDal As valdeNia.DAL)

        Dim sCompanyNo As String
        Dim sMySQL As String

        'Set to default company values
        sCompanyNo = "1"

        sMySQL = "Select * FROM DB_Profile WHERE Company_ID = " & sCompanyNo

        oMyDal.SQL = sMySQL

        If Not oMyDal.Reader_Execute Then
            Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
        End If

    End Sub

    Sub dbGetPatternGroups(ByRef oMyDal As valdeNia.DAL, ByRef iDBProfile_ID As Int16)

        Dim sCompanyNo As String
        Dim sMySQL As String

        'Set to default company values
        sCompanyNo = "1"

        ' A profile ID of 99 drops the DBProfile_ID condition, so pattern groups of every profile
        ' are returned.
        If iDBProfile_ID = 99 Then
            sMySQL = "SELECT * FROM PatternGroup WHERE Company_ID = " & sCompanyNo & " ORDER BY Name"
        Else
            sMySQL = "SELECT * FROM PatternGroup WHERE Company_ID = " & sCompanyNo & " AND DBProfile_ID = " & iDBProfile_ID.ToString & " ORDER BY Name"
        End If

        oMyDal.SQL = sMySQL

        If Not oMyDal.Reader_Execute Then
            Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
        End If

    End Sub

    Sub dbGetPatterns(ByRef oMyDal As valdeNia.DAL, ByRef iDBProfile_ID As Int16, ByRef iPatternGroup_ID As Int16, ByRef iClient_ID As Int16)

        Dim sCompanyNo As String
        Dim sMySQL As String

        'Set to default company values
        sCompanyNo = "1"

        ' Pattern is joined to PatternGroup on company, group and DB profile so that each
        ' pattern's Description comes from its group. The rows are limited to one client, group
        ' and profile.
        sMySQL = "SELECT Description, Pattern_ID, KID FROM PatternGroup PG, Pattern P WHERE "
        sMySQL = sMySQL & "P.Company_ID = PG.Company_ID AND P.PatternGroup_ID = PG.PatternGroup_ID AND P.DBProfile_ID = PG.DBProfile_ID "
        sMySQL = sMySQL & "AND P.Company_ID = " & sCompanyNo
        sMySQL = sMySQL & " AND P.Client_ID =" & iClient_ID.ToString
        sMySQL = sMySQL & " AND P.PatternGroup_ID =" & iPatternGroup_ID.ToString
        sMySQL = sMySQL & " AND P.DBProfile_ID = " & iDBProfile_ID.ToString & " ORDER BY Description"

        oMyDal.SQL = sMySQL

        If Not oMyDal.Reader_Execute Then
            Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
        End If

    End Sub

End Module
