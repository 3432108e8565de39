' Stand-in for SQL Server (the host of Visma Business, reached by the DAL over SqlClient, and of a
' program database that File, create SQL Server database makes over OLE DB, Provider=sqloledb):
' each database is an SQLite file <name>.db in the folder that the connection string's Server (or
' Data Source) names (a name without a folder lies beside the program). A connection opens all of
' them at once, each under its name, so that the code's <database>.dbo.<table> names reach them;
' CREATE DATABASE makes a new file, which the other connections open at their next statement. Rows are read through the Jet
' stand-in's reader, typed by the columns' declared types. The T-SQL that the code sends is
' turned into SQLite's: dbo and N'' dropped, True/False as 1/0, SYSDATETIME()/GETDATE(),
' CONVERT(VARCHAR(n), date, 112/114), ISNULL, SubString, master.sys.databases and
' <database>.sys.views, (max) sizes; SET, constraints and the table options are ignored, and
' IF EXISTS (...) ... ELSE ... runs the branch its test gives. USE, or OLE DB's Initial Catalog,
' names the database that a table made without its database's name goes into.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.Common
Imports System.IO
Imports System.Text.RegularExpressions

Namespace SqlServerStandIn

    Public Class SqlServerFactory
        Inherits DbProviderFactory

        Public Shared ReadOnly Instance As New SqlServerFactory

        Public Overrides Function CreateConnection() As DbConnection
            Return New SqlServerConnection
        End Function
        Public Overrides Function CreateCommand() As DbCommand
            Return New SqlServerCommand
        End Function
        Public Overrides Function CreateParameter() As DbParameter
            Return DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateParameter
        End Function
    End Class

    Public Class SqlServerConnection
        Inherits DbConnection

        Friend Inner As DbConnection
        Private sConnectionString As String = ""
        Private sDatabase As String = ""
        Private ReadOnly aAttached As New HashSet(Of String)

        Public Overrides Property ConnectionString As String
            Get
                Return sConnectionString
            End Get
            Set(ByVal value As String)
                sConnectionString = value
            End Set
        End Property

        ' The folder of the server's databases.
        Friend Function Folder() As String
            Dim b As New DbConnectionStringBuilder
            Dim sServer As String = ""
            b.ConnectionString = sConnectionString
            If b.ContainsKey("Server") Then sServer = CStr(b("Server"))
            If b.ContainsKey("DATABASE") Then sDatabase = CStr(b("DATABASE"))
            ' OLE DB's names: Data Source is the server, Initial Catalog the database.
            If b.ContainsKey("Data Source") Then sServer = CStr(b("Data Source"))
            If b.ContainsKey("Initial Catalog") Then sDatabase = CStr(b("Initial Catalog"))
            If Path.DirectorySeparatorChar = "/"c Then sServer = sServer.Replace("\"c, "/"c)
            If Not Path.IsPathRooted(sServer) Then sServer = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sServer)
            Return sServer
        End Function

        Public Overrides Sub Open()
            Dim sFolder As String = Folder()
            If Not Directory.Exists(sFolder) Then Throw New InvalidOperationException("SQL Server not found: " & sFolder)
            Inner = DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection
            Inner.ConnectionString = "Data Source=:memory:;Version=3"
            Inner.Open()
            aAttached.Clear()
            AttachNew()
        End Sub

        ' The databases made since the connection opened (by another connection) are opened too.
        Friend Sub AttachNew()
            For Each sFile As String In Directory.GetFiles(Folder(), "*.db")
                If Not aAttached.Contains(Path.GetFileNameWithoutExtension(sFile).ToUpperInvariant) Then Attach(sFile)
            Next
        End Sub

        Friend Sub Attach(ByVal sFile As String)
            aAttached.Add(Path.GetFileNameWithoutExtension(sFile).ToUpperInvariant)
            Using c As DbCommand = Inner.CreateCommand
                c.CommandText = "ATTACH DATABASE '" & sFile.Replace("'", "''") & "' AS [" & Path.GetFileNameWithoutExtension(sFile) & "]"
                c.ExecuteNonQuery()
            End Using
        End Sub

        Public Overrides Sub Close()
            If Inner IsNot Nothing Then Inner.Close()
        End Sub
        Public Overrides ReadOnly Property State As ConnectionState
            Get
                If Inner Is Nothing Then Return ConnectionState.Closed
                Return Inner.State
            End Get
        End Property
        Public Overrides ReadOnly Property Database As String
            Get
                Return sDatabase
            End Get
        End Property
        Public Overrides ReadOnly Property DataSource As String
            Get
                Return Folder()
            End Get
        End Property
        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return "16.0"
            End Get
        End Property
        Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
            sDatabase = databaseName
        End Sub
        Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
            Return Inner.BeginTransaction()
        End Function
        Protected Overrides Function CreateDbCommand() As DbCommand
            Dim c As New SqlServerCommand
            c.Connection = Me
            Return c
        End Function
    End Class

    Public Class SqlServerCommand
        Inherits DbCommand

        Private oConnection As SqlServerConnection
        Private oTransaction As DbTransaction
        Private ReadOnly oParameters As DbParameterCollection = DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateCommand.Parameters

        Public Overrides Property CommandText As String = ""
        Public Overrides Property CommandTimeout As Integer = 30
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource
        Protected Overrides Property DbConnection As DbConnection
            Get
                Return oConnection
            End Get
            Set(ByVal value As DbConnection)
                oConnection = value
            End Set
        End Property
        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return oTransaction
            End Get
            Set(ByVal value As DbTransaction)
                oTransaction = value
            End Set
        End Property
        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return oParameters
            End Get
        End Property
        Protected Overrides Function CreateDbParameter() As DbParameter
            Return DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateParameter
        End Function
        Public Overrides Sub Cancel()
        End Sub
        Public Overrides Sub Prepare()
        End Sub

        ' The statement to run on SQLite; Nothing when the statement was handled here.
        Private Function Statement(ByVal sSQL As String) As String
            Dim m As Match
            sSQL = sSQL.Trim
            If Regex.IsMatch(sSQL, "^SET\s", RegexOptions.IgnoreCase) Then Return Nothing
            If Regex.IsMatch(sSQL, "^ALTER\s+TABLE\s.*\sCONSTRAINT\s", RegexOptions.IgnoreCase Or RegexOptions.Singleline) Then Return Nothing
            m = Regex.Match(sSQL, "^CREATE\s+DATABASE\s+\[?(\w+)\]?\s*$", RegexOptions.IgnoreCase)
            If m.Success Then
                Dim sFile As String = Path.Combine(oConnection.Folder(), m.Groups(1).Value & ".db")
                If File.Exists(sFile) Then Throw New InvalidOperationException("Database '" & m.Groups(1).Value & "' already exists.")
                oConnection.Attach(sFile)
                Return Nothing
            End If
            m = Regex.Match(sSQL, "^USE\s+\[?(\w+)\]?$", RegexOptions.IgnoreCase)
            If m.Success Then
                oConnection.ChangeDatabase(m.Groups(1).Value)
                Return Nothing
            End If
            m = Regex.Match(sSQL, "^IF\s+EXISTS\s*\((.*?)\)\s*(UPDATE\s.*?|INSERT\s.*?|DELETE\s.*?)\s+ELSE\s+(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If m.Success Then
                Using c As DbCommand = Inner(Statement(m.Groups(1).Value))
                    Using r As DbDataReader = c.ExecuteReader
                        Return Statement(If(r.Read, m.Groups(2).Value, m.Groups(3).Value))
                    End Using
                End Using
            End If
            sSQL = Regex.Replace(sSQL, "\bmaster\.sys\.databases\b", "(SELECT name FROM pragma_database_list)", RegexOptions.IgnoreCase)
            sSQL = Regex.Replace(sSQL, "\b(\w+)\.sys\.views\b", "$1.sqlite_master", RegexOptions.IgnoreCase)
            sSQL = Regex.Replace(sSQL, "\.\[?dbo\]?\.", ".", RegexOptions.IgnoreCase)
            sSQL = Regex.Replace(sSQL, "(^|[^\w.])\[dbo\]\.", "$1", RegexOptions.IgnoreCase)
            sSQL = Regex.Replace(sSQL, "(^|[^\w'])N'", "$1'")
            sSQL = Regex.Replace(sSQL, "'True'", "1", RegexOptions.IgnoreCase)
            sSQL = Regex.Replace(sSQL, "'False'", "0", RegexOptions.IgnoreCase)
            sSQL = Regex.Replace(sSQL, "CONVERT\s*\(\s*VARCHAR\s*\(\s*8\s*\)\s*,\s*SYSDATETIME\(\)\s*,\s*112\s*\)", "strftime('%Y%m%d','now','localtime')", RegexOptions.IgnoreCase)
            sSQL = Regex.Replace(sSQL, "CONVERT\s*\(\s*VARCHAR\s*\(\s*5\s*\)\s*,\s*SYSDATETIME\(\)\s*,\s*114\s*\)", "strftime('%H:%M','now','localtime')", RegexOptions.IgnoreCase)
            sSQL = Regex.Replace(sSQL, "\b(SYSDATETIME|GETDATE)\(\)", "datetime('now','localtime')", RegexOptions.IgnoreCase)
            sSQL = Regex.Replace(sSQL, "\bISNULL\s*\(", "IFNULL(", RegexOptions.IgnoreCase)
            sSQL = Regex.Replace(sSQL, "\bSubString\s*\(", "substr(", RegexOptions.IgnoreCase)
            sSQL = Regex.Replace(sSQL, "\)\s*WITH\s*\([^)]*\)\s*ON\s*\[PRIMARY\]", ")", RegexOptions.IgnoreCase)
            sSQL = Regex.Replace(sSQL, "\s*ON\s*\[PRIMARY\]", "", RegexOptions.IgnoreCase)
            sSQL = Regex.Replace(sSQL, "\b(NON)?CLUSTERED\b", "", RegexOptions.IgnoreCase)
            sSQL = Regex.Replace(sSQL, "\]\s*\(\s*max\s*\)", "]", RegexOptions.IgnoreCase)
            ' A key named after the last column, without a comma, is a table constraint.
            sSQL = Regex.Replace(sSQL, "\s+CONSTRAINT\s+\[?\w+\]?\s+PRIMARY\s+KEY\s*\(", ", PRIMARY KEY (", RegexOptions.IgnoreCase)
            ' A table named without its database goes into the connection's database.
            If oConnection.Database <> "" Then sSQL = Regex.Replace(sSQL, "^CREATE\s+TABLE\s+(\[?\w+\]?)\s*\(", "CREATE TABLE [" & oConnection.Database & "].$1 (", RegexOptions.IgnoreCase)
            Return sSQL
        End Function

        Private Function Inner(ByVal sSQL As String) As DbCommand
            If oConnection Is Nothing OrElse oConnection.State <> ConnectionState.Open Then
                Throw New InvalidOperationException("The connection is not open.")
            End If
            oConnection.AttachNew()
            Dim c As DbCommand = oConnection.Inner.CreateCommand
            c.CommandText = sSQL
            For Each p As DbParameter In oParameters
                Dim q As DbParameter = c.CreateParameter
                q.ParameterName = p.ParameterName
                q.Value = p.Value
                c.Parameters.Add(q)
            Next
            Return c
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Dim sSQL As String = Statement(CommandText)
            If sSQL Is Nothing Then Return -1
            Using c As DbCommand = Inner(sSQL)
                ' SQL Server counts the rows of INSERT, UPDATE and DELETE; other statements give -1.
                Dim iRows As Integer = c.ExecuteNonQuery
                Return If(Regex.IsMatch(sSQL, "^(INSERT|UPDATE|DELETE)\s", RegexOptions.IgnoreCase), iRows, -1)
            End Using
        End Function
        Public Overrides Function ExecuteScalar() As Object
            Using c As DbCommand = Inner(Statement(CommandText))
                Return c.ExecuteScalar
            End Using
        End Function
        Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
            ' The rows as the Jet stand-in gives them: typed by the columns' declared types.
            Dim c As DbCommand = Inner(Statement(CommandText))
            Return New JetStandIn.JetDataReader(c.ExecuteReader(behavior), c)
        End Function
    End Class

End Namespace
