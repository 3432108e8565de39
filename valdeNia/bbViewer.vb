' Shows a modal grid summarising the payment batches of a set of imported files, one row per
' batch, with a caption giving the total amount and the number of payments. Show asks
' FindViewColumnsBatch for a column layout based on the first file's import format and status
' code. It then builds the grid columns, walks every file and each of its batches to fill the
' rows, and hands the file collection to the form before showing it. Amounts are held in
' hundredths and divided by 100 for display. Option Compare Text makes the string comparisons of
' column keys case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Windows.Forms

Imports System.Xml.Schema
Imports System.Data.SqlClient

Public Class bbViewer

    ''' <summary>
    ''' Collection that Show reads; it must be set before Show is called, because Show reads its
    ''' Count and Item(1) without a null check.
    ''' </summary>
    Private oBabelFiles As BabelFiles
    Private iReturn As Integer

    Public Property BabelFiles() As BabelFiles
        Get
            BabelFiles = oBabelFiles
        End Get

        Set(ByVal value As BabelFiles)
            oBabelFiles = value
        End Set
    End Property

    Public ReadOnly Property ReturnValue() As Short
        Get
            Return iReturn
        End Get
    End Property

    ''' <summary>
    ''' Builds and displays the batch view; any exception is shown in a message box instead of being
    ''' passed to the caller, and the form is always disposed afterwards.
    ''' </summary>
    Public Sub Show()
        Dim i As Long
        Dim iColumn As Integer
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim iNoOfPayments As Double
        Dim oPayment As Payment
        Dim nCurrentAmount As Double
        Dim nCurrentBatchAmount As Double = 0
        Dim nCurrentNoOfPayments_Batch As Double
        Dim frmView As New frmViewBatch
        Dim iImportFormat As BabelFiles.FileType
        Dim aColumnsInView(,) As Object
        Dim sStatusCode As String = ""

        Try

            With frmView.gridBatch

                'Always clear the grid.
                .Columns.Clear()

                ' To enable scrollbar to appear;
                .ScrollBars = System.Windows.Forms.ScrollBars.Both

                ' The grid is read-only and rows are added only by code, so the user cannot add a
                ' blank new row.
                .AllowUserToAddRows = False
                ' By adding RowHeaders, we are able to show current row
                .RowHeadersVisible = True
                ' Ajust the RowHeader to show current row;
                .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders
                .RowHeadersWidth = 60
                .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
                .RowHeadersDefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
                .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

                .BorderStyle = BorderStyle.None
                .RowTemplate.Height = 18

                .BackgroundColor = System.Drawing.Color.White
                .CellBorderStyle = DataGridViewCellBorderStyle.Single
                .RowsDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
                .RowsDefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
                .ReadOnly = True
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .TopLeftHeaderCell.Style.BackColor = System.Drawing.Color.LightBlue

                'The first 2 columnHeader must be hidden, but we mst ad them for bind_batches
                Dim gridtextBoxColumn As New DataGridViewTextBoxColumn()
                ' The two hidden leading columns receive the file Index and batch Index of each
                ' row, so every visible column sits two cells to the right of its position in the
                ' layout array.
                gridtextBoxColumn.Visible = False
                .Columns.Add(gridtextBoxColumn)


                gridtextBoxColumn = New DataGridViewTextBoxColumn
                gridtextBoxColumn.Visible = False
                .Columns.Add(gridtextBoxColumn)

                ' With an empty collection the format keeps its default value and the status code
                ' stays empty, so the layout falls back to the base three columns with the invoice
                ' amount.
                If oBabelFiles.Count > 0 Then
                    iImportFormat = oBabelFiles.Item(1).ImportFormat
                    sStatusCode = oBabelFiles.Item(1).StatusCode
                End If

                ' Layout array: the first dimension holds the column key, header text, width and
                ' style, and the second dimension holds one entry per column; for example,
                ' GetUpperBound(1) = 5 means six visible columns.
                aColumnsInView = FindViewColumnsBatch(iImportFormat, sStatusCode)
                'Populate the grid columns depending on the columns to be viewed

                For i = 0 To aColumnsInView.GetUpperBound(1)
                    gridtextBoxColumn = New DataGridViewTextBoxColumn()
                    gridtextBoxColumn.HeaderText = aColumnsInView(1, i)
                    gridtextBoxColumn.Width = CInt(aColumnsInView(2, i))
                    ' Numeric columns are right-aligned, and only the two amount columns get a
                    ' thousands format and a Double value type, so the format applies to the
                    ' Double values written later.
                    If aColumnsInView(0, i) = "MON_InvoiceAmount" Or aColumnsInView(0, i) = "MON_TransferredAmount" Or _
                    aColumnsInView(0, i) = "SequenceNoStart" Or aColumnsInView(0, i) = "SequenceNoEnd" Or _
                    aColumnsInView(0, i) = "NoOfPayments" Then
                        gridtextBoxColumn.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                        gridtextBoxColumn.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
                        If aColumnsInView(0, i) = "MON_InvoiceAmount" Or aColumnsInView(0, i) = "MON_TransferredAmount" Then
                            gridtextBoxColumn.DefaultCellStyle.Format = "##,##0.00"
                            gridtextBoxColumn.ValueType = GetType(System.Double)
                        End If
                    End If
                    .Columns.Add(gridtextBoxColumn)
                Next i

            End With

            nCurrentNoOfPayments_Batch = 0
            For Each oBabelFile In oBabelFiles
                ' Status "02" selects the transferred amount, matching the amount column chosen in
                ' FindViewColumnsBatch; an invoice amount of 12345 is added as 123.45.
                If oBabelFile.StatusCode <> "02" Then
                    nCurrentAmount = nCurrentAmount + oBabelFile.MON_InvoiceAmount / 100
                Else
                    nCurrentAmount = nCurrentAmount + oBabelFile.MON_TransferredAmount / 100
                End If
                ' Try calculate on batchlevel (for importfile versus bVerification)
                For Each oBatch In oBabelFile.Batches
                    ' A second total is built from the batch amounts; the caption uses it only
                    ' when the file-level total comes to zero.
                    If oBabelFile.StatusCode <> "02" Then
                        nCurrentBatchAmount = nCurrentBatchAmount + oBatch.MON_InvoiceAmount / 100
                    Else
                        nCurrentBatchAmount = nCurrentBatchAmount + oBatch.MON_TransferredAmount / 100
                    End If
                Next oBatch

                iImportFormat = oBabelFile.ImportFormat
                ' fill count of payments in current batch
                For Each oBatch In oBabelFile.Batches
                    'Count payments in the current batch
                    iNoOfPayments = 0
                    ' Payments are counted by iterating, and the count is used for both the row
                    ' cell and the running total shown in the caption.
                    For Each oPayment In oBatch.Payments
                        iNoOfPayments = iNoOfPayments + 1
                    Next oPayment
                    nCurrentNoOfPayments_Batch = nCurrentNoOfPayments_Batch + iNoOfPayments
                    With frmView.gridBatch
                        .Rows.Add()

                        ' The row header shows the 1-based row number: after the first Add,
                        ' RowCount is 1 and the header reads "1".
                        .Rows(.RowCount - 1).HeaderCell.Value = .RowCount.ToString

                        ' Also fill sorting values, the 2 first in array
                        .Rows(.RowCount - 1).Cells(0).Value = oBabelFile.Index
                        .Rows(.RowCount - 1).Cells(1).Value = oBatch.Index
                        ' iColumn starts at 1 so that the first layout entry (i = 0) lands in cell
                        ' 2, after the two hidden index cells.
                        iColumn = 1 ' because of sorting columns
                        For i = 0 To aColumnsInView.GetUpperBound(1)
                            iColumn = iColumn + 1

                            ' The payment count is stored as text that has already been formatted,
                            ' while the amount cells get Double values that use the column's
                            ' format.
                            If aColumnsInView(0, i) = "NoOfPayments" Then _
                                .Rows(.RowCount - 1).Cells(iColumn).Value = Format(iNoOfPayments, "##,##0")

                            If aColumnsInView(0, i) = "MON_InvoiceAmount" Then _
                                .Rows(.RowCount - 1).Cells(iColumn).Value = oBatch.MON_InvoiceAmount / 100

                            If aColumnsInView(0, i) = "MON_TransferredAmount" Then _
                                .Rows(.RowCount - 1).Cells(iColumn).Value = oBatch.MON_TransferredAmount / 100

                            If aColumnsInView(0, i) = "FileNameIn" Then
                                ' Long file names keep only their last 45 characters behind "...",
                                ' so a 60-character path shows as "..." followed by its final 45
                                ' characters.
                                If Len(oBabelFile.FilenameIn) > 45 Then
                                    .Rows(.RowCount - 1).Cells(iColumn).Value = "..." & Right(oBabelFile.FilenameIn, 45)
                                Else
                                    .Rows(.RowCount - 1).Cells(iColumn).Value = oBabelFile.FilenameIn
                                End If
                            End If

                            If aColumnsInView(0, i) = "SequenceNoStart" Then _
                                .Rows(.RowCount - 1).Cells(iColumn).Value = Format(oBatch.SequenceNoStart, "####0")

                            If aColumnsInView(0, i) = "SequenceNoEnd" Then _
                                .Rows(.RowCount - 1).Cells(iColumn).Value = Format(oBatch.SequenceNoEnd, "####0")

                            If aColumnsInView(0, i) = "Branch" Then _
                                .Rows(.RowCount - 1).Cells(iColumn).Value = oBatch.I_Branch
                        Next i

                    End With
                Next oBatch

            Next oBabelFile

            ' Set correct captions
            frmView.Text = LRS(40017, Nothing, Nothing, Nothing) & " " & Trim$(Format(nCurrentAmount, "##,##0.00")) & " / " & LRS(40014, Nothing, Nothing, Nothing) & " " & Format(nCurrentNoOfPayments_Batch, "##,##0")
            ' When the file-level amounts total zero, the caption is rebuilt from the batch-level
            ' total; the payment count is the same in both versions.
            If nCurrentAmount = 0 Then
                frmView.Text = LRS(40017, Nothing, Nothing, Nothing) & " " & Trim$(Format(nCurrentBatchAmount, "##,##0.00")) & " / " & LRS(40014, Nothing, Nothing, Nothing) & " " & Format(nCurrentNoOfPayments_Batch, "##,##0")
            End If


            ' The form gets the whole collection, so the hidden index cells of each row can be
            ' matched to the files and batches in it.
            frmView.SetBabelFilesInViewBatch(oBabelFiles)

            ' ShowDialog blocks until the user closes the form, so the Finally clause disposes it
            ' only after it has been dismissed.
            frmView.ShowDialog()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            frmView.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Returns the column layout for the batch grid. Three base columns are always present: payment
    ''' count, amount and import file. The Telepay formats add sequence start, sequence end and
    ''' branch, giving six columns.
    ''' </summary>
    Private Function FindViewColumnsBatch(ByVal iImportFmt As BabelFiles.FileType, ByVal sStatusCode As String) As Object(,)
        'The function will fill the columns to be viewed in the grid

        Dim oViewArray(,) As Object
        Dim bGotColumns As Boolean = False

        If Not bGotColumns Then

            ' Columns to view may vary according to the import format, implies variable Size
            ReDim oViewArray(3, 2)

            '    'Structure in the oViewArray:
            '    '   1. index - for column referred to within the program
            '    '   2. index - Value to be displayed within the grid (column header)
            '    '   3. index - Size Value of the Column width (set on all fonts used)
            '    '   4. index - Style


            ' Create other views in a case-statement, and size the array according
            ' to number of columns in the view

            oViewArray(0, 0) = "NoOfPayments"
            ' Header texts come from LRS by numeric id, so the captions follow its language
            ' resources; widths are stored as strings and converted with CInt in Show.
            oViewArray(1, 0) = LRS(60059, Nothing, Nothing, Nothing)
            oViewArray(2, 0) = "50"
            oViewArray(3, 0) = "A"

            'Show either current amount before change or new transferred amount
            If sStatusCode = "02" Then
                ' Only status "02" switches the amount column to the transferred amount; Show uses
                ' the same test when it sums the amounts.
                oViewArray(0, 1) = "MON_TransferredAmount"
            Else
                oViewArray(0, 1) = "MON_InvoiceAmount"
            End If

            oViewArray(1, 1) = LRS(40021, Nothing, Nothing, Nothing) 'Invoiceamount
            oViewArray(2, 1) = "100"
            oViewArray(3, 1) = ""


            oViewArray(0, 2) = "FileNameIn"
            oViewArray(1, 2) = LRS(60061, Nothing, Nothing, Nothing) 'Importfil
            oViewArray(2, 2) = "500"
            oViewArray(3, 2) = ""

            Select Case iImportFmt
                Case BabelFiles.FileType.Telepay, BabelFiles.FileType.TelepayTBIO, BabelFiles.FileType.Telepay2, BabelFiles.FileType.TelepayPlus
                    ' ReDim Preserve can resize only the last dimension, which is why columns run
                    ' along the second dimension; each step adds one column and fills it at the
                    ' new upper bound.
                    ReDim Preserve oViewArray(3, oViewArray.GetUpperBound(1) + 1)
                    oViewArray(0, oViewArray.GetUpperBound(1)) = "SequenceNoStart"
                    oViewArray(1, oViewArray.GetUpperBound(1)) = LRS(60063, Nothing, Nothing, Nothing) 'Løpenummer
                    oViewArray(2, oViewArray.GetUpperBound(1)) = "50"
                    oViewArray(3, oViewArray.GetUpperBound(1)) = ""

                    ReDim Preserve oViewArray(3, oViewArray.GetUpperBound(1) + 1)
                    oViewArray(0, oViewArray.GetUpperBound(1)) = "SequenceNoEnd"
                    oViewArray(1, oViewArray.GetUpperBound(1)) = LRS(60063, Nothing, Nothing, Nothing) 'Løpenummer
                    oViewArray(2, oViewArray.GetUpperBound(1)) = "50"
                    oViewArray(3, oViewArray.GetUpperBound(1)) = ""

                    ReDim Preserve oViewArray(3, oViewArray.GetUpperBound(1) + 1)
                    oViewArray(0, oViewArray.GetUpperBound(1)) = "Branch"
                    oViewArray(1, oViewArray.GetUpperBound(1)) = LRS(60075, Nothing, Nothing, Nothing) 'Betalingskontor
                    oViewArray(2, oViewArray.GetUpperBound(1)) = "80"
                    oViewArray(3, oViewArray.GetUpperBound(1)) = ""
            End Select

        End If
        Return oViewArray
    End Function

End Class
