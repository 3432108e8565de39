' Stand-in for DGVPrinterHelper (a printing library for DataGridView, not to be had here): prints
' the grid's visible columns and rows as plain text lines under the title and subtitle, with the
' footer and page numbers, after the print dialog.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms

Namespace DGVPrinterHelper

    Public Class DGVPrinter
        Public Property Title As String = ""
        Public Property SubTitle As String = ""
        ''' <summary>
        ''' SubTitleFormatFlags, PageNumberInHeader, PorportionalColumns and HeaderCellAlignment are
        ''' only stored by this stub and never read when printing, unlike DGVPrinter, which uses
        ''' them to lay out the subtitle, the page number, the column widths and the header cells.
        ''' </summary>
        Public Property SubTitleFormatFlags As StringFormatFlags
        Public Property PageNumbers As Boolean = True
        Public Property PageNumberInHeader As Boolean
        Public Property PorportionalColumns As Boolean
        Public Property HeaderCellAlignment As StringAlignment
        Public Property Footer As String = ""
        Public Property FooterSpacing As Single

        Public Sub PrintDataGridView(ByVal oGrid As DataGridView)
            Dim aLines As New List(Of String)
            Dim aColumns As New List(Of DataGridViewColumn)
            Dim iLine As Integer = 0
            Dim iPage As Integer = 0

            For Each oColumn As DataGridViewColumn In oGrid.Columns
                If oColumn.Visible Then aColumns.Add(oColumn)
            Next
            aColumns.Sort(Function(a As DataGridViewColumn, b As DataGridViewColumn) a.DisplayIndex.CompareTo(b.DisplayIndex))
            aLines.Add(String.Join(vbTab, aColumns.ConvertAll(Function(c As DataGridViewColumn) c.HeaderText)))
            For Each oRow As DataGridViewRow In oGrid.Rows
                If oRow.Visible AndAlso Not oRow.IsNewRow Then
                    aLines.Add(String.Join(vbTab, aColumns.ConvertAll(Function(c As DataGridViewColumn) Convert.ToString(oRow.Cells(c.Index).FormattedValue))))
                End If
            Next

            Using oPrint As New System.Drawing.Printing.PrintDocument
                oPrint.DocumentName = Title
                Using oDialog As New PrintDialog
                    oDialog.Document = oPrint
                    If oDialog.ShowDialog() <> DialogResult.OK Then Exit Sub
                End Using
                AddHandler oPrint.PrintPage,
                    Sub(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)
                        Using oFont As New Font(FontFamily.GenericSansSerif, 9), oTitleFont As New Font(FontFamily.GenericSansSerif, 14, FontStyle.Bold)
                            Dim oTabs As New StringFormat
                            Dim nY As Single = e.MarginBounds.Top
                            Dim nBottom As Single = e.MarginBounds.Bottom - oFont.GetHeight(e.Graphics) - FooterSpacing
                            iPage = iPage + 1
                            oTabs.SetTabStops(0, New Single() {Math.Max(40, CSng(e.MarginBounds.Width / Math.Max(1, aColumns.Count)))})
                            If iPage = 1 Then
                                e.Graphics.DrawString(Title, oTitleFont, Brushes.Black, e.MarginBounds.Left, nY)
                                nY = nY + oTitleFont.GetHeight(e.Graphics)
                                e.Graphics.DrawString(SubTitle, oFont, Brushes.Black, e.MarginBounds.Left, nY)
                                nY = nY + 2 * oFont.GetHeight(e.Graphics)
                            End If
                            Do While iLine < aLines.Count AndAlso nY < nBottom
                                e.Graphics.DrawString(aLines(iLine), oFont, Brushes.Black, e.MarginBounds.Left, nY, oTabs)
                                nY = nY + oFont.GetHeight(e.Graphics)
                                iLine = iLine + 1
                            Loop
                            e.Graphics.DrawString(Footer & If(PageNumbers, "    " & iPage, ""), oFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom - oFont.GetHeight(e.Graphics))
                            e.HasMorePages = iLine < aLines.Count
                        End Using
                    End Sub
                oPrint.Print()
            End Using
        End Sub
    End Class

End Namespace
