' Lists the unexported invoices of a loaded set of BabelFiles in a DataGridView, grouped under
' collapsible client header rows, with hidden invoice rows and hidden per-currency total rows. It
' turns the user's ticks into Exported flags and Visma status codes. The caller must set
' BabelFiles and call ExportMode before the form loads, because the Load handler builds the
' columns and fills the grid from those values. Each invoice row keeps a hidden ';'-separated
' index path back to its BabelFile, Batch, Payment and Invoice, which cmdExport_Click and the
' report menus use to write results back into the object model. The result is read afterwards
' through DialogResult. The field oBabelFile, and in the report menus oBatch, oPayment and
' oInvoice, serve as loop variables, so they hold whatever item a loop reached last.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
''' <summary>
''' A hidden level marker in column 0 decides what every handler does with a row: "Client;Collapsed"
''' or "Client;Expanded" for header rows, "Payment" for invoice rows and "Currency" for total rows.
''' </summary>
Friend Class frmVisma_GridPayments
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Root collection walked by the fill, export and report methods. It must be set through the
	''' BabelFiles property before Load runs.
	''' </summary>
	Private oBabelFiles As valdeNia.BabelFiles
	''' <summary>
	''' Set through the BabelFile property, but also used as the loop variable over oBabelFiles, so
	''' after a fill or an export it holds the last file visited.
	''' </summary>
	Private oBabelFile As valdeNia.BabelFile
	''' <summary>
	''' These three fields are the loop variables of the report menu cleanup loops. Fill, export and
	''' cmdReportError declare locals with the same names, which shadow them.
	''' </summary>
	Private oBatch As valdeNia.Batch
	Private oPayment As valdeNia.Payment
	Private oInvoice As valdeNia.Invoice
	''' <summary>
	''' Result read through DialogResult: 1 accepted, 0 cancelled, -9 cancel all, -8 export with no
	''' invoice row ticked. It stays 0 until a button sets it.
	''' </summary>
	Private iReturnCode As Short
	''' <summary>
	''' Index of the client header row whose colour and total are still to be written during
	''' sprClientsPaymentsFill. -1 means no header has been added yet.
	''' </summary>
	Private lClientRow As Integer
	''' <summary>
	''' Index of the invoice row most recently added by the fill.
	''' </summary>
	Private lRow As Integer
	''' <summary>
	''' Raised while code itself writes several tick cells, so CellClick ignores the clicks that
	''' those writes can trigger. sprCheckAll and sprCollapse raise it and lower it around their
	''' loops.
	''' </summary>
	Private bUpdateSeveralRows As Boolean
	''' <summary>
	''' True while the grid is being filled. CellClick does nothing until this drops back to False
	''' at the end of the fill.
	''' </summary>
	Private bInitialMode As Boolean
	''' <summary>
	''' True when the form reviews returned transactions (ExportMode(False)) and False when it
	''' selects payments to export. It changes headers, cell contents and what cmdExport does.
	''' </summary>
	Private bReturnMode As Boolean

	Private Const vblightred As Integer = &H8080FF
	Private Const vbLightGray As Integer = &H808080
	''' <summary>
	''' Runs after BabelFiles and ExportMode have been set. It styles the form, builds the columns
	''' for the mode and fills the grid.
	''' </summary>
	Private Sub frmVisma_GridPayments_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		'If Export is True, the transactions are payments, otherwise invoicetransactions

		Vb_Utils.FormLRSCaptions(Me)

		Call FormVismaStyle(Me, , 650)

		' The button caption and the column layout depend on the mode, so bReturnMode has to be
		' set before the form is shown.
		If bReturnMode Then

			Call sprClientsPaymentsCreate(2)
			cmdExport.Text = LRS(50709)
		Else
			Call sprClientsPaymentsCreate(1)
			cmdExport.Text = LRS(35110)

		End If

		' Filling needs the columns created above, because every row write uses the fixed column
		' indexes 0 to 16.
		Call sprClientsPaymentsFill()

	End Sub
	''' <summary>
	''' True selects export mode and False selects return mode. Call it before the form loads, since
	''' Load reads the result.
	''' </summary>
	Friend Sub ExportMode(ByRef bExp As Boolean)
		If bExp Then
			bReturnMode = False
		Else
			bReturnMode = True
		End If
	End Sub
	''' <summary>
	''' Stores the collection the grid is built from. Nothing is read from it until Load.
	''' </summary>
	Friend WriteOnly Property BabelFiles() As valdeNia.BabelFiles
		Set(ByVal Value As valdeNia.BabelFiles)

			If Not IsReference(Value) Then
				Call RaiseInvalidObject()
			End If

			oBabelFiles = Value
			If oBabelFiles.Count > 0 Then
			End If

		End Set
	End Property
	''' <summary>
	''' Get returns the field that the fill and export loops overwrite. After a fill over at least
	''' one file it refers to the last file iterated, not to the value set here.
	''' </summary>
	Friend Property BabelFile() As valdeNia.BabelFile
		Get
			BabelFile = oBabelFile
		End Get
		Set(ByVal Value As valdeNia.BabelFile)

			If Not IsReference(Value) Then
				Call RaiseInvalidObject()
			End If

			oBabelFile = Value
		End Set
	End Property

	''' <summary>
	''' Adds 17 columns in the order the rest of the form indexes them: 0 hidden level marker, 1
	''' expand image, 2 tick box, 3 client, 4 account, 5 date, 6 name, 7 receiver account, 8 bank
	''' reference or customer number, 9 reference text, 10 currency, 11 amount, 12 status text, 13
	''' debit/credit or status, 14 reference pair, 15 hidden error flag, 16 hidden index path.
	''' </summary>
	Private Sub sprClientsPaymentsCreate(ByRef eTransactiontype As valdeNia.BabelFiles.TypeOfTransaction)
		With gridClientPayments
			' Only the styling is guarded by ColumnCount = 0. The columns are added on every call,
			' so the fixed indexes used elsewhere hold only if this runs once per form.
			If .ColumnCount = 0 Then

				.ScrollBars = System.Windows.Forms.ScrollBars.Both
				.SelectionMode = DataGridViewSelectionMode.FullRowSelect
				.AllowUserToAddRows = False
				.RowHeadersVisible = False
				.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
				.RowTemplate.Height = 18
				.BackgroundColor = Color.White
				.RowsDefaultCellStyle.SelectionBackColor = Color.LightBlue
				.RowsDefaultCellStyle.ForeColor = Color.Black
				.RowsDefaultCellStyle.SelectionForeColor = Color.Black
				.CellBorderStyle = DataGridViewCellBorderStyle.Single
				.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular)
				' The grid as a whole is editable so that the tick box column works. The fill then
				' makes the other cells read-only one by one.
				.ReadOnly = False

			End If

			' Column 0 holds the hidden level marker, such as "Client;Collapsed", "Payment" or
			' "Currency".
			Dim col1 As DataGridViewTextBoxColumn
			col1 = New DataGridViewTextBoxColumn
			col1.Visible = False
			.Columns.Add(col1)
			' Column 1 holds the plus or minus image that CellClick uses to expand or collapse a
			' client. NullValue Nothing keeps rows without an image blank instead of showing the
			' grid's default placeholder picture.
			Dim col2 As DataGridViewImageColumn
			col2 = New DataGridViewImageColumn
			col2.HeaderText = " "
			col2.Width = WidthFromSpreadToGrid(1)
			col2.Resizable = DataGridViewTriState.NotSet
			col2.DefaultCellStyle.NullValue = Nothing
			.Columns.Add(col2)
			' Column 2 is the tick box. Its True/False value is compared directly by CellClick,
			' sprCheckAll, the export and the reports.
			Dim col3 As DataGridViewCheckBoxColumn
			col3 = New DataGridViewCheckBoxColumn
			With col3
				.HeaderText = ""
				.Width = WidthFromSpreadToGrid(2)
				.FlatStyle = System.Windows.Forms.FlatStyle.Standard
				.CellTemplate = New System.Windows.Forms.DataGridViewCheckBoxCell
				With .CellTemplate
					.Style.BackColor = System.Drawing.Color.Beige
				End With
				.TrueValue = True
				.FalseValue = False

			End With
			.Columns.Add(col3)
			col1 = New DataGridViewTextBoxColumn
			col1.HeaderText = LRS(60149)
			col1.Width = WidthFromSpreadToGrid(6)
			.Columns.Add(col1)
			col1 = New DataGridViewTextBoxColumn
			col1.HeaderText = Replace(LRS(35214), ":", "") 'Konto
			col1.Width = WidthFromSpreadToGrid(8)
			.Columns.Add(col1)
			col1 = New DataGridViewTextBoxColumn
			col1.HeaderText = LRS(60162)
			col1.Width = WidthFromSpreadToGrid(5)
			.Columns.Add(col1)
			col1 = New DataGridViewTextBoxColumn
			col1.HeaderText = LRS(60201)
			col1.Width = WidthFromSpreadToGrid(10)
			.Columns.Add(col1)
			col1 = New DataGridViewTextBoxColumn
			col1.HeaderText = Replace(LRS(35215), ":", "") 'Konto
			col1.Width = WidthFromSpreadToGrid(6)
			.Columns.Add(col1)
			col1 = New DataGridViewTextBoxColumn
			' The column 8 header depends on the mode, because the fill puts bank references there
			' in return mode and customer numbers otherwise.
			If bReturnMode Then
				col1.HeaderText = LRS(35220)
			Else
				col1.HeaderText = LRS(35006)
			End If
			col1.Width = WidthFromSpreadToGrid(6)
			.Columns.Add(col1)
			col1 = New DataGridViewTextBoxColumn
			col1.HeaderText = LRS(60202)
			col1.Width = WidthFromSpreadToGrid(7)
			.Columns.Add(col1)
			col1 = New DataGridViewTextBoxColumn
			col1.HeaderText = LRS(60087)
			col1.Width = WidthFromSpreadToGrid(3)
			.Columns.Add(col1)
			' Column 11 holds the amount, right-aligned. Header and invoice rows store numbers
			' with a format string, while currency rows store a preformatted string.
			col1 = New DataGridViewTextBoxColumn
			col1.HeaderText = LRS(60086)
			col1.Width = WidthFromSpreadToGrid(6)
			col1.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

			.Columns.Add(col1)
			col1 = New DataGridViewTextBoxColumn
			col1.HeaderText = LRS(35008)
			col1.Width = WidthFromSpreadToGrid(10)
			.Columns.Add(col1)
			col1 = New DataGridViewTextBoxColumn
			col1.HeaderText = LRS(35009)
			col1.Width = WidthFromSpreadToGrid(5)
			.Columns.Add(col1)
			col1 = New DataGridViewTextBoxColumn
			col1.HeaderText = LRS(35010)
			col1.Width = WidthFromSpreadToGrid(3)
			.Columns.Add(col1)
			' Column 15 is a hidden flag: "E" or "W" for invoices with errors or warnings,
			' otherwise the reference text. RowEnter, CellClick and sprCheckAll test it only for
			' "E" and "W".
			col1 = New DataGridViewTextBoxColumn
			col1.ReadOnly = True
			col1.Visible = False
			.Columns.Add(col1)
			' Column 16 is the hidden index path "file;batch;payment;invoice" back into
			' oBabelFiles.
			col1 = New DataGridViewTextBoxColumn
			col1.ReadOnly = True
			col1.Visible = False
			.Columns.Add(col1)

		End With
	End Sub
	''' <summary>
	''' Rebuilds the grid from every unexported invoice. Consecutive invoices form a client header,
	''' its hidden invoice rows and a hidden total row per currency. A new header starts whenever
	''' the client key or the file's transaction type changes, so a client that shows up again after
	''' another one gets a second header.
	''' </summary>
	Private Sub sprClientsPaymentsFill()

		Dim oBatch As valdeNia.Batch
		Dim oPayment As valdeNia.Payment
		Dim oInvoice As valdeNia.Invoice
		Dim oFreeText As valdeNia.Freetext
		Dim sInvoice As String
		Dim sErrorString As String
		Dim oError As valdeNia.ErrorObject
		Dim bApproveError As Boolean
		Dim bApproveWarning As Boolean
		Dim bGetError As Boolean = True
		' These start as Nothing. PresentCurrencyTotal treats a Nothing currency as "no group yet"
		' and adds no row for it, so the first change test produces no total row.
		Dim sOldClientNo As String
		Dim sOldCurrency As String
		Dim nSumPayments As Double
		Dim nSumClient As Double
		Dim sOldFormatedClientName As String
		' Holds the transaction type of the last invoice row added and starts at the enum default.
		' A change in it forces a new client header.
		Dim eTransactiontype As valdeNia.BabelFiles.TypeOfTransaction

		' Any runtime error jumps to the label at the end and skips the reset of bInitialMode, so
		' clicks on the grid then stay ignored.
		On Error GoTo SetpaymentSelectionError

		' bInitialMode keeps CellClick inert while rows are written. bUpdateSeveralRows is lowered
		' again by the first sprCheckAll call.
		bInitialMode = True
		bUpdateSeveralRows = True
		lClientRow = -1

		With gridClientPayments
			' Clearing first lets cmdExport_Click call this again after a failed zero-posting
			' check, so the grid shows the reset state.
			.Rows.Clear()

			' oBabelFile here is the form field, not a local.
			For Each oBabelFile In oBabelFiles
				For Each oBatch In oBabelFile.Batches
					For Each oPayment In oBatch.Payments

						' Payments already flagged Exported are left out together with all their
						' invoices. Invoices are filtered again one by one below.
						If Not oPayment.Exported Then
							' The client key is the first ';'-field of the first invoice's
							' REF_Own, or of the payment's own REF_Own when it has no invoices;
							' REF_Own "C1;A;B" gives "C1". Finland813 imports skip this step. An
							' empty key falls back to VB_ClientNo.
							If Not oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Finland813 Then
								If oPayment.Invoices.Count > 0 Then
									sInvoice = xDelim(oPayment.Invoices(1).REF_Own, ";", 1)
								Else
									sInvoice = xDelim(oPayment.REF_Own, ";", 1)
								End If
							Else
								sInvoice = ""
							End If
							If EmptyString(sInvoice) Then
								sInvoice = oPayment.VB_ClientNo
							End If

							' A change of currency, client key or transaction type closes the
							' running currency group. Its total row is appended before any new
							' header, so it lands right after that group's invoice rows. Example:
							' client C1 with NOK and then EUR invoices, followed by client C2,
							' gives C1 header, NOK rows, NOK total, EUR rows, EUR total, then the
							' C2 header.
							If oPayment.MON_InvoiceCurrency <> sOldCurrency Or sInvoice <> sOldClientNo Or oBabelFile.TypeOfTransaction <> eTransactiontype Then
								Call PresentCurrencyTotal(sOldCurrency, nSumPayments, sOldClientNo)
								sOldCurrency = oPayment.MON_InvoiceCurrency
								nSumPayments = 0
							End If

							' On a change of client or transaction type: tick the previous
							' client's rows, finish the previous header, then start a new one.
							If sInvoice <> sOldClientNo Or oBabelFile.TypeOfTransaction <> eTransactiontype Then
								If sOldClientNo <> "" Then
									' Ticks the previous client's invoice and currency rows,
									' leaving "E" rows unticked. This is skipped before the first
									' header exists.
									Call sprCheckAll(sOldClientNo, True)
								End If
								' The previous header turns red if any of its invoices had errors
								' and salmon if it had only warnings. Its column 11 receives the
								' sum over all its currencies.
								If lClientRow > -1 Then
									If bApproveError Then
										.Rows(lClientRow).DefaultCellStyle.BackColor = Color.Red
									Else
										If bApproveWarning Then
											.Rows(lClientRow).DefaultCellStyle.BackColor = Color.LightSalmon
										End If
									End If
									.Rows(lClientRow).Cells(11).Style.Format = "##,##0.00"
									.Rows(lClientRow).Cells(11).Value = nSumClient
									nSumClient = 0
									.Rows(lClientRow).Cells(11).ReadOnly = True
								End If
								.Rows.Add()
								' New headers start collapsed, which matches the hidden child rows
								' added below.
								.Rows(.Rows.Count - 1).Cells(0).Value = "Client;Collapsed"

								sOldClientNo = sInvoice
								lClientRow = .Rows.Count - 1
								bApproveError = False
								bApproveWarning = False
								.Rows(lClientRow).DefaultCellStyle.BackColor = Color.LightGray
								.Rows(lClientRow).DefaultCellStyle.Font = New System.Drawing.Font(gridClientPayments.Font, FontStyle.Bold)
								.Rows(lClientRow).Cells(1).Value = imgPlus.Image 'Column 1
								' Headers start ticked. In return mode that tick cannot be edited.
								.Rows(lClientRow).Cells(2).Value = True 'Column 2 - Checkbox
								If bReturnMode Then
									.Rows(lClientRow).Cells(2).ReadOnly = True
								End If
								.Rows(lClientRow).Cells(3).Value = sInvoice 'Client
								.Rows(lClientRow).Cells(3).ReadOnly = True
								.Rows(lClientRow).Cells(4).Value = oBabelFile.Visma_ProfileGroupName 'I_Name
								.Rows(lClientRow).Cells(4).ReadOnly = True
								' Column 6 on the header shows the payment's I_Client in return
								' mode and the file's Visma_FrmName otherwise. Column 13 shows the
								' import format only in return mode.
								If bReturnMode Then
									.Rows(lClientRow).Cells(6).Value = oPayment.I_Client 'I_Client
								Else
									.Rows(lClientRow).Cells(6).Value = oBabelFile.Visma_FrmName
								End If
								.Rows(lClientRow).Cells(6).ReadOnly = True
								If bReturnMode Then
									.Rows(lClientRow).Cells(13).Value = GetEnumFileType(oBabelFile.ImportFormat)
									.Rows(lClientRow).Cells(13).ReadOnly = True
								End If

							End If
							' One grid row is added per unexported invoice. A payment with no
							' invoices still opens a header when its key changes, but adds no
							' rows.
							For Each oInvoice In oPayment.Invoices
								If Not oInvoice.Exported Then

									.Rows.Add()
									lRow = .Rows.Count - 1
									.Rows(lRow).Cells(0).Value = "Payment" 'Level

									' XNET 01.03.2013
									.Rows(lRow).Visible = False
									.Rows(lRow).Cells(1).ReadOnly = True
									' Return mode ticks every invoice here. In export mode
									' sprCheckAll ticks the whole client at the next header change
									' or at the end of the fill, so only "E" rows end up unticked.
									If bReturnMode Then
										.Rows(lRow).Cells(2).Value = True
									Else
										.Rows(lRow).Cells(2).Value = False
									End If

									'sClientNo
									.Rows(lRow).Cells(3).Value = sInvoice
									.Rows(lRow).Cells(3).ReadOnly = True

									.Rows(lRow).Cells(4).Value = oPayment.I_Account
									.Rows(lRow).Cells(4).ReadOnly = True
									.Rows(lRow).Cells(5).Value = CStr(StringToDate(oPayment.DATE_Payment))
									.Rows(lRow).Cells(5).ReadOnly = True
									.Rows(lRow).Cells(6).Value = oPayment.E_Name
									.Rows(lRow).Cells(6).ReadOnly = True
									.Rows(lRow).Cells(7).Value = oPayment.E_Account
									.Rows(lRow).Cells(7).ReadOnly = True
									' In return mode the cell ends with the payment's REF_Bank1
									' when the batch has a bank reference, and REF_Bank2
									' otherwise. In export mode it shows the invoice's customer
									' number.
									If bReturnMode Then
										If Not EmptyString(oBatch.REF_Bank) Then
											.Rows(lRow).Cells(8).Value = oBatch.REF_Bank
											.Rows(lRow).Cells(8).Value = oPayment.REF_Bank1
										Else
											.Rows(lRow).Cells(8).Value = oPayment.REF_Bank2
										End If

									Else
										.Rows(lRow).Cells(8).Value = oInvoice.CustomerNo
									End If
									.Rows(lRow).Cells(8).ReadOnly = True

									'E_ID
									.Rows(lRow).Cells(9).ReadOnly = True
									' Builds the column 9 reference text: Unique_Id if present,
									' else InvoiceNo, else all free texts joined with "/". The
									' separator is added only once the text is longer than one
									' character, so free texts "A1" and "B2" give "A1/B2".
									sOldFormatedClientName = ""
									' legg til LinjeID , Fakt.Nr Ref(skilt med /)
									If Len(sOldFormatedClientName) > 1 Then
										sOldFormatedClientName = sOldFormatedClientName & "/"
									End If
									If Trim(oInvoice.Unique_Id) <> "" Then
										sOldFormatedClientName = sOldFormatedClientName & oInvoice.Unique_Id
									Else
										If Trim(oInvoice.InvoiceNo) <> "" Then
											sOldFormatedClientName = sOldFormatedClientName & oInvoice.InvoiceNo
										Else
											For Each oFreeText In oInvoice.Freetexts
												If Len(sOldFormatedClientName) > 1 Then
													sOldFormatedClientName = sOldFormatedClientName & "/"
												End If
												sOldFormatedClientName = sOldFormatedClientName & oFreeText.Text
											Next oFreeText
										End If
									End If
									.Rows(lRow).Cells(9).Value = sOldFormatedClientName
									.Rows(lRow).Cells(10).Value = oPayment.MON_InvoiceCurrency
									.Rows(lRow).Cells(10).ReadOnly = True
									.Rows(lRow).Cells(11).Style.Format = "##,##0.00"
									' Amounts are stored in hundredths, so 12345 shows as 123.45
									' with the "##,##0.00" format.
									.Rows(lRow).Cells(11).Value = oInvoice.MON_InvoiceAmount / 100
									.Rows(lRow).Cells(11).ReadOnly = True
									' nSumPayments feeds the currency total row and nSumClient
									' feeds the header total.
									nSumPayments = nSumPayments + (oInvoice.MON_InvoiceAmount / 100)
									nSumClient = nSumClient + (oInvoice.MON_InvoiceAmount / 100)
									' Errors take precedence over warnings. The row and later its
									' header take the colour, and sOldFormatedClientName is
									' overwritten with "E" or "W", which goes into column 15.
									If HasErrors(oInvoice) Then
										.Rows(lRow).DefaultCellStyle.BackColor = Color.Red
										bApproveError = True
										sOldFormatedClientName = "E"
									ElseIf HasWarnings(oInvoice) Then
										bApproveWarning = True
										.Rows(lRow).DefaultCellStyle.BackColor = Color.LightSalmon
										sOldFormatedClientName = "W"
									End If
									' Column 12 lists every error message of the invoice, each
									' followed by "/". It shows "OK" when neither HasErrors nor
									' HasWarnings found an entry.
									If sOldFormatedClientName = "E" Or sOldFormatedClientName = "W" Then
										sErrorString = ""
										For Each oError In oInvoice.ErrorObjects
											sErrorString = sErrorString & oError.ErrorMessage & "/"
										Next oError
										.Rows(lRow).Cells(12).Value = sErrorString
									Else
										.Rows(lRow).Cells(12).Value = "OK"
									End If
									.Rows(lRow).Cells(12).ReadOnly = True
									.Rows(lRow).Cells(13).ReadOnly = True
									' Return mode, for incoming payments and credit notes: status
									' 0 shows "OK", status 1 or 2 on both the payment and the
									' invoice get their own texts, and any other mix gets a
									' fallback text. Val reads an empty status as 0. Other
									' transaction types get one fixed text, and export mode shows
									' the payment's ExtraD3.
									If bReturnMode Then
										If oBabelFile.TypeOfTransaction = valdeNia.BabelFiles.TypeOfTransaction.Inbetal Or oBabelFile.TypeOfTransaction = valdeNia.BabelFiles.TypeOfTransaction.Kreditnota Then
											If Val(oPayment.StatusCode) = 0 Then
												.Rows(lRow).Cells(13).Value = "OK" 'DebitCredit
											ElseIf Val(oPayment.StatusCode) = 1 And Val(oInvoice.StatusCode) = 1 Then
												.Rows(lRow).Cells(13).Value = LRS(35103) 'DebitCredit
											ElseIf Val(oPayment.StatusCode) = 2 And Val(oInvoice.StatusCode) = 2 Then
												.Rows(lRow).Cells(13).Value = LRS(35197) 'DebitCredit
											Else
												.Rows(lRow).Cells(13).Value = LRS(35229) 'DebitCredit
											End If

										Else
											.Rows(lRow).Cells(13).Value = LRS(35257)  'DebitCredit
										End If
									Else
										.Rows(lRow).Cells(13).Value = oPayment.ExtraD3 'DebitCredit
									End If
									' Fields 3 and 4 of the invoice's REF_Own are joined with "/",
									' so "a;b;c;d" gives "c/d".
									.Rows(lRow).Cells(14).Value = xDelim(oInvoice.REF_Own, ";", 3) & "/" & xDelim(oInvoice.REF_Own, ";", 4)
									.Rows(lRow).Cells(14).ReadOnly = True
									.Rows(lRow).Cells(15).Value = sOldFormatedClientName 'Errors/Warning

									' This path is used later to reach the invoice again. LTrim
									' removes the leading space that Str puts before non-negative
									' numbers, so file 1, batch 2, payment 3, invoice 1 gives
									' "1;2;3;1".
									.Rows(lRow).Cells(16).Value = LTrim(Str(oBabelFile.Index)) & ";" & LTrim(Str(oBatch.Index)) & ";" & LTrim(Str(oPayment.Index)) & ";" & LTrim(Str(oInvoice.Index))
									' Remembered only when a row is added, so the next change test
									' compares against the file of the last row added.
									eTransactiontype = oBabelFile.TypeOfTransaction

								End If
							Next oInvoice
						End If 'If Not oPayment.Exported Then
					Next oPayment
				Next oBatch
			Next oBabelFile

			' Closes the last group after the loops the same way as inside them: tick the final
			' client, append its last currency total, then finish its header.
			Call sprCheckAll(sOldClientNo, True)
			Call PresentCurrencyTotal(sOldCurrency, nSumPayments, sOldClientNo)
			sOldCurrency = ""
			nSumPayments = 0
			If lClientRow > -1 Then
				If bApproveError Then
					.Rows(lClientRow).DefaultCellStyle.BackColor = Color.Red
				Else
					If bApproveWarning Then
						.Rows(lClientRow).DefaultCellStyle.BackColor = Color.LightSalmon
					Else

					End If
				End If
				.Rows(lClientRow).Cells(11).Style.Format = "##,##0.00"
				.Rows(lClientRow).Cells(11).Value = nSumClient
				.Rows(lClientRow).Cells(11).ReadOnly = True
				nSumClient = 0
			End If
			' Assumes at least one row exists. With an empty grid the lookups here or in
			' sprCheckAll fail and control jumps to the error label.
			.Rows(0).Selected = False
			.Focus()

		End With

        bInitialMode = False
SetpaymentSelectionError:

    End Sub
    ''' <summary>
    ''' Shows the column 12 message in lblStatus, red for "E" rows and salmon for "W" rows. Header
    ''' and total rows carry no flag, so the label is hidden for them.
    ''' </summary>
    Private Sub gridClientPayments_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridClientPayments.RowEnter
        With gridClientPayments
            If .Rows(e.RowIndex).Cells(15).Value = "E" Then
                lblStatus.Visible = True
                lblStatus.BackColor = Color.Red
                lblStatus.Text = .Rows(e.RowIndex).Cells(12).Value.ToString
            ElseIf .Rows(e.RowIndex).Cells(15).Value = "W" Then
                lblStatus.Visible = True
                lblStatus.BackColor = Color.LightSalmon
                lblStatus.Text = .Rows(e.RowIndex).Cells(12).Value.ToString
            Else
                lblStatus.Visible = False
            End If
        End With
    End Sub
    ''' <summary>
    ''' Handles clicks on column 2 (ticks) and column 1 (expand/collapse). It acts only after the
    ''' fill has finished and while no bulk update is running.
    ''' </summary>
    Private Sub gridClientPayments_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridClientPayments.CellClick
        Dim RowNo As Integer
        Dim sTmp As String
        Dim Row As Integer

        With gridClientPayments
            If Not bUpdateSeveralRows And bInitialMode = False Then ' XNET - 19.09.2012 Flagg for å hindre at en celle trigges opp i

                ' Clicking a header's tick flips it and pushes the new state to its invoice and
                ' currency rows through sprCheckAll. The flag is raised around the header's own
                ' write so that write is not handled as another click.
                If e.RowIndex > -1 And e.ColumnIndex = 2 Then
                    sTmp = .Rows(e.RowIndex).Cells(0).Value
                    If xDelim(sTmp, ";", 1) = "Client" Then
                        If .Rows(e.RowIndex).Cells(2).Value = False Then
                            sTmp = .Rows(e.RowIndex).Cells(3).Value
                            Call sprCheckAll(sTmp, True)
                            bUpdateSeveralRows = True
                            .Rows(e.RowIndex).Cells(2).Value = True
                            bUpdateSeveralRows = False
                        Else
                            sTmp = .Rows(e.RowIndex).Cells(3).Value
                            Call sprCheckAll(sTmp, False)
                            bUpdateSeveralRows = True
                            .Rows(e.RowIndex).Cells(2).Value = False
                            bUpdateSeveralRows = False
                        End If
                    ElseIf xDelim(sTmp, ";", 1) = "Payment" Then
                        If .Rows(e.RowIndex).Cells(15).Value = "E" Then
                            .Rows(e.RowIndex).Cells(2).Value = False
                            bUpdateSeveralRows = False
                        End If
                    Else
                        'CurrencyLine - do nothing
                    End If
                End If

                ' Clicking a header's column 1 toggles the Collapsed/Expanded marker in column 0
                ' and swaps the plus/minus image. sprCollapse shows or hides the rows.
                If e.RowIndex > -1 And e.ColumnIndex = 1 Then
                    sTmp = .Rows(e.RowIndex).Cells(0).Value
                    If xDelim(sTmp, ";", 1) = "Client" Then
                        If xDelim(sTmp, ";", 2) = "Collapsed" Then
                            sTmp = .Rows(e.RowIndex).Cells(3).Value
                            Call sprCollapse(sTmp, True)
                            sTmp = "Expanded"
                            .Rows(e.RowIndex).Cells(0).Value = "Client;" & sTmp
                            .Rows(e.RowIndex).Cells(1).Value = imgMinus.Image
                        Else
                            sTmp = .Rows(e.RowIndex).Cells(3).Value
                            Call sprCollapse(sTmp, False)
                            sTmp = "Collapsed"
                            .Rows(e.RowIndex).Cells(0).Value = "Client;" & sTmp
                            .Rows(e.RowIndex).Cells(1).Value = imgPlus.Image
                        End If
                    Else
                        'Level not 2
                    End If
                End If
            End If
        End With

    End Sub
    ''' <summary>
    ''' Shows or hides the Payment and Currency rows below the current row whose column 3 matches
    ''' sClient. The scan starts after CurrentRow, so the clicked header must be the current row.
    ''' </summary>
    Private Sub sprCollapse(ByRef sClient As String, ByRef bExpand As Boolean)
		Dim irow As Integer
		Dim sCellValue As String
		Dim x As Integer, y As Integer

		bUpdateSeveralRows = True
		With gridClientPayments
            x = .CurrentRow.Index
            y = .CurrentCell.ColumnIndex

            For irow = 0 To .Rows.Count - 1
                ' Rows at or above the current row are passed over without ending the loop.
                If irow > x Then
                    If .Rows(irow).Cells(0).Value = "Payment" Or .Rows(irow).Cells(0).Value = "Currency" Then
                        sCellValue = .Rows(irow).Cells(3).Value 'ClientNo
                        If sCellValue = sClient Then
                            .Rows(irow).Visible = bExpand
                        End If
                    Else
                        ' The first row after the header that is neither Payment nor Currency,
                        ' normally the next header, ends the scan. This works because the fill
                        ' places all of a client's child rows directly after its header.
                        Exit For
                    End If
                End If
            Next irow

            ' Reselects the cell that was current when the scan began.
            .Rows(x).Cells(y).Selected = True
        End With
        bUpdateSeveralRows = False

    End Sub
    ''' <summary>
    ''' Ticks (bCheck True) or unticks the Payment and Currency rows whose column 3 equals sClient.
    ''' When ticking, rows flagged "E" are set unticked instead. Header ticks are not changed here.
    ''' </summary>
    Private Sub sprCheckAll(ByRef sClient As String, ByRef bCheck As Boolean)
        Dim irow As Integer
        Dim sCellValue As String
        Dim sTmp As String
        Dim bZeroCorrected As Boolean
        Dim lCorrectZeroRow As Integer
        Dim sSaveClient As String
        Dim x As Integer, y As Integer

        bUpdateSeveralRows = True
        With gridClientPayments
            ' XNET 08.10.2013 -
            x = .CurrentRow.Index
            y = .CurrentCell.ColumnIndex
            For irow = 0 To .Rows.Count - 1
                sTmp = .Rows(irow).Cells(0).Value
                ' Each header met while ticking resets bZeroCorrected and records its row. After
                ' the loop these describe the grid's last header: bZeroCorrected stays True when
                ' no matching row after it got ticked.
                If xDelim(sTmp, ";", 1) = "Client" Then
                    If bCheck Then
                        bZeroCorrected = True
                        sSaveClient = .Rows(irow).Cells(3).Value
                        lCorrectZeroRow = irow
                    End If
                Else
                    If sTmp = "Payment" Or sTmp = "Currency" Then
                        sCellValue = .Rows(irow).Cells(3).Value
                        ' An empty sClient matches every row, which is how the check-all and
                        ' uncheck-all handlers reach the whole grid.
                        If sCellValue = sClient Or sClient = "" Then
                            If bCheck Then
                                If sTmp = "Payment" Or sTmp = "Currency" Then
                                    If .Rows(irow).Cells(15).Value = "E" Then
                                        .Rows(irow).Cells(2).Value = False
                                    Else
                                        .Rows(irow).Cells(2).Value = True
                                        bZeroCorrected = False
                                    End If
                                End If
                            Else
                                .Rows(irow).Cells(2).Value = False
                            End If
                        End If
                    End If
                End If
            Next irow

            ' When ticking and the last header lies past row 0, the grid's final row is unticked
            ' if nothing after that header was ticked, and ticked otherwise. With a single header
            ' at row 0 this step is skipped.
            If bCheck Then
                If lCorrectZeroRow > 0 Then
                    If bZeroCorrected Then
                        .Rows(.RowCount - 1).Cells(2).Value = False
                    Else
                        .Rows(.RowCount - 1).Cells(2).Value = True
                    End If
                End If
            End If

            .Rows(x).Cells(y).Selected = True
        End With
        bUpdateSeveralRows = False

    End Sub
    ''' <summary>
    ''' Returns True as soon as one error object has ErrorType "Error". An invoice with no error
    ''' objects gives False.
    ''' </summary>
    Private Function HasErrors(ByRef oInvoice As valdeNia.Invoice) As Boolean

        Dim oError As valdeNia.ErrorObject

        HasErrors = False

        If oInvoice.ErrorObjects.Count = 0 Then
            HasErrors = False
        Else
            For Each oError In oInvoice.ErrorObjects
                If oError.ErrorType = "Error" Then
                    HasErrors = True
                    Exit For
                End If
            Next oError
        End If

    End Function
    ''' <summary>
    ''' Returns True as soon as one error object has ErrorType "Warning". Entries of type "Error"
    ''' alone give False.
    ''' </summary>
    Private Function HasWarnings(ByRef oInvoice As valdeNia.Invoice) As Boolean

        Dim oError As valdeNia.ErrorObject

        HasWarnings = False
        If oInvoice.ErrorObjects.Count = 0 Then
            HasWarnings = False
        Else
            For Each oError In oInvoice.ErrorObjects
                If oError.ErrorType = "Warning" Then
                    HasWarnings = True
                    Exit For
                End If
            Next oError
        End If

    End Function
    ''' <summary>
    ''' Ticks every invoice and currency row in the grid, except "E" rows. Header ticks keep their
    ''' state.
    ''' </summary>
    Private Sub cmdCheckAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim blnDummy As Boolean

        Call sprCheckAll("", True)

    End Sub
    ''' <summary>
    ''' Unticks every invoice and currency row. Header ticks keep their state.
    ''' </summary>
    Private Sub cmdUncheckAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim blnDummy As Boolean

        Call sprCheckAll("", False)

    End Sub
    ''' <summary>
    ''' In export mode, writes each invoice row's tick back as Exported flags and a
    ''' Visma_StatusCode. It blocks the export if any remaining payment nets negative, and otherwise
    ''' hides the form with return code 1. In return mode it simply accepts.
    ''' </summary>
    Private Sub cmdExport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExport.Click
        'Need to check open/close batch.
        Dim sRowContent As String
        Dim iRow As Integer
        Dim nPayAmount As Double
        Dim nPayTransferredAmount As Double

        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oError As valdeNia.ErrorObject
        Dim Index As Short
        Dim bTrans As Boolean
        Dim bHasErrors As Boolean
        Dim bSendNOTimestamp As Boolean = True

        If Not bReturnMode Then
            ' XNET 12.03.2013
            ' Error and cells with TagValues are set at LoadErrorInfo
            With gridClientPayments

                ' Only invoice rows carry an index path, so header and total rows are skipped.
                For iRow = 0 To .Rows.Count - 1
                    If .Rows(iRow).Cells(0).Value = "Payment" Then

                        sRowContent = .Rows(iRow).Cells(16).Value

                        ' Resolves the payment and invoice from the column 16 path. "1;2;3;1"
                        ' gives oBabelFiles item 1, batch 2, payment 3, invoice 1.
                        With oBabelFiles
                            oPayment = .Item(Val(xDelim(sRowContent, ";", 1))).Batches.Item(Val(xDelim(sRowContent, ";", 2))).Payments.Item(Val(xDelim(sRowContent, ";", 3)))
                            oInvoice = .Item(Val(xDelim(sRowContent, ";", 1))).Batches.Item(Val(xDelim(sRowContent, ";", 2))).Payments.Item(Val(xDelim(sRowContent, ";", 3))).Invoices.Item(Val(xDelim(sRowContent, ";", 4)))
                        End With

                        ' Ticked: status "00" without error objects and "90" with any, and both
                        ' payment and invoice stay unexported so they are included. Unticked: the
                        ' invoice is marked Exported, with "99" when it is clean, "97" when it has
                        ' an Error and "98" when it only has other entries.
                        If .Rows(iRow).Cells(2).Value = True Then
                            If oInvoice.ErrorObjects.Count = 0 Then
                                oInvoice.Visma_StatusCode = "00"
                            Else
                                oInvoice.Visma_StatusCode = "90"
                            End If
                            oPayment.Exported = False
                            oInvoice.Exported = False
                            ' Any ticked row clears bSendNOTimestamp. If it stays True, the return
                            ' code ends as -8.
                            bSendNOTimestamp = False
                        Else
                            If oInvoice.ErrorObjects.Count = 0 Then
                                oInvoice.Visma_StatusCode = "99"
                            Else
                                bHasErrors = False
                                For Each oError In oInvoice.ErrorObjects
                                    If oError.ErrorType = "Error" Then
                                        bHasErrors = True
                                        Exit For
                                    End If
                                Next oError
                                If bHasErrors Then
                                    oInvoice.Visma_StatusCode = "97"
                                Else
                                    oInvoice.Visma_StatusCode = "98"
                                End If
                            End If
                            oInvoice.Exported = True
                        End If
                    End If

                Next iRow

                ' Zero-posting check: each payment still to export sums its unexported invoices. A
                ' negative net blocks the export unless the payment matched exactly and the file
                ' exports as LevBet. Example: invoices of 500 and -800 net -300, so bTrans becomes
                ' False.
                bTrans = True
                'Check for zeroposting
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            ' Sums restart for each payment and use the same hundredths units the
                            ' amounts are stored in.
                            nPayAmount = 0
                            nPayTransferredAmount = 0
                            If Not oPayment.Exported Then
                                For Each oInvoice In oPayment.Invoices
                                    If Not oInvoice.Exported Then
                                        nPayAmount = nPayAmount + oInvoice.MON_InvoiceAmount
                                        nPayTransferredAmount = nPayTransferredAmount + oInvoice.MON_TransferredAmount
                                    End If
                                Next oInvoice
                                If nPayAmount < 0 Then
                                    ' Earlier MON_InvoiceAmount warnings are removed before new
                                    ' ones are added, so repeated attempts do not stack them.
                                    ' Index counts the errors seen so far and is passed to Remove
                                    ' as the position of the current one.
                                    For Each oInvoice In oPayment.Invoices
                                        'XNET - 08.07.2013 - Added next For ...This code should really be moved to BabelFiles
                                        Index = CShort(0)
                                        For Each oError In oInvoice.ErrorObjects
                                            Index = CShort(Index + 1)
                                            If oError.PropertyName = "MON_InvoiceAmount" And oError.ErrorType = "Warning" Then
                                                oInvoice.ErrorObjects.Remove(Index)
                                            End If
                                        Next oError
                                    Next oInvoice

                                    ' The payment's amounts are overwritten with the net of its
                                    ' unexported invoices.
                                    oPayment.MON_InvoiceAmount = nPayAmount
                                    oPayment.MON_TransferredAmount = nPayTransferredAmount
                                    If oPayment.MATCH_DifferenceExact And oBabelFile.ExportFormat = valdeNia.BabelFiles.FileType.LevBet Then
                                        ' do nothing
                                    Else
                                        bTrans = False
                                        For Each oInvoice In oPayment.Invoices
                                            ' Each invoice of the payment gets a payment-level
                                            ' warning carrying the negative sum. It shows in
                                            ' column 12 and colours the rows after the refill.
                                            oError = oInvoice.ErrorObjects.Add("")
                                            oError.PropertyName = "MON_InvoiceAmount"
                                            oError.PropertyValue = Str(nPayAmount)
                                            oError.ErrorMessage = LRS(35098)
                                            oError.CollectionLevel = "Payment"
                                            oError.ErrorType = "Warning"
                                        Next oInvoice
                                    End If
                                End If
                            End If
                        Next oPayment
                    Next oBatch
                Next oBabelFile

                ' When the check passes, a payment with invoices becomes Exported only if all of
                ' its invoices are Exported, that is, the user unticked every one of them.
                If bTrans Then
                    For Each oBabelFile In oBabelFiles
                        For Each oBatch In oBabelFile.Batches
                            For Each oPayment In oBatch.Payments
                                If oPayment.Invoices.Count > 0 Then
                                    bTrans = True
                                    For Each oInvoice In oPayment.Invoices
                                        If Not oInvoice.Exported Then
                                            bTrans = False
                                        End If
                                    Next oInvoice
                                    If bTrans Then
                                        oPayment.Exported = True
                                    End If
                                End If
                            Next oPayment
                        Next oBatch
                    Next oBabelFile

                    Me.Hide()
                    iReturnCode = 1
                Else
                    ' When blocked: shows the message, resets every invoice to unexported with
                    ' status "00" and rebuilds the grid. The form stays open.
                    MsgBox(LRS(35098), MsgBoxStyle.Critical, "Visma Payment (PelnoVik)")

                    For Each oBabelFile In oBabelFiles
                        For Each oBatch In oBabelFile.Batches
                            For Each oPayment In oBatch.Payments
                                For Each oInvoice In oPayment.Invoices
                                    oInvoice.Exported = False
                                    oInvoice.Visma_StatusCode = "00"
                                Next oInvoice
                            Next oPayment
                        Next oBatch
                    Next oBabelFile

                    Call sprClientsPaymentsFill()
                End If

                ' Set after the branch, so -8 replaces the 1 assigned above when no invoice row
                ' was ticked.
                If bSendNOTimestamp Then
                    iReturnCode = -8
                End If

            End With 'With grid
        Else
            iReturnCode = 1
            Me.Hide()
        End If

    End Sub
    ''' <summary>
    ''' Asks with a message that depends on the mode. Yes hides the form with return code 0; No
    ''' leaves it open.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Dim sCancelMessage As String

        If bReturnMode Then
            sCancelMessage = LRS(35135)
        Else
            sCancelMessage = LRS(35116)
        End If

        If MsgBox(sCancelMessage, MsgBoxStyle.YesNo, "Visma Payment (PelnoVik)") = MsgBoxResult.Yes Then
            Me.Hide()
            iReturnCode = 0
        End If

    End Sub
    ''' <summary>
    ''' Yes hides the form with return code -9; No leaves it open.
    ''' </summary>
    Private Sub cmdCancelAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim sCancelMessage As String

        sCancelMessage = LRS(35117)
        If MsgBox(sCancelMessage, MsgBoxStyle.YesNo, "Visma Payment (PelnoVik)") = MsgBoxResult.Yes Then
            Me.Hide()
            iReturnCode = -9
        End If

    End Sub
    ''' <summary>
    ''' Read after the form is hidden to learn which button closed it. It returns 0 until a button
    ''' sets another value.
    ''' </summary>
    Public Function DialogResult() As Short

        DialogResult = iReturnCode

    End Function
	''' <summary>
	''' In return mode, adds a warning to each invoice whose status is above 2 and flags it and its
	''' payment for the special report. Outside return mode nothing is flagged, so only the message
	''' is shown.
	''' </summary>
	Private Sub cmdReportError_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim oReport As valdeNia.Report = New valdeNia.Report
		Dim oBatch As valdeNia.Batch
		Dim oPayment As valdeNia.Payment
		Dim oInvoice As valdeNia.Invoice
		Dim oError As valdeNia.ErrorObject
		Dim oBabelReport As valdeNia.BabelReport = New valdeNia.BabelReport
        Dim bReportError As Boolean = True
        Dim sStatus As String
        Dim sStatusText As String

        On Error GoTo errCmdReportError

        If bReturnMode Then

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments

                        '16.10.2018 - added the checking of errors and warnings
                        sStatus = "0"
                        If Val(oPayment.StatusCode) > 2 Then
                            sStatus = oPayment.StatusCode
                        End If
                        For Each oInvoice In oPayment.Invoices
                            If Val(oInvoice.StatusCode) > 2 Then
                                sStatus = oInvoice.StatusCode
                            End If
                            ' Status texts come from the Telepay or LevBet tables for those import
                            ' formats. Other formats show the raw code.
                            Select Case oBabelFile.ImportFormat

                                Case valdeNia.BabelFiles.FileType.Telepay, valdeNia.BabelFiles.FileType.Telepay2
                                    sStatusText = TelepayStatusTxts(sStatus)

                                Case valdeNia.BabelFiles.FileType.LevBet
                                    sStatusText = LevBetStatusTxts(sStatus)

                                Case Else
                                    sStatusText = sStatus

                            End Select

                            ' A new warning is added on every click, since nothing here removes
                            ' earlier ones.
                            If Val(sStatus) > 2 Then
                                oError = oInvoice.ErrorObjects.Add("")
                                oError.PropertyName = ""
                                oError.PropertyValue = ""
                                oError.ErrorMessage = sStatusText
                                oError.CollectionLevel = "Invoice"
                                oError.ErrorType = "Warning"
                            End If

                            If Val(sStatus) > 2 Then
                                oPayment.ToSpecialReport = True
                                oInvoice.ToSpecialReport = True
                                bReportError = False
                            End If
                        Next
                        '16.10.2018 - End of adding error and warning to report
                    Next oPayment
                Next oBatch
            Next oBabelFile
        End If

        ' At least one flagged invoice clears bReportError. The flags are reset afterwards so they
        ' do not carry into later reports.
        If Not bReportError Then

            oReport.ReportNo = "992"
            oReport.Preview = True
            oReport.Heading = LRS(35013) & " - " & LRS(35206)
            oReport.Printer = False
            oReport.AskForPrinter = False
            oReport.EMail = False
            oReport.ExportType = ""
            oReport.ExportFilename = ""
            oReport.BreakLevel = 4
            oReport.TotalLevel = 3
            oReport.DetailLevel = 0 ' All
            oReport.BitmapFilename = ""
            oReport.PrinterName = ""
            oReport.LongDate = False

            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
            oBabelReport = New valdeNia.BabelReport
            oBabelReport.BabelFiles = oBabelFiles
            oBabelReport.Special = "ErrorReport"
            oReport = Nothing
            oBabelReport = Nothing
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        oPayment.ToSpecialReport = False
                        For Each oInvoice In oPayment.Invoices
                            oInvoice.ToSpecialReport = False
                        Next oInvoice
                    Next oPayment
                Next oBatch
            Next oBabelFile
        Else
            MsgBox(LRS(35207), MsgBoxStyle.Exclamation, "Visma Payment (PelnoVik)")
        End If

        Exit Sub

' The error path releases the report objects without clearing flags already set.
errCmdReportError:

        oReport = Nothing
        oBabelReport = Nothing

    End Sub
    ''' <summary>
    ''' Appends a hidden, read-only, ticked total row for one client and currency. Column 11 gets a
    ''' preformatted string, so 1234.5 becomes "1,234.50" where the locale groups with commas.
    ''' </summary>
    Private Sub PresentCurrencyTotal(ByRef sOldCurrency As String, ByRef nTotalPrCurrency As Double, ByRef sClient As String)
        ' This local lRow shadows the form field of the same name.
        Dim lRow As Long

        If Not sOldCurrency Is Nothing Then
            With gridClientPayments
                .Rows.Add()
                lRow = .RowCount - 1
                .Rows(lRow).ReadOnly = True
                .Rows(lRow).Visible = False
                .Rows(lRow).DefaultCellStyle.Font = New System.Drawing.Font(gridClientPayments.Font, FontStyle.Bold)
                .Rows(lRow).Cells(0).Value = "Currency"
                .Rows(lRow).Cells(2).Value = True
                .Rows(lRow).Cells(10).ReadOnly = True
                'sClientNo
                .Rows(lRow).Cells(3).Value = sClient
                .Rows(lRow).Cells(3).ReadOnly = True
                .Rows(lRow).Cells(10).Value = sOldCurrency
                .Rows(lRow).Cells(10).ReadOnly = True
                .Rows(lRow).Cells(11).Value = VB6.Format(nTotalPrCurrency, "##,##0.00")

                .Rows(lRow).Cells(10).ReadOnly = True
            End With
        End If
    End Sub
    ''' <summary>
    ''' Flags payments and ticked invoices for the special report and sets each batch's totals to
    ''' the sum of its flagged payments. It then runs report 1010 with the VismaBusiness setting and
    ''' clears the flags again.
    ''' </summary>
    Private Sub mnuReportTotal_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim oReport As valdeNia.BabelReport = New valdeNia.BabelReport
        Dim oPointerBabelFile As valdeNia.BabelFile
        Dim sTmp As String
        Dim irow As Integer
        Dim nPayAmount As Double
        Dim nPayTransferredAmount As Double
        Dim bReportError As Boolean = True

        On Error GoTo errCmdReportTot

        With gridClientPayments

            ' Unticked invoice rows still flag their payment, so a payment is included whenever
            ' any of its invoices is listed. Only the invoice flag follows the tick.
            For irow = 0 To .Rows.Count - 1
                If .Rows(irow).Cells(0).Value = "Payment" Then
                    If .Rows(irow).Cells(2).Value = True Then
                        sTmp = .Rows(irow).Cells(16).Value
                        oBabelFiles.Item(Val(xDelim(sTmp, ";", 1))).Batches.Item(Val(xDelim(sTmp, ";", 2))).Payments.Item(Val(xDelim(sTmp, ";", 3))).ToSpecialReport = True
                        oBabelFiles.Item(Val(xDelim(sTmp, ";", 1))).Batches.Item(Val(xDelim(sTmp, ";", 2))).Payments.Item(Val(xDelim(sTmp, ";", 3))).Invoices.Item(Val(xDelim(sTmp, ";", 4))).ToSpecialReport = True
                        bReportError = False
                    Else
                        sTmp = .Rows(irow).Cells(16).Value
                        oBabelFiles.Item(Val(xDelim(sTmp, ";", 1))).Batches.Item(Val(xDelim(sTmp, ";", 2))).Payments.Item(Val(xDelim(sTmp, ";", 3))).ToSpecialReport = True
                        oBabelFiles.Item(Val(xDelim(sTmp, ";", 1))).Batches.Item(Val(xDelim(sTmp, ";", 2))).Payments.Item(Val(xDelim(sTmp, ";", 3))).Invoices.Item(Val(xDelim(sTmp, ";", 4))).ToSpecialReport = False
                    End If
                End If
            Next irow
        End With

        ' Only a ticked row clears bReportError. With nothing ticked, the message is shown instead
        ' of a report.
        If Not bReportError Then

            For Each oPointerBabelFile In oBabelFiles
                For Each oBatch In oPointerBabelFile.Batches
                    ' Totals restart for each batch and overwrite the batch's stored
                    ' MON_InvoiceAmount and MON_TransferredAmount.
                    nPayAmount = 0
                    nPayTransferredAmount = 0
                    For Each oPayment In oBatch.Payments
                        If oPayment.ToSpecialReport Then
                            nPayAmount = nPayAmount + oPayment.MON_InvoiceAmount
                            nPayTransferredAmount = nPayTransferredAmount + oPayment.MON_TransferredAmount
                        End If
                    Next oPayment
                    oBatch.MON_InvoiceAmount = nPayAmount
                    oBatch.MON_TransferredAmount = nPayTransferredAmount
                Next oBatch
            Next oPointerBabelFile

            oReport = New valdeNia.BabelReport
            oReport.BabelFiles = oBabelFiles
            oReport.ReportNumber = 1010
            oReport.Preview = True
            oReport.Heading = LRS(35011) & " - " & LRS(35206)
            oReport.ToPrint = False
            oReport.AskForPrinter = False
            oReport.ToEmail = False
            oReport.ExportType = ""
            oReport.ExportFilename = ""
            oReport.BreakLevel = 4
            oReport.PrinterName = ""
            oReport.UseLongDate = False

            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
            oReport.BabelFiles = oBabelFiles
            oReport.Special = "VismaBusiness"
            oReport.RunReport()
            oReport = Nothing

            ' Clearing the flags keeps the next report's selection based only on the grid at that
            ' moment.
            For Each oPointerBabelFile In oBabelFiles
                For Each oBatch In oPointerBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        oPayment.ToSpecialReport = False
                        For Each oInvoice In oPayment.Invoices
                            oInvoice.ToSpecialReport = False
                        Next oInvoice
                    Next oPayment
                Next oBatch
            Next oPointerBabelFile
        Else
            MsgBox(LRS(35207), MsgBoxStyle.Exclamation, "Visma Payment(PelnoVik)")
        End If

        Exit Sub

' Errors end the handler without clearing flags set above.
errCmdReportTot:
        oReport = Nothing

    End Sub

    ''' <summary>
    ''' Uses the same selection as the total report, but runs report 1002 and leaves batch totals
    ''' unchanged.
    ''' </summary>
    Private Sub mnuReportOverview_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim oReport As valdeNia.BabelReport = New valdeNia.BabelReport
        Dim oPointerBabelFile As valdeNia.BabelFile
        Dim sTmp As String
        Dim irow As Integer
        Dim bReportError As Boolean = True

        On Error GoTo errCmdReportTot

        With gridClientPayments
            For irow = 0 To .Rows.Count - 1
                If .Rows(irow).Cells(0).Value = "Payment" Then
                    If .Rows(irow).Cells(2).Value = True Then
                        sTmp = .Rows(irow).Cells(16).Value
                        oBabelFiles.Item(Val(xDelim(sTmp, ";", 1))).Batches.Item(Val(xDelim(sTmp, ";", 2))).Payments.Item(Val(xDelim(sTmp, ";", 3))).ToSpecialReport = True
                        oBabelFiles.Item(Val(xDelim(sTmp, ";", 1))).Batches.Item(Val(xDelim(sTmp, ";", 2))).Payments.Item(Val(xDelim(sTmp, ";", 3))).Invoices.Item(Val(xDelim(sTmp, ";", 4))).ToSpecialReport = True
                        bReportError = False
                    Else
                        sTmp = .Rows(irow).Cells(16).Value
                        oBabelFiles.Item(Val(xDelim(sTmp, ";", 1))).Batches.Item(Val(xDelim(sTmp, ";", 2))).Payments.Item(Val(xDelim(sTmp, ";", 3))).ToSpecialReport = True
                        oBabelFiles.Item(Val(xDelim(sTmp, ";", 1))).Batches.Item(Val(xDelim(sTmp, ";", 2))).Payments.Item(Val(xDelim(sTmp, ";", 3))).Invoices.Item(Val(xDelim(sTmp, ";", 4))).ToSpecialReport = False
                    End If
                End If
            Next irow
        End With

        If Not bReportError Then
            oReport = New valdeNia.BabelReport
            oReport.BabelFiles = oBabelFiles
            oReport.ReportNumber = CStr(1002)
            oReport.Preview = True
            oReport.Heading = LRS(35267) & " - " & LRS(35206)
            oReport.ToPrint = False
            oReport.AskForPrinter = False
            oReport.ToEmail = False
            oReport.ExportType = ""
            oReport.ExportFilename = ""
            oReport.BreakLevel = 4
            oReport.PrinterName = ""
            oReport.UseLongDate = False

            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
            oReport.BabelFiles = oBabelFiles
            oReport.Special = "VismaBusiness"
            oReport.RunReport()
            oReport = Nothing

            For Each oPointerBabelFile In oBabelFiles
                For Each oBatch In oPointerBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        oPayment.ToSpecialReport = False
                        For Each oInvoice In oPayment.Invoices
                            oInvoice.ToSpecialReport = False
                        Next oInvoice
                    Next oPayment
                Next oBatch
            Next oPointerBabelFile
        Else
            MsgBox(LRS(35207), MsgBoxStyle.Exclamation, "Visma Payment(PelnoVik)")
        End If

        Exit Sub

errCmdReportTot:
        oReport = Nothing

    End Sub

    ''' <summary>
    ''' Uses the same selection again and runs report 992, with local loop variables for the
    ''' cleanup.
    ''' </summary>
    Private Sub mnuReportDetail_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim oReport As valdeNia.BabelReport = New valdeNia.BabelReport
        Dim sTmp As String
        Dim irow As Integer
        Dim oPointerBabelFile As valdeNia.BabelFile
        Dim oPointerBatch As valdeNia.Batch
        Dim oPointerPayment As valdeNia.Payment
        Dim oPointerInvoice As valdeNia.Invoice
        Dim bReportError As Boolean = True

        On Error GoTo errCmdReportTot

        With gridClientPayments

            For irow = 0 To .Rows.Count - 1
                If .Rows(irow).Cells(0).Value = "Payment" Then
                    If .Rows(irow).Cells(2).Value = True Then
                        sTmp = .Rows(irow).Cells(16).Value
                        oBabelFiles.Item(Val(xDelim(sTmp, ";", 1))).Batches.Item(Val(xDelim(sTmp, ";", 2))).Payments.Item(Val(xDelim(sTmp, ";", 3))).ToSpecialReport = True
                        oBabelFiles.Item(Val(xDelim(sTmp, ";", 1))).Batches.Item(Val(xDelim(sTmp, ";", 2))).Payments.Item(Val(xDelim(sTmp, ";", 3))).Invoices.Item(Val(xDelim(sTmp, ";", 4))).ToSpecialReport = True
                        bReportError = False
                    Else
                        sTmp = .Rows(irow).Cells(16).Value
                        oBabelFiles.Item(Val(xDelim(sTmp, ";", 1))).Batches.Item(Val(xDelim(sTmp, ";", 2))).Payments.Item(Val(xDelim(sTmp, ";", 3))).ToSpecialReport = True
                        oBabelFiles.Item(Val(xDelim(sTmp, ";", 1))).Batches.Item(Val(xDelim(sTmp, ";", 2))).Payments.Item(Val(xDelim(sTmp, ";", 3))).Invoices.Item(Val(xDelim(sTmp, ";", 4))).ToSpecialReport = False
                    End If
                End If
            Next irow

        End With

        If Not bReportError Then

            oReport = New valdeNia.BabelReport
            oReport.BabelFiles = oBabelFiles
            oReport.ReportNumber = CStr(992)
            oReport.Preview = True
            oReport.Heading = LRS(35012) & " - " & LRS(35206)
            oReport.ToPrint = False
            oReport.AskForPrinter = False
            oReport.ToEmail = False
            oReport.ExportType = ""
            oReport.ExportFilename = ""
            oReport.BreakLevel = 4
            oReport.PrinterName = ""
            oReport.UseLongDate = False

            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
            oReport.BabelFiles = oBabelFiles
            oReport.Special = "VismaBusiness"
            oReport.RunReport()
            oReport = Nothing

            For Each oPointerBabelFile In oBabelFiles
                For Each oPointerBatch In oPointerBabelFile.Batches
                    For Each oPointerPayment In oPointerBatch.Payments
                        oPointerPayment.ToSpecialReport = False
                        For Each oPointerInvoice In oPointerPayment.Invoices
                            oPointerInvoice.ToSpecialReport = False
                        Next oPointerInvoice
                    Next oPointerPayment
                Next oPointerBatch
            Next oPointerBabelFile
        Else
            MsgBox(LRS(35207), MsgBoxStyle.Exclamation, "Visma Payment(PelnoVik)")
        End If

        Exit Sub

errCmdReportTot:
        oReport = Nothing

    End Sub

    Private Sub mnuReportError_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
End Class
