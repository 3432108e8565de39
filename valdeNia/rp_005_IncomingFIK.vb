' Builds a report of incoming FIK payments, one detail row per record from a query whose columns
' must follow the order listed below. The caller sets the write-only properties, then runs the
' report. ReportStart uses the break level to pick which columns show and the date formats, and
' fills the labels from LRS ids. FetchData runs for each row: it sets the BreakField grouping key,
' looks up the client name when the account changes, turns yyyyMMdd strings into dates and picks
' the FIK text. NoData flags an empty run and ReportEnd prints the finished document when asked,
' so EmptyReport is only meaningful after the run.
Option Compare Text
Imports DataDynamics
Imports DataDynamics.PageReports
Imports DataDynamics.ActiveReports.Export.Pdf
Imports DataDynamics.ActiveReports.Export.Xls
Imports DataDynamics.ActiveReports.Document
Imports Microsoft.VisualBasic.Compatibility


'Rekkefølge i SELECT må være:
'10: BabelFile.I_Account 
'20: BabelFile.StatusCode 
'30: BabelFile.Version 
'40: BabelFile.Special
'50: BabelFile.Format_ID
'60: BabelFile.Filename
'70: Batch.I_Account
'80: Batch.StatusCode
'90: Batch.Version 
'100: Batch.Batch_ID
'110: Batch.Special
'120: Payment.ExtraD1
'130: Payment.ExtraD2
'140: Payment.ExtraD3
'150: Payment.ExtraD4
'160: Payment.I_Account
'170: Payment.StatusCode
'180: Payment.Client
'190: Payment.DATE_Payment
'200: Payment.DATE_Value
'210: Payment.DATE_Production
'220: Payment.Cheque
'230: Payment.Structured
'233: Payment.Unique_Id
'237: Payment.PayCode
'240: Payment.BANK_BranchNo 
'250: Payment.BANK_I_Branch
'260: Payment.BANK_I_SWIFTAddr 
'263: Payment.BANK_I_Acount 
'270: Payment.BANK_I_Country 
'280: Payment.MON_InvoiceCurrency
'290: Payment.MON_TransferCurrency
'300: Payment.MON_InvoiceAmount
'310: Payment.MON_AccountCurrency
'320: Payment.MON_AccountAmount
'323: Payment.MON_TransferredAmount
'330: Payment.MON_AccountExchRate
'340: Payment.MON_InvoiceIn_NOK
'350: Payment.Invoice
'360: substr(Payment.REF_Own,6,15)
'370: Payment.MON_AccountAmount sum of
'380: Payment.MON_AccountAMount group of
'390: Payment.Payment_ID
'395: Payment.Invoice_ID
'400: Substracted amount of cash discount for payment, sum of
''' <summary>
''' Report of incoming FIK payments. The column order in the SELECT must follow the list above, and
''' the write-only properties must be set before the run.
''' </summary>
Public Class rp_005_IncomingFIK
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>
    ''' Ids of the current row, copied from the data in FetchData.
    ''' </summary>
    Private iCompany_ID As Integer
    Private iBabelfile_ID As Integer
    Private iBatch_ID As Integer
    Private iPayment_ID As Integer
    Private iInvoice_ID As Integer
    ''' <summary>
    ''' Last account whose client name was looked up; together with sClientInfo it lets FetchData
    ''' skip the lookup while consecutive rows share an account.
    ''' </summary>
    Private sOldI_Account As String
    Private sI_Account As String
    Private sClientInfo As String
    Private bShowBatchfooterTotals As Boolean
    Private bShowDATE_Production As Boolean
    Private bShowClientName As Boolean
    Private bShowI_Account As Boolean
    Private bShowFilename As Boolean
    Private sReportName As String
    Private sSpecial As String
    ''' <summary>
    ''' Set through BreakLevel before the run; picks both the grouping key in FetchData and the
    ''' visible columns in ReportStart.
    ''' </summary>
    Private iBreakLevel As Integer
    Private bUseLongDate As Boolean
    Private sReportNumber As String
    Private bReportFromDatabase As Boolean
    ''' <summary>
    ''' Set only by NoData and read back through EmptyReport after the run.
    ''' </summary>
    Private bEmptyReport As Boolean
    Private bPrintReport As Boolean
    Private sPrinterName As String
    Private bSQLServer As Boolean
    Private bAskForPrinter As Boolean


    ''' <summary>
    ''' Adds the calculated field that FetchData fills with the grouping key for each row.
    ''' </summary>
    Private Sub rp_005_IncomingFIK_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataInitialize
        Me.Fields.Add("BreakField")
    End Sub


    ''' <summary>
    ''' With no rows the run is cancelled and the flag tells the caller that nothing was produced.
    ''' </summary>
    Private Sub rp_005_IncomingFIK_NoData(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.NoData
        bEmptyReport = True
        Me.Cancel()
    End Sub

    ''' <summary>
    ''' Runs once before any data is fetched, so every visibility and format choice made here holds
    ''' for the whole report.
    ''' </summary>
    Private Sub rp_005_IncomingFIK_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        'Set the datafields in the different sections of the report

        bShowBatchfooterTotals = True
        ' Batch footer totals are on for every level except 0. Levels 1 to 4 show the same
        ' columns. Level 999 shows all of them. Any unknown level shows only the production date.
        Select Case iBreakLevel
            Case 0 '"Linjeskift|ingen"
                bShowBatchfooterTotals = False
                bShowDATE_Production = True
                bShowClientName = False
                bShowI_Account = False
                bShowFilename = False

            Case 1 '"Linjeskift|Avtale-ID + BETFOR00|UnikBetFor"
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
                bShowFilename = False

            Case 2 '"Linjeskift|Avtale-ID + BETFOR00|UnikBetFor, Oppdrag og Faktura"
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
                bShowFilename = False

            Case 3 '"Linjeskift|Oppdrag|Oppdrag"
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
                bShowFilename = False
            Case 4 '"Linjeskift|Avtale-ID|Avtale-ID"
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
                bShowFilename = False
            Case 5 '"Linjeskift|Klient|Klient"
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = False
                bShowFilename = False
            Case 6 '"Linjeskift|Filename|File"
                bShowDATE_Production = True
                bShowClientName = False
                bShowI_Account = False
                bShowFilename = True
            Case 999 '"Totalsummer"
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
                bShowFilename = True
            Case Else
                bShowDATE_Production = True
                bShowClientName = False
                bShowI_Account = False
                bShowFilename = False
        End Select

        ' "D" and "d" are the .NET long and short date formats, so the printed dates follow the
        ' current culture.
        If bUseLongDate = True Then
            rptInfoPageHeaderDate.FormatString = "{RunDateTime:D}"
            txtDATE_Production.OutputFormat = "D"
            txtDATE_Payment.OutputFormat = "D"
            txtDATE_Value.OutputFormat = "D"
            rptInfoPageFooterDate.FormatString = "{RunDateTime:D}"

        Else
            rptInfoPageHeaderDate.FormatString = "{RunDateTime:d}"
            txtDATE_Production.OutputFormat = "d"
            txtDATE_Payment.OutputFormat = "d"
            txtDATE_Value.OutputFormat = "d"
            rptInfoPageFooterDate.FormatString = "{RunDateTime:d}"

        End If

        Me.PageSettings.DefaultPaperSize = True
        Me.PageSettings.DefaultPaperSource = True
        Me.PageSettings.Margins.Bottom = 1
        Me.PageSettings.Margins.Left = 1
        Me.PageSettings.Margins.Right = 0.75
        Me.PageSettings.Margins.Top = 1
        Me.PageSettings.Orientation = PageOrientation.Portrait

        ' Without a caller-supplied name the header is "FIK " followed by the LRS text.
        If EmptyString(sReportName) = True Then
            Me.lblrptHeader.Text = "FIK " & LRS(40040, Nothing, Nothing, Nothing)
        Else
            Me.lblrptHeader.Text = sReportName
        End If

        ' Only the NO page counter is shown, moved to a fixed left position.
        Me.rptInfoPageCounterGB.Visible = False
        Me.rptInfoPageCounterNO.Visible = True
        Me.rptInfoPageCounterNO.Left = 4
        Me.lblDate_Production.Text = LRS(40027, Nothing, Nothing, Nothing)

        Me.lblClient.Text = LRS(40030, Nothing, Nothing, Nothing)
        Me.lblI_Account.Text = LRS(40020, Nothing, Nothing, Nothing)
        Me.lblDATE_Payment.Text = LRS(40110, Nothing, Nothing, Nothing)
        Me.lblFIK.Text = LRS(40045, Nothing, Nothing, Nothing)
        Me.lblKortart.Text = LRS(40072, Nothing, Nothing, Nothing)
        Me.lblDATE_Value.Text = LRS(40049, Nothing, Nothing, Nothing)
        Me.lblCurrency.Text = LRS(40007, Nothing, Nothing, Nothing)
        Me.lblAmount.Text = LRS(40021, Nothing, Nothing, Nothing)

        Me.lblBatchfooterAmount.Text = LRS(40104, Nothing, Nothing, Nothing)
        Me.lblBatchfooterNoofPayments.Text = LRS(40105, Nothing, Nothing, Nothing)

        Me.lblTotalAmount.Text = LRS(40104, Nothing, Nothing, Nothing)
        Me.lblTotalNoOfPayments.Text = LRS(40105, Nothing, Nothing, Nothing)

        ' Resetting the cache makes the first non-empty account in the data trigger a lookup.
        ' Until then, rows show the LRS 40107 text as client info.
        sOldI_Account = ""
        sClientInfo = LRS(40107, Nothing, Nothing, Nothing)

        ' These steps only hide fields; nothing here shows them again. grBatchHeader_Format may
        ' later hide txtI_Account as well.
        If bShowBatchfooterTotals = False Then
            Me.grBatchFooter.Visible = False
        End If

        If bShowDATE_Production = False Then
            Me.txtDATE_Production.Visible = False
        End If

        If bShowClientName = False Then
            Me.txtClientName.Visible = False
        End If
        If bShowI_Account = False Then
            Me.txtI_Account.Visible = False
        End If
        If bShowFilename = False Then
            Me.txtFilename.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Called for each row. The loop body runs at most once because it ends in Exit Do, and it is
    ''' skipped entirely when EOF is already set.
    ''' </summary>
    Private Sub rp_005_IncomingFIK_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles Me.FetchData
        Dim sTmp1 As String
        Dim sTmp2 As String
        Dim sTmp3 As String
        Dim lCounter As Integer = 0
        Dim sI_EnterpriseNo As String = ""

        Do Until eArgs.EOF = True

            ' Rows with equal BreakField values stay in one group, so this key decides where group
            ' breaks fall.
            Select Case iBreakLevel
                Case 0 'None
                    Me.Fields("BreakField").Value = "" 'Group will change 

                Case 1 'Avtale-ID + Betfor00
                    'Group will change only on changes of Customer and Payment.PayDate
                    Me.Fields("BreakField").Value = Me.Fields("I_Account").Value & Me.Fields("DATE_Payment").Value

                Case 2 'Avtale-ID + Betfor00 Oppdrag og Faktura
                    'Group will change only on changes of Customer and Payment.Paydate
                    Me.Fields("BreakField").Value = Me.Fields("I_Account").Value & Me.Fields("DATE_Payment").Value
                Case 3 'Oppdrag
                    'Group will change only on changes of Babelfile_ID + Batch_ID + Payment_ID
                    Me.Fields("BreakField").Value = Trim(Str(Me.Fields("BabelFile_ID").Value)) & "-" & Trim(Str(Me.Fields("Batch_ID").Value)) & "-" & Trim(Str(Me.Fields("Payment_ID").Value))
                Case 4 'Avtale-ID
                    'Group will change only on changes of Customer
                    Me.Fields("BreakField").Value = Me.Fields("I_Account").Value
                Case 5 'Klient 
                    Me.Fields("BreakField").Value = Me.Fields("Client").Value
                Case 6 'Filename
                    Me.Fields("BreakField").Value = Me.Fields("BabelFile_ID").Value.ToString()

                ' BreakField is never assigned at this level, so its value does not change from
                ' row to row.
                Case 999
                    'Don't set a value

                Case Else
                    Me.Fields("BreakField").Value = "" 'Group will change on all

            End Select

            ' These columns are assigned straight to Integer variables, so each must hold a
            ' non-null numeric value.
            iCompany_ID = Me.Fields("Company_ID").Value
            iBabelfile_ID = Me.Fields("Babelfile_ID").Value
            iBatch_ID = Me.Fields("Batch_ID").Value
            iPayment_ID = Me.Fields("Payment_ID").Value
            iInvoice_ID = Me.Fields("Invoice_ID").Value

            ' A null account is treated as empty, which means it never triggers a client lookup.
            If Not IsDBNull(Me.Fields("I_Account").Value) Then
                sI_Account = Me.Fields("I_Account").Value
            Else
                sI_Account = ""
            End If

            ' The name is looked up only when a non-empty account differs from the previous one,
            ' so data sorted by account needs one FindClientName call per account block. Rows with
            ' an empty account keep the last name found. Option Compare Text makes this comparison
            ' case-insensitive.
            If sI_Account <> sOldI_Account And EmptyString(sI_Account) = False Then
                sClientInfo = FindClientName(sI_Account, False)
                sOldI_Account = sI_Account
            End If

            Me.txtClientName.Value = sClientInfo

            ' Each date column is expected as a yyyyMMdd string: the first four characters are the
            ' year, characters 5 and 6 the month, and the last two the day. A shorter or
            ' non-numeric value makes CInt fail.
            sTmp1 = Me.Fields("DATE_Production").Value
            Me.txtDATE_Production.Value = DateSerial(CInt(Left(sTmp1, 4)), CInt(Mid(sTmp1, 5, 2)), CInt(Right(sTmp1, 2)))

            sTmp2 = Me.Fields("DATE_Payment").Value
            Me.txtDATE_Payment.Value = DateSerial(CInt(Left(sTmp2, 4)), CInt(Mid(sTmp2, 5, 2)), CInt(Right(sTmp2, 2)))

            sTmp3 = Me.Fields("DATE_Value").Value
            Me.txtDATE_Value.Value = DateSerial(CInt(Left(sTmp3, 4)), CInt(Mid(sTmp3, 5, 2)), CInt(Right(sTmp3, 2)))

            ' Pay code 602 is shown as the fixed text GIROMAIL. Every other code shows the E_Name
            ' column.
            If Me.Fields("Paycode").Value = "602" Then
                Me.txtFIK.Value = "GIROMAIL"
            Else

                Me.txtFIK.Value = Me.Fields("E_Name").Value
            End If

            Exit Do

        Loop

    End Sub

    ''' <summary>
    ''' The write-only properties below only store their value. They must be set before the report
    ''' runs, because ReportStart, FetchData and ReportEnd read the stored fields.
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
    ''' True only when NoData fired, so it is meaningful only after the run has finished.
    ''' </summary>
    Public ReadOnly Property EmptyReport() As Boolean
        Get
            Return bEmptyReport

        End Get
    End Property

    Public WriteOnly Property PrintReport() As Boolean
        Set(value As Boolean)
            bPrintReport = value

        End Set
    End Property

    Public WriteOnly Property PrinterName() As String
        Set(value As String)
            sPrinterName = value
        End Set
    End Property

    Public WriteOnly Property AskForPrinter() As Boolean
        Set(value As Boolean)
            bAskForPrinter = value
        End Set
    End Property

    ''' <summary>
    ''' Runs each time the group header is formatted. The filename box is visible only at break
    ''' levels 6 and 999. At those levels it is widened and placed next to the account label, the
    ''' label is moved to the left edge with the LRS 20007 text, and the account value is hidden,
    ''' including at level 999, where ReportStart left it visible.
    ''' </summary>
    Private Sub grBatchHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles grBatchHeader.Format
        Dim pLocation As System.Drawing.PointF
        Dim pSize As System.Drawing.SizeF

        If Me.txtFilename.Visible Then
            pLocation.X = 1.5
            pLocation.Y = 0.3
            Me.txtFilename.Location = pLocation
            pSize.Height = 0.19
            pSize.Width = 4.5
            Me.txtFilename.Size = pSize
            pLocation.X = 0.125
            pLocation.Y = 0.3
            Me.lblI_Account.Location = pLocation
            Me.lblI_Account.Value = LRS(20007, Nothing, Nothing, Nothing)
            Me.txtI_Account.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Printing happens after the whole document has been generated, and only when PrintReport was
    ''' set to True.
    ''' </summary>
    Private Sub rptPrint_ReportEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportEnd

        If bPrintReport Then
            ' An empty name or "Default" leaves the document's current printer unchanged. Under
            ' Option Compare Text, "default" in any letter case counts as well.
            If Not EmptyString(sPrinterName) And Not sPrinterName = "Default" Then
                Me.Document.Printer.PrinterName = sPrinterName
            End If
            ' AskForPrinter is passed as the first argument, which decides whether the print
            ' dialog is shown.
            Me.Document.Print(bAskForPrinter, False, False)

        End If

    End Sub

End Class
