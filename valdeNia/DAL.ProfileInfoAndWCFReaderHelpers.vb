' Translates database and WCF column type names into integer field-type codes. It also loads the
' ERP connection string, credentials, provider type and Oracle flag into shared class fields,
' reading them from a profile database opened through OleDb. RetrieveERPDBProfileInfo reads a
' DB_Profile row and RetrieveArchiveInfo reads a Company row into the same fields, so whichever
' runs last decides which database the class talks to afterwards. Credentials are taken from a row
' only while sERPUID or sERPPWD is still empty, and Close empties both so the next load fills them
' again. Depending on bShowErrorMessage, most failures are either shown in a message box or stored
' in sErrorMessage, while BB_SetVersion throws to its caller; under Option Compare Text every =
' comparison of strings here ignores case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Data.Common
Imports vbLog.Logging
Imports System.Transactions
Imports System.Text

Imports valdeNia.BabelFiles
Imports valdeNia.Payment
Imports valdeNia.DataAccess
Imports VB = Microsoft.VisualBasic
' XNET 28.10.2013
Imports System.Security.Cryptography
Imports System.Diagnostics.StackFrame

Imports System.Data.SqlClient

Partial Public Class DAL


#Region "Constants"

    ''' <summary>
    ''' Code that GetFieldType gives for UNIQUEIDENTIFIER and DBTYPE_R4 columns.
    ''' </summary>
    Public Const FieldType_Value As Integer = 41

#End Region

#Region "Properties"

    ''' <summary>
    ''' Maps a provider or SQL type name to a field-type code through the first matching Case:
    ''' "nvarchar" gives 1, "money" gives 14 and "bigint" gives 15. An unknown name yields 0 on both
    ''' error paths, because FieldType is never assigned before the throw.
    ''' </summary>
    Private Function GetFieldType(ByVal s As String) As Integer
        Dim FieldType As Integer
        Try
            Select Case s.ToUpper
                Case "UNIQUEIDENTIFIER", "DBTYPE_R4"
                    FieldType = FieldType_Value
                Case "WVARCHAR", "DBTYPE_WVARCHAR", "DBTYPE_WCHAR", "DBTYPE_WLONGVARCHAR", "NVARCHAR", "NVARCHAR2", "VARCHAR", "CHAR", "VARCHAR2", "SQL_VARCHAR", "DBTYPE_VARCHAR", "UDD_BANKNUMBER", "NCHAR", "NTEXT", "DBTYPE_CHAR"
                    FieldType = 1
                Case "NUMERIC", "DECIMAL", "MONEY", "DBTYPE_NUMERIC", "DBTYPE_VARNUMERIC", "NUMBER"
                    FieldType = 14
                Case "DOUBLE", "DBTYPE_R8", "FLOAT", "SQL_DOUBLE", "DOUBLE PRECISION"
                    ' "float" gives 12, but gives 14 like NUMERIC once the profile has marked the
                    ' database as Oracle, so RetrieveERPDBProfileInfo must run before columns are
                    ' typed.
                    If bThisIsOracle Then
                        FieldType = 14
                    Else
                        FieldType = 12
                    End If
                Case "TINYINT", "DBTYPE_UI1"
                    FieldType = 22
                Case "DBTYPE_I2", "SMALLINT"
                    FieldType = 13
                Case "DBTYPE_I4", "INT", "INTEGER", "TINYINT", "SQL_VARIANT", "SYSTEM.INT32", "INT32", "SQL_INTEGER", "INT IDENTITY"
                    FieldType = 11
                Case "BIGINT", "DBTYPE_CY", "DBTYPE_I8", "BIGINT IDENTITY"
                    FieldType = 15
                Case "DBTYPE_BOOL", "BIT", "SQL_BIT", "YESNO"
                    FieldType = 21
                Case "DBTYPE_DATE", "DATETIME", "FIN_DATE", "DATE", "SQL_TYPE_DATE", "SQL_TYPE_TIMESTAMP", "TIMESTAMP", "DBTYPE_DBTIMESTAMP", "SMALLDATETIME"
                    FieldType = 31
                Case Else

                    ' OTHER
                    ' or rather our database naming-creativity
                    If s.ToUpper.Substring(0, 4) = "FIN_" Or s = "UDD_paycodes" Then
                        FieldType = 1
                    Else
                        ' Any other name throws, so the catch below reports it and the function
                        ' returns 0.
                        Throw New Exception(LRS(70008, s) & vbCrLf & vbCrLf & LRS(10016))
                    End If

            End Select

        Catch ex As Exception

            ' With bShowErrorMessage the box is shown and execution falls through to Return with
            ' FieldType still 0; otherwise the message and the last SQL held in sMySQL are kept in
            ' sErrorMessage.
            If bShowErrorMessage Then
                MsgBox(ex.Message, MsgBoxStyle.Critical, LRS(70007))
            Else
                sErrorMessage = LRS(70007) & ex.Message & vbCrLf & vbCrLf & "SQL:" & sMySQL
                FieldType = 0
                Exit Function
            End If

        End Try

        Return FieldType

    End Function

#End Region

#Region "Private procedures"

    'Retrieve specific information for the running ERP
    '-------------------------------------------------
    Private Function RetrieveERPDBProfileInfo(ByVal sConnectionString As String) As Boolean
        ' Reads the DB_Profile row selected by iCompany_ID and iDBProfile_ID and stores its
        ' connection string, credentials, provider type and Oracle flag in the class fields used
        ' for later ERP access, so both ids must be set before the call.
        Dim cnProfile As DbConnection
        Dim com As DbCommand
        Dim sT As String = ""
        Dim r As DbDataReader
        Dim sName As String = ""
        Dim sDBProfile_ID As String = ""
        Dim bRetrieveRSWithOpen As Object = True
        Dim iCursorType As Integer
        Dim iLockType As Integer
        Dim iCursorLocation As Integer
        Dim iDBType As Integer

        Try

            ' Any id below 0.1, such as an unset 0, stops the method before a connection is
            ' opened.
            If iCompany_ID < 0.1 Then
                Throw New Exception(LRS(70009))
            End If

            If iDBProfile_ID < 0.1 Then
                Throw New Exception(LRS(70010))
            End If

            ' The profile database is always reached through the OleDb provider, whatever provider
            ' the loaded profile names for the ERP itself.
            Dim factory As DbProviderFactory = System.Data.OleDb.OleDbFactory.Instance

            cnProfile = factory.CreateConnection

            cnProfile.ConnectionString = sConnectionString

            cnProfile.Open()

            sT = "Select Constring1, Constring2, UID, "
            sT = sT & "PWD, DBProfile_ID, Name, RetrieveRSWithOpen, CursorType, LockType, CursorLocation, ProviderType, DatabaseType "
            sT = sT & "FROM DB_Profile WHERE Company_ID = " & iCompany_ID.ToString & " AND DBProfile_ID = " & iDBProfile_ID

            com = cnProfile.CreateCommand
            com.CommandText = sT
            com.CommandType = CommandType.Text
            r = com.ExecuteReader

            ' If several rows match, each Read overwrites the same fields and the last row wins;
            ' no row at all raises the not-found message.
            If r.HasRows Then
                ' Return information
                Do While r.Read()
                    ' The ERP connection string is stored split over two columns and rebuilt by
                    ' joining them, e.g. "Provider=P;" & "Data Source=S".
                    sERPConnectionString = r.GetString(0) & r.GetString(1)
                    '14.02.2022
                    If sERPUID = "" Then
                        ' vbBabelAPI must pass UserID and PWD
                        sERPUID = r.GetString(2)
                    Else
                        ' Leave UID if passed
                    End If
                    ' A password already supplied by the caller is kept; only an empty one is
                    ' replaced, and the stored value is passed through BBDecrypt first.
                    If sERPPWD = "" Then
                        sERPPWD = vb_Utils.BBDecrypt(r.GetString(3), 3) ' 3 new Passwords set central
                    Else
                        ' Leave PWD if passed
                    End If
                    sDBProfile_ID = CStr(r.GetInt32(4))
                    sName = r.GetString(5)
                    ' A NULL RetrieveRSWithOpen counts as False, and NULL cursor, lock or location
                    ' settings leave those integers at 0.
                    If Not r.IsDBNull(6) Then
                        bRetrieveRSWithOpen = r.GetBoolean(6)
                    Else
                        bRetrieveRSWithOpen = False
                    End If

                    If Not r.IsDBNull(7) Then
                        iCursorType = r.GetInt32(7)
                    End If
                    If Not r.IsDBNull(8) Then
                        iLockType = r.GetInt32(8)
                    End If
                    If Not r.IsDBNull(9) Then
                        iCursorLocation = r.GetInt32(9)
                    End If
                    ' ProviderType is read without a NULL check, so a NULL there makes GetInt32
                    ' throw and ends in the catch below.
                    eProviderType = r.GetInt32(10)

                    'Check if WCF Serviceref has been assigned...
                    If Not RunTime() Then
                        If eProviderType = ProviderType.WCF Then
                        End If
                    End If

                    ' A DatabaseType of 2 raises bThisIsOracle, which changes how GetFieldType
                    ' codes the DOUBLE family; this method only sets the flag and never clears it.
                    iDBType = r.GetInt32(11)
                    ' NB! See enumDatabaseType for some DB-types
                    If iDBType = 2 Then
                        bThisIsOracle = True
                    End If

                Loop
            Else
                Throw New Exception(LRS(70011))
            End If

            r.Close()
            r = Nothing
            com.Dispose()
            cnProfile.Close()
            cnProfile.Dispose()

        Catch ex As Exception

            ' A failure can occur before r, com or cnProfile is assigned, so each one is checked
            ' for Nothing before it is released.
            If Not r Is Nothing Then
                r.Close()
                r = Nothing
            End If
            If Not com Is Nothing Then
                com.Dispose()
            End If
            If Not cnProfile Is Nothing Then
                cnProfile.Close()
                cnProfile = Nothing
            End If
            ' The error text joins two LRS messages with the exception text and goes to a message
            ' box or sErrorMessage; nothing is rethrown, so callers have to inspect sErrorMessage.
            Dim sErrDescription As String = ""
            sErrDescription = LRS(70001)
            sErrDescription = sErrDescription & vbCrLf & vbCrLf & LRS(70002) & vbCrLf & ex.Message

            If bShowErrorMessage Then
                MsgBox(sErrDescription, MsgBoxStyle.Critical, LRS(70007))
            Else
                sErrorMessage = sErrDescription
            End If

        End Try

        If Not r Is Nothing Then
            r.Close()
            r = Nothing
        End If
        If Not com Is Nothing Then
            com.Dispose()
        End If
        If Not cnProfile Is Nothing Then
            cnProfile.Close()
            cnProfile = Nothing
        End If

    End Function
    'Retrieve Archive specific information for the running ERP
    '---------------------------------------------------------
    Private Function RetrieveArchiveInfo(ByVal sConnectionString As String) As Boolean
        ' Loads the archive connection string, credentials and provider from the Company row for
        ' iCompany_ID into the same ERP fields, so after this call the class talks to the archive
        ' database; only iCompany_ID has to be set.
        Dim cnDatabase As DbConnection
        Dim sT As String = ""
        Dim com As DbCommand
        Dim r As DbDataReader
        Dim sName As String = ""
        Dim bRetrieveRSWithOpen As Object = True
        Dim iCursorType As Integer = 0
        Dim iLockType As Integer = 0
        Dim iCursorLocation As Integer = 0

        Try

            If iCompany_ID < 0.1 Then
                Throw New Exception(LRS(70009))
            End If

            Dim factory As DbProviderFactory = System.Data.OleDb.OleDbFactory.Instance

            cnDatabase = factory.CreateConnection

            cnDatabase.ConnectionString = sConnectionString

            cnDatabase.Open()

            sT = "SELECT ArchiveConnString, "

            'Plan on introducing Archive-UID/PWD in Company

            sT = sT & "ArchiveUID, ArchivePWD, ArchiveProvider "
            sT = sT & "FROM Company WHERE Company_ID = " & iCompany_ID.ToString

            com = cnDatabase.CreateCommand
            com.CommandText = sT
            com.CommandType = CommandType.Text
            r = com.ExecuteReader

            If r.HasRows Then
                ' Return information
                Do While r.Read()

                    ' Unlike the profile, the archive connection string is held in one column and
                    ' replaces sERPConnectionString outright.
                    sERPConnectionString = r.GetString(0)
                    '14.02.2022
                    If sERPUID = "" Then
                        ' vbBabelAPI must pass UserID and PWD
                        If r.IsDBNull(1) Then
                            ' A NULL ArchiveUID is stored as an empty user id instead of letting
                            ' GetString throw.
                            sERPUID = ""
                        Else
                            sERPUID = r.GetString(1)
                        End If
                    Else
                        ' Leave UID if passed
                    End If
                    ' As with the profile, a password supplied by the caller is kept, and a stored
                    ' one goes through BBDecrypt.
                    If sERPPWD = "" Then
                        If r.IsDBNull(2) Then
                            sERPUID = "" ' 06.03.2024
                        Else
                            sERPPWD = vb_Utils.BBDecrypt(r.GetString(2), 3)
                        End If

                    Else
                        ' Leave PWD if passed
                    End If

                    ' ArchiveProvider overwrites whatever provider type RetrieveERPDBProfileInfo
                    ' set earlier.
                    eProviderType = r.GetInt32(3)

                    bRetrieveRSWithOpen = True

                Loop
            Else
                Throw New Exception(LRS(70011))
            End If

            r.Close()
            r = Nothing
            com.Dispose()

            cnDatabase.Close()
            cnDatabase.Dispose()

        Catch ex As Exception

            If Not r Is Nothing Then
                r.Close()
                r = Nothing
            End If
            If Not com Is Nothing Then
                com.Dispose()
            End If
            If Not cnDatabase Is Nothing Then
                cnDatabase.Close()
                cnDatabase = Nothing
            End If
            Dim sErrDescription As String = ""
            sErrDescription = LRS(70001)
            sErrDescription = sErrDescription & vbCrLf & vbCrLf & LRS(70002) & vbCrLf & ex.Message

            If bShowErrorMessage Then
                MsgBox(sErrDescription, MsgBoxStyle.Critical, LRS(70007))
            Else
                sErrorMessage = sErrDescription
            End If

        End Try

        If Not r Is Nothing Then
            r.Close()
            r = Nothing
        End If
        If Not com Is Nothing Then
            com.Dispose()
        End If
        If Not cnDatabase Is Nothing Then
            cnDatabase.Close()
            cnDatabase = Nothing
        End If

    End Function


#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Sets VersionNo in every row of Version and requires exactly one row to change; zero or
    ''' several affected rows throw, as does a failed ExecuteNonQuery, whose details come from
    ''' ErrorMessage.
    ''' </summary>
    Public Sub BB_SetVersion(ByVal sVersion As String)

        ' Trimming the value and doubling its quotes keeps it inside the SQL literal, so " 5.1'a "
        ' is written as '5.1''a'.
        sMySQL = "UPDATE Version SET VersionNo = '" & Replace(Trim(sVersion), "'", "''") & "'"

        If ExecuteNonQuery() Then
            If RecordsAffected = 1 Then
                ' Fine

            Else
                Throw New Exception("No records affected!" & vbCrLf & ErrorMessage)
            End If
        Else
            Throw New Exception(LRSCommon(45002) & ErrorMessage)
        End If

    End Sub

    ''' <summary>
    ''' Releases the command, reader and ERP connection in that order and empties the credentials,
    ''' so a later profile or archive load reads them from the database again instead of keeping the
    ''' old ones.
    ''' </summary>
    Public Sub Close()

        sERPUID = ""
        sERPPWD = ""

        Command_Close()

        Reader_Close()
        readerWCF = Nothing

        If Not ConnERP Is Nothing Then
            ' Close is called only on a connection that is not already closed, but Dispose runs in
            ' every case before the field is cleared.
            If Not ConnERP.State = ConnectionState.Closed Then
                ConnERP.Close()
            End If
            ConnERP.Dispose()
            ConnERP = Nothing
        End If


    End Sub
#End Region

#Region "WCF Specific"
    Private Function RunWCF_Generic() As Boolean
        '21.03.2012 - MoCalled from NET, VB6 and WCF
    End Function

    ''' <summary>
    ''' Compares each column name of the reader in turn, ignoring case under Option Compare Text;
    ''' any exception thrown by the reader is reported as the column not existing.
    ''' </summary>
    Private Function ColumnWCFExist(ByVal readerWCF As ReaderWCF, ByVal columnName As String) As Boolean
        Try
            For i As Integer = 0 To readerWCF.FieldCount() - 1
                If readerWCF.GetName(i) = columnName Then
                    Return True
                End If
            Next

            Return False
        Catch ex As Exception

            Return False
        End Try
    End Function

    'Return a numeric value that stands for an enumeration of Fieldtypes
    'Added support for WCF-interface
    'XNET 12.02.2020
    Private Function GetWCFFieldType(ByVal s As String) As Integer
        ' Gives the same codes as GetFieldType for WCF type names: "String" 1, "Double" 12
        ' whatever bThisIsOracle holds, "Int" 11, "Boolean" or "Bit" 21 and "Date" 31; any other
        ' name is reported and gives 0.
        Dim FieldType As Integer
        Try
            Select Case s.ToUpper
                Case "STRING"
                    FieldType = 1
                Case "DOUBLE"
                    FieldType = 12
                Case "INT", "INTEGER"
                    FieldType = 11
                Case "BOOLEAN", "BIT"
                    FieldType = 21
                Case "DATE"
                    FieldType = 31
                Case Else

                    ' OTHER
                    Throw New Exception(LRS(70008, s) & vbCrLf & vbCrLf & LRS(10016))

            End Select

        Catch ex As Exception

            If bShowErrorMessage Then
                MsgBox(ex.Message, MsgBoxStyle.Critical, LRS(70007))
            Else
                sErrorMessage = LRS(70007) & ex.Message & vbCrLf & vbCrLf & "SQL:" & sMySQL
                FieldType = 0
                Exit Function
            End If

        End Try

        Return FieldType

    End Function

    ''' <summary>
    ''' Returns a field of a WCF reader as text. sFieldName may be a column name or an ordinal given
    ''' as a numeric string: "3" is replaced by the name of column 3, and "-1" becomes an empty
    ''' name, for which "" is returned.
    ''' </summary>
    Public Function GetWCFReaderItemAsString(ByVal ReaderWCF As ReaderWCF, ByVal sFieldName As String) As String
        Dim FieldType_Value As Integer = 0
        Dim sReturn As String = ""

        Try

            If bDebug Then
                MsgBox("QWQW - I funksjonen GetWCFReaderItemAsString")
            End If

            'Get the value of the field, sFieldName

            If IsNumeric(sFieldName) Then
                If sFieldName = "-1" Then
                    sFieldName = ""
                Else
                    sFieldName = ReaderWCF.GetName(CInt(sFieldName))
                End If
            End If

            If Not EmptyString(sFieldName) Then
                'Find the FieldTypeValue

                If sFieldName = "BBRET_Filter" Then
                    ' XNET 13.12.2010 - added next block of code, NOT to be skipped
                    ' if sFieldName = "BBRET_Filter" then we have included a format-
                    ' property in the FileSetup.FileRecords.Variables. This
                    ' means that we want to include either a fixed value or a value-
                    ' function in payment- (level 3), invoice- (level 4), or Freetext-collection (level 2)
                    ' CheckFormat and GetFormatValue are new functions (XNET 01.12.2010)
                    ' MUST return only 0 or 1
                    Dim sFormat As String = ""
                    Dim sValue As String = ""
                    ' For BBRET_Filter the value is read from the column named by that field's
                    ' format and reduced to "0" or "1": "0.00" gives "0", "2.5" gives "1", and
                    ' text that CDbl cannot read throws into the catch and gives "".
                    sFormat = ReaderWCF.GetFormat(ReaderWCF.GetOrdinal(sFieldName))
                    If Not EmptyString(sFormat) Then
                        sValue = ReaderWCF.GetString(sFormat)
                        'XNET 06.12.2011
                        If CDbl(sValue) = 0 Then
                            'XNET 06.12.2011
                            sReturn = CStr(0)
                        Else
                            'XNET 06.12.2011
                            sReturn = CStr(1)
                        End If
                    Else
                        ' 18.01.2011 Next sFieldName
                        sReturn = ReaderWCF.GetString(sFieldName)
                    End If
                Else

                    ' Any other name is first translated by GetERPName, and the value is read
                    ' under the translated name.
                    sFieldName = ReaderWCF.GetERPName(sFieldName)
                    sReturn = ReaderWCF.GetString(sFieldName)

                End If

            End If

        Catch ex As Exception

            ' Errors are not rethrown; the result is "" on both paths, because sReturn is still
            ' empty whenever a step inside the Try fails.
            If bShowErrorMessage Then
                MsgBox(ex.Message, MsgBoxStyle.Critical, LRS(70007))
            Else
                sErrorMessage = LRS(70007) & ex.Message & vbCrLf & vbCrLf & "SQL:" & sMySQL
                sReturn = ""
                Return sReturn
            End If

        End Try

        Return sReturn

    End Function

    Friend Function RunWCF_EvriTor(ByVal sNameOfRule As String, ByVal sWCF As String) As Boolean

    End Function


#End Region

End Class
