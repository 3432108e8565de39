' Stand-in for System.Data.OleDb (Mono's throws NotImplementedException): the OleDb types that
' the parts declare, as thin classes over the Jet stand-in in Stubs (JetStandIn), which runs the
' program's own database on SQLite. This file is linked into the source of each part that uses
' them, so that their names bind here before System.Data's; a part hands its connection or
' reader to another part's method through .Link.
Option Strict Off
Option Explicit On

Imports System.Data.Common
Imports JetStandIn

Namespace Global.System.Data.OleDb

    ' The factory the DAL opens the program's own database through. (Mono's DbProviderFactories
    ' always gives its own, unimplemented, factory for "System.Data.OleDb", whatever the config.)
    Public NotInheritable Class OleDbFactory
        Inherits JetFactory

        Public Shared Shadows ReadOnly Instance As New OleDbFactory

        Public Overrides Function CreateConnection() As DbConnection
            Return New OleDbConnection
        End Function
        Public Overrides Function CreateCommand() As DbCommand
            Return New OleDbCommand
        End Function
    End Class

    Public Class OleDbConnection
        Inherits JetConnection

        Public Sub New()
        End Sub
        Public Sub New(ByVal connectionString As String)
            MyBase.New(connectionString)
        End Sub
        Private Sub New(ByVal oOther As JetConnection)
            MyBase.New(oOther)
        End Sub
        ''' <summary>
        ''' System.Data.OleDb has no such conversion; this one wraps the connection that a JetLink
        ''' carries.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal oLink As JetLink) As OleDbConnection
            Return New OleDbConnection(DirectCast(oLink.Target, JetConnection))
        End Operator

        Public Shadows Function CreateCommand() As OleDbCommand
            Return New OleDbCommand("", Me)
        End Function
        Public Shadows Function BeginTransaction() As OleDbTransaction
            Return New OleDbTransaction(MyBase.BeginTransaction)
        End Function
        ''' <summary>
        ''' The Guid is ignored: this gives the primary keys of the table named in restrictions(2),
        ''' whereas System.Data.OleDb returns the schema rowset the Guid names and accepts Nothing
        ''' for restrictions.
        ''' </summary>
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions() As Object) As DataTable
            Return PrimaryKeys(CStr(restrictions(2)))
        End Function
    End Class

    Public Class OleDbTransaction
        Inherits JetTransaction

        Friend Sub New(ByVal oOther As DbTransaction)
            MyBase.New(DirectCast(oOther, JetTransaction))
        End Sub
    End Class

    Public Class OleDbCommand
        Inherits JetCommand

        Private ReadOnly oParameters As OleDbParameterCollection

        Public Sub New()
            oParameters = New OleDbParameterCollection(MyBase.Parameters)
        End Sub
        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            MyBase.New(cmdText, connection)
            oParameters = New OleDbParameterCollection(MyBase.Parameters)
        End Sub

        Public Shadows Property Connection As OleDbConnection
            Get
                Return MyBase.Connection
            End Get
            Set(ByVal value As OleDbConnection)
                MyBase.Connection = value
            End Set
        End Property
        Public Shadows Property Transaction As OleDbTransaction
            Get
                Return MyBase.Transaction
            End Get
            Set(ByVal value As OleDbTransaction)
                MyBase.Transaction = value
            End Set
        End Property
        Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return oParameters
            End Get
        End Property
        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(MyBase.ExecuteReader)
        End Function
    End Class

    ''' <summary>
    ''' Holds only AddWithValue, Clear and Count, and AddWithValue gives a Jet DbParameter, not the
    ''' OleDbParameter that System.Data.OleDb returns.
    ''' </summary>
    Public Class OleDbParameterCollection
        Private ReadOnly oInner As DbParameterCollection

        Friend Sub New(ByVal oParameters As DbParameterCollection)
            oInner = oParameters
        End Sub
        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As DbParameter
            Dim p As DbParameter = JetFactory.Instance.CreateParameter
            p.ParameterName = parameterName
            p.Value = value
            oInner.Add(p)
            Return p
        End Function
        Public Sub Clear()
            oInner.Clear()
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return oInner.Count
            End Get
        End Property
    End Class

    Public Class OleDbDataReader
        Inherits JetDataReader

        Friend Sub New(ByVal oOther As DbDataReader)
            MyBase.New(DirectCast(oOther, JetDataReader))
        End Sub
        Public Shared Widening Operator CType(ByVal oLink As JetLink) As OleDbDataReader
            Return New OleDbDataReader(DirectCast(oLink.Target, JetDataReader))
        End Operator
    End Class

    Public Class OleDbDataAdapter
        Inherits JetDataAdapter
    End Class

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Primary_Keys As New Guid("c8b522ef-5cf3-11ce-ade5-00aa0044773d")
    End Class

End Namespace
