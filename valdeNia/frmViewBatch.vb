' Shows a grid of batches taken from a shared BabelFiles collection and lets the user open one
' batch's details, list the payments of the selected batches, search the grid or run a report over
' the collection. Each gridBatch row carries the file index in cell 0 and the batch index in cell
' 1, and every handler turns these back into oBabelFiles lookups. FillGridPayments builds a fresh
' payment form, has FillGridPaymentHeaders set up its columns and fill aColumns, then uses
' aColumns to place each payment field, so headers must exist before rows are added.
' SetBabelFilesInViewBatch has to be called before the form is used, since every handler reads
' oBabelFiles. Option Compare Text makes the string tests on column names and status codes
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Windows.Forms

Imports Microsoft.VisualBasic.Compatibility
Imports valdeNia.BabelFiles

Public Class frmViewBatch
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Shared reference to the collection being viewed; it is handed on to the detail, payment and
	''' filter forms and to the report.
	''' </summary>
	Private oBabelFiles As BabelFiles
    ''' <summary>
    ''' Created anew on each FillGridPayments call and cleared after its dialog closes;
    ''' FillGridPaymentHeaders writes into its grid, so it must be set first.
    ''' </summary>
    Private frmViewPayment As frmViewPayment
    ''' <summary>
    ''' Modeless filter window kept so it can be closed when a new search starts or when this form
    ''' closes.
    ''' </summary>
    Private frmViewSearch As frmViewFilter
    ''' <summary>
    ''' Column layout from FindViewColumnsPayment: first index 0 is the field key, 1 the header
    ''' text, 2 the width, 3 an extra tag; second index is the visible column number, which sits
    ''' three cells to the right in the payment grid.
    ''' </summary>
    Private aColumns(,) As Object
	
    Private Sub frmViewBatch_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Call vb_Utils.FormvbStyle(Me, "dollar.jpg", 0, 110)
        Call FormLRSCaptions(Me)

        ' Focus goes to the batch grid so the keyboard works on rows as soon as the form opens.
        gridBatch.Focus()
    End Sub
    ''' <summary>
    ''' The filter window is modeless and holds a reference to gridBatch, so it is closed here
    ''' instead of being left open after this form is gone.
    ''' </summary>
    Private Sub frmViewBatch_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not frmViewSearch Is Nothing Then
            frmViewSearch.Close()
            frmViewSearch = Nothing
        End If
    End Sub

    Private Sub gridBatch_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles gridBatch.CellMouseClick
        ' A row index of -1 is the column header row; clicks there are ignored.
        If e.RowIndex > -1 Then
            ' Ctrl+click is left to the grid so the user can add rows to a multi-row selection
            ' without opening the payment view.
            If (Control.ModifierKeys And Keys.Control) <> Keys.Control Then

                Dim nBabelFileIndex As Double
                Dim nBatchIndex As Double

                nBabelFileIndex = gridBatch.Rows(e.RowIndex).Cells(0).Value
                nBatchIndex = gridBatch.Rows(e.RowIndex).Cells(1).Value

                ' Column -1 is the row header: that opens the detail dialog for this single batch,
                ' while a click on any other cell lists the payments of every selected row.
                If e.ColumnIndex = -1 Then
                    Dim frmDetail As New frmViewPaymentDetail
                    frmDetail.SetBabelFilesInViewPayment(oBabelFiles)
                    frmDetail.PassBatch(oBabelFiles(nBabelFileIndex).Batches(nBatchIndex))
                    frmDetail.Fill_gridBatchDetail()

                    frmDetail.ShowDialog()
                    frmDetail = Nothing

                Else
                    FillGridPayments()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only stores the reference; nothing is copied, so changes made through other forms show up
    ''' here.
    ''' </summary>
    Public Sub SetBabelFilesInViewBatch(ByRef NewVal As BabelFiles)
        oBabelFiles = NewVal
    End Sub

    ''' <summary>
    ''' Clears and restyles the payment grid, adds three hidden index columns at positions 0 to 2 so
    ''' each payment row can be traced back to its file, batch and payment, and then adds one
    ''' visible column per entry in aColumns.
    ''' </summary>
    Private Sub FillGridPaymentHeaders(ByVal nBabelFileIndex As Double, ByVal nBatchIndex As Double)
        Dim lColumn As Long
        Dim oColumn As DataGridViewTextBoxColumn
        Dim iImportFormat As BabelFiles.FileType

        Try
            With Me.frmViewPayment.gridPayment
                .EnableHeadersVisualStyles = False
                .Columns.Clear()

                .ScrollBars = ScrollBars.Both
                .AllowUserToAddRows = False
                .RowHeadersVisible = True
                .RowHeadersWidth = 70
                .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
                .RowHeadersDefaultCellStyle.SelectionForeColor = Color.Black
                .RowsDefaultCellStyle.SelectionBackColor = Color.LightBlue
                .RowsDefaultCellStyle.SelectionForeColor = Color.Black
                .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                .BorderStyle = BorderStyle.None
                .RowTemplate.Height = 18
                .BackgroundColor = Color.White
                .CellBorderStyle = DataGridViewCellBorderStyle.Single
                .AutoSize = False
                .ReadOnly = True

                .SelectionMode = DataGridViewSelectionMode.FullRowSelect

                .TopLeftHeaderCell.Style.BackColor = Color.LightBlue


                'Add 3 first columns (hidden)
                'BabelFileIndex
                oColumn = New DataGridViewTextBoxColumn
                oColumn.Visible = False
                .Columns.Add(oColumn)

                'BatchIndex
                oColumn = New DataGridViewTextBoxColumn
                oColumn.Visible = False
                .Columns.Add(oColumn)

                'PaymentIndex
                oColumn = New DataGridViewTextBoxColumn
                oColumn.Visible = False
                .Columns.Add(oColumn)

                ' A batch index above zero takes the format from that batch; otherwise it falls
                ' back to the file's own format, and with an empty collection iImportFormat keeps
                ' its default value.
                If nBatchIndex > 0 Then
                    iImportFormat = oBabelFiles.Item(nBabelFileIndex).Batches(nBatchIndex).ImportFormat
                Else
                    'Use importformat from first babelfile
                    If oBabelFiles.Count > 0 Then
                        iImportFormat = oBabelFiles.Item(nBabelFileIndex).ImportFormat
                    End If
                End If

                'Add different Fields, depending on Importformat
                aColumns = FindViewColumnsPayment(iImportFormat, oBabelFiles.Item(nBabelFileIndex).StatusCode)

                ' With the six entries FindViewColumnsPayment returns, the upper bound is 5, so
                ' visible columns land at grid positions 3 to 8.
                For lColumn = 0 To aColumns.GetUpperBound(1)
                    oColumn = New DataGridViewTextBoxColumn
                    oColumn.HeaderText = aColumns(1, lColumn)
                    ' Widths are kept as strings such as "100" and are converted implicitly
                    ' because Option Strict is Off.
                    oColumn.Width = aColumns(2, lColumn)
                    ' Amount columns are right-aligned and typed Double so that they sort by
                    ' number; the format shows 1234567.8 as 1,234,567.80 with the separators of
                    ' the current culture.
                    If aColumns(0, lColumn) = "MON_InvoiceAmount" Or aColumns(0, lColumn) = "MON_TransferredAmount" Then
                        oColumn.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                        oColumn.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
                        oColumn.DefaultCellStyle.Format = "##,##0.00"
                        oColumn.ValueType = GetType(Double)
                    ElseIf aColumns(0, lColumn) = "Date_Payment" Or aColumns(0, lColumn) = "Date_Value" Then
                        ' Date columns are typed DateTime so that they sort by date rather than by
                        ' text.
                        oColumn.ValueType = GetType(DateTime)
                    End If
                    .Columns.Add(oColumn)
                Next lColumn
            End With

        Catch ex As Exception
            ' On any failure the message is shown and the grid is left with whatever columns were
            ' added up to that point.
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Walks gridBatch top to bottom and appends every payment of each selected batch to a new
    ''' payment form, summing the payment count and batch amounts for its caption, then shows that
    ''' form modally.
    ''' </summary>
    Private Sub FillGridPayments()
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim nTotalAmount As Double
        Dim nTotalNoOfPayments As Double
        Dim iImportFormat As BabelFiles.FileType
        Dim oColumn As DataGridViewTextBoxColumn
        Dim lColumn As Long
        Dim i As Integer
        Dim lIndex As Long
        Dim nBabelfileIndex As Long
        Dim nBatchIndex As Long
        Dim bFieldAdded As Boolean = False

        Try
            frmViewPayment = New frmViewPayment

            frmViewPayment.SetBabelFilesInViewPayment(oBabelFiles)

            Do While (lIndex < gridBatch.Rows.Count)
                If gridBatch.Rows(lIndex).Selected Then

                    'Get BatchNo and FileNo
                    nBabelfileIndex = gridBatch.Rows(lIndex).Cells(0).Value
                    nBatchIndex = gridBatch.Rows(lIndex).Cells(1).Value

                    ' Headers are built once, from the first selected row, so every later batch is
                    ' shown with that row's column layout and status code.
                    If Not bFieldAdded Then
                        Call FillGridPaymentHeaders(nBabelfileIndex, nBatchIndex)
                        bFieldAdded = True
                    End If

                    oBatch = oBabelFiles.Item(nBabelfileIndex).Batches(nBatchIndex)

                    iImportFormat = oBatch.ImportFormat

                    nTotalNoOfPayments = nTotalNoOfPayments + oBatch.Payments.Count

                    ' A batch counts with its transferred amount unless that is zero, in which
                    ' case its invoice amount is used; for example transferred 0 and invoice
                    ' 150000 adds 150000, which the caption shows as 1,500.00.
                    If Not oBatch.MON_TransferredAmount = 0 Then
                        nTotalAmount = nTotalAmount + oBatch.MON_TransferredAmount
                    Else
                        nTotalAmount = nTotalAmount + oBatch.MON_InvoiceAmount
                    End If

                    For Each oPayment In oBatch.Payments
                        With Me.frmViewPayment.gridPayment
                            .Rows.Add()
                            ' The row header shows a running number, 1 upward, across all selected
                            ' batches.
                            .Rows(.RowCount - 1).HeaderCell.Value = .RowCount.ToString
                            ' Hidden cells 0 to 2 store the file, batch and payment index so that
                            ' a row can be mapped back to its Payment.
                            .Rows(.RowCount - 1).Cells(0).Value = nBabelfileIndex
                            .Rows(.RowCount - 1).Cells(1).Value = nBatchIndex
                            .Rows(.RowCount - 1).Cells(2).Value = oPayment.Index

                            'For each column in result
                            i = 2
                            For lColumn = 0 To aColumns.GetUpperBound(1)
                                i = i + 1
                                ' Amounts are divided by 100 for display, so a stored 12345 shows
                                ' as 123.45.
                                If aColumns(0, lColumn) = "MON_InvoiceAmount" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.MON_InvoiceAmount / 100
                                End If
                                If aColumns(0, lColumn) = "MON_TransferredAmount" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.MON_TransferredAmount / 100
                                End If
                                If aColumns(0, lColumn) = "MON_LocalAmount" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.MON_LocalAmount / 100
                                End If
                                If aColumns(0, lColumn) = "MON_AccountAmount" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.MON_AccountAmount / 100
                                End If
                                If aColumns(0, lColumn) = "MON_InvoiceCurrency" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.MON_InvoiceCurrency
                                End If
                                If aColumns(0, lColumn) = "MON_TransferCurrency" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.MON_TransferCurrency
                                End If

                                ' Each key is tested on its own; a key that matches none of these
                                ' tests leaves its cell empty.
                                If aColumns(0, lColumn) = "E_Name" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.E_Name
                                End If
                                If aColumns(0, lColumn) = "E_Account" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.E_Account
                                End If
                                If aColumns(0, lColumn) = "E_Adr1" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.E_Adr1
                                End If
                                If aColumns(0, lColumn) = "E_Adr2" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.E_Adr2
                                End If
                                If aColumns(0, lColumn) = "E_Adr3" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.E_Adr3
                                End If
                                If aColumns(0, lColumn) = "E_City" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.E_City
                                End If
                                If aColumns(0, lColumn) = "E_Zip" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.E_Zip
                                End If
                                If aColumns(0, lColumn) = "E_CountryCode" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.E_CountryCode
                                End If
                                If aColumns(0, lColumn) = "E_OrgNo" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.e_OrgNo
                                End If
                                If aColumns(0, lColumn) = "I_Client" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.I_Client
                                End If
                                If aColumns(0, lColumn) = "I_Name" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.I_Name
                                End If
                                If aColumns(0, lColumn) = "I_Account" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.I_Account
                                End If
                                If aColumns(0, lColumn) = "Date_Payment" Then
                                    ' The payment date goes through StringToDate, and its result
                                    ' fills a column typed DateTime.
                                    .Rows(.RowCount - 1).Cells(i).Value = StringToDate(oPayment.DATE_Payment)
                                End If
                                If aColumns(0, lColumn) = "Date_Value" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = Format(oPayment.DATE_Value, "dddddd")
                                End If
                                If aColumns(0, lColumn) = "Ref_Bank1" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.REF_Bank1
                                End If
                                If aColumns(0, lColumn) = "Ref_Bank2" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.REF_Bank2
                                End If
                                If aColumns(0, lColumn) = "Ref_Own" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.REF_Own
                                End If
                                If aColumns(0, lColumn) = "Text_E_Statement" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.Text_E_Statement
                                End If
                                If aColumns(0, lColumn) = "Text_I_Statement" Then
                                    .Rows(.RowCount - 1).Cells(i).Value = oPayment.Text_I_Statement
                                End If
                                If aColumns(0, lColumn) = "Priority" Then
                                    ' A true priority is shown as "X" and a false one as an empty
                                    ' cell.
                                    .Rows(.RowCount - 1).Cells(i).Value = IIf(oPayment.Priority, "X", "")
                                End If
                            Next lColumn
                        End With
                    Next oPayment

                End If
                lIndex = lIndex + 1
            Loop
            ' The caption joins two localized labels with the total amount divided by 100 and the
            ' payment count; totals of 250000 and 3 give 2,500.00 and 3.
            frmViewPayment.Text = LRS(40017) & " " & Trim(Format(nTotalAmount / 100, "##,##0.00")) & " / " & LRS(40014) & " " & Format(nTotalNoOfPayments, "##,##0")
            ' Shown modally with this form as owner; the reference is cleared afterwards so the
            ' next call starts from scratch.
            frmViewPayment.ShowDialog(Me)
            frmViewPayment = Nothing
        Catch ex As Exception
            ' On error the partly built payment form is closed and dropped before the message is
            ' shown.
            frmViewPayment.Close()
            frmViewPayment = Nothing
            MessageBox.Show(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Returns the 4 by 6 layout array used for the payment grid. The loop body runs exactly once,
    ''' since bDone is set at its end. Status code "02" selects the transferred amount and transfer
    ''' currency; any other code selects the invoice amount and invoice currency.
    ''' </summary>
    Private Function FindViewColumnsPayment(ByVal iImportFmt As BabelFiles.FileType, ByVal sStatusCode As String) As Object(,)
        Dim bDone As Boolean
        Dim oViewArray(,) As Object
        bDone = False
        Do Until bDone

            'The first three rows contain the following information:
            '   Row 1: ColumnName, numeric column number or AliasName
            '   Row 2: Columnheading
            '   Row 3: Printwidth
            ReDim oViewArray(3, 5)
            oViewArray(0, 0) = "I_Account"
            oViewArray(1, 0) = LRS(60076) 'Account
            oViewArray(2, 0) = "100"
            oViewArray(3, 0) = "A"

            oViewArray(0, 1) = "Date_Payment"
            oViewArray(1, 1) = LRS(60065)
            oViewArray(2, 1) = "70"
            oViewArray(3, 1) = ""

            If sStatusCode = "02" Then
                oViewArray(0, 2) = "MON_TransferredAmount"
            Else
                oViewArray(0, 2) = "MON_InvoiceAmount"
            End If
            oViewArray(1, 2) = LRS(40021)
            oViewArray(2, 2) = "90"
            oViewArray(3, 2) = ""

            If sStatusCode = "02" Then
                oViewArray(0, 3) = "MON_TransferCurrency"
            Else
                oViewArray(0, 3) = "MON_InvoiceCurrency"
            End If
            oViewArray(1, 3) = LRS(60066) 'Currency
            oViewArray(2, 3) = "40"
            oViewArray(3, 3) = ""

            oViewArray(0, 4) = "E_Name"
            oViewArray(1, 4) = LRS(60086) 'Payee
            oViewArray(2, 4) = "180"
            oViewArray(3, 4) = ""

            oViewArray(0, 5) = "E_Account"
            oViewArray(1, 5) = LRS(60076) 'Account
            oViewArray(2, 5) = "200"
            oViewArray(3, 5) = ""

            bDone = True
        Loop
        FindViewColumnsPayment = oViewArray

    End Function
    ''' <summary>
    ''' Opens the report options dialog with six sort choices and, on OK, builds and runs a
    ''' BabelReport from the chosen settings over the whole collection.
    ''' </summary>
    Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click

        Dim frmReport As New frmViewerReportDialog
        Dim stmp As String
        With frmReport
            .chkPreview.Checked = True
            .lstSorting.Items.Clear()
            .lstSorting.Items.Add("LRS-Ingen sortering/Ingen brudd")
            .lstSorting.Items.Add("LRS-Kontonummer, dato")
            .lstSorting.Items.Add("LRS-Kontosummering")
            .lstSorting.Items.Add("LRS-Pr. betaling")
            .lstSorting.Items.Add("LRS-Kontonummer")
            .lstSorting.Items.Add("LRS-Klientnummer")
            .lstSorting.SelectedIndex = 0
            .ShowDialog()

        End With

        If frmReport.DialogResult = Windows.Forms.DialogResult.OK Then
            Dim oReport As BabelReport
            oReport = New BabelReport
            With frmReport
                oReport.ReportNumber = "001"
                oReport.Heading = .txtHeading.Text
                ' The list index is shifted by one, so the first entry, no sorting, becomes break
                ' level 1.
                oReport.BreakLevel = .lstSorting.SelectedIndex + 1
                oReport.Preview = .chkPreview.Checked
                oReport.ToPrint = .chkPrint.Checked
                oReport.ExportFilename = .txtFilename.Text
                ' The first checked option decides the export type; when none is checked, both
                ' filename and type are cleared.
                If .optHTML.Checked Then
                    oReport.ExportType = "HTML"
                ElseIf .optPDF.Checked Then
                    oReport.ExportType = "PDF"
                ElseIf .optRTF.Checked Then
                    oReport.ExportType = "RTF"
                ElseIf .optTIFF.Checked Then
                    oReport.ExportType = "TIFF"
                ElseIf .optTXT.Checked Then
                    oReport.ExportType = "TXT"
                ElseIf .optXLS.Checked Then
                    oReport.ExportType = "XLS"
                Else
                    oReport.ExportFilename = ""
                    oReport.ExportType = ""
                End If
                If .chkeMail.Checked Then
                    oReport.ToEmail = True
                    stmp = .txteMail.Text
                    ' Addresses are split on ";": with "x;y" the loop adds "x" and leaves "y",
                    ' which is then added because it is not blank, while a trailing ";" leaves a
                    ' blank rest that is skipped.
                    If InStr(stmp, ";") > 0 Then
                        Do While InStr(stmp, ";") > 0
                            oReport.AddEmailAddress(Strings.Left(stmp, InStr(stmp, ";") - 1))
                            stmp = Mid(stmp, InStr(stmp, ";") + 1)
                        Loop
                        If Trim(stmp) <> "" Then
                            oReport.AddEmailAddress(stmp)
                        End If
                    Else
                        'only one address
                        oReport.AddEmailAddress(stmp)
                    End If
                End If
                ' The report gets the full collection, not only the batches selected in the grid.
                oReport.BabelFiles = oBabelFiles

                oReport.RunReport()
                oReport = Nothing
            End With
        End If

    End Sub

    ''' <summary>
    ''' Replaces any open filter window with a new modeless one that works directly on gridBatch,
    ''' defaulting to matching from the start of a cell without filtering rows.
    ''' </summary>
    Private Sub cmdSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSearch.Click

        If Not frmViewSearch Is Nothing Then
            frmViewSearch.Close()
        End If
        frmViewSearch = New frmViewFilter
        frmViewSearch.passGrid(gridBatch)
        frmViewSearch.SetBabelFilesInViewSearch(oBabelFiles)
        frmViewSearch.chkFromStartOfCell.Checked = True
        frmViewSearch.chkFilter.Checked = False
        frmViewSearch.txtSearchFor.Focus()
        frmViewSearch.Show()

    End Sub

    Private Sub cmdShow_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShow.Click
        ' Same path as clicking a data cell: lists the payments of all selected batches.
        FillGridPayments()
    End Sub

    Private Sub OK_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OK_Button.Click
        ' DialogResult is set before Close so that a caller using ShowDialog sees OK.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click

    End Sub
End Class
