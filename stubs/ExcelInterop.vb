' Stand-in for Microsoft Excel as reached through Microsoft.Office.Interop.Excel (COM, no Excel
' here): the members that the parts call. Workbooks are real .xls and .xlsx files, read and
' written through NPOI; the Application is a host program and only holds its settings.
Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util
Imports NPOI.XSSF.UserModel

Namespace Microsoft.Office.Interop.Excel

    <ProgId("Excel.Application")>
    Public Class Application

        Private ReadOnly oWorkbooks As Workbooks

        Public Sub New()
            oWorkbooks = New Workbooks(Me)
        End Sub

        Public Property DisplayAlerts As Boolean = True
        ''' <summary>
        ''' Only stored here, so no window is ever shown, unlike Excel, where True makes the
        ''' application visible.
        ''' </summary>
        Public Property Visible As Boolean

        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return oWorkbooks
            End Get
        End Property

        ' Excel takes its separators from the system's regional settings.
        Public ReadOnly Property DecimalSeparator As String
            Get
                ' Read-only here and always the current culture's separator; in Excel these can be
                ' set, and they apply when UseSystemSeparators is off.
                Return CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            End Get
        End Property

        Public ReadOnly Property ThousandsSeparator As String
            Get
                Return CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator
            End Get
        End Property

        ' Closes every workbook still open, without saving (as with DisplayAlerts off).
        Public Sub Quit()
            oWorkbooks.CloseAll()
        End Sub

    End Class

    Public Class Workbooks

        Private ReadOnly oApplication As Application
        Private ReadOnly aOpen As New List(Of Workbook)

        Friend Sub New(ByVal oApp As Application)
            oApplication = oApp
        End Sub

        ' Reads an .xls or .xlsx file whole; the workbook keeps no hold on the file.
        Public Function Open(ByVal Filename As Object, Optional ByVal UpdateLinks As Object = Nothing, Optional ByVal [ReadOnly] As Object = Nothing,
                             Optional ByVal Format As Object = Nothing, Optional ByVal Password As Object = Nothing, Optional ByVal WriteResPassword As Object = Nothing,
                             Optional ByVal IgnoreReadOnlyRecommended As Object = Nothing, Optional ByVal Origin As Object = Nothing, Optional ByVal Delimiter As Object = Nothing,
                             Optional ByVal Editable As Object = Nothing, Optional ByVal Notify As Object = Nothing, Optional ByVal Converter As Object = Nothing,
                             Optional ByVal AddToMru As Object = Nothing, Optional ByVal Local As Object = Nothing, Optional ByVal CorruptLoad As Object = Nothing) As Workbook
            ' Every argument after Filename is ignored here, so ReadOnly, Password and the rest
            ' have none of the effect they have in Excel.
            Dim oBook As IWorkbook
            Using oStream As New FileStream(CStr(Filename), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                oBook = WorkbookFactory.Create(oStream)
            End Using
            Return Track(New Workbook(oApplication, oBook, Path.GetFullPath(CStr(Filename))))
        End Function

        ' A new workbook with one empty sheet, in the .xls format until it is saved under another.
        Public Function Add(Optional ByVal Template As Object = Nothing) As Workbook
            ' Template is ignored and the book always gets this one sheet; Excel opens the
            ' template when one is named.
            Dim oBook As New HSSFWorkbook()
            oBook.CreateSheet("Sheet1")
            Return Track(New Workbook(oApplication, oBook, ""))
        End Function

        Private Function Track(ByVal oWorkbook As Workbook) As Workbook
            aOpen.Add(oWorkbook)
            AddHandler oWorkbook.Closed, Sub() aOpen.Remove(oWorkbook)
            Return oWorkbook
        End Function

        Friend Sub CloseAll()
            For Each oWorkbook As Workbook In aOpen.ToArray()
                oWorkbook.Close(False)
            Next
        End Sub

    End Class

    Public Class Workbook

        Friend Event Closed()
        Private ReadOnly oApplication As Application
        Private oBook As IWorkbook
        Private sFullName As String

        Friend Sub New(ByVal oApp As Application, ByVal oNPOIBook As IWorkbook, ByVal sFile As String)
            oApplication = oApp
            oBook = oNPOIBook
            sFullName = sFile
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return oApplication
            End Get
        End Property

        ''' <summary>
        ''' Worksheets and Sheets give the same collection here, while in Excel Sheets also counts
        ''' chart sheets.
        ''' </summary>
        Public ReadOnly Property Worksheets As Sheets
            Get
                Return New Sheets(Me)
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return New Sheets(Me)
            End Get
        End Property

        Friend ReadOnly Property Book As IWorkbook
            Get
                Return oBook
            End Get
        End Property

        ' SaveChanges True writes the workbook, to Filename when given; otherwise it is dropped.
        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing, Optional ByVal Filename As Object = Nothing, Optional ByVal RouteWorkbook As Object = Nothing)
            ' DisplayAlerts is never consulted: with SaveChanges omitted, Excel asks the user
            ' about unsaved changes when alerts are on, where this stub closes without saving.
            If IsGiven(SaveChanges) AndAlso CBool(SaveChanges) Then
                SaveAs(If(IsGiven(Filename), Filename, sFullName))
            End If
            oBook.Close()
            RaiseEvent Closed()
        End Sub

        ' The file's extension picks the format: .xlsx and .xlsm are written as Office Open XML,
        ' any other name as .xls.
        Public Sub SaveAs(ByVal Filename As Object)
            Dim sFile As String = Path.GetFullPath(CStr(Filename))
            Dim bXml As Boolean = LCase(Path.GetExtension(sFile)) Like ".xls[xm]"
            If bXml <> TypeOf oBook Is XSSFWorkbook Then
                oBook = CopyTo(If(bXml, DirectCast(New XSSFWorkbook(), IWorkbook), New HSSFWorkbook()))
            End If
            ' An existing file is replaced without asking, even with DisplayAlerts on, where Excel
            ' asks first.
            Using oStream As New FileStream(sFile, FileMode.Create, FileAccess.Write)
                oBook.Write(oStream, True)
            End Using
            sFullName = sFile
        End Sub

        ' Values, bold, number formats and column widths: all that the callers set.
        Private Function CopyTo(ByVal oTarget As IWorkbook) As IWorkbook
            For i As Integer = 0 To oBook.NumberOfSheets - 1
                Dim oFrom As ISheet = oBook.GetSheetAt(i)
                Dim oTo As ISheet = oTarget.CreateSheet(oFrom.SheetName)
                For iCol As Integer = 0 To 255
                    If oFrom.GetColumnWidth(iCol) <> oTo.GetColumnWidth(iCol) Then oTo.SetColumnWidth(iCol, oFrom.GetColumnWidth(iCol))
                    If oFrom.GetColumnStyle(iCol) IsNot Nothing Then oTo.SetDefaultColumnStyle(iCol, StyleLike(oTarget, oFrom.GetColumnStyle(iCol)))
                Next
                For Each oRow As IRow In oFrom
                    For Each oCell As ICell In oRow.Cells
                        Dim oNew As ICell = CellAt(oTo, oRow.RowNum, oCell.ColumnIndex)
                        Range.SetValue(oNew, Range.GetValue(oCell, oCell.CellType))
                        oNew.CellStyle = StyleLike(oTarget, oCell.CellStyle)
                    Next
                Next
            Next
            Return oTarget
        End Function

        Private Function StyleLike(ByVal oTarget As IWorkbook, ByVal oStyle As ICellStyle) As ICellStyle
            Return StyleOf(oTarget, oStyle.GetDataFormatString(), oStyle.GetFont(oBook).IsBold)
        End Function

        ' The book's cell style with this number format and weight, made when it has none.
        Friend Shared Function StyleOf(ByVal oTarget As IWorkbook, ByVal sFormat As String, ByVal bBold As Boolean) As ICellStyle
            For i As Integer = 0 To oTarget.NumCellStyles - 1
                Dim oStyle As ICellStyle = oTarget.GetCellStyleAt(i)
                If oStyle.GetDataFormatString() = sFormat AndAlso oStyle.GetFont(oTarget).IsBold = bBold Then Return oStyle
            Next
            Dim oNew As ICellStyle = oTarget.CreateCellStyle()
            oNew.DataFormat = oTarget.CreateDataFormat().GetFormat(sFormat)
            If bBold Then
                Dim oFont As IFont = oTarget.CreateFont()
                oFont.IsBold = True
                oNew.SetFont(oFont)
            End If
            Return oNew
        End Function

        ' A new cell takes its column's format, as in Excel.
        Friend Shared Function CellAt(ByVal oSheet As ISheet, ByVal iRow As Integer, ByVal iCol As Integer) As ICell
            Dim oRow As IRow = If(oSheet.GetRow(iRow), oSheet.CreateRow(iRow))
            Dim oCell As ICell = oRow.GetCell(iCol)
            If oCell Is Nothing Then
                oCell = oRow.CreateCell(iCol)
                If oSheet.GetColumnStyle(iCol) IsNot Nothing Then oCell.CellStyle = oSheet.GetColumnStyle(iCol)
            End If
            Return oCell
        End Function

        Friend Shared Function IsGiven(ByVal oArgument As Object) As Boolean
            Return oArgument IsNot Nothing AndAlso Not TypeOf oArgument Is System.Reflection.Missing
        End Function

    End Class

    Public Class Sheets

        Private ReadOnly oWorkbook As Workbook

        Friend Sub New(ByVal oParent As Workbook)
            oWorkbook = oParent
        End Sub

        ' By position from 1, or by name.
        Default Public ReadOnly Property Item(ByVal Index As Object) As Worksheet
            Get
                Dim iSheet As Integer
                If TypeOf Index Is String Then
                    iSheet = oWorkbook.Book.GetSheetIndex(CStr(Index))
                Else
                    iSheet = CInt(Index) - 1
                End If
                If iSheet < 0 OrElse iSheet >= oWorkbook.Book.NumberOfSheets Then
                    Throw New COMException("Invalid index.", &H8002000B)
                End If
                Return New Worksheet(oWorkbook, oWorkbook.Book.GetSheetAt(iSheet))
            End Get
        End Property

    End Class

    Public Class Worksheet

        Private ReadOnly oWorkbook As Workbook
        Private ReadOnly oSheet As ISheet

        Friend Sub New(ByVal oParent As Workbook, ByVal oNPOISheet As ISheet)
            oWorkbook = oParent
            oSheet = oNPOISheet
        End Sub

        Public ReadOnly Property Cells(ByVal RowIndex As Object, ByVal ColumnIndex As Object) As Range
            Get
                Dim iCol As Integer = If(TypeOf ColumnIndex Is String, CellReference.ConvertColStringToIndex(CStr(ColumnIndex)), CInt(ColumnIndex) - 1)
                Return New Range(oWorkbook, oSheet, New CellRangeAddress(CInt(RowIndex) - 1, CInt(RowIndex) - 1, iCol, iCol))
            End Get
        End Property

        ' "D:D" or "C:E": whole columns.
        Public ReadOnly Property Columns(ByVal Index As Object) As Range
            Get
                Dim aCols() As String = Split(CStr(Index), ":")
                Dim iLastRow As Integer = oWorkbook.Book.SpreadsheetVersion.LastRowIndex
                Return New Range(oWorkbook, oSheet, New CellRangeAddress(0, iLastRow, CellReference.ConvertColStringToIndex(aCols(0)), CellReference.ConvertColStringToIndex(aCols(UBound(aCols)))))
            End Get
        End Property

        ' "B2:B9999" or "A1".
        Public ReadOnly Property Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            Get
                Dim sAddress As String = CStr(Cell1) & If(Workbook.IsGiven(Cell2), ":" & CStr(Cell2), "")
                Return New Range(oWorkbook, oSheet, CellRangeAddress.ValueOf(sAddress))
            End Get
        End Property

        Public Sub Unprotect(Optional ByVal Password As Object = Nothing)
            ' Password is ignored and the protection is lifted whatever it was; Excel refuses to
            ' unprotect a password-protected sheet without the right password.
            If oSheet.Protect Then oSheet.ProtectSheet(Nothing)
        End Sub

    End Class

    Public Class Range

        Private ReadOnly oWorkbook As Workbook
        Private ReadOnly oSheet As ISheet
        Private ReadOnly oArea As CellRangeAddress

        Friend Sub New(ByVal oParent As Workbook, ByVal oNPOISheet As ISheet, ByVal oAddress As CellRangeAddress)
            oWorkbook = oParent
            oSheet = oNPOISheet
            oArea = oAddress
        End Sub

        ' The first cell's value: Double, String, Boolean, Date, or Nothing for an empty cell; set,
        ' it fills every cell of the range.
        Public Property Value As Object
            Get
                ' A range of more than one cell gives only its first cell's value here, where
                ' Excel gives a two-dimensional array of all its values.
                Dim oCell As ICell = oSheet.GetRow(oArea.FirstRow)?.GetCell(oArea.FirstColumn)
                If oCell Is Nothing Then Return Nothing
                Return GetValue(oCell, oCell.CellType)
            End Get
            Set(ByVal oValue As Object)
                For Each oCell As ICell In RangeCells()
                    SetValue(oCell, oValue)
                    If TypeOf oValue Is Date AndAlso Not DateUtil.IsCellDateFormatted(oCell) Then oCell.CellStyle = Workbook.StyleOf(oWorkbook.Book, "m/d/yy", oCell.CellStyle.GetFont(oWorkbook.Book).IsBold)
                Next
            End Set
        End Property

        Public Property NumberFormat As Object
            Get
                ' Gives the first cell's format, where Excel gives Null for a range whose cells
                ' differ in format.
                Return StyleAt().GetDataFormatString()
            End Get
            Set(ByVal oFormat As Object)
                If IsWholeColumns() Then
                    For iCol As Integer = oArea.FirstColumn To oArea.LastColumn
                        Dim oOld As ICellStyle = If(oSheet.GetColumnStyle(iCol), oWorkbook.Book.GetCellStyleAt(0))
                        oSheet.SetDefaultColumnStyle(iCol, Workbook.StyleOf(oWorkbook.Book, CStr(oFormat), oOld.GetFont(oWorkbook.Book).IsBold))
                    Next
                End If
                For Each oCell As ICell In RangeCells(Not IsWholeColumns())
                    oCell.CellStyle = Workbook.StyleOf(oWorkbook.Book, CStr(oFormat), oCell.CellStyle.GetFont(oWorkbook.Book).IsBold)
                Next
            End Set
        End Property

        ' In characters, as Excel counts a column's width.
        Public Property ColumnWidth As Object
            Get
                ' Gives the first column's width even when the range's columns differ, where Excel
                ' gives Null in that case.
                Return oSheet.GetColumnWidth(oArea.FirstColumn) / 256
            End Get
            Set(ByVal oWidth As Object)
                For iCol As Integer = oArea.FirstColumn To oArea.LastColumn
                    oSheet.SetColumnWidth(iCol, CInt(CDbl(oWidth) * 256))
                Next
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        Friend Sub SetBold(ByVal bBold As Boolean)
            For Each oCell As ICell In RangeCells()
                oCell.CellStyle = Workbook.StyleOf(oWorkbook.Book, oCell.CellStyle.GetDataFormatString(), bBold)
            Next
        End Sub

        Friend Function IsBold() As Boolean
            Return StyleAt().GetFont(oWorkbook.Book).IsBold
        End Function

        Private Function StyleAt() As ICellStyle
            Dim oCell As ICell = oSheet.GetRow(oArea.FirstRow)?.GetCell(oArea.FirstColumn)
            Return If(oCell?.CellStyle, If(oSheet.GetColumnStyle(oArea.FirstColumn), oWorkbook.Book.GetCellStyleAt(0)))
        End Function

        Private Function IsWholeColumns() As Boolean
            Return oArea.FirstRow = 0 AndAlso oArea.LastRow = oWorkbook.Book.SpreadsheetVersion.LastRowIndex
        End Function

        ' The cells of the range; for whole columns only those that exist, unless bCreate.
        Private Iterator Function RangeCells(Optional ByVal bCreate As Boolean = True) As IEnumerable(Of ICell)
            If IsWholeColumns() AndAlso Not bCreate Then
                For Each oRow As IRow In oSheet
                    For iCol As Integer = oArea.FirstColumn To oArea.LastColumn
                        If oRow.GetCell(iCol) IsNot Nothing Then Yield oRow.GetCell(iCol)
                    Next
                Next
            Else
                For iRow As Integer = oArea.FirstRow To oArea.LastRow
                    For iCol As Integer = oArea.FirstColumn To oArea.LastColumn
                        Yield Workbook.CellAt(oSheet, iRow, iCol)
                    Next
                Next
            End If
        End Function

        ' A formula cell gives its last computed result; an error cell Excel's error number.
        Friend Shared Function GetValue(ByVal oCell As ICell, ByVal eType As CellType) As Object
            Select Case eType
                Case CellType.Numeric
                    If DateUtil.IsCellDateFormatted(oCell) Then Return oCell.DateCellValue
                    Return oCell.NumericCellValue
                Case CellType.String
                    Return oCell.StringCellValue
                Case CellType.Boolean
                    Return oCell.BooleanCellValue
                Case CellType.Formula
                    Return GetValue(oCell, oCell.CachedFormulaResultType)
                Case CellType.Error
                    Return &H800A07D0 + oCell.ErrorCellValue
                Case Else
                    Return Nothing
            End Select
        End Function

        Friend Shared Sub SetValue(ByVal oCell As ICell, ByVal oValue As Object)
            If oValue Is Nothing OrElse IsDBNull(oValue) Then
                oCell.SetBlank()
            ElseIf TypeOf oValue Is String OrElse TypeOf oValue Is Char Then
                oCell.SetCellValue(CStr(oValue))
            ElseIf TypeOf oValue Is Boolean Then
                oCell.SetCellValue(CBool(oValue))
            ElseIf TypeOf oValue Is Date Then
                oCell.SetCellValue(CDate(oValue))
            Else
                oCell.SetCellValue(CDbl(oValue))
            End If
        End Sub

    End Class

    Public Class Font

        Private ReadOnly oRange As Range

        Friend Sub New(ByVal oParent As Range)
            oRange = oParent
        End Sub

        Public Property Bold As Object
            Get
                Return oRange.IsBold()
            End Get
            Set(ByVal oBold As Object)
                oRange.SetBold(CBool(oBold))
            End Set
        End Property

    End Class

End Namespace
