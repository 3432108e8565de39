' Stand-in for Microsoft Jet and Replication Objects (COM JRO, no Jet here): JetEngine's
' CompactDatabase. The program's database here is an SQLite file, so compacting writes a
' vacuumed copy of the source file to the destination, through Mono.Data.Sqlite.
Option Strict Off
Option Explicit On

Imports System.Data.Common
Imports System.IO

Namespace JRO

    Public Class JetEngine

        ' Both arguments are connection strings ("Provider=...;Data Source=<file>"); as with Jet,
        ' the destination must not exist yet.
        Public Sub CompactDatabase(ByVal SourceConnection As String, ByVal Destconnection As String)
            Dim sDestination As String = DataSource(Destconnection)
            If File.Exists(sDestination) Then Throw New IOException("Database already exists: " & sDestination)
            Dim oFactory As DbProviderFactory = DbProviderFactories.GetFactory("Mono.Data.Sqlite")
            Using oConnection As DbConnection = oFactory.CreateConnection()
                oConnection.ConnectionString = "Data Source=" & DataSource(SourceConnection)
                oConnection.Open()
                Using oCommand As DbCommand = oConnection.CreateCommand()
                    oCommand.CommandText = "VACUUM INTO @Destination"
                    Dim oParameter As DbParameter = oCommand.CreateParameter()
                    oParameter.ParameterName = "@Destination"
                    oParameter.Value = sDestination
                    oCommand.Parameters.Add(oParameter)
                    oCommand.ExecuteNonQuery()
                End Using
            End Using
        End Sub

        Private Shared Function DataSource(ByVal sConnection As String) As String
            ' As the Jet stand-in maps its Data Source: a Windows path, or a name beside the program.
            Return New JetStandIn.JetConnection(sConnection).FileName()
        End Function

    End Class

End Namespace
