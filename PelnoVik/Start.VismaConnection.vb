' Opens a connection to a Visma Business database and checks two companion databases on the same
' server. ConnectToVismaBusinessDB reads the version, server, instance and credentials from a
' VismaCommandLine object. It builds a SqlClient connection string for version 16 and later, or an
' ODBC DSN string for earlier versions, and returns a connected DAL. The other two functions take
' an already connected DAL and query master.sys.databases and the Visma system database. They
' reuse that DAL's single reader, so each query closes the reader before the next SQL is assigned.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Module Start

#Region "Common functions for Visma"

    ''' <summary>
    ''' Returns a connected DAL and sets sErrorString to Nothing. On failure it never returns
    ''' normally: it fills sErrorString and then raises. With bUseLRS it uses Err.Raise number
    ''' 35001; otherwise it throws an exception prefixed with "Function: ConnectToVismaBusinessDB".
    ''' A non-empty sDefaultDatabase is appended to either connection string as ";DATABASE=".
    ''' </summary>
    Public Function ConnectToVismaBusinessDB(ByVal bTest As Boolean, ByRef sErrorString As String, ByVal bUseLRS As Boolean, Optional ByVal sDefaultDatabase As String = "") As valdeNia.DAL
        ' ==================================================================
        ' Connect to given Visma database;
        ' Return vbBabel.DAL-object_Mydal;
        Dim oMYDal_VB As valdeNia.DAL ' Dataconnection to Visma Business / Enterprise
        Dim oMyDal_BB As valdeNia.DAL ' Dataconnection to PelnoVik
        Dim sProvider As String
        Dim sRegistry As String
        Dim nField, i As Double
        Dim sConString As String
        Dim sOldFilter As String
        Dim bAllFound As Boolean
        Dim sAccountSQL As String
        Dim sSpecial As String
        Dim sErrorMessage As String
        Dim oVismaCmdLine As VismaCommandLine
        ' Set True just before the DAL is created. The handler uses it to tell a failure while
        ' connecting (message 35002) from an earlier failure (message 35003).
        Dim bVisma_OK As Boolean = False
        Dim sVersion As String = ""

        Try

            ' Added 18.10.2017
            ' Need to find out if V16 or later (with bankdatabase) or earlier;

            oVismaCmdLine = New VismaCommandLine
            ' The ODBC name is only used as the DSN in the pre-16 branch; the version 16+ branch
            ' overwrites it.
            sConString = oVismaCmdLine.ODBCName
            sVersion = oVismaCmdLine.Version

            ' Val reads the leading number of the first two characters. For example, "16.10" gives
            ' 16 and takes the SqlClient branch, "9.5" gives 9 and an empty version gives 0, and
            ' both of those take the ODBC branch.
            If Val(Left(sVersion, 2)) >= 16 Then
                ' 04.04.2019 added next If
                If System.Configuration.ConfigurationManager.AppSettings("VismaSQLWINAUTH") = "TRUE" Then
                    sConString = "Server=myServerAddress;Integrated Security=SSPI;"
                Else
                    sConString = "Server=myServerAddress;UID=UID;PWD=PWD;"
                End If
                ' The placeholders include the "=" so the UID= and PWD= keys themselves are kept.
                ' For example, "UID=UID" with UID "sa" becomes "UID=sa". In the
                ' integrated-security string these replacements find nothing.
                sConString = VB.Replace(sConString, "=UID", "=" & oVismaCmdLine.UID)
                sConString = VB.Replace(sConString, "=PWD", "=" & oVismaCmdLine.PWD)
                sConString = VB.Replace(sConString, "=myServerAddress", "=" & oVismaCmdLine.Server)

                bVisma_OK = True
                oMYDal_VB = New valdeNia.DAL ' Dataconnection
                oMYDal_VB.Provider = valdeNia.DAL.ProviderType.SqlClient
                oMYDal_VB.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
                If EmptyString(sDefaultDatabase) Then
                    oMYDal_VB.Connectionstring = sConString
                Else
                    ' Needed for Visma V16+ to get connected to PelnoVik
                    oMYDal_VB.Connectionstring = sConString & ";DATABASE=" & sDefaultDatabase
                End If

                ' A False result is turned into an exception so that the handler builds the user
                ' message from the DAL's ErrorMessage.
                If oMYDal_VB.ConnectToDB() = False Then
                    Throw New Exception(oMYDal_VB.ErrorMessage)
                End If
            Else
                ' Find connectionstring from Registry
                If EmptyString(sConString) Then
                    ' Starts False here, so if anything fails before the DAL is created, the
                    ' handler reports message 35003.
                    bVisma_OK = False
                    sRegistry = "SOFTWARE\\Wow6432Node\\Visma\\Visma Business\\" & oVismaCmdLine.Instance & "\\Database"

                    If EmptyString(sConString) Then
                        sRegistry = "SOFTWARE\\Visma\\Visma Business\\" & oVismaCmdLine.Instance & "\\Database"
                    End If

                    If EmptyString(sConString) Then
                        sRegistry = "SOFTWARE\\Wow6432Node\\Visma\\Visma Business\\" & oVismaCmdLine.Instance & "\\Database"
                    End If

                    If EmptyString(sConString) Then
                        ' Falls back to the DSN name "VismaBusiness" when the command line
                        ' supplied no ODBC name.
                        sConString = "VismaBusiness"
                    End If
                End If

                ' For example, ODBC name "VB", UID "sa" and PWD "x" give "DSN=VB;UID=sa;PWD=x".
                sConString = "DSN=" & sConString & ";UID=UID;PWD=PWD"
                sConString = VB.Replace(sConString, "=UID", "=" & oVismaCmdLine.UID)
                sConString = VB.Replace(sConString, "=PWD", "=" & oVismaCmdLine.PWD)

                bVisma_OK = True
                oMYDal_VB = New valdeNia.DAL ' Dataconnection
                oMYDal_VB.Provider = valdeNia.DAL.ProviderType.ODBC
                oMYDal_VB.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
                If EmptyString(sDefaultDatabase) Then
                    oMYDal_VB.Connectionstring = sConString
                Else
                    ' Needed for Visma V16+ to get connected to PelnoVik
                    oMYDal_VB.Connectionstring = sConString & ";DATABASE=" & sDefaultDatabase
                End If

                If oMYDal_VB.ConnectToDB() = False Then
                    Throw New Exception(oMYDal_VB.ErrorMessage)
                End If
            End If

            ' Released only on success; the handler below still reads Instance from this object.
            oVismaCmdLine = Nothing

            sErrorString = Nothing
            ConnectToVismaBusinessDB = oMYDal_VB

        Catch ex As Exception

            If bUseLRS Then
                sErrorMessage = LRSCommon(35001) '"Klarte ikke å lese fra Visma-databasen.")
                If bVisma_OK Then
                    ' The LRS variant puts a blank line before the exception text; the other
                    ' variant does not.
                    sErrorMessage = sErrorMessage & vbCrLf & vbCrLf & LRSCommon(35002) & vbCrLf & "Instance: " & oVismaCmdLine.Instance & vbCrLf & vbCrLf & ex.Message
                Else
                    sErrorMessage = sErrorMessage & vbCrLf & vbCrLf & LRSCommon(35003) & vbCrLf & "Instance: " & oVismaCmdLine.Instance & vbCrLf & vbCrLf & ex.Message
                End If
                sErrorString = sErrorMessage
                Err.Raise(35001, , sErrorMessage)
            Else
                sErrorMessage = LRSCommon(35001) '"Klarte ikke å lese fra Visma-databasen.")
                If bVisma_OK Then
                    sErrorMessage = sErrorMessage & vbCrLf & vbCrLf & LRSCommon(35002) & vbCrLf & "Instance: " & oVismaCmdLine.Instance & vbCrLf & ex.Message
                Else
                    sErrorMessage = sErrorMessage & vbCrLf & vbCrLf & LRSCommon(35003) & vbCrLf & "Instance: " & oVismaCmdLine.Instance & vbCrLf & ex.Message
                End If
                sErrorString = sErrorMessage
                Throw New Exception("Function: " & System.Reflection.MethodBase.GetCurrentMethod.Name & vbCrLf & sErrorString)
            End If

            If Not oMYDal_VB Is Nothing Then
                '-------- fix for dataadapter
                oMYDal_VB.Close()
                oMYDal_VB = Nothing
            End If
            If Not oVismaCmdLine Is Nothing Then
                oVismaCmdLine = Nothing
            End If

        End Try

    End Function

    ''' <summary>
    ''' Makes sure the PelnoVik database sBBDatabase exists, creating it through Visma_CreateBBDb
    ''' when absent. Then returns True only if bbProfileGroup has at least one row. Errors are
    ''' re-raised with the current SQL appended.
    ''' </summary>
    Public Function Visma_PelnoVikProfileGroupExists(ByVal omyDal As valdeNia.DAL, ByVal sBBDatabase As String, ByVal sSystemDatabase As String, ByVal sUser As String) As Boolean

        ' Exceptions thrown below also land in the handler, which re-raises them with the current
        ' SQL attached.
        On Error GoTo Visma_ProfileGroupExists_Err
        Dim sSQL As String

        ' Single quotes in the name are doubled to keep the N'' literal intact, so O'Brien becomes
        ' O''Brien.
        sSQL = "SELECT name FROM master.sys.databases WHERE name = N'" & Replace(sBBDatabase, "'", "''") & "'"

        omyDal.SQL = sSQL
        If omyDal.Reader_Execute Then
            If omyDal.Reader_HasRows Then
                ' Foundsomething, all is OK
            Else
                ' Cleared so that an error raised while creating the database is reported without
                ' the existence query appended.
                sSQL = ""
                ' The reader must be closed before Visma_CreateBBDb reuses the same DAL.
                omyDal.Reader_Close()
                ' "New" database for PelnoVik, create all tables
                If Visma_CreateBBDb(omyDal, sBBDatabase, sSystemDatabase, sUser) Then

                End If
            End If
        Else
            Throw New Exception(LRSCommon(45002) & omyDal.ErrorMessage)
        End If

        ' Closes the existence-check reader; on the create path it was already closed above.
        omyDal.Reader_Close()

        ' Now bbProfileGroup table is OK, read exists
        sSQL = "SELECT * FROM " & sBBDatabase & ".dbo.bbProfileGroup ORDER BY Name"

        omyDal.SQL = sSQL
        If omyDal.Reader_Execute Then
            If omyDal.Reader_HasRows Then
                ' Only the presence of at least one row matters; the ORDER BY does not affect the
                ' result.
                Visma_PelnoVikProfileGroupExists = True
            Else
                Visma_PelnoVikProfileGroupExists = False
            End If
        Else
            Throw New Exception(LRSCommon(45002) & omyDal.ErrorMessage)
        End If

        omyDal.Reader_Close()

        Exit Function

Visma_ProfileGroupExists_Err:

        ' Appends the SQL that was running when the error occurred, unless it was cleared before
        ' database creation.
        If Not EmptyString(sSQL) Then
            Err.Raise(Err.Number, "Visma_PelnoVikProfileGroupExists", Err.Description & vbCrLf & "SQL: " & sSQL)
        Else
            Err.Raise(Err.Number, "Visma_PelnoVikProfileGroupExists", Err.Description)

        End If


    End Function
    ''' <summary>
    ''' Reads the database name EftDbNm from the EftInf row with PK 1 in the system database, then
    ''' checks that a database with that name exists on the server. Returns True only when both the
    ''' row and the database are found. sCXDatabase receives the name even if the database is
    ''' missing. Query failures throw and are not caught here.
    ''' </summary>
    Public Function Visma_FindCXDatabase(ByRef oMYDal As valdeNia.DAL, ByRef sSystemDatabase As String, ByRef sCXDatabase As String) As Boolean
        Dim sSQL As String
        Dim bFound As Boolean

        bFound = False

        sSQL = "SELECT EftDbNm FROM " & sSystemDatabase & ".dbo.EftInf WHERE PK = 1"
        oMYDal.SQL = sSQL
        If oMYDal.Reader_Execute Then
            If oMYDal.Reader_HasRows Then
                ' Exit Do limits this to the first record. If HasRows is true but no record is
                ' read, bFound stays False.
                Do While oMYDal.Reader_ReadRecord
                    sCXDatabase = oMYDal.Reader_GetString("EftDbNm", True)
                    ' Closed before the DAL is reused for the existence query.
                    oMYDal.Reader_Close()

                    ' Same quote doubling as in the profile-group check, so names containing '
                    ' still match.
                    sSQL = "SELECT name FROM master.sys.databases WHERE name = N'" & Replace(sCXDatabase, "'", "''") & "'"
                    oMYDal.SQL = sSQL
                    If oMYDal.Reader_Execute Then
                        If oMYDal.Reader_HasRows Then
                            bFound = True
                        Else
                            ' not found - returns bFound = false
                            bFound = False
                        End If
                    Else
                        Throw New Exception(LRSCommon(45002) & oMYDal.ErrorMessage)
                    End If
                    Exit Do
                Loop
            Else
                bFound = False
            End If
        Else
            Throw New Exception(LRSCommon(45002) & oMYDal.ErrorMessage)
        End If

        ' Closes whichever reader is still open: the existence query's reader, or the EftInf one
        ' when it returned no rows.
        oMYDal.Reader_Close()

        Visma_FindCXDatabase = bFound

    End Function
#End Region

End Module
