' Shows a list of payments and the invoices of whichever payment is chosen, and lets the user open
' detail dialogs, search, print and run a report over them. Each row of gridPayment, and each row
' of gridInvoice, carries hidden key cells (0 file, 1 batch, 2 payment, plus 3 invoice in
' gridInvoice) that are turned back into lookups in oBabelFiles, so SetBabelFilesInViewPayment
' must be called before the grids are used. Choosing a payment row first rebuilds the invoice
' columns into aColumns through FindViewColumnsInvoice, then fills the invoice rows by reading
' aColumns in the same order. A click on either grid sets bInGridInvoice, which picks the grid
' handed to the search form. Option Compare Text makes every string "=" below case-insensitive.
Option Compare Text
Imports System.Windows.Forms
Public Class frmViewPayment
	''' <summary>
	''' Shared object tree behind both grids; it is only assigned through
	''' SetBabelFilesInViewPayment, and every detail, invoice and report lookup goes through it.
	''' </summary>
	Private oBabelFiles As BabelFiles
	''' <summary>
	''' At most one modeless search form at a time; it is closed when a new search starts and when
	''' this form closes.
	''' </summary>
	Private frmViewSearch As frmViewFilter
	''' <summary>
	''' Invoice column layout with attributes in the first dimension (0 field name, 1 header text, 2
	''' width as text, 3 left empty) and one entry per visible column in the second;
	''' FillGridInvoiceHeaders writes it and FillGridInvoices reads it, so headers must be built
	''' first.
	''' </summary>
	Private aColumns(,) As Object
	''' <summary>
	''' True after the last click was in gridInvoice, false after one in gridPayment; it decides
	''' which grid the search form works on.
	''' </summary>
	Private bInGridInvoice As Boolean = False

	Private Sub frmViewPayment_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

		FormvbStyle(Me, "dollar.jpg", 150, 110)
		FormLRSCaptions(Me)

	End Sub
	Private Sub frmViewPayment_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
		' The search form is modeless and keeps a grid reference, so it is closed together with
		' this form.
		If Not frmViewSearch Is Nothing Then
			frmViewSearch.Close()
			frmViewSearch = Nothing
		End If
	End Sub

	''' <summary>
	''' Only the reference is kept, so later changes such as ToSpecialReport flags land in the
	''' caller's collection.
	''' </summary>
	Public Sub SetBabelFilesInViewPayment(ByRef NewVal As BabelFiles)
		oBabelFiles = NewVal
	End Sub

	Private Sub gridPayment_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridPayment.CellDoubleClick

		' Cell values convert implicitly to Double; an empty cell becomes 0.
		Dim nBabelFileIndex, nBatchIndex, nPaymentIndex As Double
		If e.RowIndex > -1 Then
			nBabelFileIndex = gridPayment.Rows(e.RowIndex).Cells(0).Value
			nBatchIndex = gridPayment.Rows(e.RowIndex).Cells(1).Value
			nPaymentIndex = gridPayment.Rows(e.RowIndex).Cells(2).Value
			' Only a double-click on the row header (column -1) opens the payment detail;
			' double-clicks on data cells do nothing here.
			If e.ColumnIndex = -1 Then
				Dim frmPaymentDetail As New frmViewPaymentDetail
				frmPaymentDetail.PassPayment(oBabelFiles.Item(nBabelFileIndex).Batches.Item(nBatchIndex).Payments.Item(nPaymentIndex))
				frmPaymentDetail.Fill_gridPaymentDetail()
				frmPaymentDetail.ShowDialog()
				frmPaymentDetail = Nothing
			End If
		End If

	End Sub
	Private Sub gridPayment_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles gridPayment.CellMouseClick

		'1. click - marks one row
		'2. click with ctrl - toggles current row, and leavs the rest marked as before
		'   if we don't press ctrl, all other marks will be lost
		'3. click with shift - marks all rows from first marked row to selected row
		' if we don't press shift, all other marks will be lost
		' works also when two or more rows marked
		'disable doubleclick here, because we may mark more than one row, need singeclick logic
		If e.Clicks = 1 Then
			'Have to test that it is not the row-header column, gives error
			If e.RowIndex > -1 Then
				' A Ctrl+click only changes the selection; the detail dialog and invoice refresh
				' run for plain clicks only.
				If (Control.ModifierKeys And Keys.Control) <> Keys.Control Then
					Dim nBabelFileIndex, nBatchIndex, nPaymentIndex As Double
					nBabelFileIndex = gridPayment.Rows(e.RowIndex).Cells(0).Value
					nBatchIndex = gridPayment.Rows(e.RowIndex).Cells(1).Value
					nPaymentIndex = gridPayment.Rows(e.RowIndex).Cells(2).Value
					If e.ColumnIndex = -1 Then
						Dim frmPaymentDetail As New frmViewPaymentDetail
						frmPaymentDetail.PassPayment(oBabelFiles.Item(nBabelFileIndex).Batches.Item(nBatchIndex).Payments.Item(nPaymentIndex))
						frmPaymentDetail.Fill_gridPaymentDetail()
						frmPaymentDetail.ShowDialog()
						frmPaymentDetail = Nothing
					Else
						' Headers before invoices: FillGridInvoices places values by the aColumns
						' built here.
						FillGridInvoiceHeaders(nBabelFileIndex, nBatchIndex, nPaymentIndex)
						FillGridInvoices(nBabelFileIndex, nBatchIndex, nPaymentIndex)
					End If
				End If
			Else
				If e.ColumnIndex = -1 Then
					' Sort by Index

				End If
			End If
		End If
	End Sub
	''' <summary>
	''' Also fires when the current row moves by keyboard, so the invoice grid follows the selection
	''' without a click.
	''' </summary>
	Private Sub gridPayment_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridPayment.RowEnter

		Dim nBabelFileIndex, nBatchIndex, nPaymentIndex As Double
		If e.RowIndex > -1 Then

			nBabelFileIndex = gridPayment.Rows(e.RowIndex).Cells(0).Value
			nBatchIndex = gridPayment.Rows(e.RowIndex).Cells(1).Value
			nPaymentIndex = gridPayment.Rows(e.RowIndex).Cells(2).Value
			' Rows whose key cells are empty or 0 are skipped, so the invoice grid is left as it
			' was.
			If nBabelFileIndex > 0 And nBatchIndex > 0 And nPaymentIndex > 0 Then
				FillGridInvoiceHeaders(nBabelFileIndex, nBatchIndex, nPaymentIndex)
				FillGridInvoices(nBabelFileIndex, nBatchIndex, nPaymentIndex)
			End If
		End If
	End Sub

	Private Sub OK_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OK_Button.Click
		Me.Close()
	End Sub

	Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
		'**************************************************************
		' Using DRCsolutions DGVPrinterHelper
		'Define the printer object using DGVPrinterHelper library
		Dim P As Object = New DGVPrinterHelper.DGVPrinter
		'
		'**************************************************************
		P.Title = LRS(60002) '"Liste over betalinger"
		' The window caption is used as the subtitle, so the printout shows whatever the caption
		' currently says.
		P.SubTitle = Me.Text
		P.SubTitleFormatFlags = System.Drawing.StringFormatFlags.LineLimit Or System.Drawing.StringFormatFlags.NoClip
		P.PageNumbers = True
		P.PageNumberInHeader = False
		P.PorportionalColumns = True
		P.HeaderCellAlignment = StringAlignment.Near
		P.Footer = "PelnoVik - Example Software AS"
		P.FooterSpacing = 15
		' Only gridPayment is printed, never the invoice grid.
		P.PrintDataGridView(gridPayment)

	End Sub
	Private Sub cmdSaveSetup_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSaveSetup.Click

	End Sub


	''' <summary>
	''' Rebuilds gridInvoice's columns from scratch: four hidden key columns at 0-3, then one column
	''' per aColumns entry, so entry n lands in grid column n + 4.
	''' </summary>
	Private Sub FillGridInvoiceHeaders(ByVal nBabelFileIndex As Double, ByVal nBatchIndex As Double, ByVal nPaymentIndex As Double)
		Dim nColumn As Long
		Dim oColumn As System.Windows.Forms.DataGridViewTextBoxColumn
		Dim eImportFormat As BabelFiles.FileType
		Try
			With gridInvoice
				.Columns.Clear()
				.ScrollBars = ScrollBars.Both
				.AllowUserToAddRows = False
				.RowHeadersVisible = True 'Header column to the left ("row-numbers")
				.RowHeadersWidth = 60
				.RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue '(blue is default)
				.RowHeadersDefaultCellStyle.SelectionForeColor = Color.Black
				.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
				.BorderStyle = BorderStyle.None
				.RowTemplate.Height = 18
				.BackgroundColor = Color.White
				.CellBorderStyle = DataGridViewCellBorderStyle.Single
				.RowsDefaultCellStyle.SelectionBackColor = Color.LightBlue '(blue is default)
				.RowsDefaultCellStyle.SelectionForeColor = Color.Black
				.AutoSize = False
				.ReadOnly = True
				.SelectionMode = DataGridViewSelectionMode.FullRowSelect
				' First 3 columns used as invisible key-columns in BabelFiles, Batches, Payments
				' the fourth column is the index of each invoice
				oColumn = New DataGridViewTextBoxColumn
				oColumn.Visible = False
				.Columns.Add(oColumn)
				oColumn = New DataGridViewTextBoxColumn
				oColumn.Visible = False
				.Columns.Add(oColumn)
				oColumn = New DataGridViewTextBoxColumn
				oColumn.Visible = False
				.Columns.Add(oColumn)
				oColumn = New DataGridViewTextBoxColumn
				oColumn.Visible = False
				.Columns.Add(oColumn)

				' The format is taken from the most specific level given; with nPaymentIndex 0 and
				' nBatchIndex 2 the batch's format is used.
				If nPaymentIndex > 0 Then
					eImportFormat = oBabelFiles.Item(nBabelFileIndex).Batches.Item(nBatchIndex).Payments.Item(nPaymentIndex).ImportFormat
				ElseIf nBatchIndex > 0 Then
					eImportFormat = oBabelFiles.Item(nBabelFileIndex).Batches.Item(nBatchIndex).ImportFormat
				Else
					If oBabelFiles.Count > 0 Then
						eImportFormat = oBabelFiles.Item(nBabelFileIndex).ImportFormat
					End If
				End If

				' Headers and widths
				aColumns = FindViewColumnsInvoice(eImportFormat, oBabelFiles.Item(nBabelFileIndex).StatusCode)

				' With the four entries returned by FindViewColumnsInvoice the upper bound is 3,
				' giving eight columns in all (four hidden, four visible).
				For nColumn = 0 To aColumns.GetUpperBound(1)
					oColumn = New DataGridViewTextBoxColumn
					oColumn.HeaderText = CStr(aColumns(1, nColumn))
					oColumn.Width = CInt(aColumns(2, nColumn))
					' The amount columns get right alignment, a numeric format and a Double value
					' type; the other columns stay plain text.
					If aColumns(0, nColumn) = "MON_InvoiceAmount" Or aColumns(0, nColumn) = "MON_TransferredAmount" Then
						oColumn.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
						oColumn.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
						oColumn.DefaultCellStyle.Format = "##,##0.00"
						oColumn.ValueType = GetType(System.Double) 'MUST HAVE THIS TO GET SORTED CORRECTLY
					End If
					.Columns.Add(oColumn)
				Next nColumn
			End With

		Catch ex As Exception
#If Not vbc_Debug Then
			' Errors are shown in a message box unless the vbc_Debug constant is defined, in which
			' case they are swallowed silently.
			MessageBox.Show(ex.Message)
#End If

		End Try

	End Sub
	''' <summary>
	''' Adds one row per invoice of the chosen payment, writing the key cells and then each visible
	''' column in aColumns order.
	''' </summary>
	Private Sub FillGridInvoices(ByVal nBabelFileIndex As Double, ByVal nBatchIndex As Double, ByVal nPaymentIndex As Double)
		Dim oBabel As BabelFile
		Dim oBatch As Batch
		Dim oPayment As Payment
		Dim oInvoice As Invoice
		Dim nInvoiceIndex As Long
		Dim nColumn As Integer
		Dim oColumn As System.Windows.Forms.DataGridViewTextBoxColumn
		Dim nCorrespondingBalance, nTotalAmount As Double
		Dim frmBatch As New frmViewBatch
		Dim sTmp As String
		Dim eImportFormat As BabelFiles.FileType
		Dim oFreetext As Freetext

		Try

			oBatch = oBabelFiles.Item(nBabelFileIndex).Batches.Item(nBatchIndex)
			oPayment = oBatch.Payments.Item(nPaymentIndex)
			eImportFormat = oPayment.ImportFormat
			nTotalAmount = 0

			For Each oInvoice In oPayment.Invoices
				With gridInvoice
					' The header is set after the add, so the first row gets "1", the second "2"
					' and so on.
					.Rows.Add()
					'Set Header (row-number)
					.Rows(.RowCount - 1).HeaderCell.Value = .RowCount.ToString
					'Key columns (0 BabelFiles; 1 Batches; 2 Payments; 3 Invoices)
					.Rows(.RowCount - 1).Cells(0).Value = nBabelFileIndex
					.Rows(.RowCount - 1).Cells(1).Value = nBatchIndex
					' The payment key is taken from oPayment.Index rather than the index passed
					' in.
					.Rows(.RowCount - 1).Cells(2).Value = oPayment.Index 'nPaymentIndex
					.Rows(.RowCount - 1).Cells(3).Value = oInvoice.Index
					'Data
					nColumn = 3
					For nInvoiceIndex = 0 To aColumns.GetUpperBound(1)
						nColumn = nColumn + 1
						' Amounts are held in hundredths, so 1234567 shows as 12,345.67 through
						' the column format "##,##0.00".
						If aColumns(0, nInvoiceIndex) = "MON_InvoiceAmount" Then .Rows(.RowCount - 1).Cells(nColumn).Value = oInvoice.MON_InvoiceAmount / 100
						If aColumns(0, nInvoiceIndex) = "MON_TransferredAmount" Then .Rows(.RowCount - 1).Cells(nColumn).Value = oInvoice.MON_TransferredAmount / 100
						If aColumns(0, nInvoiceIndex) = "MON_LocalAmount" Then .Rows(.RowCount - 1).Cells(nColumn).Value = oInvoice.MON_LocalAmount / 100
						If aColumns(0, nInvoiceIndex) = "MON_AccountAmount" Then .Rows(.RowCount - 1).Cells(nColumn).Value = oInvoice.MON_AccountAmount / 100

						If aColumns(0, nInvoiceIndex) = "Ref_Bank" Then .Rows(.RowCount - 1).Cells(nColumn).Value = Trim(oInvoice.REF_Bank)
						If aColumns(0, nInvoiceIndex) = "Ref_Own" Then .Rows(.RowCount - 1).Cells(nColumn).Value = Trim(oInvoice.REF_Own)
						If aColumns(0, nInvoiceIndex) = "Invoice_ID" Then .Rows(.RowCount - 1).Cells(nColumn).Value = Trim(oInvoice.Invoice_ID)
						If aColumns(0, nInvoiceIndex) = "InvoiceNo" Then .Rows(.RowCount - 1).Cells(nColumn).Value = Trim(oInvoice.InvoiceNo)

						If aColumns(0, nInvoiceIndex) = "InvoiceDate" Then .Rows(.RowCount - 1).Cells(nColumn).Value = oInvoice.InvoiceDate
						If aColumns(0, nInvoiceIndex) = "CustomerNo" Then .Rows(.RowCount - 1).Cells(nColumn).Value = Trim(oInvoice.CustomerNo)

						If aColumns(0, nInvoiceIndex) = "StateBank_Text" Then .Rows(.RowCount - 1).Cells(nColumn).Value = Trim(oInvoice.STATEBANK_Text)
						If aColumns(0, nInvoiceIndex) = "StateBank_Date" Then .Rows(.RowCount - 1).Cells(nColumn).Value = Trim(oInvoice.STATEBANK_DATE)
						If aColumns(0, nInvoiceIndex) = "StateBank_Code" Then .Rows(.RowCount - 1).Cells(nColumn).Value = Trim(oInvoice.STATEBANK_Code)
						' Beneficiary info by priority: Unique_Id with a country-dependent prefix,
						' else the invoice number with a localized label, else all free texts
						' joined.
						If aColumns(0, nInvoiceIndex) = "InfoBen" Then
							sTmp = ""
							If Not EmptyString(oInvoice.Unique_Id) Then
								' With Option Compare Text, "no" or "No" also gets the KID prefix.
								If oPayment.BANK_CountryCode = "NO" Or oPayment.BANK_CountryCode = "" Then
									sTmp = "KID: " & Trim(oInvoice.Unique_Id) 'Trykk antar at en tom CountryCode er NO
								ElseIf oPayment.BANK_CountryCode = "DK" Then
									sTmp = "FIK: " & Trim(oInvoice.Unique_Id)
								ElseIf oPayment.BANK_CountryCode = "FI" Then
									sTmp = "Ref: " & Trim(oInvoice.Unique_Id)
								Else
									sTmp = Trim(oInvoice.Unique_Id)
								End If
							Else
								If Not EmptyString(oInvoice.InvoiceNo) Then
									sTmp = LRS(60158) & " " & Trim(oInvoice.InvoiceNo)   'Invoice: "
								Else
									sTmp = ""
									' Texts are joined with no separator, so "Rent " and "May"
									' give "RentMay".
									For Each oFreetext In oInvoice.Freetexts
										sTmp = sTmp & Trim(oFreetext.Text)
									Next
								End If
							End If
							.Rows(.RowCount - 1).Cells(nColumn).Value = sTmp
						End If

					Next nInvoiceIndex
				End With

			Next oInvoice

		Catch ex As Exception
#If Not vbc_Debug Then
			MessageBox.Show(ex.Message)
#End If

		End Try

	End Sub

	''' <summary>
	''' Returns the four-column invoice layout; as the code stands only the status code changes the
	''' result, putting the transferred amount instead of the invoice amount first when it is "02".
	''' </summary>
	Private Function FindViewColumnsInvoice(ByVal iImportFmt As BabelFiles.FileType, ByVal sStatusCode As String) As Object(,)
		Dim lColumnCounter As Long

		Dim Columns(,) As Object
		Dim sImportFmt As String
		Dim sFilter As String

		Dim blnDefault As Boolean = False

		If Not blnDefault Then
			' Bounds of 3 give indexes 0-3 in both dimensions: four attributes for each of four
			' columns.
			ReDim Columns(3, 3)

			If sStatusCode = "02" Then
				Columns(0, 0) = "MON_TransferredAmount"
			Else
				Columns(0, 0) = "MON_InvoiceAmount"
			End If
			Columns(1, 0) = LRS(40021)
			' Widths are stored as text and converted with CInt when the columns are built.
			Columns(2, 0) = "90"
			Columns(3, 0) = ""

			Columns(0, 1) = "Ref_Own"
			Columns(1, 1) = LRS(60072)  'Egen ref
			Columns(2, 1) = "120"
			Columns(3, 1) = ""

			Columns(0, 2) = "Ref_Bank"
			Columns(1, 2) = LRS(60074)  'PelnoVik ref
			Columns(2, 2) = "120"
			Columns(3, 2) = ""

			Columns(0, 3) = "InfoBen"
			Columns(1, 3) = LRS(60085) 'Information from BEN
			Columns(2, 3) = "400"
			Columns(3, 3) = ""

			Select Case iImportFmt
				Case BabelFiles.FileType.Telepay
				Case BabelFiles.FileType.TelepayTBIO
				Case BabelFiles.FileType.Telepay2
				Case BabelFiles.FileType.TelepayPlus
			End Select

		End If

		FindViewColumnsInvoice = Columns

	End Function

	''' <summary>
	''' Collects report options in a dialog and, on OK, builds and runs a BabelReport over the
	''' payments chosen in gridPayment.
	''' </summary>
	Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click
		'Start the form used to get some parameters before making the report
		Dim frmS As New frmViewerReportDialog
		Dim sTmp As String
		With frmS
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
		If frmS.DialogResult = Windows.Forms.DialogResult.OK Then
			' run the report
			Dim oReport As BabelReport
			Dim nCounter As Integer
			oReport = New BabelReport
			oReport.ReportNumber = "003"
			oReport.Heading = frmS.txtHeading.Text
			' The list is 0-based, so the first entry gives break level 1.
			oReport.BreakLevel = frmS.lstSorting.SelectedIndex + 1
			oReport.Preview = frmS.chkPreview.Checked
			oReport.ToPrint = frmS.chkPrint.Checked
			oReport.ExportFilename = frmS.txtFilename.Text
			oReport.IncludeOCR = True
			' The first checked export option wins; with none checked the filename is cleared as
			' well, so no export is set up.
			If frmS.optHTML.Checked Then
				oReport.ExportType = "HTML"
			ElseIf frmS.optPDF.Checked Then
				oReport.ExportType = "PDF"
			ElseIf frmS.optRTF.Checked Then
				oReport.ExportType = "RTF"
			ElseIf frmS.optTIFF.Checked Then
				oReport.ExportType = "TIFF"
			ElseIf frmS.optTXT.Checked Then
				oReport.ExportType = "TXT"
			ElseIf frmS.optXLS.Checked Then
				oReport.ExportType = "XLS"
			Else
				oReport.ExportFilename = ""
				oReport.ExportType = ""
			End If
			If frmS.chkeMail.Checked Then
				oReport.ToEmail = True
				sTmp = frmS.txteMail.Text
				' Splits on ";": "first;second;" adds "first" and "second", and the empty
				' remainder is skipped by the Len(Trim) test; pieces before a ";" are not trimmed.
				If InStr(sTmp, ";") > 0 Then
					Do While InStr(sTmp, ";") > 0
						oReport.AddEmailAddress(Strings.Left(sTmp, InStr(sTmp, ";") - 1))
						sTmp = Mid(sTmp, InStr(sTmp, ";") + 1)
					Loop
					If Len(Trim(sTmp)) > 0 Then
						oReport.AddEmailAddress(sTmp)
					End If
				Else
					oReport.AddEmailAddress(sTmp)
				End If
			End If


			'Flag all payments in oBabelFiles
			oReport.ReportOnSelectedItems = True
			' With several rows selected only those payments are flagged; otherwise every visible
			' row is, such as the rows left after a filter hides others. Unflagged rows are set
			' False so flags from an earlier run do not carry over.
			If gridPayment.SelectedRows.Count > 1 Then

				For nCounter = 0 To gridPayment.Rows.Count - 1
					If gridPayment.Rows(nCounter).Selected Then
						oBabelFiles.Item(gridPayment.Rows(nCounter).Cells(0).Value).Batches.Item(gridPayment.Rows(nCounter).Cells(1).Value).Payments.Item(gridPayment.Rows(nCounter).Cells(2).Value).ToSpecialReport = True
					Else
						oBabelFiles.Item(gridPayment.Rows(nCounter).Cells(0).Value).Batches.Item(gridPayment.Rows(nCounter).Cells(1).Value).Payments.Item(gridPayment.Rows(nCounter).Cells(2).Value).ToSpecialReport = False
					End If
				Next
			Else
				'Loop all payments in gridPayment
				For nCounter = 0 To gridPayment.Rows.Count - 1
					If gridPayment.Rows(nCounter).Visible Then
						oBabelFiles.Item(gridPayment.Rows(nCounter).Cells(0).Value).Batches.Item(gridPayment.Rows(nCounter).Cells(1).Value).Payments.Item(gridPayment.Rows(nCounter).Cells(2).Value).ToSpecialReport = True
					Else
						oBabelFiles.Item(gridPayment.Rows(nCounter).Cells(0).Value).Batches.Item(gridPayment.Rows(nCounter).Cells(1).Value).Payments.Item(gridPayment.Rows(nCounter).Cells(2).Value).ToSpecialReport = False
					End If
				Next
			End If
			' The whole collection is handed over, with the ToSpecialReport flags set above
			' marking the payments chosen for this report.
			oReport.BabelFiles = oBabelFiles
			oReport.RunReport()
			'Clean up
			oReport = Nothing

		End If

	End Sub
	''' <summary>
	''' A single click on an invoice row header opens that invoice's detail, located through all
	''' four key cells.
	''' </summary>
	Private Sub gridInvoice_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles gridInvoice.CellMouseClick

		Dim nBabelFileIndex, nBatchIndex, nPaymentIndex, nInvoiceIndex As Double
		If e.RowIndex > -1 Then
			nBabelFileIndex = gridInvoice.Rows(e.RowIndex).Cells(0).Value
			nBatchIndex = gridInvoice.Rows(e.RowIndex).Cells(1).Value
			nPaymentIndex = gridInvoice.Rows(e.RowIndex).Cells(2).Value
			nInvoiceIndex = gridInvoice.Rows(e.RowIndex).Cells(3).Value
			If e.ColumnIndex = -1 Then
				Dim frmInvoiceDetail As New frmViewPaymentDetail
				frmInvoiceDetail.PassInvoice(oBabelFiles.Item(nBabelFileIndex).Batches.Item(nBatchIndex).Payments.Item(nPaymentIndex).Invoices.Item(nInvoiceIndex))
				frmInvoiceDetail.Fill_gridInvoiceDetail()
				frmInvoiceDetail.ShowDialog()
				frmInvoiceDetail = Nothing
			End If
		End If


	End Sub
	''' <summary>
	''' Any open search form is replaced by a new one bound to whichever grid was clicked last.
	''' </summary>
	Private Sub cmdSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSearch.Click
		'12.02.2019 - Have to check if we are in gridPayment or gridInvoice - send correct grid to search
		If Not frmViewSearch Is Nothing Then
			frmViewSearch.Close()
		End If
		frmViewSearch = New frmViewFilter
		If bInGridInvoice Then
			frmViewSearch.passGrid(Me.gridInvoice)
		Else
			frmViewSearch.passGrid(Me.gridPayment)
		End If
		frmViewSearch.SetBabelFilesInViewSearch(oBabelFiles)
		frmViewSearch.chkFromStartOfCell.Checked = True
		frmViewSearch.chkFilter.Checked = False
		frmViewSearch.txtSearchFor.Focus()
		frmViewSearch.Show()

	End Sub

	Private Sub gridPayment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridPayment.Click
		If bInGridInvoice Then
			' The top-left header cell of the active grid is tinted light blue and the other
			' reset, and only when the active grid changes.
			gridInvoice.TopLeftHeaderCell.Style.BackColor = gridPayment.RowHeadersDefaultCellStyle.BackColor
			gridPayment.TopLeftHeaderCell.Style.BackColor = Color.LightBlue
		End If
		bInGridInvoice = False
	End Sub

	''' <summary>
	''' Mirror of gridPayment_Click: marks the invoice grid as the search target.
	''' </summary>
	Private Sub gridInvoice_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridInvoice.Click
		If Not bInGridInvoice Then
			gridPayment.TopLeftHeaderCell.Style.BackColor = gridPayment.RowHeadersDefaultCellStyle.BackColor
			gridInvoice.TopLeftHeaderCell.Style.BackColor = Color.LightBlue
		End If
		bInGridInvoice = True
	End Sub

	Private Sub frmViwPayment_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
		'Set focus on search and replace when CTRL+F
		Try
			' Ctrl+F opens the search exactly as the search button does.
			If e.Control = True And e.KeyCode = Keys.F Then
				cmdSearch_Click(sender, e)
			End If
		Catch ex As Exception
#If Not vbc_Debug Then
			MessageBox.Show(ex.Message)
#End If
		End Try
	End Sub

End Class
