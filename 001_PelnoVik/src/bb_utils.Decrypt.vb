Option Strict Off
Option Explicit On

Partial Module bb_utils

    ''' <summary>
    ''' Writes the payload of a bank file that comes wrapped in an envelope (the base64 text in its
    ''' Content element, gzip-packed when its Compressed element says true) to sFilenameOut, and
    ''' sets bDecrypted. A file with no Content element is left alone and bDecrypted keeps its value.
    ''' </summary>
    Public Sub ExportDecryptedFile(ByVal sFilenameIn As String, ByVal sFilenameOut As String, ByRef bDecrypted As Boolean)
        Dim sFile As String = System.IO.File.ReadAllText(sFilenameIn)
        Dim iStart As Integer = sFile.IndexOf("<Content>", StringComparison.OrdinalIgnoreCase)
        Dim iEnd As Integer = sFile.IndexOf("</Content>", StringComparison.OrdinalIgnoreCase)
        Dim aContent() As Byte

        If iStart < 0 Or iEnd < iStart Then Exit Sub
        aContent = Convert.FromBase64String(sFile.Substring(iStart + 9, iEnd - iStart - 9))
        iStart = sFile.IndexOf("<Compressed>", StringComparison.OrdinalIgnoreCase)
        iEnd = sFile.IndexOf("</Compressed>", StringComparison.OrdinalIgnoreCase)
        If iStart >= 0 And iEnd > iStart Then
            If sFile.Substring(iStart + 12, iEnd - iStart - 12).Trim.ToUpper = "TRUE" Then
                aContent = GZIPDeCompress(aContent)
            End If
        End If
        System.IO.File.WriteAllBytes(sFilenameOut, aContent)
        bDecrypted = True
    End Sub

End Module
