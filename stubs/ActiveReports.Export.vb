' Stand-in for the export filters of the ActiveReports engine (DataDynamics.ActiveReports.Export.*,
' not to be had here): each writes the plain text Document of the stand-in engine to a file in the
' plainest valid form of its kind (text, RTF, HTML table, tab-separated cells for Excel, a PDF with
' the lines in Courier, a TIFF image of each page).
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports ARDocument = DataDynamics.ActiveReports.Document.Document

Namespace DataDynamics.ActiveReports.Export.Text

    Public Class TextExport
        Public Property PageDelimiter As String = vbFormFeed
        Public Property SuppressEmptyLines As Boolean

        Public Sub Export(ByVal oDocument As ARDocument, ByVal sFilePath As String)
            File.WriteAllText(sFilePath, oDocument.ToText(PageDelimiter, SuppressEmptyLines))
        End Sub
    End Class

End Namespace

Namespace DataDynamics.ActiveReports.Export.Rtf

    Public Class RtfExport
        Public Sub Export(ByVal oDocument As ARDocument, ByVal sFilePath As String)
            Dim oRtf As New StringBuilder("{\rtf1\ansi\deff0{\fonttbl{\f0\fmodern Courier New;}}\f0\fs16" & vbCrLf)
            For i As Integer = 0 To oDocument.Pages.Count - 1
                If i > 0 Then oRtf.Append("\page" & vbCrLf)
                For Each sLine As String In oDocument.Pages(i).Lines
                    For Each c As Char In sLine
                        If c = "\"c OrElse c = "{"c OrElse c = "}"c Then
                            oRtf.Append("\"c).Append(c)
                        ElseIf AscW(c) > 127 Then
                            oRtf.Append("\u").Append(CShort(AscW(c) - If(AscW(c) > 32767, 65536, 0))).Append("?"c)
                        Else
                            oRtf.Append(c)
                        End If
                    Next
                    oRtf.Append("\par" & vbCrLf)
                Next
            Next
            oRtf.Append("}")
            File.WriteAllText(sFilePath, oRtf.ToString(), Encoding.ASCII)
        End Sub
    End Class

End Namespace

Namespace DataDynamics.ActiveReports.Export.Html

    Public Class HtmlExport
        Public Property IncludePageMargins As Boolean
        Public Property MultiPage As Boolean

        ''' <summary>Writes one table a page, one row a printed row, one cell a control.</summary>
        Public Sub Export(ByVal oDocument As ARDocument, ByVal sFilePath As String)
            Dim oHtml As New StringBuilder
            oHtml.Append("<!DOCTYPE html>" & vbCrLf & "<html><head><meta charset=""utf-8""><title>")
            oHtml.Append(System.Net.WebUtility.HtmlEncode(oDocument.Name)).Append("</title></head>" & vbCrLf & "<body>" & vbCrLf)
            For i As Integer = 0 To oDocument.Pages.Count - 1
                If i > 0 Then oHtml.Append("<hr>" & vbCrLf)
                oHtml.Append("<table>" & vbCrLf)
                For Each aCells() As String In oDocument.Pages(i).Rows
                    oHtml.Append("<tr>")
                    For Each sCell As String In aCells
                        oHtml.Append("<td>").Append(System.Net.WebUtility.HtmlEncode(sCell).Replace(vbCrLf, "<br>").Replace(vbLf, "<br>")).Append("</td>")
                    Next
                    oHtml.Append("</tr>" & vbCrLf)
                Next
                oHtml.Append("</table>" & vbCrLf)
            Next
            oHtml.Append("</body></html>" & vbCrLf)
            File.WriteAllText(sFilePath, oHtml.ToString(), New UTF8Encoding(False))
        End Sub
    End Class

End Namespace

Namespace DataDynamics.ActiveReports.Export.Xls

    Public Class XlsExport
        ''' <summary>Writes the printed rows as tab-separated cells, which a spreadsheet program opens as a sheet.</summary>
        Public Sub Export(ByVal oDocument As ARDocument, ByVal sFilePath As String)
            Dim oSheet As New StringBuilder
            For Each oPage As DataDynamics.ActiveReports.Document.Page In oDocument.Pages
                For Each aCells() As String In oPage.Rows
                    For j As Integer = 0 To aCells.Length - 1
                        If j > 0 Then oSheet.Append(vbTab)
                        oSheet.Append(aCells(j).Replace(vbTab, " ").Replace(vbCrLf, " ").Replace(vbLf, " "))
                    Next
                    oSheet.Append(vbCrLf)
                Next
            Next
            File.WriteAllText(sFilePath, oSheet.ToString(), New UTF8Encoding(True))
        End Sub
    End Class

End Namespace

Namespace DataDynamics.ActiveReports.Export.Pdf

    Public Class PdfExport
        ''' <summary>Writes a PDF of A4 pages with the lines of each page in Courier.</summary>
        Public Sub Export(ByVal oDocument As ARDocument, ByVal sFilePath As String)
            Dim oLatin1 As Encoding = Encoding.GetEncoding(28591)
            Dim aObjects As New List(Of String)
            Dim sKids As New StringBuilder
            Dim iPages As Integer = Math.Max(1, oDocument.Pages.Count)

            aObjects.Add("<< /Type /Catalog /Pages 2 0 R >>")
            aObjects.Add("")
            aObjects.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Courier /Encoding /WinAnsiEncoding >>")
            For i As Integer = 0 To iPages - 1
                Dim aLines As List(Of String) = If(i < oDocument.Pages.Count, oDocument.Pages(i).Lines, New List(Of String))
                Dim iWidest As Integer = 1
                For Each sLine As String In aLines
                    iWidest = Math.Max(iWidest, sLine.Length)
                Next
                ' Courier is 0.6 em wide: the font shrinks from 9 pt until the widest line fits.
                Dim nSize As Double = Math.Min(9, 523 / (iWidest * 0.6))
                Dim oContent As New StringBuilder
                oContent.Append(String.Format(Globalization.CultureInfo.InvariantCulture, "BT /F1 {0:0.##} Tf {1:0.##} TL 36 806 Td", nSize, nSize * 1.3)).Append(vbLf)
                For Each sLine As String In aLines
                    oContent.Append("(").Append(sLine.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)")).Append(") Tj T*").Append(vbLf)
                Next
                oContent.Append("ET")
                sKids.Append(aObjects.Count + 1).Append(" 0 R ")
                aObjects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents " & (aObjects.Count + 2) & " 0 R >>")
                aObjects.Add("<< /Length " & oLatin1.GetByteCount(oContent.ToString()) & " >>" & vbLf & "stream" & vbLf & oContent.ToString() & vbLf & "endstream")
            Next
            aObjects(1) = "<< /Type /Pages /Kids [" & sKids.ToString().TrimEnd() & "] /Count " & iPages & " >>"

            Using oFile As New FileStream(sFilePath, FileMode.Create)
                Dim aOffsets As New List(Of Long)
                Dim Write = Sub(s As String)
                                Dim aBytes() As Byte = oLatin1.GetBytes(s)
                                oFile.Write(aBytes, 0, aBytes.Length)
                            End Sub
                Write("%PDF-1.4" & vbLf)
                For i As Integer = 0 To aObjects.Count - 1
                    aOffsets.Add(oFile.Position)
                    Write((i + 1) & " 0 obj" & vbLf & aObjects(i) & vbLf & "endobj" & vbLf)
                Next
                Dim nXref As Long = oFile.Position
                Write("xref" & vbLf & "0 " & (aObjects.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
                For Each nOffset As Long In aOffsets
                    Write(nOffset.ToString("0000000000") & " 00000 n " & vbLf)
                Next
                Write("trailer" & vbLf & "<< /Size " & (aObjects.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & nXref & vbLf & "%%EOF" & vbLf)
            End Using
        End Sub
    End Class

End Namespace

Namespace DataDynamics.ActiveReports.Export.Tiff

    Public Class TiffExport
        ''' <summary>Writes one TIFF frame a page, the lines drawn on an A4 page at 100 dots an inch.</summary>
        Public Sub Export(ByVal oDocument As ARDocument, ByVal sFilePath As String)
            Dim oCodec As System.Drawing.Imaging.ImageCodecInfo = Nothing
            Dim oParameters As New System.Drawing.Imaging.EncoderParameters(1)
            Dim aImages As New List(Of System.Drawing.Bitmap)

            For Each oEncoder As System.Drawing.Imaging.ImageCodecInfo In System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
                If oEncoder.MimeType = "image/tiff" Then oCodec = oEncoder
            Next
            Try
                For i As Integer = 0 To Math.Max(1, oDocument.Pages.Count) - 1
                    Dim oImage As New System.Drawing.Bitmap(827, 1169)
                    oImage.SetResolution(100, 100)
                    Using oGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(oImage)
                        oGraphics.Clear(System.Drawing.Color.White)
                        If i < oDocument.Pages.Count Then oDocument.DrawPage(oGraphics, New System.Drawing.Rectangle(50, 50, 727, 1069), i)
                    End Using
                    aImages.Add(oImage)
                Next
                oParameters.Param(0) = New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.SaveFlag, CLng(System.Drawing.Imaging.EncoderValue.MultiFrame))
                aImages(0).Save(sFilePath, oCodec, oParameters)
                If aImages.Count > 1 Then
                    oParameters.Param(0) = New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.SaveFlag, CLng(System.Drawing.Imaging.EncoderValue.FrameDimensionPage))
                    For i As Integer = 1 To aImages.Count - 1
                        aImages(0).SaveAdd(aImages(i), oParameters)
                    Next
                    oParameters.Param(0) = New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.SaveFlag, CLng(System.Drawing.Imaging.EncoderValue.Flush))
                    aImages(0).SaveAdd(oParameters)
                End If
            Finally
                For Each oImage As System.Drawing.Bitmap In aImages
                    oImage.Dispose()
                Next
            End Try
        End Sub
    End Class

End Namespace
