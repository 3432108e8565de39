' Builds a per-client summary report with ActiveReports, either from a database source or, when
' ReportFromDatabase is False, from the in-memory BabelFiles tree. In memory mode, payments are
' grouped by client number into a string array that holds, for each client, the number, name,
' payment count and total amount. The caller sets the properties before running the report.
' DataInitialize builds the array, FetchData passes it to the engine one row per call, and
' ReportEnd can send the finished document straight to a printer. Option Compare Text makes the
' client-number and printer-name comparisons below case-insensitive.
Option Compare Text
Imports DataDynamics.ActiveReports

Partial Public Class rp_990_Clients
    Private sOldI_Account As String
    Private sI_Account As String
    Private sClientInfo As String
    Private iBabelFile_ID As Integer
    Private iBatch_ID As Integer
    Private sBreakField As String
    Private bShowBatchfooterTotals As Boolean
    Private bShowDATE_Production As Boolean
    Private bShowClientName As Boolean
    Private bShowI_Account As Boolean
    Private oBabelFiles As BabelFiles
    Private oBabelFile As BabelFile
    Private oBatch As Batch
    Private oPayment As Payment
    Private oInvoice As Invoice
    Private bFirstTime As Boolean
    Private iDetailLevel As Integer
    Private sReportName As String
    Private sSpecial As String
    Private iBreakLevel As Integer
    Private bUseLongDate As Boolean
    Private sReportNumber As String
    Private bReportFromDatabase As Boolean
    Private bEmptyReport As Boolean
    Private sClientNumber As String
    Private bReportOnSelectedItems As Boolean
    Private bIncludeOCR As Boolean
    Private bSQLServer As Boolean = False ' XNET

    ' Printing directly to a printer without print dialog
    Private aReportArray(,) As String
    ''' <summary>
    ''' Upper index of the second dimension of aReportArray, which FetchData uses as its stop point;
    ''' a value of zero still means one client row.
    ''' </summary>
    Private iReportEntries As Integer
    Private iReportCounter As Integer
    Private bPrintReport As Boolean
    Private sPrinterName As String
    Private bAskForPrinter As Boolean

    Private Sub rp_001_Batches_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataInitialize
        Dim aSum(,) As Double
        Dim i As Integer
        Dim bOK As Boolean
        Dim sClientNo As String
        Dim bAddClient As Boolean
        Dim bFirstClient As Boolean = True
        Dim bNameFound As Boolean
        Dim oFilesetup As FileSetup
        Dim oClient As Client

        ' As we use a new datadictionary, errors occur when adding calculated fields in the Designer
        ' We add the fields here instead, if possible
        Fields.Add("BreakField")
        If Not bReportFromDatabase Then
            Fields.Add("ClientNo")
            Fields.Add("ClientName")
            Fields.Add("NoOfRecords")
            Fields.Add("TotalAmount")
        End If

        ' Must do some looping and collect no of records and amount for
        ' each client, if report is made from memoryarray
        If Not bReportFromDatabase Then
            ' A payment counts when OCR is included or IsOCR rejects its PayCode. Counted payments
            ' are grouped by VB_ClientNo with a linear search over the columns found so far.
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        bOK = False
                        If bIncludeOCR Then
                            bOK = True
                        Else
                            If Not IsOCR(oPayment.PayCode) Then
                                bOK = True
                            End If
                        End If
                        If bOK Then
                            sClientNo = oPayment.VB_ClientNo
                            ' bAddClient becomes True when the client already has a column. The
                            ' Exit For then leaves i on that column, so the sums further down are
                            ' added to it.
                            bAddClient = False
                            ' The first counted payment skips the search because aReportArray has
                            ' no columns yet and UBound would fail on it.
                            If bFirstClient Then
                                bAddClient = False
                            Else
                                ' is the client already in the array
                                For i = 0 To UBound(aReportArray, 2)
                                    If aReportArray(0, i) = sClientNo Then
                                        bAddClient = True
                                        Exit For
                                    End If
                                Next i
                            End If
                            If Not bAddClient Then
                                If bFirstClient Then
                                    bFirstClient = False
                                    i = 0
                                Else
                                    ' A new client gets the next column. ReDim Preserve can only
                                    ' grow the last dimension, so clients are columns and the four
                                    ' values are rows 0 to 3: number, name, count and amount.
                                    i = UBound(aReportArray, 2) + 1
                                End If
                                ReDim Preserve aReportArray(3, i)
                                aReportArray(0, i) = oPayment.VB_ClientNo

                                ' The name comes from the first Client with a matching ClientNo in
                                ' the profile's file setups. If no profile is in use or nothing
                                ' matches, row 1 stays Nothing.
                                bNameFound = False
                                If oPayment.VB_ProfileInUse Then
                                    For Each oFilesetup In oPayment.VB_Profile.FileSetups
                                        For Each oClient In oFilesetup.Clients
                                            If oClient.ClientNo = sClientNo Then
                                                aReportArray(1, i) = oClient.Name
                                                bNameFound = True
                                                Exit For
                                            End If
                                        Next oClient
                                        If bNameFound Then
                                            Exit For
                                        End If
                                    Next oFilesetup
                                End If

                                ' aSum grows in step with aReportArray, so index i refers to the
                                ' same client in both. Row 0 counts payments and row 1 totals
                                ' MON_InvoiceAmount.
                                ReDim Preserve aSum(1, i)

                            End If
                            ' Add NoOfPayments and Amount
                            aSum(0, i) = aSum(0, i) + 1
                            aSum(1, i) = aSum(1, i) + oPayment.MON_InvoiceAmount
                        End If
                    Next oPayment
                Next oBatch

            Next oBabelFile

            If Not aReportArray Is Nothing Then
                For i = 0 To UBound(aReportArray, 2)
                    ' The payment count goes through the amount formatter and then has its leading
                    ' zeros removed. The amount stays in the formatter's form, which FetchData
                    ' later divides by 100.
                    aReportArray(2, i) = RemoveLeadingCharacters(ConvertFromAmountToString(aSum(0, i), "", ""), "0")
                    aReportArray(3, i) = ConvertFromAmountToString(aSum(1, i), "", "")
                Next i
                ' update Uppermost index
                iReportEntries = UBound(aReportArray, 2)
            Else
                ' No payment passed the OCR filter, so there is no row to print and the run is
                ' cancelled.
                Me.Cancel()
            End If

        End If
    End Sub

    Private Sub rp_001_Batches_NoData(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.NoData
        ' The caller can read EmptyReport afterwards to tell that no data arrived; only memory
        ' mode also cancels the run here.
        bEmptyReport = True
        If Not bReportFromDatabase Then
            Me.Cancel()
        End If
    End Sub


    Private Sub rp_001_Batches_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        bFirstTime = True
        iReportEntries = 0

        If bUseLongDate Then
            ' Standard .NET date formats: D gives the long date and d the short date.
            rptInfoPageHeaderDate.FormatString = "{RunDateTime:D}"
            rptInfoPageFooterDate.FormatString = "{RunDateTime:D}"
        Else
            rptInfoPageHeaderDate.FormatString = "{RunDateTime:d}"
            rptInfoPageFooterDate.FormatString = "{RunDateTime:d}"
        End If

        Me.PageSettings.DefaultPaperSize = True
        Me.PageSettings.DefaultPaperSource = True
        Me.PageSettings.Margins.Bottom = 1
        Me.PageSettings.Margins.Left = 1
        Me.PageSettings.Margins.Right = 0.75
        Me.PageSettings.Margins.Top = 1
        Me.PageSettings.Orientation = DataDynamics.ActiveReports.Document.PageOrientation.Portrait

        ' A name set through ReportName wins; otherwise the header falls back to the LRS text.
        If EmptyString(sReportName) Then
            lblrptHeader.Text = LRS(60201, Nothing, Nothing, Nothing)
        Else
            lblrptHeader.Text = sReportName
        End If

        rptInfoPageCounterGB.Visible = False
        rptInfoPageCounterNO.Visible = True
        rptInfoPageCounterNO.Left = 4.2

        ' Columnheadings for detail
        lblClientNo.Text = Replace(LRS(60202, Nothing, Nothing, Nothing), ":", "")
        lblClientName.Text = LRS(60107, Nothing, Nothing, Nothing)
        lblNoOfRecords.Text = LRS(60059, Nothing, Nothing, Nothing)
        lblTotalAmount.Text = LRS(60060, Nothing, Nothing, Nothing)
    End Sub

    Private Sub rp_001_Batches_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles Me.FetchData
        If Not bReportFromDatabase Then
            ' The first call shows row 0 and each later call advances one row. With three clients,
            ' iReportEntries is 2, so calls one to three fill rows 0 to 2 and the fourth call sets
            ' EOF.
            If bFirstTime Then
                bFirstTime = False
                iReportCounter = 0
            Else
                iReportCounter = iReportCounter + 1
                If iReportCounter > iReportEntries Then
                    eArgs.EOF = True
                    Exit Sub
                End If
            End If

            Me.Fields("ClientNo").Value = aReportArray(0, iReportCounter)
            Me.Fields("ClientName").Value = aReportArray(1, iReportCounter)
            Me.Fields("NoOfRecords").Value = aReportArray(2, iReportCounter)
            ' The stored amount is read back with Val and scaled down, so "12345" becomes 123.45.
            Me.Fields("TotalAmount").Value = Val(aReportArray(3, iReportCounter)) / 100

            eArgs.EOF = False
        End If

        ' In database mode EOF stays as the engine supplied it, so the break handling below runs
        ' only for real rows.
        If eArgs.EOF Then
            Exit Sub
        End If

        ' Only break level 0 assigns BreakField, setting it to an empty string so every row shares
        ' one group; other levels leave the field untouched.
        Select Case iBreakLevel
            Case 0 ' Detail level is at top.
                ' Nothing should change if no breaks
                Me.Fields("BreakField").Value = ""

        End Select
    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format

    End Sub

    Public WriteOnly Property ReportName() As String
        Set(ByVal Value As String)
            sReportName = Value
        End Set
    End Property

    Public WriteOnly Property Special() As String
        Set(ByVal Value As String)
            sSpecial = Value
        End Set
    End Property
    Public WriteOnly Property BreakLevel() As Integer
        Set(ByVal Value As Integer)
            iBreakLevel = Value
        End Set
    End Property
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
    ''' <summary>
    ''' Chooses between the two data paths; it must be set before the run because DataInitialize,
    ''' NoData and FetchData all branch on it.
    ''' </summary>
    Public WriteOnly Property ReportFromDatabase() As Boolean
        Set(ByVal Value As Boolean)
            bReportFromDatabase = Value
        End Set
    End Property

    Public ReadOnly Property EmptyReport() As Boolean
        Get
            Return bEmptyReport
        End Get
    End Property

    ''' <summary>
    ''' Must be set before a memory-mode run, since DataInitialize walks this collection to build
    ''' every row.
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
    ''' <summary>
    ''' When False, payments that IsOCR reports as OCR are left out of both the counts and the
    ''' totals.
    ''' </summary>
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

    ' Printing directly to a printer without print dialog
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
    ''' <summary>
    ''' Prints only once the whole document has been rendered, which is why this runs in ReportEnd.
    ''' </summary>
    Private Sub rptPrint_ReportEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportEnd
        If bPrintReport Then
            ' An empty name or "Default" in any letter case keeps the document's current printer.
            If Not EmptyString(sPrinterName) And sPrinterName <> "Default" Then '.NET-bug
                Me.Document.Printer.PrinterName = sPrinterName
            End If
            ' AskForPrinter is passed as the first argument, which decides whether a print dialog
            ' is shown before printing.
            Me.Document.Print(bAskForPrinter, False, False)
        End If
    End Sub

End Class
