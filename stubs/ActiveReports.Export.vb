' Stand-in for the export filters of the ActiveReports engine (DataDynamics.ActiveReports.Export.*,
' not to be had here): each writes the plain text Document of the stand-in engine to a file in the
' plainest valid form of its kind (text, RTF, HTML table, tab-separated cells for Excel, a PDF with
' the lines in Courier, a black and white TIFF image of each page).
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

    ''' <summary>
    ''' This stub writes every line in one fixed-pitch font, with one paragraph for each line and
    ''' one page break between pages, whereas ActiveReports' RtfExport keeps the report's own fonts
    ''' and positions.
    ''' </summary>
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

    ''' <summary>
    ''' This stub writes the text rows of each page as a plain table, whereas ActiveReports'
    ''' HtmlExport reproduces the page layout.
    ''' </summary>
    Public Class HtmlExport
        ''' <summary>
        ''' IncludePageMargins and MultiPage are kept but never read in this stub, so one single
        ''' file is always written; in ActiveReports, MultiPage splits the output into one file for
        ''' each page.
        ''' </summary>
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

    ''' <summary>
    ''' This stub writes UTF-8 text with a byte order mark, with cells parted by tabs and one line
    ''' for each printed row, whereas ActiveReports' XlsExport writes an Excel workbook.
    ''' </summary>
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

    ''' <summary>
    ''' This stub writes only the text lines of each page in Courier on A4, shrinking the font to
    ''' fit the widest line, whereas ActiveReports' PdfExport reproduces the report's layout, fonts,
    ''' lines and shapes.
    ''' </summary>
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

    ''' <summary>
    ''' This stub draws only the text lines, in black and white at 100 dots an inch without
    ''' compression, whereas ActiveReports' TiffExport renders the whole report page.
    ''' </summary>
    Public Class TiffExport
        Private Const iWidth As Integer = 827
        Private Const iHeight As Integer = 1169

        ''' <summary>Writes an uncompressed black and white TIFF, one image a page: the lines drawn on A4 at 100 dots an inch.</summary>
        Public Sub Export(ByVal oDocument As ARDocument, ByVal sFilePath As String)
            Using oFile As New FileStream(sFilePath, FileMode.Create), oOut As New BinaryWriter(oFile)
                Dim nNextPointer As Long = 4
                Dim Entry = Sub(iTag As Integer, iType As Integer, nValue As Long)
                                oOut.Write(CUShort(iTag))
                                oOut.Write(CUShort(iType))
                                oOut.Write(CUInt(1))
                                If iType = 3 Then
                                    oOut.Write(CUShort(nValue))
                                    oOut.Write(CUShort(0))
                                Else
                                    oOut.Write(CUInt(nValue))
                                End If
                            End Sub
                ' Little-endian header; each page's directory pointer is filled in once its place is known.
                oOut.Write(New Byte() {73, 73, 42, 0, 0, 0, 0, 0})
                For i As Integer = 0 To Math.Max(1, oDocument.Pages.Count) - 1
                    Dim aBits() As Byte = PageBits(oDocument, i)
                    Dim nData As Long = oFile.Position
                    oOut.Write(aBits)
                    If oFile.Position Mod 2 = 1 Then oOut.Write(CByte(0))
                    Dim nDirectory As Long = oFile.Position
                    oFile.Position = nNextPointer
                    oOut.Write(CUInt(nDirectory))
                    oFile.Position = nDirectory
                    Dim nResolution As Long = nDirectory + 2 + 11 * 12 + 4
                    oOut.Write(CUShort(11))
                    Entry(256, 3, iWidth)
                    Entry(257, 3, iHeight)
                    Entry(258, 3, 1)
                    Entry(259, 3, 1)
                    Entry(262, 3, 0)
                    Entry(273, 4, nData)
                    Entry(278, 3, iHeight)
                    Entry(279, 4, aBits.Length)
                    Entry(282, 5, nResolution)
                    Entry(283, 5, nResolution + 8)
                    Entry(296, 3, 2)
                    nNextPointer = oFile.Position
                    oOut.Write(CUInt(0))
                    For j As Integer = 1 To 2
                        oOut.Write(CUInt(100))
                        oOut.Write(CUInt(1))
                    Next
                Next
            End Using
        End Sub

        ' Draws the page and packs it one bit a pixel, 1 for a dark pixel.
        Private Function PageBits(ByVal oDocument As ARDocument, ByVal iPage As Integer) As Byte()
            Dim iRowBytes As Integer = (iWidth + 7) \ 8
            Dim aBits(iRowBytes * iHeight - 1) As Byte
            Dim aPixels(iWidth * iHeight * 4 - 1) As Byte

            Using oImage As New System.Drawing.Bitmap(iWidth, iHeight, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                oImage.SetResolution(100, 100)
                Using oGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(oImage)
                    oGraphics.Clear(System.Drawing.Color.White)
                    If iPage < oDocument.Pages.Count Then oDocument.DrawPage(oGraphics, New System.Drawing.Rectangle(50, 50, iWidth - 100, iHeight - 100), iPage)
                End Using
                Dim oData As System.Drawing.Imaging.BitmapData = oImage.LockBits(New System.Drawing.Rectangle(0, 0, iWidth, iHeight), System.Drawing.Imaging.ImageLockMode.ReadOnly, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                For y As Integer = 0 To iHeight - 1
                    System.Runtime.InteropServices.Marshal.Copy(oData.Scan0 + y * oData.Stride, aPixels, y * iWidth * 4, iWidth * 4)
                Next
                oImage.UnlockBits(oData)
            End Using
            For y As Integer = 0 To iHeight - 1
                For x As Integer = 0 To iWidth - 1
                    Dim p As Integer = (y * iWidth + x) * 4
                    If CInt(aPixels(p)) + aPixels(p + 1) + aPixels(p + 2) < 384 Then
                        aBits(y * iRowBytes + x \ 8) = aBits(y * iRowBytes + x \ 8) Or CByte(&H80 >> (x Mod 8))
                    End If
                Next
            Next
            Return aBits
        End Function
    End Class

End Namespace
