' Extracts a ZIP archive into a target folder and passes any failure on to the caller.
Option Strict Off
Option Explicit On

Module VBZip

    Public Sub UncompressZIP(ByVal sInputFile As String, ByVal sOutputPath As String)
        Try
            System.IO.Compression.ZipFile.ExtractToDirectory(sInputFile, sOutputPath)

        Catch ex As Exception
            ' Rethrows the exception unchanged, keeping its original stack trace.
            Throw


        End Try

    End Sub
End Module
