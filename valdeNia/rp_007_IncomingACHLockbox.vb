' Builds an ActiveReports listing of incoming lockbox, ACH and MT940 payments, with one detail row
' per fetched record. ReportStart uses the BreakLevel and UseLongDate settings to choose which
' header boxes show and how dates are formatted. FetchData then runs for each row: it computes a
' grouping key in the calculated BreakField, caches the client name, splits the amount into debit
' and credit, and switches the caption layout by pay type. FetchData also stores the row's
' company, file, batch and payment IDs, its pay type and an ACH flag in fields that the group
' header Format handlers read to attach a free-text sub-report. ReportEnd prints the finished
' document when PrintReport was set.
Option Compare Text
Option Strict Off

#Region "Usings"
Imports System.Drawing.Printing
#End Region


Partial Public Class rp_007_IncomingACHLockbox

    '********* START PROPERTY SETTINGS ***********************
    Private iCompany_ID As Integer
    ''' <summary>
    ''' With iCompany_ID above, these keys are copied from each row in FetchData. The group header
    ''' Format handlers read them later to build the free-text query, so they describe the most
    ''' recently fetched row.
    ''' </summary>
    Private iBabelfile_ID As Integer
    Private iBatch_ID As Integer
    Private iPayment_ID As Integer
    Private iInvoice_ID As Integer

    ''' <summary>
    ''' sOldI_Account holds the last account that was looked up, so FindClientName runs only when
    ''' I_Account changes. sClientInfo keeps the resulting text between rows.
    ''' </summary>
    Private sOldI_Account As String
    Private sI_Account As String
    Private sClientInfo As String
    Private sClientName As String

    ''' <summary>
    ''' Pay type of the current row. FetchData sets it, and grPaymentHeader_Format reads it again to
    ''' decide whether the free-text sub-report is attached.
    ''' </summary>
    Private sPayType As String

    Private nTotalAmount As Double

    Private sOrderBy As String

    ''' <summary>
    ''' Visibility flags derived from iBreakLevel in ReportStart. ReportStart also applies them to
    ''' the batch footer and to the header text boxes.
    ''' </summary>
    Private bShowBatchfooterTotals As Boolean

    Private bShowDATE_Production As Boolean
    Private bShowClientName As Boolean
    Private bShowI_Account As Boolean
    Private bShowFilename As Boolean
    ''' <summary>
    ''' True only while the current row is ACH and matched to an original invoice;
    ''' grFreetextHeader_Format attaches its sub-report only then.
    ''' </summary>
    Private bACHAndOriginalInvoice As Boolean

    ''' <summary>
    ''' Grouping mode set through BreakLevel. Values 0 to 6 and 999 have their own cases. Any other
    ''' value hides the client, account and filename boxes and clears BreakField.
    ''' </summary>
    Dim iBreakLevel As Integer
    Dim bUseLongDate As Boolean
    Dim sReportName As String
    Dim sReportNumber As String

    Dim bReportFromDatabase As Boolean
    Dim sSpecial As String
    ''' <summary>
    ''' Set by the NoData handler so the caller can read EmptyReport after running and skip further
    ''' output.
    ''' </summary>
    Dim bEmptyReport As Boolean
    Dim bPrintReport As Boolean

    Dim bSQLServer As Boolean = False
    Dim sPrinterName As String
    Dim bAskForPrinter As Boolean

    Private Sub rp_007_IncomingACHLockbox_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataInitialize
        ' Adds a calculated field with no database column behind it. FetchData fills it for each
        ' row with the key chosen by iBreakLevel.
        Me.Fields.Add("BreakField")

    End Sub
    Private Sub rp_007_IncomingACHLockbox_NoData(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.NoData
        ' The flag is set before Cancel so that EmptyReport returns true even though the run is
        ' cancelled.
        bEmptyReport = True
        Me.Cancel()
    End Sub
    Private Sub rp_007_IncomingACHLockbox_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart

        ' Batch footer totals default to on, and only break level 0 turns them off. For example,
        ' level 5 shows the client name but not I_Account, level 6 shows only the filename beside
        ' the date, and 999 shows all four boxes.
        bShowBatchfooterTotals = True
        Select Case iBreakLevel
            Case 0
                ' No break
                bShowBatchfooterTotals = False
                bShowDATE_Production = True
                bShowClientName = False
                bShowI_Account = False
                bShowFilename = False
            Case 1
                ' Date
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
                bShowFilename = False
            Case 2
                ' Per BabelFile
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
                bShowFilename = False
            Case 3
                ' Per Batch
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
                bShowFilename = False
            Case 4
                ' Per Payment
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
                bShowFilename = False
            Case 5
                ' I_Account
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = False
                bShowFilename = False
            Case 6
                ' Client
                bShowDATE_Production = True
                bShowClientName = False
                bShowI_Account = False
                bShowFilename = True
            Case 999
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
                bShowFilename = True
            Case Else
                ' No break
                bShowDATE_Production = True
                bShowClientName = False
                bShowI_Account = False
                bShowFilename = False
        End Select

        ' Standard .NET date formats: D is the long date pattern and d the short one of the
        ' current culture. The header, footer and both date boxes are switched together so they
        ' agree.
        If bUseLongDate Then
            Me.rptInfoPageHeaderDate.FormatString = "{RunDateTime:D}"
            Me.txtDATE_Production.OutputFormat = "D"
            Me.txtDATE_Value.OutputFormat = "D"
            Me.rptInfoPageFooterDate.FormatString = "{RunDateTime:D}"
        Else
            Me.rptInfoPageHeaderDate.FormatString = "{RunDateTime:d}"
            Me.txtDATE_Production.OutputFormat = "d"
            Me.txtDATE_Value.OutputFormat = "d"
            Me.rptInfoPageFooterDate.FormatString = "{RunDateTime:d}"
        End If

        ' Margins are in inches, the ActiveReports unit: one inch at top, bottom and left and
        ' three quarters on the right, on the printer's default paper and source.
        Me.PageSettings.DefaultPaperSize = True
        Me.PageSettings.DefaultPaperSource = True
        Me.PageSettings.Margins.Bottom = 1
        Me.PageSettings.Margins.Left = 1
        Me.PageSettings.Margins.Right = 0.75
        Me.PageSettings.Margins.Top = 1
        Me.PageSettings.Orientation = DataDynamics.ActiveReports.Document.PageOrientation.Portrait

        ' Changed 19.06.2008
        ' User report name
        If EmptyString(sReportName) Then
            lblrptHeader.Text = LRS(40034)
        Else
            lblrptHeader.Text = Me.sReportName
        End If

        ' Only the NO page counter is used. It is moved to 4 inches from the left, while the GB
        ' counter stays hidden.
        Me.rptInfoPageCounterGB.Visible = False
        Me.rptInfoPageCounterNO.Visible = True
        Me.rptInfoPageCounterNO.Left = 4

        lblDate_Production.Text = LRS(40027)  'Dato Produksjon
        lblClient.Text = LRS(40030) 'Client
        lblI_Account.Text = LRS(40020)   '"Avtale innbetaler:"

        ' **** Hardcoded texts ********
        lblOrderingCompany.Text = LRS(40088)
        lblCheckNumber.Text = LRS(40083)
        lblCheckDate.Text = LRS(40079)
        lblREF_Own.Text = LRS(40082)
        lblREF_Bank2.Text = LRS(40084) & ":"
        lblDATE_Value.Text = LRS(40023)
        lblConcerns.Text = LRS(40010)
        lblTotalCreditAmount.Text = LRS(40104)
        lblTotalDebitAmount.Text = LRS(40105)
        lblTotalAmount.Text = LRS(40104)
        lblTotalNoOfPayments.Text = LRS(40106)


        ' Clearing the cached account forces FetchData to call FindClientName for the first row
        ' that has an account. Until then, sClientInfo holds the localized default text.
        sOldI_Account = ""
        sClientInfo = LRS(40107)

        ' This block only hides boxes; a box whose flag is true keeps its designed visibility.
        If Not bShowBatchfooterTotals Then
            grBatchFooter.Visible = False
        End If
        If Not bShowDATE_Production Then
            txtDATE_Production.Visible = False
        End If
        If Not bShowClientName Then
            txtClientName.Visible = False
        End If
        If Not bShowI_Account Then
            txtI_Account.Visible = False
        End If
        If Not bShowFilename Then
            txtFilename.Visible = False
        End If
    End Sub

    Private Sub rp_007_IncomingACHLockbox_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles Me.FetchData
        ' DATE_Production
        Dim sDateString As String
        Dim iCounter As Integer = 0

        Dim sMatchOriginal As String = ""

        If Not eArgs.EOF Then


            ' 05.11.2009
            Select Case iBreakLevel
                ' BreakField key for each level. For example, level 2 with BabelFile_ID 7 and
                ' Batch_ID 3 gives "7-3", and level 3 with Payment_ID 12 gives "7-3-12". Str puts
                ' a leading space before positive numbers, which Trim removes. Level 999 leaves
                ' BreakField untouched.
                Case 0
                    ' No break
                    Me.Fields("BreakField").Value = ""
                Case 1
                    ' Date
                    Me.Fields("BreakField").Value = Me.Fields("I_Account").Value & Me.Fields("DATE_Payment").Value
                Case 2
                    ' Per BabelFile
                    Me.Fields("BreakField").Value = Trim(Str(Me.Fields("BabelFile_ID").Value)) & "-" & Trim(Str(Me.Fields("Batch_ID").Value))
                Case 3
                    ' Per Batch
                    Me.Fields("BreakField").Value = Trim(Str(Me.Fields("BabelFile_ID").Value)) & "-" & Trim(Str(Me.Fields("Batch_ID").Value)) & "-" & Trim(Str(Me.Fields("Payment_ID").Value))
                Case 4
                    ' Per Payment
                    Me.Fields("BreakField").Value = Me.Fields("I_Account").Value
                Case 5
                    ' I_Account
                    Me.Fields("BreakField").Value = Me.Fields("Client").Value
                Case 6
                    ' Filename
                    Me.Fields("BreakField").Value = Me.Fields("BabelFile_ID").Value.ToString
                Case 999
                    ' Neither for the moment
                Case Else
                    ' No break
                    Me.Fields("BreakField").Value = ""
            End Select
            ' Neste tall brukes til å hente ut <Til OCR> som er konkatenert I_Account+Batch_ID+Payment_ID+Invoice_ID
            ' Send disse vidre til rp_Sub_Freetext.SQL
            iCompany_ID = Me.Fields("Company_ID").Value
            iBabelfile_ID = Me.Fields("Babelfile_ID").Value
            iBatch_ID = Me.Fields("Batch_ID").Value
            iPayment_ID = Me.Fields("Payment_ID").Value
            iInvoice_ID = Me.Fields("Invoice_ID").Value

            ' A database null in I_Account becomes an empty string, which the next test treats as
            ' no account.
            If IsDBNull(Me.Fields("I_Account").Value) Then
                sI_Account = ""
            Else
                sI_Account = Me.Fields("I_Account").Value
            End If

            ' The lookup runs only for a new, non-empty account. Rows with accounts A, A, empty, B
            ' call FindClientName twice, and the empty row reuses A's client text.
            If sI_Account <> sOldI_Account And Not EmptyString(sI_Account) Then
                sClientInfo = FindClientName(sI_Account, False)
                sOldI_Account = sI_Account
            End If
            Me.txtClientName.Value = sClientInfo

            ' DATE_Production
            sDateString = CStr(Me.Fields("DATE_Production").Value)
            ' The value is read as yyyyMMdd text: the first four characters are the year,
            ' characters five and six the month, and the last two the day. A shorter or
            ' non-numeric value makes CInt throw.
            txtDATE_Production.Value = DateSerial(CInt(Left(sDateString, 4)), CInt(Mid(sDateString, 5, 2)), CInt(Right(sDateString, 2)))

            sDateString = CStr(Me.Fields("DATE_Value").Value)
            txtDATE_Value.Value = DateSerial(CInt(Left(sDateString, 4)), CInt(Mid(sDateString, 5, 2)), CInt(Right(sDateString, 2)))

            sPayType = Me.Fields("DnBNORTBIPayType").Value

            ' For a nonzero transferred amount on a non-MT940 row that is matched to the original
            ' and has fewer than two free texts, voucher types 22, 32 and 42 count as credit and
            ' any other type as debit. For example, 150 with voucher type 32 gives 150 credit and
            ' 0 debit.
            If Me.Fields("MON_TransferredAmount").Value <> 0 Then
                Me.txtMON_P_TransferredAmount.Text = Me.Fields("MON_TransferredAmount").Value
                ' For MT940, the amount counts as credit when the row matches the original and has
                ' fewer than two free texts; otherwise both totals are zero. Option Compare Text
                ' makes these pay-type tests case-insensitive.
                If sPayType = "MT940" Then
                    If Me.Fields("MATCH_Original").Value = True And Me.Fields("NoOfFreetexts").Value < 2 Then
                        Me.txtTotalDebitAmount.Text = 0
                        Me.txtTotalCreditAmount.Text = Me.Fields("MON_TransferredAmount").Value
                    Else
                        Me.txtTotalDebitAmount.Text = 0
                        Me.txtTotalCreditAmount.Text = 0
                    End If

                ElseIf Me.Fields("MATCH_Original").Value = True And Me.Fields("NoOfFreetexts").Value < 2 Then

                    If Me.Fields("VoucherType").Value = "22" Or Me.Fields("VoucherType").Value = "32" Or Me.Fields("VoucherType").Value = "42" Then
                        Me.txtTotalDebitAmount.Text = 0
                        Me.txtTotalCreditAmount.Text = Me.Fields("MON_TransferredAmount").Value
                    Else
                        Me.txtTotalDebitAmount.Text = Me.Fields("MON_TransferredAmount").Value
                        Me.txtTotalCreditAmount.Text = 0
                    End If
                ElseIf Me.Fields("MATCH_Original").Value = False And sPayType = "LBX" And iInvoice_ID Then
                    Me.txtTotalDebitAmount.Text = 0
                    Me.txtTotalCreditAmount.Text = Me.Fields("MON_TransferredAmount").Value
                Else
                    Me.txtTotalDebitAmount.Text = 0
                    Me.txtTotalCreditAmount.Text = 0
                End If
            Else
                ' With no transferred amount, the invoice amount is displayed instead and credit
                ' is set to zero.
                Me.txtMON_P_TransferredAmount.Text = Me.Fields("MON_InvoiceAmount").Value
                Me.txtTotalCreditAmount.Text = 0

                If Me.Fields("MATCH_Original").Value = True And Me.Fields("NoOfFreetexts").Value < 2 Then
                    Me.txtTotalDebitAmount.Text = Me.Fields("MON_TransferredAmount").Value
                Else
                    Me.txtTotalDebitAmount.Text = 0
                End If
            End If
            ' C for credit
            ' D for debit

            If Me.Fields("VoucherType").Value = "22" Or Me.Fields("VoucherType").Value = "32" Or Me.Fields("VoucherType").Value = "42" Then
                Me.txtDebitCredit.Text = "C"
            ElseIf Me.Fields("VoucherType").Value = "27" Or Me.Fields("VoucherType").Value = "37" Or Me.Fields("VoucherType").Value = "47" Then
                Me.txtDebitCredit.Text = "D"
            Else
                Me.txtDebitCredit.Text = "?"
            End If

            ' The account-currency pair is shown only when the account currency is filled in and
            ' differs from the invoice currency.
            If Me.Fields("MON_AccountCurrency").Value = Me.Fields("MON_InvoiceCurrency").Value Or Me.Fields("MON_AccountCurrency").Value = "" Then
                txtMON_AccountCurrency.Visible = False
                txtMON_AccountAmount.Visible = False
            Else
                txtMON_AccountCurrency.Visible = True
                txtMON_AccountAmount.Visible = True
            End If

            ' Added 29.06.2011
            bACHAndOriginalInvoice = False
            If sPayType = "ACH" Then
                If Me.Fields("MATCH_Original").Value = True Then
                    bACHAndOriginalInvoice = True
                End If
            End If

            ' Each branch first calls a caption method, and all three set the visibility of the
            ' same set of controls. Switching pay type between rows therefore replaces the
            ' previous row's layout.
            If sPayType = "ACH" Then
                Call ShowACHCaptions()
                Me.txtLockboxnumber.Text = bb_utils.bbGetPayCodeString(Me.Fields("PayCode").Value)
                Me.txtExecutionRef.Text = Me.Fields("ExtraD1").Value
                Me.txtBIC.Text = Me.Fields("ExtraD2").Value
                ' In ACH rows the check-date box holds the bank branch number followed by the
                ' result of AddCDV7Digit on that number.
                Me.txtCheckDate.Text = Me.Fields("BANK_BranchNo").Value & AddCDV7Digit(Me.Fields("BANK_BranchNo").Value)
                Me.txtBANK_Branch.Text = Me.Fields("REF_Bank2").Value
                Me.txtReceivingCompanyID.Text = LRS(40089) & ": " & Me.Fields("REF_Own").Value
            ElseIf sPayType = "MT940" Then
                Call ShowMT940Captions()
                Me.txtReceivingCompanyID.Text = LRS(40096) & ": " & Me.Fields("REF_Own").Value
            Else
                Call ShowLockBoxCaptions()
                ' Lockboxnumber
                Me.txtLockboxnumber.Text = Me.Fields("VoucherNo").Value
                ' BIC = ExtraD2
                Me.txtBIC.Text = Me.Fields("REF_Own").Value
                ' ExtraD2 is checkdate
                Me.txtCheckDate.Text = Me.Fields("ExtraD2").Value
                Me.txtItemNumber.Text = Me.Fields("ExtraD3").Value
                Me.txtBatchNumber.Text = Me.Fields("Batch_ID").Value
                ' The execution reference joins the bank name, a "BIC:" part only when a SWIFT
                ' code is present, and the branch number, separated by spaces.
                Me.txtExecutionRef.Text = Me.Fields("BANK_Name").Value & IIf(Not EmptyString(Me.Fields("BANK_SWIFTCode").Value), "   BIC:" & Me.Fields("BANK_SWIFTCode").Value, "") & " " & Me.Fields("BANK_BranchNo").Value
            End If
        End If

    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' Freetext (remittance information) from the invoice
        Dim rptSubFreetext2 As New rp_Sub_Freetext

        Dim osubDTS As New DataDynamics.ActiveReports.DataSources.OleDBDataSource

    End Sub

    ''' <summary>
    ''' Attaches the free-text sub-report for rows not matched to an original invoice and for every
    ''' MT940 row. Otherwise it sets the report to Nothing, so matched rows show no free text here.
    ''' </summary>
    Private Sub grPaymentHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles grPaymentHeader.Format
        ' Freetext (remittance information) from the invoice
        Dim rptSubFreetext2 As New rp_Sub_Freetext

        Dim osubDTS As New DataDynamics.ActiveReports.DataSources.OleDBDataSource

        If Not Me.Fields("MATCH_Original").Value = True Or sPayType = "MT940" Then
            Dim ssTemp As String


            ' Reuses the main report's connection string. This requires the main DataSource to be
            ' an OleDBDataSource; any other type makes the cast throw.
            osubDTS.ConnectionString = CType(Me.DataSource, DataDynamics.ActiveReports.DataSources.OleDBDataSource).ConnectionString

            ' The query filters only by payment keys, so the free text of every invoice in the
            ' payment appears, ordered by invoice and then by free-text ID. Qualifier below 3
            ' limits which texts are included. Trim removes the space Str adds, so ID 42 is
            ' written as 42.
            ssTemp = "SELECT XText AS Freetext, '' AS Label FROM Freetext WHERE Company_ID = " & Trim(Str(iCompany_ID))
            ssTemp = ssTemp & " AND BabelFile_ID = " & Trim(Str(iBabelfile_ID))
            ssTemp = ssTemp & " AND Batch_ID = " & Trim(Str(iBatch_ID))
            ssTemp = ssTemp & " AND Payment_ID = " & Trim(Str(iPayment_ID))

            ssTemp = ssTemp & " AND Qualifier < 3 ORDER BY Invoice_ID ASC, Freetext_ID ASC"

            osubDTS.SQL = ssTemp

            rptSubFreetext2.DataSource = osubDTS

            ' A new sub-report and data source are built on each header format, so each payment
            ' runs its own query.
            SubReportFreetextSpecial.Report = rptSubFreetext2

        Else
            SubReportFreetextSpecial.Report = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Attaches the same free-text query to a second sub-report control, only for ACH rows matched
    ''' to an original invoice. These are the rows for which grPaymentHeader_Format clears its own
    ''' sub-report.
    ''' </summary>
    Private Sub grFreetextHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles grFreetextHeader.Format
        ' Freetext (remittance information) from the invoice
        Dim rptSubFreetext2 As New rp_Sub_Freetext

        Dim osubDTS As New DataDynamics.ActiveReports.DataSources.OleDBDataSource

        If bACHAndOriginalInvoice Then
            Dim ssTemp As String

            osubDTS.ConnectionString = CType(Me.DataSource, DataDynamics.ActiveReports.DataSources.OleDBDataSource).ConnectionString

            ssTemp = "SELECT XText AS Freetext, '' AS Label FROM Freetext WHERE Company_ID = " & Trim(Str(iCompany_ID))
            ssTemp = ssTemp & " AND BabelFile_ID = " & Trim(Str(iBabelfile_ID))
            ssTemp = ssTemp & " AND Batch_ID = " & Trim(Str(iBatch_ID))
            ssTemp = ssTemp & " AND Payment_ID = " & Trim(Str(iPayment_ID))

            ssTemp = ssTemp & " AND Qualifier < 3 ORDER BY Invoice_ID ASC, Freetext_ID ASC"

            osubDTS.SQL = ssTemp

            rptSubFreetext2.DataSource = osubDTS

            SubRptFreetext.Report = rptSubFreetext2

        End If
    End Sub
    ''' <summary>
    ''' Lockbox layout: shows batch and item numbers plus the lockbox, check-date, BIC and execution
    ''' reference boxes. It hides the bank branch, receiving company ID and debit/credit marker, and
    ''' resets the label texts.
    ''' </summary>
    Private Sub ShowLockBoxCaptions()
        Me.lblDate_Production.Value = LRS(40027)
        Me.lblArchiveRef.Value = LRS(40092) ' "Kunde referanse" Changed to Execution Ref 30.11.2010

        Me.lblCheckNumber.Value = LRS(40083)
        Me.lblCheckDate.Value = LRS(40084) ' Kunde-ID" Changed to BIC = ExtraD2 30.11.2010

        Me.lblREF_Own.Value = LRS(40082)
        Me.lblDATE_Value.Value = LRS(40023)
        Me.lblLockboxno.Value = "LockboxNo:"

        lblREF_Bank2.Visible = False
        txtBANK_Branch.Visible = False

        lblBatchNumber.Visible = True
        txtBatchNumber.Visible = True
        lblItemNumber.Visible = True
        txtItemNumber.Visible = True
        txtExecutionRef.Visible = True
        txtLockboxnumber.Visible = True
        txtCheckDate.Visible = True
        txtBIC.Visible = True

        lblLockboxno.Visible = True
        lblCheckNumber.Visible = True
        lblCheckDate.Visible = True
        lblReceivingCompany.Visible = True
        lblREF_Own.Visible = True
        lblArchiveRef.Visible = True

        txtReceivingCompanyID.Visible = False

        txtDebitCredit.Visible = False
    End Sub

    ''' <summary>
    ''' MT940 layout: hides nearly every reference box and label, leaving only the receiving company
    ''' ID line, which FetchData fills with the own reference. Among the labels, only the production
    ''' date text is reset.
    ''' </summary>
    Private Sub ShowMT940Captions()

        Me.lblDate_Production.Value = LRS(40027)

        lblREF_Bank2.Visible = False

        txtBANK_Branch.Visible = False

        lblBatchNumber.Visible = False
        txtBatchNumber.Visible = False
        lblItemNumber.Visible = False
        txtItemNumber.Visible = False

        txtExecutionRef.Visible = False
        txtLockboxnumber.Visible = False
        txtCheckDate.Visible = False
        txtBIC.Visible = False

        lblLockboxno.Visible = False
        lblCheckNumber.Visible = False
        lblCheckDate.Visible = False
        lblReceivingCompany.Visible = False
        lblREF_Own.Visible = False
        lblArchiveRef.Visible = False

        txtReceivingCompanyID.Visible = True

        txtDebitCredit.Visible = False

    End Sub

    ''' <summary>
    ''' ACH layout: shows the bank info, receiving company ID and the C/D marker, hides the batch
    ''' and item numbers, and relabels the shared boxes for the ACH content FetchData puts in them.
    ''' </summary>
    Private Sub ShowACHCaptions()

        Me.lblDate_Production.Value = LRS(40027)    ' "Dato produksjon"

        Me.lblArchiveRef.Value = LRS(40091) ' "Oppdragsgiver ID"

        Me.lblCheckNumber.Value = LRS(40085)    ' Avsender-ID"         ' Fra O/I
        Me.lblCheckDate.Value = LRS(40092)      ' "Execution Ref"   ' Sjekk Dato
        Me.lblREF_Own.Value = LRS(40093)        '"Kommentar"
        Me.lblREF_Bank2.Value = LRS(40086)      ' "Bankinfo"
        Me.lblDATE_Value.Value = LRS(40023)     ' "Execution Date"
        Me.lblLockboxno.Value = LRS(40090)      ' "Kunde-ID"
        Me.lblReceivingCompany.Value = LRS(40087)   ' "Ordering Company"

        lblREF_Bank2.Visible = True
        txtBANK_Branch.Visible = True

        lblBatchNumber.Visible = False
        txtBatchNumber.Visible = False
        lblItemNumber.Visible = False
        txtItemNumber.Visible = False

        txtExecutionRef.Visible = True
        txtLockboxnumber.Visible = True
        txtCheckDate.Visible = True
        txtBIC.Visible = True

        lblLockboxno.Visible = True
        lblCheckNumber.Visible = True
        lblCheckDate.Visible = True
        lblReceivingCompany.Visible = True
        lblREF_Own.Visible = True
        lblArchiveRef.Visible = True

        txtReceivingCompanyID.Visible = True

        txtDebitCredit.Visible = True

    End Sub
    ''' <summary>
    ''' Write-only settings the caller assigns before running the report. BreakLevel, UseLongDate
    ''' and ReportName are read in ReportStart; PrintReport, PrinterName and AskForPrinter are read
    ''' in ReportEnd.
    ''' </summary>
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
    Public WriteOnly Property SQLServer() As Boolean
        Set(ByVal Value As Boolean)
            bSQLServer = Value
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
    Public WriteOnly Property ReportFromDatabase() As Boolean
        Set(ByVal Value As Boolean)
            bReportFromDatabase = Value
        End Set
    End Property
    ''' <summary>
    ''' True after a run that returned no rows, as set by the NoData handler.
    ''' </summary>
    Public ReadOnly Property EmptyReport() As Boolean
        Get
            EmptyReport = bEmptyReport
        End Get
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
    ''' txtFilename stays visible only for break levels 6 and 999, as set in ReportStart. In that
    ''' case the file name takes the account number's place at 1.5 by 0.3 inches, 4.5 inches wide.
    ''' lblI_Account moves to the left edge with a new caption, and the account box is hidden.
    ''' </summary>
    Private Sub grBatchHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles grBatchHeader.Format

        Dim locPoint As New System.Drawing.PointF
        Dim locSize As New System.Drawing.SizeF

        If Me.txtFilename.Visible Then

            'Change position and size on txtFilename
            locPoint.X = 1.5
            locPoint.Y = 0.3
            Me.txtFilename.Location = locPoint

            locSize.Height = 0.19
            locSize.Width = 4.5
            Me.txtFilename.Size = locSize

            'Change prompt and position in lblI_Account
            locPoint.X = 0.125
            locPoint.Y = 0.3
            Me.lblI_Account.Location = locPoint

            Me.lblI_Account.Value = LRS(20007)  'BabelFile 

            'Hide txtI_Account
            Me.txtI_Account.Visible = False

        End If

    End Sub

    ''' <summary>
    ''' Prints only when PrintReport was set. An empty printer name or "Default" keeps the
    ''' document's current printer; any other name replaces it. The first Print argument decides
    ''' whether the user is asked to choose a printer.
    ''' </summary>
    Private Sub rptPrint_ReportEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportEnd
        If bPrintReport Then
            If Not EmptyString(sPrinterName) Then
                If sPrinterName <> "Default" Then _
                    Me.Document.Printer.PrinterName = sPrinterName
            End If
            Me.Document.Print(bAskForPrinter, False, False)
        End If
    End Sub

End Class
