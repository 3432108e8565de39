' Builds a landscape payment report from a BabelFiles object graph, not from a database query.
' FetchData walks files, batches and payments and returns one row per call, keeping its place in
' static counters. It fills the unbound fields that DataInitialize declares. A payment is kept
' when no client number is set or when its client number equals the one set. When the receiving
' account or payment date changes, PreGroupTotals recounts that account-and-date group across the
' current file and feeds the group totals. Option Compare Text makes the = string comparisons
' here, including account and client matches, case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document

Public Class rp_1005_RalnoFen_CREMUL

    ' ********************* Variabler for rapporten **************************
    Dim oBabelFiles As BabelFiles
    Dim oBabelFile As BabelFile
    Dim oBatch As Batch
    Dim oPayment As Payment
    Dim oInvoice As Invoice
    ''' <summary>
    ''' Sum of the current account-and-date group in hundredths, set by PreGroupTotals; FetchData
    ''' divides it by 100 for display.
    ''' </summary>
    Dim cTotalAmount As Double
    Dim cInvoiceTotal As Double
    ''' <summary>
    ''' Number of payments in that same group, also set by PreGroupTotals.
    ''' </summary>
    Dim nNoOfPayments As Double
    Dim sSpecial As String
    Dim sReportName As String
    Dim sClientNumber As String
    ''' <summary>
    ''' Set by NoData and read back through EmptyReport.
    ''' </summary>
    Dim bEmptyReport As Boolean = False
    Dim bUseLongDate As Boolean
    ''' <summary>
    ''' Decides in DataInitialize whether the unbound fields are declared, and in NoData whether the
    ''' run is cancelled.
    ''' </summary>
    Dim bReportFromDatabase As Boolean
    Dim iBreakLevel As Integer
    Dim sReportNumber As String
    Dim bPrintReport As Boolean
    Dim sPrinterName As String
    Dim bAskForPrinter As Boolean
    Dim bIncludeOCR As Boolean
    Dim bSQLServer As Boolean

    ''' <summary>
    ''' BreakField is always added; the other fields are added only when rows come from the object
    ''' graph, so ReportFromDatabase must be set before this event fires.
    ''' </summary>
    Private Sub rp_1005_RalnoFen_CREMUL_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DataInitialize
        ' Legg til de feltene vi trenger i ADO-datasettet + 2 ledige:
        ' --------------------
        Me.Fields.Add("BreakField")

        If Not bReportFromDatabase Then
            Me.Fields.Add("Filename")
            Me.Fields.Add("DATE_Book")
            Me.Fields.Add("AmountStatement")
            Me.Fields.Add("Client")
            Me.Fields.Add("I_Account")
            Me.Fields.Add("AccountRef")
            Me.Fields.Add("E_Account")
            Me.Fields.Add("Unique_ID")
            Me.Fields.Add("REF_Bank1")
            Me.Fields.Add("REF_Bank2")
            Me.Fields.Add("DATE_Value")
            Me.Fields.Add("E_Name")
            Me.Fields.Add("MON_InvoiceCurrency")
            Me.Fields.Add("MON_InvoiceAmount")
            Me.Fields.Add("NoOfPayments")
            Me.Fields.Add("TotalAmount")
        End If

    End Sub

    ''' <summary>
    ''' Returns one payment per call. The increment below steps past the payment returned last time,
    ''' and the nested loops move on to the next kept payment. When the files run out, EOF is raised
    ''' and iBabelFile_ID goes back to 0, so a new run starts at the first file.
    ''' </summary>
    Private Sub rp_1005_RalnoFen_CREMUL_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles MyBase.FetchData
        Static i As Integer
        Static bFoundPayment As Boolean

        Dim oFilesetup As FileSetup
        Dim sClientNo As String
        Dim sClientName As String
        Dim oClient As Client
        Dim oAccount As Account

        Dim bMatchCriteria As Boolean
        Dim bReturnValue As Boolean = False
        Dim bSkipThisPayment As Boolean

        Static iBabelFile_ID As Integer
        Static iBatch_ID As Integer
        Static iPayment_ID As Integer
        Static iInvoice_ID As Integer
        Static sI_Account As String
        Static sDate_Payment As String

        iPayment_ID = iPayment_ID + 1


        ' First call of a run: start at the first file, batch, payment and invoice, and seed the
        ' last-seen account and date with sentinels so the first payment always triggers the
        ' client lookup and the group totals.
        If iBabelFile_ID = 0 Then
            iBabelFile_ID = 1
            iBatch_ID = 1
            iPayment_ID = 1
            iInvoice_ID = 1
            sI_Account = "xxxx"
            sDate_Payment = "x"
        End If

        ' With zero files the loop body never runs and the check after the loop ends the data at
        ' once.
        Do While Not iBabelFile_ID > oBabelFiles.Count


            eArgs.EOF = False


            If oBabelFile Is Nothing Then
                oBabelFile = oBabelFiles.Item(iBabelFile_ID)
                i = iBabelFile_ID
            ElseIf Not i = iBabelFile_ID Then
                ' Moving to another file restarts the batch, payment and invoice counters and the
                ' sentinels, so totals and client are worked out again for the new file.
                iBatch_ID = 1
                iPayment_ID = 1
                iInvoice_ID = 1
                sI_Account = "xxxx"
                sDate_Payment = "x"
                oBabelFile = oBabelFiles.Item(iBabelFile_ID)
                i = iBabelFile_ID
            End If

            Do While Not iBatch_ID > oBabelFile.Batches.Count
                oBatch = oBabelFile.Batches.Item(iBatch_ID)

                Do While Not iPayment_ID > oBatch.Payments.Count
                    oPayment = oBatch.Payments.Item(iPayment_ID)

                    ' Sjekk om dette stemmer med Filter/kriterier for utvalget:
                    ' - Sjekk her alle keriteriene som ikke har vært sjekket direkte i SQL-spørring:
                    ' --------------------------------------------------------------------------------------------------
                    bMatchCriteria = True

                    iInvoice_ID = 1

                    bSkipThisPayment = False
                    ' A True bSkipThisPayment keeps the payment: either no client number was set
                    ' or the payment's VB_ClientNo equals it. Example: ClientNumber "12" keeps a
                    ' payment with VB_ClientNo "12" and rejects one with "13".
                    If Not EmptyString(sClientNumber) Then
                        If oPayment.VB_ClientNo = sClientNumber Then
                            bSkipThisPayment = True
                        End If
                    Else
                        bSkipThisPayment = True
                    End If

                    If bSkipThisPayment Then
                        ' bMatchCriteria is already True and this loop only sets it True, so every
                        ' payment that passes the client test is returned. The loop's effect is to
                        ' leave oInvoice at the first invoice with MATCH_Original, or at the last
                        ' invoice when none has it.
                        Do While Not iInvoice_ID > oPayment.Invoices.Count

                            ' MatchOriginal = True - MATCHING er foretatt på originalrecord
                            ' -------------------
                            oInvoice = oPayment.Invoices.Item(iInvoice_ID)
                            If oInvoice.MATCH_Original Then
                                bMatchCriteria = True
                                Exit Do
                            End If

                            iInvoice_ID = iInvoice_ID + 1

                        Loop
                    Else
                        ' A rejected payment advances the payment counter, and the loop tries the
                        ' next payment in the same batch.
                        bMatchCriteria = False
                        iPayment_ID = iPayment_ID + 1
                        iInvoice_ID = 1
                    End If

                    If bMatchCriteria Then
                        Exit Do
                    End If

                Loop
                If bMatchCriteria Then
                    Exit Do
                End If

                ' Batch exhausted: go on to the next batch from its first payment.
                iBatch_ID = iBatch_ID + 1
                iPayment_ID = 1
            Loop
            If bMatchCriteria Then
                Exit Do
            End If

            ' File exhausted: go on to the next file from its first batch; the payment and invoice
            ' counters are reset by the file-change branch above.
            iBabelFile_ID = iBabelFile_ID + 1
            iBatch_ID = 1

        Loop

        If iBabelFile_ID > oBabelFiles.Count Then
            eArgs.EOF = True
            iBabelFile_ID = 0  'Reset the static variable
        Else


            ' An empty FilenameIn assigns nothing. Names longer than 30 characters keep only their
            ' last 30 behind "...", so a 45-character name becomes 33 characters.
            If EmptyString(oBabelFile.FilenameIn) Then
            Else
                If oBabelFile.FilenameIn.Length > 30 Then
                    Me.Fields("Filename").Value = "..." & oBabelFile.FilenameIn.Substring(oBabelFile.FilenameIn.Length - 30)
                Else
                    Me.Fields("Filename").Value = oBabelFile.FilenameIn
                End If
            End If


            ' The client lookup runs only when the receiving account differs from the previous
            ' payment's. sI_Account is updated further down, so when the account repeats, the
            ' Client field and lblClient keep their earlier state.
            If oPayment.I_Account = sI_Account Then
            Else

                sClientNo = ""
                sClientName = ""

                ' Finds the client owning an account equal to I_Account. Exit For leaves only the
                ' account loop and the check after it leaves only the client loop; the file-setup
                ' loop runs on through every setup.
                For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                    For Each oClient In oFilesetup.Clients
                        For Each oAccount In oClient.Accounts
                            If oPayment.I_Account = oAccount.Account Then
                                sClientNo = oClient.ClientNo
                                sClientName = oClient.Name
                                Exit For
                            End If
                        Next
                        If sClientNo <> vbNullString Then
                            Exit For
                        End If
                    Next
                Next oFilesetup

                ' When no profile account matches, the label is hidden and Client is cleared.
                If sClientNo = vbNullString And sClientName = vbNullString Then
                    lblClient.Visible = False
                    Me.Fields("Client").Value = vbNullString
                Else
                    lblClient.Visible = True
                    Me.Fields("Client").Value = sClientNo & " " & sClientName
                End If

            End If

            Me.Fields("I_Account").Value = oPayment.I_Account
            ' The batch index is joined directly to REF_Own, so batch 2 with REF_Own "A17" gives
            ' "Kontoref: 2A17".
            Me.Fields("AccountRef").Value = "Kontoref: " & iBatch_ID.ToString & oPayment.REF_Own

            Me.Fields("DATE_Book").Value = CStr(StringToDate(oPayment.DATE_Payment))
            ' Str puts a leading space before a positive file index, giving " 3" for file 3; the
            ' key changes whenever the file, book date or account changes.
            Me.Fields("BreakField").Value = Str(iBabelFile_ID) & Me.Fields("DATE_Book").Value & Me.Fields("I_Account").Value     ' Til Detail_Format


            ' A new account-and-date pair recomputes the group totals, while rows in the same pair
            ' leave TotalAmount, AmountStatement and NoOfPayments as they were. For example,
            ' cTotalAmount 12345 shows as 123.45.
            If oPayment.I_Account = sI_Account And oPayment.DATE_Payment = sDate_Payment Then
            Else
                sI_Account = oPayment.I_Account
                sDate_Payment = oPayment.DATE_Payment

                PreGroupTotals(oPayment.I_Account, sDate_Payment)
                Me.Fields("TotalAmount").Value = cTotalAmount / 100
                Me.Fields("AmountStatement").Value = cTotalAmount / 100
                Me.Fields("NoOfPayments").Value = nNoOfPayments

            End If


            bFoundPayment = False

            Me.Fields("E_Account").Value = Trim$(oPayment.E_Account)

            ' Unique_ID comes from the invoice the filter loop stopped at, and only for OCR pay
            ' codes with at least one invoice. In that case the loop has assigned oInvoice for
            ' this very payment.
            If IsOCR(oPayment.PayCode) AndAlso oPayment.Invoices.Count > 0 Then
                Me.Fields("Unique_ID").Value = oInvoice.Unique_Id
            Else
                Me.Fields("Unique_ID").Value = vbNullString
            End If

            Me.Fields("REF_Bank1").Value = oPayment.REF_Bank1
            Me.Fields("REF_Bank2").Value = oPayment.REF_Bank2
            Me.Fields("Date_Value").Value = Format$(StringToDate(oPayment.DATE_Value), "Short Date")
            Me.Fields("E_Name").Value = Left(oPayment.E_Name, 30)
            'Sum for hver enkelt faktura

            If oPayment.MON_InvoiceAmount = 0 Then
                ' The detail amount prefers MON_InvoiceAmount and falls back to
                ' MON_TransferredAmount when it is 0, the reverse of the priority used in
                ' PreGroupTotals.
                Me.Fields("MON_InvoiceAmount").Value = oPayment.MON_TransferredAmount / 100
            Else
                Me.Fields("MON_InvoiceAmount").Value = oPayment.MON_InvoiceAmount / 100
            End If

            Me.Fields("MON_InvoiceCurrency").Value = oPayment.MON_InvoiceCurrency

        End If



    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
    End Sub


    ''' <summary>
    ''' Sets landscape margins and fills label texts from LRS, with sReportName as header when
    ''' given. bUseLongDate switches the header date and txtDATE_Book between long (D) and short (d)
    ''' formats; the long setting also gives the footer a fixed day.month.year time pattern.
    ''' </summary>
    Private Sub rp_1005_RalnoFen_CREMUL_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        Me.PageSettings.DefaultPaperSize = True
        Me.PageSettings.DefaultPaperSource = True
        Me.PageSettings.Margins.Bottom = 1
        Me.PageSettings.Margins.Left = 1
        Me.PageSettings.Margins.Right = 0.75
        Me.PageSettings.Margins.Top = 1
        Me.PageSettings.Orientation = PageOrientation.Landscape
        ' *************** Print PageHeader *************

        ' Fyll rptheader med tekst:
        ' --------------------------
        If EmptyString(sReportName) Then
            lblrptHeader.Text = LRS(40040, Nothing, Nothing, Nothing) 'Innbetalinger
        Else
            lblrptHeader.Text = sReportName
        End If

        ' Static fields in GroupHeader
        ' ----------------------------
        lblFilename.Text = LRS(40001, Nothing, Nothing, Nothing)  'Filename
        lblDate_Book.Text = LRS(40044, Nothing, Nothing, Nothing)  'Dato Bokføring
        lblAmountStatement.Text = LRS(40004, Nothing, Nothing, Nothing)   'Amount Statement
        lblClient.Text = LRS(40030, Nothing, Nothing, Nothing)  'hente inn fra profile
        lblI_Account.Text = LRS(40020, Nothing, Nothing, Nothing)
        lblNoOfPayments.Text = LRS(40014, Nothing, Nothing, Nothing)  'Antall reskontrobeløp

        ' Columnheadings detail
        lblBabelfooterAmount.Text = LRS(40017, Nothing, Nothing, Nothing)  'Babelfooter amount
        lblREF_Bank1.Text = "Bank_Ref1"
        lblREF_Bank2.Text = "Bank_Ref2"
        lblDateValue.Text = LRS(40003, Nothing, Nothing, Nothing)  'Verdidata
        lblKID.Text = LRS(40046, Nothing, Nothing, Nothing)  'KID
        lblE_Name.Text = LRS(40071, Nothing, Nothing, Nothing)  'Betaler
        lblPcur.Text = LRS(40007, Nothing, Nothing, Nothing)  'Kur
        lblAmount.Text = LRS(40021, Nothing, Nothing, Nothing)  'Beløp vår konto
        lblBatchfooterAmount.Text = LRS(40047, Nothing, Nothing, Nothing)   'Kontofloat
        lblE_Account.Text = LRS(40048, Nothing, Nothing, Nothing)  'Avsendes konto

        If bUseLongDate Then
            rptInfoPageHeaderDate.FormatString = "{RunDateTime:D}"
            Me.txtDATE_Book.OutputFormat = "D"
            rptInfoPageFooterDate.FormatString = "{RunDateTime:dd.MM.yyyy HH:mm:ss}"
        Else
            rptInfoPageHeaderDate.FormatString = "{RunDateTime:d}"
            Me.txtDATE_Book.OutputFormat = "d"
            rptInfoPageFooterDate.FormatString = "{RunDateTime:d}"
        End If

    End Sub

    ''' <summary>
    ''' Drops the object references and zeroes the totals; the static counters in FetchData are
    ''' reset by its own EOF branch instead.
    ''' </summary>
    Private Sub rp_1005_RalnoFen_CREMUL_ReportEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportEnd
        ' Clean up global variables
        ' -------------------------
        If Not oBatch Is Nothing Then
            oBatch = Nothing
        End If
        If Not oPayment Is Nothing Then
            oPayment = Nothing
        End If
        If Not oInvoice Is Nothing Then
            oInvoice = Nothing
        End If

        cTotalAmount = 0
        nNoOfPayments = 0
    End Sub

    ''' <summary>
    ''' Counts and sums, in hundredths, the payments of the current file that have the given account
    ''' and date, across all batches and regardless of the client filter or invoice matching. Each
    ''' payment adds MON_TransferredAmount, or MON_InvoiceAmount when the transferred amount is 0.
    ''' For example, a payment transferring 5000 and one with 0 transferred and 2500 invoiced give a
    ''' count of 2 and a sum of 7500.
    ''' </summary>
    Private Sub PreGroupTotals(ByVal sAccount As String, ByVal sDate As String)
        ' These locals shadow the class fields, so the payment FetchData is currently filling
        ' stays in place while this loop runs.
        Dim oBatch As Batch
        Dim oPayment As Payment

        cTotalAmount = 0
        nNoOfPayments = 0

        For Each oBatch In oBabelFile.Batches
            For Each oPayment In oBatch.Payments
                If oPayment.I_Account = sAccount And oPayment.DATE_Payment = sDate Then
                    nNoOfPayments = nNoOfPayments + 1
                    If oPayment.MON_TransferredAmount = 0 Then
                        cTotalAmount = cTotalAmount + oPayment.MON_InvoiceAmount
                    Else
                        cTotalAmount = cTotalAmount + oPayment.MON_TransferredAmount
                    End If
                End If
            Next oPayment
        Next oBatch

    End Sub


    ''' <summary>
    ''' Sets the flag read through EmptyReport and cancels only reports built from the object graph.
    ''' </summary>
    Private Sub rp_1005_RalnoFen_NoData(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.NoData
        bEmptyReport = True
        If Not bReportFromDatabase Then
            Me.Cancel()
        End If
    End Sub

    Public WriteOnly Property Special() As String
        Set(ByVal Value As String)
            sSpecial = Value
        End Set
    End Property
    ''' <summary>
    ''' Must be set before the report runs, since FetchData reads its Count on the first call.
    ''' </summary>
    Public WriteOnly Property BabelFiles() As BabelFiles
        Set(ByVal Value As BabelFiles)
            oBabelFiles = Value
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
    ''' Must be set before DataInitialize, which uses it to decide which fields to declare.
    ''' </summary>
    Public WriteOnly Property ReportFromDatabase() As Boolean
        Set(ByVal Value As Boolean)
            bReportFromDatabase = Value
        End Set
    End Property
    Public WriteOnly Property ReportName() As String
        Set(ByVal Value As String)
            sReportName = Value
        End Set

    End Property

    Public WriteOnly Property BreakLevel() As Integer
        Set(ByVal Value As Integer)
            iBreakLevel = Value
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

    ''' <summary>
    ''' Left empty, payments of all clients are reported.
    ''' </summary>
    Public WriteOnly Property ClientNumber() As String
        Set(ByVal Value As String)
            sClientNumber = Value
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
    ''' <summary>
    ''' True once NoData has fired for this instance.
    ''' </summary>
    Public ReadOnly Property EmptyReport() As Boolean
        Get
            EmptyReport = bEmptyReport
        End Get
    End Property

    Private Sub grBabelFileFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles grBabelFileFooter.Format
    End Sub
End Class
