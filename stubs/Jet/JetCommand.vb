' Stand-in for the Jet/ACE OLE DB engine (the program's own Access database): a command that
' runs the parts' Access SQL, translated by JetSql, on the SQLite connection, and a reader that
' gives values the way Jet gives them (Yes/No as Boolean, numbers in the width asked for).
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.Common
Imports System.Globalization

Namespace JetStandIn

    Public Class JetCommand
        Inherits DbCommand

        Private oConnection As JetConnection
        Private oTransaction As JetTransaction
        Private ReadOnly oParameters As DbParameterCollection = JetFactory.Sqlite.CreateCommand.Parameters

        Public Sub New()
        End Sub
        Public Sub New(ByVal sSQL As String, ByVal oConn As JetConnection)
            CommandText = sSQL
            oConnection = oConn
        End Sub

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
            Return JetFactory.Sqlite.CreateParameter
        End Function

        Public Overrides Sub Cancel()
        End Sub
        Public Overrides Sub Prepare()
        End Sub

        ' The SQLite command for the statement: translated, its parameters bound by position.
        Private Function Inner() As DbCommand
            If oConnection Is Nothing OrElse oConnection.State <> ConnectionState.Open Then
                Throw New InvalidOperationException("The connection is not open.")
            End If
            Dim c As DbCommand = oConnection.Inner.CreateCommand
            c.CommandText = JetSql.Translate(CommandText)
            c.CommandTimeout = CommandTimeout
            ' An SQLite connection runs every command in its open transaction, if any.
            Dim i As Integer = 0
            For Each p As DbParameter In oParameters
                i += 1
                Dim q As DbParameter = c.CreateParameter
                q.ParameterName = "@p" & i.ToString
                q.Value = JetValue(p.Value)
                c.Parameters.Add(q)
            Next
            Return c
        End Function

        ' Values as Jet stores them: True is -1, dates as text SQLite reads back.
        Private Shared Function JetValue(ByVal o As Object) As Object
            If TypeOf o Is Boolean Then Return If(CBool(o), -1, 0)
            If TypeOf o Is DateTime Then Return CDate(o).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            If o Is Nothing Then Return DBNull.Value
            Return o
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Using c As DbCommand = Inner()
                Return c.ExecuteNonQuery
            End Using
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using c As DbCommand = Inner()
                Return c.ExecuteScalar
            End Using
        End Function

        Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
            Dim c As DbCommand = Inner()
            Return New JetDataReader(c.ExecuteReader(behavior), c)
        End Function
    End Class

    Public Class JetDataReader
        Inherits DbDataReader

        Friend ReadOnly Inner As DbDataReader
        ' The SQLite command of the rows: SQLite holds its read lock until the command is disposed.
        Private ReadOnly oCommand As DbCommand

        Friend Sub New(ByVal oInner As DbDataReader, ByVal oInnerCommand As DbCommand)
            Inner = oInner
            oCommand = oInnerCommand
        End Sub
        ' Shares the other's rows (the same reader under another part's type).
        Protected Sub New(ByVal oOther As JetDataReader)
            Inner = oOther.Inner
            oCommand = oOther.oCommand
        End Sub

        Public ReadOnly Property Link As JetLink
            Get
                Return New JetLink(Me)
            End Get
        End Property

        ' The value of a column that must not be null: as Jet, a null throws.
        Private Function Cell(ByVal i As Integer) As Object
            Dim o As Object = Inner.GetValue(i)
            If o Is DBNull.Value Then Throw New InvalidCastException("The column " & GetName(i) & " is null.")
            Return o
        End Function

        Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
            Dim o As Object = Cell(ordinal)
            If TypeOf o Is String Then Return CBool(o)
            Return Convert.ToDouble(o) <> 0
        End Function
        Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
            Return Convert.ToByte(Cell(ordinal))
        End Function
        Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
            Return Convert.ToInt16(Cell(ordinal))
        End Function
        Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
            Return Convert.ToInt32(Cell(ordinal))
        End Function
        Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
            Return Convert.ToInt64(Cell(ordinal))
        End Function
        Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
            Return Convert.ToDouble(Cell(ordinal), CultureInfo.InvariantCulture)
        End Function
        Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
            Return Convert.ToSingle(Cell(ordinal), CultureInfo.InvariantCulture)
        End Function
        Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
            Return Convert.ToDecimal(Cell(ordinal), CultureInfo.InvariantCulture)
        End Function
        Public Overrides Function GetDateTime(ByVal ordinal As Integer) As DateTime
            Dim o As Object = Cell(ordinal)
            If TypeOf o Is String Then Return DateTime.Parse(CStr(o), CultureInfo.InvariantCulture)
            Return Convert.ToDateTime(o)
        End Function
        Public Overrides Function GetString(ByVal ordinal As Integer) As String
            Return Convert.ToString(Cell(ordinal), CultureInfo.InvariantCulture)
        End Function
        Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
            Return GetString(ordinal)(0)
        End Function
        Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
            Return New Guid(GetString(ordinal))
        End Function
        Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return Inner.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return Inner.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
            Return Inner.GetValue(ordinal)
        End Function
        Public Overrides Function GetValues(ByVal values() As Object) As Integer
            Return Inner.GetValues(values)
        End Function
        Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return Inner.IsDBNull(ordinal)
        End Function
        Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides Function GetName(ByVal ordinal As Integer) As String
            Return Inner.GetName(ordinal)
        End Function
        Public Overrides Function GetOrdinal(ByVal name As String) As Integer
            Return Inner.GetOrdinal(name)
        End Function
        ' The OLE DB type name Jet gives for the column: from its declared type, or for a
        ' computed column from its value.
        Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
            Dim sType As String = Inner.GetDataTypeName(ordinal)
            sType = If(sType, "").ToUpperInvariant
            Select Case True
                Case sType.StartsWith("BIT"), sType.StartsWith("BOOL") : Return "DBTYPE_BOOL"
                Case sType.StartsWith("SMALLINT") : Return "DBTYPE_I2"
                Case sType.StartsWith("TINYINT") : Return "DBTYPE_UI1"
                Case sType.StartsWith("INT") : Return "DBTYPE_I4"
                Case sType.StartsWith("DOUBLE"), sType.StartsWith("REAL"), sType.StartsWith("FLOAT") : Return "DBTYPE_R8"
                Case sType.StartsWith("DATE") : Return "DBTYPE_DATE"
                Case sType.StartsWith("TEXT"), sType.Contains("CHAR") : Return "DBTYPE_WVARCHAR"
            End Select
            Dim o As Object = Inner.GetValue(ordinal)
            If TypeOf o Is Long OrElse TypeOf o Is Integer Then Return "DBTYPE_I4"
            If TypeOf o Is Double OrElse TypeOf o Is Decimal Then Return "DBTYPE_R8"
            If TypeOf o Is Boolean Then Return "DBTYPE_BOOL"
            If TypeOf o Is DateTime Then Return "DBTYPE_DATE"
            Return "DBTYPE_WVARCHAR"
        End Function
        Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
            Return Inner.GetFieldType(ordinal)
        End Function
        Public Overrides Function GetSchemaTable() As DataTable
            Return Inner.GetSchemaTable
        End Function
        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return Inner.FieldCount
            End Get
        End Property
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return Inner.HasRows
            End Get
        End Property
        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return Inner.IsClosed
            End Get
        End Property
        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return Inner.RecordsAffected
            End Get
        End Property
        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return Inner.Depth
            End Get
        End Property
        Public Overrides Function Read() As Boolean
            Return Inner.Read
        End Function
        Public Overrides Function NextResult() As Boolean
            Return Inner.NextResult
        End Function
        Public Overrides Sub Close()
            Inner.Close()
            oCommand.Dispose()
        End Sub
        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function
    End Class

End Namespace
