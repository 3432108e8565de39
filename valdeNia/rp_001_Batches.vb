' Builds a batch listing report in which each row is one batch, with its production date, amount,
' currency, bank reference, account and payment count, optionally grouped by a break level. The
' caller sets the write-only properties before the run, and ReportStart then uses them to choose
' visibility, date formats and labels. Rows come from a bound database source or, when
' ReportFromDatabase is False, from the BabelFiles collection, which FetchData walks batch by
' batch while keeping its position in static counters between calls. FetchData also builds
' BreakField and fills the client name and date boxes, the Format events adjust layout, and
' ReportEnd prints if asked. Text comparison mode makes every string comparison here ignore letter
' case, including the special-setting and client-number tests.
Option Compare Text

Public Class rp_001_Batches

	''' <summary>
	''' sOldI_Account and sClientInfo act as a one-entry cache, so the client name is looked up
	''' again only when the account changes between rows.
	''' </summary>
	Dim sOldI_Account, sI_Account, sClientInfo As String
	Dim iBabelFile_ID, iBatch_ID As Integer
	Dim sBreakField As String
	Dim bShowBatchfooterTotals As Boolean
	Dim bShowDATE_Production As Boolean
	Dim bShowClientName As Boolean
	Dim bShowI_Account As Boolean
	''' <summary>
	''' These flags are set in ReportStart from iBreakLevel and then used to hide the matching
	''' header controls.
	''' </summary>
	Dim bShowFilename As Boolean
    'object, used to handle grouping
    Dim oBabelFiles As BabelFiles
    ''' <summary>
    ''' oBabelFile and oBatch hold FetchData's current file and batch between calls, so each call
    ''' resumes where the previous one stopped.
    ''' </summary>
    Dim oBabelFile As BabelFile
    Dim oBatch As Batch
    Dim oPayment As Payment
    Dim oInvoice As Invoice
    'Variables to use when fetching data
    Dim bFirstTime As Boolean
    ''' <summary>
    ''' When this is 0, ReportStart hides three detail boxes and moves the rest to the top row.
    ''' </summary>
    Dim iDetailLevel As Integer

    ''' <summary>
    ''' Fields must exist before FetchData writes to them by name. BreakField is added in both modes
    ''' because FetchData sets it for database rows too.
    ''' </summary>
    Private Sub rp_001_Batches_DataInitialize(ByVal sender As Object, ByVal eArgs As System.EventArgs) Handles Me.DataInitialize

		Me.Fields.Add("BreakField")

		If Not bReportFromDatabase Then
			'Add needed Bindingfields for nondatabasereports
			Me.Fields.Add("Grouping")
			Me.Fields.Add("Company_ID")
			Me.Fields.Add("FilenameIn")
			Me.Fields.Add("I_Branch")
			Me.Fields.Add("SequenceNo")
			Me.Fields.Add("Babelfile_ID")
			Me.Fields.Add("Batch_ID")
			Me.Fields.Add("DATE_Production")
			Me.Fields.Add("MON_TransferredAmount")
			Me.Fields.Add("MON_TransferCurrency")
			Me.Fields.Add("REF_Bank")
			Me.Fields.Add("I_Account")
			Me.Fields.Add("FormatType")
			Me.Fields.Add("DATE_Payment")
			Me.Fields.Add("NoOfPayments")
			Me.Fields.Add("Client")
		End If

	End Sub
	''' <summary>
	''' The EmptyReport property exposes this flag. The report is cancelled only when it is built
	''' from objects, so a database report still runs without rows.
	''' </summary>
	Private Sub rp_001_Batches_NoData(ByVal sender As Object, ByVal eventArgs As System.EventArgs) Handles Me.NoData

		'No data initially, stop everything here
		bEmptyReport = True
		If Not bReportFromDatabase Then
			Me.Cancel()
		End If

	End Sub

	''' <summary>
	''' Runs once before any FetchData, so the state reset here governs the first fetch.
	''' </summary>
	Private Sub rp_001_Batches_ReportStart(ByVal sender As Object, ByVal eArgs As System.EventArgs) Handles Me.ReportStart

        ' initialize
		iBabelFile_ID = -1
		iBatch_ID = -1
		' Batch footer totals stay on for every break level except 0.
		bShowBatchfooterTotals = True
		sBreakField = ""

		'Everything is put into a new section
		bFirstTime = True

		' Decide which fields to show
		Select Case iBreakLevel

			Case 0
				' no grouping
				bShowBatchfooterTotals = False
				bShowDATE_Production = True
				bShowClientName = False
				bShowI_Account = False
				bShowFilename = False

			Case 1
				' Date, I_Account
				bShowDATE_Production = True
				bShowClientName = True
				bShowI_Account = True
				bShowFilename = False

			Case 2
				' Date, Account
				bShowDATE_Production = True
				bShowClientName = True
				bShowI_Account = True
				bShowFilename = False

			Case 3
				' I_Account
				bShowDATE_Production = True
				bShowClientName = True
				bShowI_Account = True
				bShowFilename = False

			Case 4
				' Account
				bShowDATE_Production = True
				bShowClientName = True
				bShowI_Account = True
				bShowFilename = False

			Case 5
				' Client
				bShowDATE_Production = True
				bShowClientName = True
				bShowI_Account = False
				bShowFilename = False
			Case 6
				' Filename
				bShowDATE_Production = True
				bShowClientName = False
				bShowI_Account = False
				bShowFilename = True
			' Level 999 shows all four header fields.
			Case 999

				bShowDATE_Production = True
				bShowClientName = True
				bShowI_Account = True
				bShowFilename = True
			Case Else

				bShowDATE_Production = True
				bShowClientName = False
				bShowI_Account = False

		End Select
		' Choose date-format
		If bUseLongDate Then
			' "D" and "d" are the .NET long and short date patterns, and they apply to the run
			' date and both date boxes.
			Me.rptInfoPageHeaderDate.FormatString = "{RunDateTime:D}"
			txtDATE_Production.OutputFormat = "D"
			Me.txtDetailDATE_Production.OutputFormat = "D"
			Me.rptInfoPageFooterDate.FormatString = "{RunDateTime:D}"
		Else
			Me.rptInfoPageHeaderDate.FormatString = "{RunDateTime:d}"
			txtDATE_Production.OutputFormat = "d"
			Me.txtDetailDATE_Production.OutputFormat = "d"
			Me.rptInfoPageFooterDate.FormatString = "{RunDateTime:d}"
		End If

		'Settings from the page setup. 10.08.06
		Me.PageSettings.DefaultPaperSize = True
		Me.PageSettings.DefaultPaperSource = True
		Me.PageSettings.Margins.Bottom = 1
		Me.PageSettings.Margins.Left = 1
		Me.PageSettings.Margins.Right = 0.75
		Me.PageSettings.Margins.Top = 1
		Me.PageSettings.Orientation = DataDynamics.ActiveReports.Document.PageOrientation.Portrait

		' A caller-supplied name replaces the default localized heading.
		If EmptyString(sReportName) Then
			Me.lblrptHeader.Text = (LRS(60118)) '"Batches"
		Else
			Me.lblrptHeader.Text = sReportName
		End If

		Me.rptInfoPageCounterGB.Visible = False
		Me.rptInfoPageCounterNO.Visible = True
		Me.rptInfoPageCounterNO.Left = 4.2F
		Me.lblDate_Production.Text = LRS(40027) 'Prod.dato
		Me.lblClient.Text = LRS(40030) ' Klient
		Me.lblI_Account.Text = LRS(40138) '"Internkonto:"
		Me.lblBatchfooterAmount.Text = LRS(40104)
		Me.lblBatchfooterNoofPayments.Text = LRS(40105)
		Me.lblTotalAmount.Text = LRS(40104)
		Me.lblTotalNoOfPayments.Text = LRS(40106)

		' Controls are only hidden here, never shown, so they keep their designer visibility
		' unless a flag is False.
		If Not bShowBatchfooterTotals Then Me.grBatchFooter.Visible = False
		If Not bShowDATE_Production Then Me.txtDATE_Production.Visible = False
		If Not bShowClientName Then Me.txtClientName.Visible = False
		If Not bShowI_Account Then Me.txtI_Account.Visible = False
		If Not bShowFilename Then Me.txtFilename.Visible = False

		If iDetailLevel = 0 Then
			Me.txtI_Branch.Visible = False
			Me.txtFilenameIn2.Visible = False
			Me.txtSequenceNo.Visible = False
			' Once the branch, file name and sequence boxes are hidden, the remaining detail boxes
			' are moved to the top so no blank row is left.
			Me.txtNoOfPayments.Top = 0
			Me.txtDetailDATE_Production.Top = 0
			Me.txtMON_TransferredAmount.Top = 0
			Me.txtREF_Bank.Top = 0
			Me.txtMON_TransferCurrency.Top = 0

			' EN GRUPPE UTEN DETAIL?

			Me.grBatchHeader.Height = 0.2!
		End If

	End Sub
	Private Sub rp_001_Batches_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles Me.FetchData

		Dim sDate As String
		' Static counters keep their values between FetchData calls: i is the file index, k is the
		' next batch index within that file, and j is the file currently held in oBabelFile.
		Static i, j, k As Integer
		Static sOldFilenameIn As String
		Static sOldAccountNo As String
		Dim bValidBatch As Boolean

		If Not bReportFromDatabase Then
			If bFirstTime Then

				bFirstTime = False
				i = 1
				k = 1
			End If
			'Fill the fields
			Do While i <= oBabelFiles.Count
				' On the first call oBabelFile is Nothing and is simply loaded. Later, j differing
				' from i means the outer loop moved on, so the batch counter restarts at 1 for the
				' new file.
				If oBabelFile Is Nothing Then
					oBabelFile = oBabelFiles.Item(i)
					j = i
				Else
					If j <> i Then 'Then new file
						k = 1
						sOldFilenameIn = "xxxx"
						sOldAccountNo = "x"
						oBabelFile = oBabelFiles.Item(i)
						j = i
					End If
				End If

				Do While k <= oBabelFile.Batches.Count
					oBatch = oBabelFile.Batches.Item(k)

					' 28.07.09 - added test on ClientNo
					bValidBatch = False
					If EmptyString(sClientNumber) Then
						bValidBatch = True
					Else
						If oBatch.Payments.Count > 0 Then
							If oBatch.Payments.Item(1).VB_ClientNo = sClientNumber Then
								bValidBatch = True
							End If
						Else
							bValidBatch = False
						End If
					End If

					' k is advanced before leaving the loop, so the next call starts at the
					' following batch and the same batch is not returned twice.
					k = k + 1
					If bValidBatch Then
						Exit Do
					End If
				Loop

				If bValidBatch Then
					Exit Do
				End If
				' The file ran out of qualifying batches, so the loop moves to the next file and
				' starts again at its first batch.
				i = i + 1
				k = 1

			Loop

			' Running past the last file ends the report.
			If i > oBabelFiles.Count Then
				eArgs.EOF = True
				i = 0
				Exit Sub
			End If

            If oBabelFile.VB_ProfileInUse Then
				' The grouping key is company, file index and batch index joined by hyphens, for
				' example 1-2-3. Company 1 is used when no profile is active.
				Me.Fields.Item("Grouping").Value = Trim(Str(oBabelFile.VB_Profile.Company_ID)) & "-" & Trim$(Str(oBabelFile.Index)) & "-" & Trim(Str(oBatch.Index))
				Me.Fields.Item("Company_ID").Value = oBabelFile.VB_Profile.Company_ID
			Else
				Me.Fields.Item("Grouping").Value = "1-" & Trim(Str(oBabelFile.Index)) & "-" & Trim(Str(oBatch.Index)) 'iBabelFile_ID & "-" & iBatch_ID
				Me.Fields.Item("Company_ID").Value = "1"
			End If
			Me.Fields("FilenameIn").Value = oBabelFile.FilenameIn
			' XokNET 27.03.2012 added test
			If Not EmptyString(sClientNumber) Then
				If oBatch.Payments.Count > 0 Then
					Me.Fields.Item("Client").Value = sClientNumber
				End If
			End If

			Me.Fields.Item("I_Branch").Value = oBatch.I_Branch
            Me.Fields.Item("SequenceNo").Value = Trim(Str(oBatch.SequenceNoStart)) & "-" & Trim(Str(oBatch.SequenceNoEnd))
			Me.Fields.Item("Babelfile_ID").Value = oBabelFile.Index
			Me.Fields.Item("Batch_ID").Value = oBatch.Index

			'26.11.07 - Added a special date format
			If sSpecial = "LORNEZO" Then
				Me.Fields.Item("DATE_Production").Value = Microsoft.VisualBasic.Right(oBatch.DATE_Production, 2) & "/" & Mid(oBatch.DATE_Production, 5, 2) & "/" & Microsoft.VisualBasic.Left(oBatch.DATE_Production, 4)
			Else
                Me.Fields.Item("DATE_Production").Value = oBatch.DATE_Production
			End If

			' Amounts are held in hundredths and divided by 100, so 12345 appears as 123.45. A
			' zero transferred amount falls back to the invoice amount, and the currency comes
			' from the first payment when one exists.
			If oBatch.MON_TransferredAmount = 0 Then
				If oBatch.Payments.Count = 0 Then
					Me.Fields.Item("MON_TransferredAmount").Value = 0
					Me.Fields.Item("MON_TransferCurrency").Value = ""
				Else
					If oBatch.MON_InvoiceAmount = 0 Then
						Me.Fields.Item("MON_TransferredAmount").Value = 0
						Me.Fields.Item("MON_TransferCurrency").Value = oBatch.Payments.Item(1).MON_InvoiceCurrency
					Else
						Me.Fields.Item("MON_TransferredAmount").Value = oBatch.MON_InvoiceAmount / 100
						Me.Fields.Item("MON_TransferCurrency").Value = oBatch.Payments.Item(1).MON_InvoiceCurrency
					End If
				End If
			Else
				Me.Fields.Item("MON_TransferredAmount").Value = oBatch.MON_TransferredAmount / 100
				If oBatch.Payments.Count = 0 Then
					Me.Fields.Item("MON_TransferCurrency").Value = ""
				Else
					Me.Fields.Item("MON_TransferCurrency").Value = oBatch.Payments.Item(1).MON_TransferCurrency
				End If
			End If
			Me.Fields.Item("REF_Bank").Value = oBatch.REF_Bank
			If oBatch.Payments.Count = 0 Then
				Me.Fields.Item("I_Account").Value = ""
			Else
				Me.Fields.Item("I_Account").Value = oBatch.Payments.Item(1).I_Account
			End If
			Me.Fields.Item("FormatType").Value = oBatch.FormatType
			If oBatch.Payments.Count = 0 Then
				Me.Fields.Item("DATE_Payment").Value = ""
			Else
				Me.Fields.Item("DATE_Payment").Value = oBatch.Payments.Item(1).DATE_Payment
			End If

            'XNET NOV 2012 - Special salary formats
            If sSpecial = "SOLVETRO_LONN" Or sSpecial = "NHSTXML_LONN" Then
                Me.Fields.Item("NoOfPayments").Value = oBatch.MON_BalanceIN
            Else
                Me.Fields.Item("NoOfPayments").Value = oBatch.Payments.Count
            End If
            eArgs.EOF = False
        End If

		If Not eArgs.EOF Then
			' BreakField gets a value that depends on the break level: account plus payment date,
			' file-batch pair, account, client, or file index. Level 999 leaves it untouched.
			Select Case iBreakLevel
				Case 0
					Me.Fields("BreakField").Value = ""
				Case 1
					Me.Fields("BreakField").Value = Me.Fields("I_Account").Value & Me.Fields("DATE_Payment").Value   'Account, Date
				Case 2
					Me.Fields("BreakField").Value = Trim(Str(Me.Fields("BabelFile_ID").Value)) + "-" + Trim(Str(Me.Fields("Batch_ID").Value))
				Case 3
					Me.Fields("BreakField").Value = Trim(Str(Me.Fields("BabelFile_ID").Value)) + "-" + Trim(Str(Me.Fields("Batch_ID").Value))
				Case 4
					Me.Fields("BreakField").Value = Me.Fields("I_Account").Value
				Case 5
					Me.Fields("BreakField").Value = Me.Fields("Client").Value
				Case 6
                   ' Filename
                   Me.Fields("BreakField").Value = Me.Fields("BabelFile_ID").Value.ToString
				Case 999
					'No breaklevel at all

				Case Else
					Me.Fields("BreakField").Value = ""
			End Select

			' A DBNull account from the database is treated as empty.
			If Not IsDBNull(Me.Fields("I_Account").Value) Then
				sI_Account = Me.Fields("I_Account").Value
			Else
				sI_Account = ""
			End If
			' An empty account skips the lookup, so the row keeps the client name of the last
			' non-empty account.
			If sI_Account <> sOldI_Account And Not EmptyString(sI_Account) Then
				sClientInfo = FindClientName(sI_Account, False)
				sOldI_Account = sI_Account
			End If
			Me.txtClientName.Value = sClientInfo

			' Productiondate
			sDate = Me.Fields("DATE_Production").Value

			' The date string is read as year in the first four characters, month in characters 5
			' and 6, and day in the last two. The special date format is already day/month/year
			' text and is shown as it is.
			If sSpecial = "LORNEZO" Then
				txtDATE_Production.Value = sDate
			Else
				' Outside the special setting the stored date is split as year in characters 1 to
				' 4, month in 5 and 6, and day in the last two, then built with DateSerial.
				txtDATE_Production.Value = DateSerial(CInt(Microsoft.VisualBasic.Left(sDate, 4)), CInt(Mid(sDate, 5, 2)), CInt(Microsoft.VisualBasic.Right(sDate, 2)))
			End If

			sDate = Me.Fields("DATE_Payment").Value
			' An empty payment date leaves the detail date box blank and skips the parsing.
			If Not EmptyString(sDate) Then
				txtDetailDATE_Production.Value = DateSerial(CInt(Microsoft.VisualBasic.Left(sDate, 4)), CInt(Mid(sDate, 5, 2)), CInt(Microsoft.VisualBasic.Right(sDate, 2)))
			Else
				txtDetailDATE_Production.Value = ""
			End If

        End If

    End Sub
	Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
		' The localized prefix is added in front of the count text each time the detail section is
		' formatted.
		Me.txtNoOfPayments.Text = LRS(40014) + txtNoOfPayments.Text
		If Me.txtSequenceNo.Visible Then
			If txtHlpFormatType.Text <> "Telepay" Then
				txtHlpFormatType.Text = False
			End If
		End If
	End Sub


	''' <summary>
	''' The setters below only store values for the event handlers to read. BreakLevel, UseLongDate
	''' and ReportFromDatabase must be set before the run because ReportStart and DataInitialize
	''' read them.
	''' </summary>
	Public WriteOnly Property ReportName() As String
		Set(ByVal Value As String)
			sReportName = Value
		End Set
    End Property

    Dim sReportName As String
	Public WriteOnly Property Special() As String
		Set(ByVal Value As String)
			sSpecial = Value
		End Set
    End Property

    Dim sSpecial As String
    Dim iBreakLevel As Integer
	Public WriteOnly Property BreakLevel() As Integer
		Set(ByVal Value As Integer)
			iBreakLevel = Value
		End Set
    End Property

    Dim bUseLongDate As Boolean
    Public WriteOnly Property UseLongDate() As Boolean
		Set(ByVal Value As Boolean)
			bUseLongDate = Value
		End Set
	End Property
    Dim sReportNumber As String
    Public WriteOnly Property ReportNumber() As String
		Set(ByVal Value As String)
			sReportNumber = Value
		End Set
	End Property
    Dim bReportFromDatabase As Boolean
    Public WriteOnly Property ReportFromDatabase() As Boolean
		Set(ByVal Value As Boolean)
			bReportFromDatabase = Value
		End Set
	End Property
    Dim bEmptyReport As Boolean
    Public ReadOnly Property EmptyReport() As Boolean
		Get
			EmptyReport = bEmptyReport
		End Get
	End Property
	''' <summary>
	''' This collection is required when ReportFromDatabase is False, because FetchData walks it
	''' directly.
	''' </summary>
	Public WriteOnly Property BabelFiles() As BabelFiles
		Set(ByVal Value As BabelFiles)
			oBabelFiles = Value
		End Set
	End Property
    Dim sClientNumber As String
    ''' <summary>
    ''' A non-empty value limits object-based rows to batches whose first payment has this client
    ''' number.
    ''' </summary>
    Public WriteOnly Property ClientNumber() As String
		Set(ByVal Value As String)
			sClientNumber = Value
		End Set
    End Property

    Dim bReportOnSelectedItems As Boolean
    Public WriteOnly Property ReportOnSelectedItems() As Boolean
		Set(ByVal Value As Boolean)
			bReportOnSelectedItems = Value
		End Set
    End Property

    Dim bIncludeOCR As Boolean
    Public WriteOnly Property IncludeOCR() As Boolean
		Set(ByVal Value As Boolean)
			bIncludeOCR = Value
		End Set
	End Property
    Dim bSQLServer As Boolean
    Public WriteOnly Property SQLServer() As Boolean
		Set(ByVal Value As Boolean)
			bSQLServer = Value
		End Set
    End Property

    Dim bPrintReport As Boolean
    Public WriteOnly Property PrintReport() As Boolean
		Set(ByVal Value As Boolean)
			bPrintReport = Value
		End Set
    End Property

    Dim sPrinterName As String
    Public WriteOnly Property PrinterName() As String
		Set(ByVal Value As String)
			sPrinterName = Value
		End Set
    End Property

    Dim bAskForPrinter As Boolean
    Public WriteOnly Property AskForPrinter() As Boolean
		Set(ByVal Value As Boolean)
			bAskForPrinter = Value
		End Set
    End Property

    ''' <summary>
    ''' The filename box is visible only when ReportStart allowed it (break level 6 or 999). It then
    ''' takes the account's place: it is moved onto the account row, the account label is reused as
    ''' a filename label, and the account box is hidden.
    ''' </summary>
    Private Sub grBatchHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles grBatchHeader.Format
        Dim PointF As System.Drawing.PointF
		Dim SizeF As System.Drawing.SizeF
		If Me.txtFilename.Visible Then

			PointF.X = 1.5!
			PointF.Y = 0.3!
			Me.txtFilename.Location = PointF
			SizeF.Height = 0.19
			SizeF.Width = 4.5
			Me.txtFilename.Size = SizeF

			PointF.X = 0.125!
			PointF.Y = 0.3!
			Me.lblI_Account.Location = PointF
			Me.lblI_Account.Value = LRS(20007) '"Filnavn:"

			Me.txtI_Account.Visible = False
		End If
	End Sub
	''' <summary>
	''' A printer name is applied only if it is non-empty and not the word Default. Otherwise the
	''' document goes to the current printer, and the first Print argument decides whether the
	''' printer dialog is shown.
	''' </summary>
	Private Sub rptPrint_ReportEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportEnd
		If bPrintReport Then
			If Not EmptyString(sPrinterName) Then
				If sPrinterName <> "Default" Then
                    Me.Document.Printer.PrinterName = sPrinterName
				End If
			End If
			Me.Document.Print(bAskForPrinter, False, False)

		End If

	End Sub
End Class
