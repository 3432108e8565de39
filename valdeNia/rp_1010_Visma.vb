' Builds an ActiveReports report with one row per batch whose payments are flagged for the special
' report, walking every file in the collection passed through the BabelFiles property. Callers set
' the write-only properties before the run. ReportStart fills captions and page layout, and
' DataInitialize declares the unbound fields. The engine then calls FetchData repeatedly; it keeps
' static file and batch counters so each call resumes after the previous row, until it signals
' EOF. NoData flags the report as empty for the EmptyReport property, and ReportEnd drops the
' current batch and payment references.
Option Compare Text
Option Strict Off
Option Explicit On
Imports valdeNia.DataLayer

#If Not vbPorter Then
Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document
#End If

Partial Public Class rp_1010_Visma
    Inherits DataDynamics.ActiveReports.ActiveReport
    ''' <summary>
    ''' oBabelFile and oBatch hold the current file and batch between FetchData calls, while
    ''' oPayment and oInvoice are reused as loop variables.
    ''' </summary>
    Dim oBabelFiles As BabelFiles
    Dim oBabelFile As BabelFile
    Dim oBatch As Batch
    Dim oPayment As Payment
    Dim oInvoice As Invoice

    ''' <summary>
    ''' Running total that is cleared when the file index or the first payment's account changes,
    ''' and again at ReportStart and ReportEnd.
    ''' </summary>
    Dim cTotalAmount As Decimal
    Dim sReportName, sSpecial As String
    Dim iBreakLevel As Integer
    Dim bUseLongDate As Boolean
    Dim sReportNumber As String
    Dim bReportFromDatabase As Boolean
    Dim bEmptyReport As Boolean
    Dim bPrintReport As Boolean
    Dim sPrinterName As String
    Dim bAskForPrinter As Boolean
    Dim sClientNumber As String
    Dim bReportOnSelectedItems As Boolean
    Dim bSQLServer As Boolean = False
    Dim bIncludeOCR As Boolean

    ''' <summary>
    ''' Sets the flag read through EmptyReport, then cancels the run so no empty pages are produced.
    ''' </summary>
    Private Sub rp_1010_Visma_NoData(ByVal sender As Object, ByVal eArgs As System.EventArgs) Handles Me.NoData

        bEmptyReport = True

        Me.Cancel()

    End Sub

    ''' <summary>
    ''' These names must match the keys FetchData assigns through Me.Fields and the DataField of the
    ''' bound controls.
    ''' </summary>
    Private Sub rp_1010_Visma_DataInitialize(ByVal sender As Object, ByVal eArgs As System.EventArgs) Handles Me.DataInitialize

        Me.Fields.Add("fldDateTime") ' added 22.02.07
        Me.Fields.Add("fldAccountNo")
        Me.Fields.Add("fldClientNo")
        Me.Fields.Add("fldType")
        Me.Fields.Add("fldFilename")
        Me.Fields.Add("fldValDate")
        Me.Fields.Add("fldNumber")
        Me.Fields.Add("fldAmount")
        Me.Fields.Add("fldBankRef")
        Me.Fields.Add("fldCurrency")

        Me.Fields.Add("fldBreak")

        Me.Fields.Add("fldTotalAmount")
        Me.Fields.Add("fldRunDate")

    End Sub

    Private Sub rp_1010_Visma_ReportStart(ByVal sender As Object, ByVal eArgs As System.EventArgs) Handles Me.ReportStart

        ' added 03.02.2011
        cTotalAmount = 0.0#

        ' "D" gives the culture's long date pattern for the run date and "d" the short one,
        ' matching how fldValDate is formatted in FetchData.
        If bUseLongDate Then

            rptInfoPageHeaderDate.FormatString = "{RunDateTime:D}"
            rptInfoPageFooterDate.FormatString = "{RunDateTime:D}"
        Else
            rptInfoPageHeaderDate.FormatString = "{RunDateTime:d}"
            rptInfoPageFooterDate.FormatString = "{RunDateTime:d}"
        End If


        Me.PageSettings.DefaultPaperSize = True 'Setting to True will specify the DefaultPaperSize of the printer.
        Me.PageSettings.DefaultPaperSource = True ' Setting to True will specify the DefaultPaperSource of the printer

        ' ActiveReports margins are in inches.
        Me.PageSettings.Margins.Bottom = 1
        Me.PageSettings.Margins.Left = 1
        Me.PageSettings.Margins.Right = 0.75
        Me.PageSettings.Margins.Top = 1

        Me.PageSettings.Orientation = DataDynamics.ActiveReports.Document.PageOrientation.Portrait


        '09.02.2009
        If EmptyString(sReportName) Then
            ' Falls back to localized text 60118 when no ReportName was supplied.
            lblrptHeader.Text = LRS(60118) 'Oversikt over innbetalinger - Saldoliste"
        Else
            lblrptHeader.Text = sReportName
        End If

        ' Only the NO page counter is shown, and it is shifted to left position 4.
        rptInfoPageCounterGB.Visible = False
        rptInfoPageCounterNO.Visible = True
        rptInfoPageCounterNO.Left = 4

        lblFilename.Text = LRS(40001) 'Filename (short)

        lblBatchfooterNoofPayments.Text = LRS(40106) ' Sum antall betalinger
        lblBatchfooterAmount.Text = LRS(40017) ' Sum inn

        lblHeadClientNo.Text = LRS(60107) 'Fast kundenr
        lblType.Text = LRS(60091) ' Transtype
        lblAccount.Text = LRS(40048) 'Account
        lblNumber.Text = LRS(40019) 'Number
        lblCurrency.Text = LRS(60066) ' Valuta
        lblAmount.Text = LRS(40021) 'Amount

    End Sub

    ''' <summary>
    ''' Static i is the 1-based file index and static iCounter is the batch index within that file.
    ''' Both survive between calls, so each call returns the next qualifying batch. Example: file 1
    ''' has three batches and only batch 2 is flagged. The first call skips batch 1 and returns
    ''' batch 2. The next call raises iCounter to 3 and rejects batch 3. iCounter then passes the
    ''' count, so i moves to 2 with iCounter 1.
    ''' </summary>
    Private Sub rp_1010_Visma_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles Me.FetchData
        Static iCounter As Integer
        Static i As Integer
        Static iFile_ID As Integer
        Static sOldBreakField As String
        Static lSetCounter As Long
        Static sOldAccount As String
        Dim sCurrency As String
        Dim bExportOBS As Boolean
        Dim lCount As Long
        Dim cAmount As Double
        Dim bArrayPopulated As Boolean ' added in v2.0.2


        ' The increment comes first so that a call continues after the batch returned last time.
        iCounter = iCounter + 1

        eArgs.EOF = False

        'Sette variabler hvis foreste post
        If i = 0 Then
            ' i is 0 on the first call and again after EOF, so the counters restart for a new run.
            i = 1
            iCounter = 1
            sOldBreakField = "xxxx"
            lSetCounter = 0
        End If

        Do While True 'Loop through all BabelFile objects
            If i > oBabelFiles.Count Then

                Exit Do
            Else

                ' A file is reloaded only when the file index has changed since the previous call.
                If oBabelFile Is Nothing Then
                    oBabelFile = oBabelFiles.Item(i)
                    iFile_ID = 1
                Else
                    If iFile_ID <> i Then
                        oBabelFile = oBabelFiles.Item(i)
                        iFile_ID = i
                    End If
                End If

                'Loop through all Batch objects
                Do While True
                    ' A file with no batches exits at once with bArrayPopulated False, so the
                    ' outer loop moves to the next file.
                    If iCounter > oBabelFile.Batches.Count Then
                        Exit Do
                    Else
                        oBatch = oBabelFile.Batches.Item(iCounter)

                        'Check if any payments (or their invoices) are set to be reported
                        bExportOBS = False
                        ' A batch qualifies when at least one payment has ToSpecialReport set;
                        ' invoice flags are not looked at here.
                        For Each oPayment In oBatch.Payments
                            If oPayment.ToSpecialReport Then
                                bExportOBS = True
                                Exit For
                            End If
                        Next oPayment

                        If bExportOBS = False Then
                            bArrayPopulated = False
                            iCounter = iCounter + 1
                        Else
                            bArrayPopulated = True
                            Exit Do
                        End If
                    End If

                Loop

                If bArrayPopulated Then
                    Exit Do
                Else
                    i = i + 1
                    iCounter = 1
                End If
            End If
        Loop

        ' Resetting i to 0 makes the next run start from the first file.
        If i > oBabelFiles.Count Then
            eArgs.EOF = True
            i = 0
        Else

            ' The filename is shown only when there is exactly one file. A name over 36 characters
            ' keeps its last 36 characters after "...", so a 50-character path prints as 39
            ' characters.
            If Not EmptyString(oBabelFile.FilenameIn) And oBabelFiles.Count = 1 Then

                If oBabelFile.FilenameIn.Length > 36 Then

                    Me.Fields("fldFilename").Value = "..." & Right(oBabelFile.FilenameIn, 36)

                Else

                    Me.Fields("fldFilename").Value = oBabelFile.FilenameIn

                End If

            Else
                lblFilename.Visible = False
                txtFilename.Visible = False
            End If

            If oBatch.Payments.Count = 0 Then
                ' The detail is hidden and the amount set to zero when the batch holds no
                ' payments.
                Me.Detail.Visible = False
                Me.Fields("fldAmount").Value = 0
            Else
                Me.Detail.Visible = True

                ' A break occurs on a new file index or on a first-payment account different from
                ' the last one. When it does, the total restarts.
                If i <> lSetCounter Or oBatch.Payments.Item(1).I_Account <> sOldBreakField Then
                    lSetCounter = i

                    '07.09.2017 - moved from end of report
                    'Reset the New Break value
                    sOldBreakField = oBatch.Payments.Item(1).I_Account
                    cTotalAmount = 0

                End If      'Is added in v2.2.01

                If iBreakLevel = 0 Then
                Else
                    ' Str puts a leading space before a positive number, so file 2 with account
                    ' 12345 gives " 212345". A BreakLevel of 0 leaves fldBreak unassigned.
                    Me.Fields("fldBreak").Value = Str(i) & oBatch.Payments.Item(1).I_Account

                End If

                If oBatch.Payments.Count > 0 Then
                    ' sOldAccount is tracked apart from sOldBreakField. Its value, the batch's
                    ' first payment account, is what fldAccountNo displays.
                    If oBatch.Payments.Item(1).I_Account <> sOldAccount Then
                        sOldAccount = oBatch.Payments.Item(1).I_Account
                        cTotalAmount = 0
                    End If
                End If


                Me.Fields("fldClientNo").Value = oBatch.Payments.Item(1).I_Client

                ' Transtype as invoice lookup
                If oBabelFile.TypeOfTransaction = valdeNia.BabelFiles.TypeOfTransaction.TransactionType_Outgoing Then
                    ' For outgoing files the type comes from the StatusCode of the first payment
                    ' and of its first invoice. Val gives 0 for blank or non-numeric text. Payment
                    ' 0 gives text 36063, both 1 gives 36059, and both 2 gives 36060. Any other
                    ' pair, such as payment 1 with invoice 2, gives 36061.
                    If oBatch.Payments.Count > 0 And oBatch.Payments.Item(1).Invoices.Count > 0 Then
                        If Val(oBatch.Payments.Item(1).StatusCode) = 0 Then
                            Me.Fields("fldType").Value = LRS(36063)
                        ElseIf Val(oBatch.Payments.Item(1).StatusCode) = 1 And Val(oBatch.Payments.Item(1).Invoices.Item(1).StatusCode) = 1 Then
                            Me.Fields("fldType").Value = LRS(36059)
                        ElseIf Val(oBatch.Payments.Item(1).StatusCode) = 2 And Val(oBatch.Payments.Item(1).Invoices.Item(1).StatusCode) = 2 Then
                            Me.Fields("fldType").Value = LRS(36060)
                        Else
                            Me.Fields("fldType").Value = LRS(36061)
                        End If
                    Else
                        Me.Fields("fldType").Value = ""
                    End If
                Else
                    ' Any transaction type other than outgoing shows text 36062.
                    Me.Fields("fldType").Value = LRS(36062)
                End If

                Me.Fields("fldAccountNo").Value = sOldAccount

                cAmount = 0

                ' Only flagged invoices inside flagged payments are summed.
                For Each oPayment In oBatch.Payments
                    If oPayment.ToSpecialReport Then
                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.ToSpecialReport Then
                                cAmount = cAmount + oInvoice.MON_InvoiceAmount

                            End If
                        Next oInvoice

                    End If
                Next oPayment

                ' Amounts are stored in hundredths, so 12345 prints as 123.45.
                Me.Fields("fldAmount").Value = cAmount / 100

                ' 31.03.2020 - test om oBatch.Payments.Count > 0, bruk en
                If oBatch.Payments.Count > 0 Then
                    ' The currency of the first payment is kept only if every payment in the batch
                    ' matches it. Otherwise the field is left blank.
                    sCurrency = oBatch.Payments.Item(1).MON_TransferCurrency
                    ' added 22.02.07 - skjekk om alle betalingar har same valuta. Hvis ikke returner blank
                    For Each oPayment In oBatch.Payments
                        If sCurrency <> oPayment.MON_TransferCurrency Then
                            sCurrency = ""
                            Exit For
                        End If
                    Next oPayment
                    Me.Fields("fldCurrency").Value = sCurrency
                Else
                    Me.Fields("fldCurrency").Value = ""
                End If
                ' end 22.02.07
                cTotalAmount = cTotalAmount + oBatch.MON_InvoiceAmount

                ' fld changed from Date1 to ValDate 11.06.2012
                ' added 06.04.2020
                If oBatch.DATE_Production <> "19900101" Then
                    ' The production date string "19900101" is treated as having no date, and the
                    ' current time is shown instead.
                    If bUseLongDate Then
                        Me.Fields("fldValDate").Value = Format(StringToDate(oBatch.DATE_Production), "Long Date")
                    Else
                        Me.Fields("fldValDate").Value = CStr(StringToDate(oBatch.DATE_Production))
                    End If
                Else
                    Me.Fields("fldValDate").Value = Now
                End If
                ' count number of payments
                lCount = 0
                ' This counts flagged payments, not invoices. A flagged payment whose invoices are
                ' all unflagged still adds 1 here but nothing to the amount.
                For Each oPayment In oBatch.Payments
                    If oPayment.ToSpecialReport Then
                        lCount = lCount + 1

                    End If
                Next oPayment
                Me.Fields("fldNumber").Value = CInt(lCount)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Clears the batch and payment references and the total, so nothing from this run carries
    ''' over.
    ''' </summary>
    Private Sub rp_1010_Visma_ReportEnd(ByVal sender As Object, ByVal eArgs As System.EventArgs) Handles Me.ReportEnd
        ' End of report, clean up;
        ' set all object variables to nothing
        If Not oBatch Is Nothing Then
            oBatch = Nothing
        End If
        If Not oPayment Is Nothing Then
            oPayment = Nothing
        End If
        cTotalAmount = 0

    End Sub

    Public WriteOnly Property ReportName() As String
        Set(ByVal Value As String)
            sReportName = Value
        End Set
    End Property
    Public WriteOnly Property Special() As String
        Set(ByVal Value As String)
            sSpecial = Value
            ' Option Compare Text makes this match case-insensitive. Any other value leaves
            ' bReportOnSelectedItems as it was.
            If sSpecial = "VismaBusiness" Then
                bReportOnSelectedItems = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' Zero means no break key is written into fldBreak.
    ''' </summary>
    Public WriteOnly Property BreakLevel() As Integer
        Set(ByVal Value As Integer)
            iBreakLevel = Value
        End Set
    End Property
    ''' <summary>
    ''' Controls both the header and footer date format in ReportStart and the fldValDate format in
    ''' FetchData.
    ''' </summary>
    Public WriteOnly Property UseLongDate() As Boolean
        Set(ByVal Value As Boolean)
            bUseLongDate = Value
        End Set
    End Property
    Public WriteOnly Property ReportNumber() As String
        Set(ByVal Value As String)
            sReportNumber = Value
        End Set
    End Property
    Public WriteOnly Property ReportFromDatabase() As Boolean
        Set(ByVal Value As Boolean)
            bReportFromDatabase = Value
        End Set
    End Property
    ''' <summary>
    ''' True only after the NoData event has fired during a run.
    ''' </summary>
    Public ReadOnly Property EmptyReport() As Boolean
        Get

            EmptyReport = bEmptyReport

        End Get
    End Property
    ''' <summary>
    ''' Must be set before the report runs, because FetchData reads its Count and items without a
    ''' Nothing check.
    ''' </summary>
    Public WriteOnly Property BabelFiles() As BabelFiles
        Set(ByVal Value As BabelFiles)
            oBabelFiles = Value
        End Set
    End Property

    Public WriteOnly Property ClientNumber() As String

        Set(ByVal Value As String)

            sClientNumber = Value

        End Set

    End Property

    Public WriteOnly Property ReportOnSelectedItems() As Boolean

        Set(ByVal Value As Boolean)

            bReportOnSelectedItems = Value

        End Set

    End Property
    Public WriteOnly Property IncludeOCR() As Boolean
        Set(ByVal Value As Boolean)
            bIncludeOCR = Value
        End Set
    End Property

    Public WriteOnly Property SQLServer() As Boolean
        Set(ByVal Value As Boolean)
            bSQLServer = Value
        End Set
    End Property
    Public WriteOnly Property PrintReport() As Boolean

        Set(ByVal Value As Boolean)

            bPrintReport = Value

        End Set

    End Property

    Public WriteOnly Property PrinterName() As String

        Set(ByVal Value As String)

            sPrinterName = Value

        End Set

    End Property

    Public WriteOnly Property AskForPrinter() As Boolean

        Set(ByVal Value As Boolean)

            bAskForPrinter = Value

        End Set

    End Property

End Class
