' Stand-in for Microsoft Access as reached through Microsoft.Office.Interop.Access (COM, a host
' program not here): the members that the parts call. The program's database here is an SQLite
' file whatever its extension, so converting it to a newer Access format is a copy of the file.
Option Strict Off
Option Explicit On

Imports System.IO

Namespace Microsoft.Office.Interop.Access

    Public Enum AcFileFormat
        acFileFormatAccess2007 = 12
    End Enum

    Public Enum AcQuitOption
        acQuitSaveAll = 1
    End Enum

    Public Class Application

        ' As in Access, the destination must not exist yet.
        Public Sub ConvertAccessProject(ByVal SourceFilename As String, ByVal DestinationFilename As String, ByVal DestinationFileFormat As AcFileFormat)
            File.Copy(SourceFilename, DestinationFilename, False)
        End Sub

        Public Sub Quit(Optional ByVal [Option] As AcQuitOption = AcQuitOption.acQuitSaveAll)
        End Sub

    End Class

End Namespace
