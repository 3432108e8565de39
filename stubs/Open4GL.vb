' Stand-in for the Progress OpenEdge AppServer client (Progress.Open4GL.Proxy; no AppServer
' here): the members that the parts call. A plain stand-in: it opens no connection, and RunProc
' runs nothing, so each OUTPUT parameter keeps the value it was added with.
Option Strict Off
Option Explicit On

Namespace Progress.Open4GL.Proxy

    Public Enum ParamArrayMode
        INPUT = 1
        OUTPUT = 2
    End Enum

    Public Class Connection
        Implements IDisposable

        Private ReadOnly sUrl As String

        Public Sub New(ByVal urlString As String, ByVal userId As String, ByVal password As String, ByVal appServerInfo As String)
            sUrl = urlString
        End Sub

        Public Property SessionModel As Integer

        Public Sub ReleaseConnection()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ReleaseConnection()
        End Sub

    End Class

    Public Class OpenAppObject
        Implements IDisposable

        Private ReadOnly oConnection As Connection

        Public Sub New(ByVal connection As Connection, ByVal appServiceName As String)
            oConnection = connection
        End Sub

        Public Sub RunProc(ByVal procName As String, ByVal params As [ParamArray])
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public Class [ParamArray]

        Private ReadOnly aValues() As Object

        Public Sub New(ByVal size As Integer)
            ReDim aValues(size - 1)
        End Sub

        Public Sub AddCharacter(ByVal index As Integer, ByVal value As Object, ByVal mode As ParamArrayMode)
            aValues(index) = value
        End Sub

        Public Sub AddInteger(ByVal index As Integer, ByVal value As Object, ByVal mode As ParamArrayMode)
            aValues(index) = value
        End Sub

        Public Function GetOutputParameter(ByVal index As Integer) As Object
            Return aValues(index)
        End Function

    End Class

End Namespace
