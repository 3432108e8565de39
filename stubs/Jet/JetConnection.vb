' Stand-in for the Jet/ACE OLE DB engine (the program's own Access database): a connection that
' opens the file named by the OLE DB connection string's Data Source as an SQLite database
' (the file keeps its name, e.g. Profile.mdb) through Mono's SQLite provider. JetFactory makes
' its connections and commands; the parts reach it through OleDbFactory (OleDb.vb), as Mono's
' DbProviderFactories.GetFactory("System.Data.OleDb") always gives Mono's own factory.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.Common
Imports System.IO

Namespace JetStandIn

    ' A handle that carries a connection or reader from one part's OleDb types to another's.
    Public Class JetLink
        Public ReadOnly Target As Object
        Public Sub New(ByVal oTarget As Object)
            Target = oTarget
        End Sub
    End Class

    Public Class JetFactory
        Inherits DbProviderFactory

        Public Shared ReadOnly Instance As New JetFactory

        Public Overrides Function CreateConnection() As DbConnection
            Return New JetConnection
        End Function
        Public Overrides Function CreateCommand() As DbCommand
            Return New JetCommand
        End Function
        Public Overrides Function CreateParameter() As DbParameter
            Return Sqlite.CreateParameter
        End Function

        ' Mono's SQLite provider, registered in Mono's machine.config.
        Friend Shared ReadOnly Property Sqlite As DbProviderFactory
            Get
                Return DbProviderFactories.GetFactory("Mono.Data.Sqlite")
            End Get
        End Property
    End Class

    Public Class JetDataAdapter
        Inherits DbDataAdapter
    End Class

    Public Class JetConnection
        Inherits DbConnection

        Private sConnectionString As String = ""
        Friend Inner As DbConnection

        Public Sub New()
        End Sub
        Public Sub New(ByVal sConnection As String)
            sConnectionString = sConnection
        End Sub
        ' Shares the other's SQLite connection (the same connection under another part's type).
        Protected Sub New(ByVal oOther As JetConnection)
            sConnectionString = oOther.sConnectionString
            Inner = oOther.Inner
        End Sub

        Public ReadOnly Property Link As JetLink
            Get
                Return New JetLink(Me)
            End Get
        End Property

        Public Overrides Property ConnectionString As String
            Get
                Return sConnectionString
            End Get
            Set(ByVal value As String)
                sConnectionString = value
            End Set
        End Property

        ''' <summary>The file that the connection string's Data Source names.</summary>
        Public Function FileName() As String
            Dim b As New DbConnectionStringBuilder
            b.ConnectionString = sConnectionString
            Dim sFile As String = ""
            If b.ContainsKey("Data Source") Then sFile = CStr(b("Data Source"))
            If Path.DirectorySeparatorChar = "/"c Then sFile = sFile.Replace("\"c, "/"c)
            ' A file named without a folder lies beside the program.
            If sFile <> "" AndAlso Not Path.IsPathRooted(sFile) Then sFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sFile)
            Return sFile
        End Function

        Public Overrides Sub Open()
            If State = ConnectionState.Open Then Throw New InvalidOperationException("The connection is already open.")
            Inner = JetFactory.Sqlite.CreateConnection
            ' As Jet: a missing database file is an error, not a new database. As Jet lets one
            ' connection commit while another reads, SQLite's write-ahead log; set in the string,
            ' as the provider sets its own default journal mode (Delete) on each open, which
            ' fails while another connection is open.
            Inner.ConnectionString = "Data Source=" & FileName() & ";Version=3;FailIfMissing=True;Journal Mode=WAL"
            Inner.Open()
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
                Return ""
            End Get
        End Property
        Public Overrides ReadOnly Property DataSource As String
            Get
                Return FileName()
            End Get
        End Property
        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return "04.00.0000"
            End Get
        End Property
        Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
            Throw New NotSupportedException
        End Sub

        Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
            Return New JetTransaction(Me, Inner.BeginTransaction)
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Dim c As New JetCommand
            c.Connection = Me
            Return c
        End Function

        ''' <summary>
        ''' The schema row set OLE DB's GetOleDbSchemaTable gives for primary keys: one row per
        ''' key column of the table named third in the restrictions.
        ''' </summary>
        Public Function PrimaryKeys(ByVal sTable As String) As DataTable
            Dim dt As New DataTable("Primary_Keys")
            dt.Columns.Add("TABLE_NAME", GetType(String))
            dt.Columns.Add("COLUMN_NAME", GetType(String))
            dt.Columns.Add("ORDINAL", GetType(Integer))
            dt.Columns.Add("PK_NAME", GetType(String))
            Using c As DbCommand = Inner.CreateCommand
                c.CommandText = "PRAGMA table_info([" & sTable.Replace("]", "") & "])"
                Using r As DbDataReader = c.ExecuteReader
                    While r.Read
                        If Convert.ToInt32(r("pk")) > 0 Then dt.Rows.Add(sTable, r("name"), Convert.ToInt32(r("pk")), "PrimaryKey")
                    End While
                End Using
            End Using
            Return dt
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Inner IsNot Nothing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class JetTransaction
        Inherits DbTransaction

        Private ReadOnly oConnection As JetConnection
        Friend ReadOnly Inner As DbTransaction

        Friend Sub New(ByVal oConn As JetConnection, ByVal oInner As DbTransaction)
            oConnection = oConn
            Inner = oInner
        End Sub
        Protected Sub New(ByVal oOther As JetTransaction)
            oConnection = oOther.oConnection
            Inner = oOther.Inner
        End Sub

        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return oConnection
            End Get
        End Property
        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return Inner.IsolationLevel
            End Get
        End Property
        Public Overrides Sub Commit()
            Inner.Commit()
        End Sub
        Public Overrides Sub Rollback()
            Inner.Rollback()
        End Sub
    End Class

End Namespace
