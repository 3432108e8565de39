' Builds a report of matched payments whose pay code is OCR or Autogiro, with one detail row per
' invoice. When the data is held in memory, FetchData walks the BabelFiles, batches, payments and
' invoices using static counters. Each call picks up where the previous one stopped, fills the
' unbound Fields that DataInitialize declared, and sets EOF once every file is used up.
' ReportStart must run before any rows are fetched: it loads caption overrides, picks the visible
' columns from the break level, and zeroes the totals. Detail_Format adds to those totals, and the
' group footers zero them again after they print. The write-only properties must be set before the
' run, and ReportEnd can send the finished document to a printer.
Option Compare Text
Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document
Imports DataDynamics.ActiveReports.DataSources
Public Class rp_1001_Matched_KID
  Inherits DataDynamics.ActiveReports.ActiveReport

  ''' <summary>
  ''' These hold the IDs of the current row, copied from Fields at the end of each FetchData call.
  ''' </summary>
  Dim iCompany_ID As Integer
  Dim iBabelfile_ID As Integer
  Dim iBatch_ID As Integer
  Dim iPayment_ID As Integer
  Dim iInvoice_ID As Integer

  ''' <summary>
  ''' Holds the last I_Account whose client name was looked up, so the lookup runs only when the
  ''' account changes; ReportStart sets it to an empty string.
  ''' </summary>
  Dim sOldI_Account As String
  Dim sI_Account As String
  ''' <summary>
  ''' Holds the client name shown in txtClientName; ReportStart sets a default text and FetchData
  ''' replaces it with the lookup result.
  ''' </summary>
  Dim sClientInfo As String
  Dim sClientName As String

  ''' <summary>
  ''' Counts the detail rows formatted under the EVDAREL special; Detail_Format puts this running
  ''' number in front of the invoice text.
  ''' </summary>
  Dim nInvoiceCounter As Double
  Dim nTotalAmount As Double

  Dim sOrderBy As String
  ''' <summary>
  ''' Set from the break level in ReportStart and used there to hide the batch footer and the date,
  ''' client and account boxes.
  ''' </summary>
  Dim bShowBatchfooterTotals As Boolean
  Dim bShowDATE_Production As Boolean
  Dim bShowClientName As Boolean
  Dim bShowI_Account As Boolean
  ''' <summary>
  ''' Set in FetchData from the Matched field, but only when the payment has freetext.
  ''' </summary>
  Dim bValid As Boolean

  ''' <summary>
  ''' Hold the current position in the in-memory data; FetchData sets them, and
  ''' grFreetextHeader_Format reads oPayment to gather that payment's freetexts.
  ''' </summary>
  Dim oBabelFiles As valdeNia.BabelFiles
  Dim oBabelFile As valdeNia.BabelFile
  Dim oBatch As valdeNia.Batch
  Dim oPayment As valdeNia.Payment
  Dim oInvoice As valdeNia.Invoice
  Dim oFreeText As valdeNia.Freetext
  ''' <summary>
  ''' ReportStart sets this to True so that the first FetchData call of a run resets its static
  ''' counters to the first file.
  ''' </summary>
  Dim bFirstTime As Boolean
  ''' <summary>
  ''' Makes the caption on the freetext subreport appear only for the first freetext group of a
  ''' payment; it is reset whenever FetchData moves to a new payment or file.
  ''' </summary>
  Dim bFirstVoucherFreetext As Boolean = True
  Dim sReportName As String
  Dim sSpecial As String
  ''' <summary>
  ''' Chooses both the visible columns in ReportStart and how BreakField is built in FetchData.
  ''' </summary>
  Dim iBreakLevel As Integer
  Dim bUseLongDate As Boolean
  Dim sReportNumber As String
  ''' <summary>
  ''' When True, DataInitialize declares only BreakField and FetchData fills no fields itself, so
  ''' the row values come from the bound data source.
  ''' </summary>
  Dim bReportFromDatabase As Boolean
  Dim sClientNumber As String
  ''' <summary>
  ''' When True, only payments whose ToSpecialReport flag is set get through the filter.
  ''' </summary>
  Dim bReportOnSelectedItems As Boolean
  ''' <summary>
  ''' Set by the NoData event and read by callers through the EmptyReport property after the run.
  ''' </summary>
  Dim bEmptyReport As Boolean
  Dim bSQLServer As Boolean = False
  ''' <summary>
  ''' Decides whether OCR and Autogiro payments survive the match filter in FetchData.
  ''' </summary>
  Dim bIncludeOCR As Boolean
  Dim bPrintReport As Boolean
  Dim sPrinterName As String
  Dim bAskForPrinter As Boolean
  ' Translate fixed texts (XML-files);
  Dim sBBRET_CustomerNoLabel As String
  ''' <summary>
  ''' Each of these stays empty unless RetrieveLabels fills it; a non-empty value replaces the
  ''' default LRS caption wherever it is tested.
  ''' </summary>
  Dim sBBRET_InvoiceNoLabel As String
  Dim sBBRET_FilterOnLabel As String
  Dim sBBRET_FilterOffLabel As String
  Dim sBBRET_ClientNoLabel As String
  Dim sBBRET_ExchangeRateLabel As String
  Dim sBBRET_VendroNoLabel As String
  Dim sBBRET_CurrencyLabel As String
  Dim sBBRET_GeneralLedgerLabel As String
  Dim sBBRET_VoucherNoLabel As String
  Dim sBBRET_NameLabel As String
  Dim sBBRET_FreetextLabel As String
  Dim sBBRET_CurrencyAmountLabel As String
  Dim sBBRET_Currency2Label As String
  Dim sBBRET_DiscountLabel As String
  Dim sBBRET_BackPaymentLabel As String
  Dim sBBRET_MyFieldLabel As String
  Dim sBBRET_MyField2Label As String
  Dim sBBRET_MyField3Label As String
  Dim sBBRET_Dim1Label As String
  Dim sBBRET_Dim2Label As String
  Dim sBBRET_Dim3Label As String
  Dim sBBRET_Dim4Label As String
  Dim sBBRET_Dim5Label As String
  Dim sBBRET_Dim6Label As String
  Dim sBBRET_Dim7Label As String
  Dim sBBRET_Dim8Label As String
  Dim sBBRET_Dim9Label As String
  Dim sBBRET_Dim10Label As String


  Public Sub New()

    ' Required for Windows Form Designer support
    Me.InitializeComponent()

  End Sub

  ''' <summary>
  ''' Declares the unbound fields before any data is fetched. BreakField is added in both modes
  ''' because the shared tail of FetchData writes it even when rows come from the database. The
  ''' remaining names match exactly the keys that the in-memory branch of FetchData writes to. Any
  ''' exception is caught and ignored, so the fields added before it stay declared.
  ''' </summary>
  Private Sub rp_1001_Matched_KID_DataInitialize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.DataInitialize
    Try
      Me.Fields.Add("BreakField")
      If Not bReportFromDatabase Then
        Me.Fields.Add("Grouping")
        Me.Fields.Add("Company_ID")
        Me.Fields.Add("Babelfile_ID")
        Me.Fields.Add("Batch_ID")
        Me.Fields.Add("Payment_ID")
        Me.Fields.Add("Invoice_ID")
        Me.Fields.Add("Filename")
        Me.Fields.Add("Client")
        Me.Fields.Add("DATE_Production")
        Me.Fields.Add("I_Account")
        Me.Fields.Add("MON_InvoiceAmount")
        Me.Fields.Add("MON_InvoiceCurrency")
        Me.Fields.Add("MON_TransferredAmount")
        Me.Fields.Add("MON_TransferCurrency")
        Me.Fields.Add("StatusCode")
        Me.Fields.Add("StatusText")
        Me.Fields.Add("E_Name")
        Me.Fields.Add("E_Adr1")
        Me.Fields.Add("E_Adr2")
        Me.Fields.Add("E_Adr3")
        Me.Fields.Add("E_Zip")
        Me.Fields.Add("E_City")
        Me.Fields.Add("E_Account")
        Me.Fields.Add("E_Name")
        Me.Fields.Add("REF_Bank1")
        Me.Fields.Add("REF_Bank1")
        Me.Fields.Add("REF_Bank2")
        Me.Fields.Add("REF_Own")
        Me.Fields.Add("DATE_Value")
        Me.Fields.Add("DATE_Payment")
        Me.Fields.Add("PayCode")
        Me.Fields.Add("PayType")
        Me.Fields.Add("BANK_SWIFTCode")
        Me.Fields.Add("BANK_BranchNo")
        Me.Fields.Add("BANK_BranchType")
        Me.Fields.Add("VoucherNo")
        Me.Fields.Add("PelnoVik_ID")
        Me.Fields.Add("ExtraD")
        Me.Fields.Add("Extra1")
        Me.Fields.Add("MATCH_UseOriginalAmountInMatching")
        Me.Fields.Add("ImportFormat")
        Me.Fields.Add("MyField")
        Me.Fields.Add("Unique_ID")
        Me.Fields.Add("InvoiceStatusCode")
        Me.Fields.Add("InvoiceNumber")
        Me.Fields.Add("CustomerNumber")
        Me.Fields.Add("InvoiceAmount")
        Me.Fields.Add("Bank")
        Me.Fields.Add("MATCH_Type")
        Me.Fields.Add("Match_ID")
        Me.Fields.Add("Matched")
        Me.Fields.Add("Final")
        Me.Fields.Add("InvoiceLabel")
        Me.Fields.Add("CustomerLabel")
        Me.Fields.Add("PaymentConcerns")
        Me.Fields.Add("HowMatched")

      End If

    Catch

    End Try

  End Sub

  ''' <summary>
  ''' Records that no rows arrived; in in-memory mode it also cancels the report, so nothing is
  ''' rendered and callers must check EmptyReport.
  ''' </summary>
  Private Sub rp_1001_Matched_KID_NoData(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.NoData
    Try
      bEmptyReport = True
      If Not bReportFromDatabase Then
        Me.Cancel()
      End If
    Catch
    End Try
  End Sub

  ''' <summary>
  ''' Runs once before any FetchData call. It sets up captions, visibility and date formats, and
  ''' zeroes the totals that the format events add to.
  ''' </summary>
  Private Sub rp_1001_Matched_KID_ReportStart(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ReportStart

    Try
      ' Sum Batches og payments - as default - may be changed if payments are separated by receiver
      bShowBatchfooterTotals = True
      ' Re-arming bFirstTime lets a second run of the same instance start again from the first
      ' BabelFile.
      bFirstTime = True
      bValid = False

      ' Fills the sBBRET_ variables by reference; the voucher, invoice and customer captions below
      ' and in FetchData use them when they are not empty.
      Call bb_utils.RetrieveLabels(Nothing, "1", sBBRET_CustomerNoLabel, sBBRET_InvoiceNoLabel, sBBRET_ClientNoLabel, sBBRET_VendroNoLabel, sBBRET_CurrencyLabel, sBBRET_ExchangeRateLabel, sBBRET_GeneralLedgerLabel, sBBRET_VoucherNoLabel, sBBRET_NameLabel, sBBRET_FreetextLabel, sBBRET_CurrencyAmountLabel, sBBRET_Currency2Label, sBBRET_DiscountLabel, sBBRET_BackPaymentLabel, sBBRET_MyFieldLabel, sBBRET_MyField2Label, sBBRET_MyField3Label, sBBRET_Dim1Label, sBBRET_Dim2Label, sBBRET_Dim3Label, sBBRET_Dim4Label, sBBRET_Dim5Label, sBBRET_Dim6Label, sBBRET_Dim7Label, sBBRET_Dim8Label, sBBRET_Dim9Label, sBBRET_Dim10Label)


      ' Levels 1 to 4 and 999 show the date, client and account boxes. Level 5 hides the account
      ' box. Level 0 hides both client and account boxes and also the batch footer. Any other
      ' level hides client and account boxes like level 0 but keeps the batch footer totals on,
      ' because bShowBatchfooterTotals stays True from the start of this method.
      Select Case iBreakLevel
        Case 0 ' No break
          bShowBatchfooterTotals = False
          bShowDATE_Production = True
          bShowClientName = False
          bShowI_Account = False
        Case 1 ' I_Account
          bShowDATE_Production = True
          bShowClientName = True
          bShowI_Account = True
        Case 2 ' BabelFile
          bShowDATE_Production = True
          bShowClientName = True
          bShowI_Account = True
        Case 3 ' Batch
          bShowDATE_Production = True
          bShowClientName = True
          bShowI_Account = True
        Case 4 ' Payment
          bShowDATE_Production = True
          bShowClientName = True
          bShowI_Account = True
        Case 5 ' Client
          bShowDATE_Production = True
          bShowClientName = True
          bShowI_Account = False
        Case 999 'Show all
          bShowDATE_Production = True
          bShowClientName = True
          bShowI_Account = True
        Case Else 'no breaks
          'Added 060905
          bShowDATE_Production = True
          bShowClientName = False
          bShowI_Account = False
      End Select
      ' "D" is the .NET long date pattern and "d" the short one; the choice applies to the run
      ' date in the page header and footer and to both date boxes.
      If bUseLongDate = True Then
        rptInfoPageHeaderDate.FormatString = "{RunDateTime:D}"
        txtDATE_Production.OutputFormat = "D"
        txtDATE_Value.OutputFormat = "D"
        rptInfoPageFooterDate.FormatString = "{RunDateTime:D}"
      Else
        rptInfoPageHeaderDate.FormatString = "{RunDateTime:d}"
        txtDATE_Production.OutputFormat = "d"
        txtDATE_Value.OutputFormat = "d"
        rptInfoPageFooterDate.FormatString = "{RunDateTime:d}"
      End If
      Me.PageSettings.DefaultPaperSize = True
      Me.PageSettings.DefaultPaperSource = True

      Me.PageSettings.Margins.Bottom = 1
      Me.PageSettings.Margins.Left = 1
      Me.PageSettings.Margins.Right = 0.75
      Me.PageSettings.Margins.Top = 1
      Me.PageSettings.Orientation = DataDynamics.ActiveReports.Document.PageOrientation.Portrait


      ' When no report name has been given, the header falls back to the default LRS text.
      If vb_Utils.EmptyString(sReportName) Then
        Me.lblrptHeader.Text = LRS(40145)
      Else
        Me.lblrptHeader.Text = sReportName
      End If

      ' Only the NO page counter is shown, and it is moved to a left position of 4.
      rptInfoPageCounterGB.Visible = False
      rptInfoPageCounterNO.Visible = True
      rptInfoPageCounterNO.Left = 4


      ' No language support;
      lblDate_Production.Text = LRS(40027)
      lblClient.Text = LRS(40030) 'Kunde
      lblI_Account.Text = LRS(40020) ' I-Konto

      lblPayor.Text = LRS(60067) & ":" ' Oppdragsgiver
      lblE_Account.Text = LRS(40013) ' Konto no
      lblREF_Bank2.Text = LRS(40011)
      lblREF_Bank1.Text = LRS(40012)
      lblDATE_Value.Text = LRS(40003) ' Forfallsdato
      lblVoucherNo.Text = LRS(40068) 'Bilagsnr
      ' A configured voucher caption replaces the default text set on the line above.
      If vb_Utils.EmptyString(sBBRET_VoucherNoLabel) = False Then
        lblVoucherNo.Text = sBBRET_VoucherNoLabel
      End If
      lblHowMatched.Text = LRS(40074) ' Fant
      lblConcerns.Text = LRS(40010) ' Avsender ref
      lblTotalPayment.Text = LRS(60089) ' Total
      lblMatchedAmount.Text = LRS(60088) ' Avstemt beløp
      lblUnmatchedAmount.Text = LRS(40029) ' Ubehandlet beløp

      lblBatchfooterAmount.Text = LRS(40104)
      lblBatchfooterNoofPayments.Text = LRS(40105)
      lblTotalAmount.Text = LRS(40104)
      lblTotalNoOfPayments.Text = LRS(40106)

      'new appearance for this special - because printing is dynamic
      If sSpecial = "EVDAREL" Then
        lblExtraD.Text = "Kildekode"
        lblExtra1.Text = "Innbet.kode"
        lblMyField.Text = "Rolle"
      Else
        lblExtraD.Visible = False
        txtExtraD.Visible = False
        lblExtra1.Visible = False
        txtExtra1.Visible = False
        lblMyField.Visible = False
        txtMyField.Visible = False
      End If

      ' variables
      sOldI_Account = ""
      ' This default text stays in the client name box until the first non-empty I_Account
      ' triggers a lookup in FetchData.
      sClientInfo = LRS(40107)

      ' The flags were set by the break level above; hiding happens once here and applies to every
      ' row.
      If bShowBatchfooterTotals = False Then
        grBatchFooter.Visible = False
      End If
      If bShowDATE_Production = False Then
        txtDATE_Production.Visible = False
      End If

      If bShowClientName = False Then
        txtClientName.Visible = False
      End If
      If bShowI_Account = False Then
        txtI_Account.Visible = False
      End If
      ' Initalize totals;

      txtMatchedAmount.Value = 0
      txtUnmatchedAmount.Value = 0
      txtMatchedBatchAmount.Value = 0
      txtMatchedBatchCount.Value = 0
      txtMatchedTotalAmount.Value = 0
      txtMatchedTotalCount.Value = 0

    Catch
    End Try
  End Sub

  ''' <summary>
  ''' Runs for each payment header. When the city is empty, Adr3 is moved to (0, 0.45) and shown in
  ''' place of the zip and city boxes; otherwise Adr3 is hidden. Adr3 is moved only in the
  ''' empty-city branch, so it keeps that position for the payments that follow.
  ''' </summary>
  Private Sub grPaymentHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles grPaymentHeader.Format
    Dim pi As System.Drawing.PointF
    Try

      If vb_Utils.EmptyString(txtE_City.Text) Then
        pi.X = 0
        pi.Y = 0.45
        ' 23.05.2021 - Changed to txtE_Adr3
        txtE_Adr3.Location = pi
        txtE_Adr3.Visible = True
        txtE_Zip.Visible = False
        txtE_City.Visible = False
      Else
        txtE_Adr3.Visible = False
        txtE_Zip.Visible = True
        txtE_City.Visible = True
      End If

    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' ActiveReports calls this once per row. In in-memory mode it continues the nested walk to
  ''' return the next invoice of the next payment that qualifies. The tail after the If runs in both
  ''' modes: it builds BreakField, the client name, the dates and the match texts from the current
  ''' Fields.
  ''' </summary>
  Private Sub rp_1001_Matched_KID_FetchData(ByVal sender As Object, ByVal eArgs As FetchEventArgs) Handles MyBase.FetchData
    Dim bContinue As Boolean
    Dim sNewDate As String
    Dim iCounter As Integer
    Dim sReceiverInfo As String

    ' Static locals keep their values between calls on this instance, which is how each call
    ' resumes where the last one stopped. The counters are 1-based positions passed to Item.
    Static iBabelFilesCounter As Long
    Static iLastBabelFilesCounter As Long
    Static iBatchesCounter As Long
    Static iPaymentsCounter As Long
    Static iInvoicesCounter As Long
    Static iLocalCounter As Long
    Static sOldClientname As String
    Static sOldREF_Own As String


    Try

      If bReportFromDatabase = False Then
        If bFirstTime Then
          bFirstTime = False
          ' All positions start at 1. The "xxxx" and "x" values differ from any real name or
          ' reference, so the first row always counts as new.
          iBabelFilesCounter = 1
          iBatchesCounter = 1
          iPaymentsCounter = 1
          bFirstVoucherFreetext = True
          iInvoicesCounter = 1
          iLocalCounter = 0
          sOldClientname = "xxxx"
          sOldREF_Own = "x"
        End If

        ' Only counts calls; nothing in this method branches on it.
        iLocalCounter = iLocalCounter + 1

        ' Loop through all BabelFiles
        Do While iBabelFilesCounter <= oBabelFiles.Count

          ' A file is loaded on first use, and again whenever iBabelFilesCounter has moved past
          ' the file loaded last. In that case the batch, payment and invoice positions restart at
          ' 1.
          If oBabelFile Is Nothing Then
            oBabelFile = oBabelFiles.Item(iBabelFilesCounter)
            iLastBabelFilesCounter = iBabelFilesCounter
          Else
            If iLastBabelFilesCounter <> iBabelFilesCounter Then
              iBatchesCounter = 1
              iPaymentsCounter = 1
              bFirstVoucherFreetext = True
              iInvoicesCounter = 1
              sOldClientname = "xxxx"
              sOldREF_Own = "x"
              iCounter = 1
              oBabelFile = oBabelFiles.Item(iBabelFilesCounter)
              iLastBabelFilesCounter = iBabelFilesCounter
            End If
          End If

          Do While iBatchesCounter <= oBabelFile.Batches.Count
            oBatch = oBabelFile.Batches.Item(iBatchesCounter)
            Do While iPaymentsCounter <= oBatch.Payments.Count
              oPayment = oBatch.Payments.Item(iPaymentsCounter)
              ' Only OCR and Autogiro pay codes are tested; any other payment goes straight to the
              ' counter advance at the bottom of the payment loop.
              If IsOCR(oPayment.PayCode) Or IsAutogiro(oPayment.PayCode) Then
                bContinue = False
                iCounter = 2
                ' WELRARIO_EQ needs a full match (MATCH_Matched above 2); every other special
                ' accepts partial or full (above 1). For example, MATCH_Matched = 2 passes
                ' normally but is skipped under WELRARIO_EQ. This block is entered only for OCR or
                ' Autogiro codes, so the inner IsOCR/IsAutogiro tests set bContinue to False
                ' whenever IncludeOCR is False.
                If sSpecial = "WELRARIO_EQ" Then
                  ' 1 = No Match, 2 = partial, 3 = Full
                  If oPayment.MATCH_Matched > 2 Then
                    ' Full match
                    If bIncludeOCR = True Then
                      bContinue = True
                    Else
                      If IsOCR(oPayment.PayCode) Then
                        bContinue = False
                      Else
                        If IsAutogiro(oPayment.PayCode) Then
                          bContinue = False
                        Else
                          bContinue = True
                        End If
                      End If
                    End If
                  Else
                    bContinue = False
                  End If
                Else
                  ' 1 = No Match, 2 = partial/Full
                  If oPayment.MATCH_Matched > 1 Then
                    ' partial or full match
                    If bIncludeOCR = True Then
                      bContinue = True
                    Else
                      If IsOCR(oPayment.PayCode) Then
                        bContinue = False
                      Else
                        If IsAutogiro(oPayment.PayCode) Then
                          bContinue = False
                        Else
                          bContinue = True
                        End If
                      End If
                    End If
                  Else
                    bContinue = False
                  End If
                End If

                ' With selected-items reporting on, a payment that passed the match test is still
                ' dropped unless its ToSpecialReport flag is set.
                If bReportOnSelectedItems = True And bContinue = True Then
                  If oPayment.ToSpecialReport = False Then
                    bContinue = False
                  End If
                End If
                If bContinue = True Then
                  ' This block only ever leaves bContinue True. The actual exclusion by client
                  ' number is the trimmed comparison further down.
                  If vb_Utils.EmptyString(sClientNumber) = False Then
                    If oPayment.VB_ClientNo = sClientNumber Then
                      bContinue = True
                    End If
                  Else
                    bContinue = True
                  End If
                End If
                If bContinue = True Then
                  ' Special, we use this report for marking a client as arrears
                  ' this is only valid for OCR-payments Final
                  ' No difference if the client also is matched by other
                  ' methods, such as manually etc
                  If sReportNumber = "508" Then ' Arrears
                    ' For report 508, a payment is kept only if at least one of its invoices is
                    ' matched on GL, matched and final; otherwise it is dropped.
                    bContinue = False
                    For Each oInvoice In oPayment.Invoices
                      If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnGL Then
                        If oInvoice.MATCH_Matched Then
                          If oInvoice.MATCH_Final Then
                            bContinue = True
                          End If
                        End If
                      End If
                    Next oInvoice
                  End If
                End If
                iCounter = 3

                ' The payment's client number is trimmed before the comparison, and Text
                ' comparison makes it ignore case; an empty ClientNumber disables this filter.
                If Not vb_Utils.EmptyString(sClientNumber) Then
                  If oPayment.VB_ClientNo.Trim <> sClientNumber Then
                    bContinue = False
                  End If
                End If
                If bContinue = True Then
                  ' Takes the invoice at iInvoicesCounter and moves the counter one past it, so
                  ' each call returns one invoice. For a payment with two invoices, calls return
                  ' invoice 1, then invoice 2. The third call finds none, leaves bContinue False
                  ' and moves on to the next payment. A payment with no invoices produces no rows.
                  bContinue = False
                  Do While iInvoicesCounter <= oPayment.Invoices.Count

                    bContinue = False
                    oInvoice = oPayment.Invoices.Item(iInvoicesCounter)
                    bContinue = True

                    If bContinue Then
                      iInvoicesCounter = iInvoicesCounter + 1
                      Exit Do
                    End If
                  Loop
                Else
                  bContinue = False
                End If


                If bContinue = True Then
                  ' A row has been found, so the Exit Do at each level leaves the payment, batch
                  ' and file loops with every counter kept for the next call.
                  Exit Do 'payments
                End If
              End If 'If OCR(oPayment.PayCode) Then
              ' reset some variables when moving to a new Payment

              iPaymentsCounter = iPaymentsCounter + 1
              iInvoicesCounter = 1
              bFirstVoucherFreetext = True
            Loop ' payments

            If bContinue = True Then
              Exit Do 'batches
            End If

            ' Moving to the next batch restarts the payment position; the file loop below does the
            ' same for batches.
            iBatchesCounter = iBatchesCounter + 1
            iPaymentsCounter = 1

          Loop 'Batches

          If bContinue = True Then
            Exit Do 'BabelFiles
          End If

          iBabelFilesCounter = iBabelFilesCounter + 1
          iBatchesCounter = 1

        Loop 'EOF BabelFiles

        ' Every file is used up, so the report is told there are no more rows and the rest of the
        ' method is skipped.
        If iBabelFilesCounter > oBabelFiles.Count Then
          eArgs.EOF = True
          iBabelFilesCounter = 0
          Exit Sub
        End If
        iCounter = 4
        If oBabelFile.VB_ProfileInUse Then
          ' The Grouping key is "company-file-batch-payment", for example "1-2-1-5" for company 1,
          ' file 2, batch 1, payment 5. Str puts a leading space before positive numbers, and Trim
          ' removes it. Without a profile, the company part is the literal "1".
          Me.Fields.Item("Grouping").Value = Trim(Str(oPayment.VB_Profile.Company_ID)) & "-" & Trim(Str(oBabelFile.Index)) & "-" & Trim(Str(oBatch.Index)) & "-" & Trim(Str(oPayment.Index))
          Me.Fields.Item("Company_ID").Value = oPayment.VB_Profile.Company_ID
        Else
          Me.Fields.Item("Grouping").Value = "1" & "-" & Trim(Str(oBabelFile.Index)) & "-" & Trim(Str(oBatch.Index)) & "-" & Trim(Str(oPayment.Index))
          Me.Fields.Item("Company_ID").Value = "1"
        End If

        Me.Fields.Item("Babelfile_ID").Value = oBabelFile.Index
        Me.Fields.Item("Batch_ID").Value = oBatch.Index
        Me.Fields.Item("Payment_ID").Value = oPayment.Index
        Me.Fields.Item("Invoice_ID").Value = oInvoice.Index

        ' Only the last 20 characters of the input file name are kept.
        Me.Fields.Item("Filename").Value = Right$(oBabelFile.FilenameIn, 20)
        Me.Fields.Item("Client").Value = oPayment.VB_Client
        Me.Fields.Item("DATE_Production").Value = oBabelFile.DATE_Production
        Me.Fields.Item("I_Account").Value = oPayment.I_Account

        iCounter = 43
        ' Amounts are held as hundredths and divided by 100 for display, so 12345 becomes 123.45.
        Me.Fields.Item("MON_InvoiceAmount").Value = oPayment.MON_InvoiceAmount / 100
        iCounter = 44
        Me.Fields.Item("MON_InvoiceCurrency").Value = oPayment.MON_InvoiceCurrency

        ' A transferred amount of zero is taken to mean none was given, so the invoice amount and
        ' currency are shown in its place.
        If oPayment.MON_TransferredAmount = 0 Then
          Me.Fields.Item("MON_TransferredAmount").Value = oPayment.MON_InvoiceAmount / 100
          Me.Fields.Item("MON_TransferCurrency").Value = oPayment.MON_InvoiceCurrency
        Else
          Me.Fields.Item("MON_TransferredAmount").Value = oPayment.MON_TransferredAmount / 100
          Me.Fields.Item("MON_TransferCurrency").Value = oPayment.MON_TransferCurrency
        End If

        iCounter = 5
        Me.Fields.Item("StatusCode").Value = oPayment.StatusCode
        Me.Fields.Item("StatusText").Value = oPayment.StatusText
        Me.Fields.Item("E_Name").Value = oPayment.E_Name
        Me.Fields.Item("E_Adr1").Value = oPayment.E_Adr1
        Me.Fields.Item("E_Adr2").Value = oPayment.E_Adr2
        Me.Fields.Item("E_Adr3").Value = oPayment.E_Adr3
        Me.Fields.Item("E_Zip").Value = oPayment.E_Zip
        Me.Fields.Item("E_City").Value = oPayment.E_City
        Me.Fields.Item("E_Account").Value = oPayment.E_Account
        Me.Fields.Item("E_Name").Value = oPayment.E_Name
        Me.Fields.Item("REF_Bank1").Value = oPayment.REF_Bank1
        Me.Fields.Item("Unique_ID").Value = oInvoice.Unique_Id

        Me.Fields.Item("REF_Bank1").Value = oPayment.REF_Bank1
        Me.Fields.Item("REF_Bank2").Value = oPayment.REF_Bank2
        Me.Fields.Item("REF_Own").Value = oPayment.REF_Own
        Me.Fields.Item("DATE_Value").Value = oPayment.DATE_Value
        Me.Fields.Item("DATE_Payment").Value = oPayment.DATE_Payment
        Me.Fields.Item("PayCode").Value = oPayment.PayCode
        Me.Fields.Item("PayType").Value = oPayment.PayType

        iCounter = 6
        Me.Fields.Item("BANK_SWIFTCode").Value = oPayment.BANK_SWIFTCode
        Me.Fields.Item("BANK_BranchNo").Value = oPayment.BANK_BranchNo
        Me.Fields.Item("BANK_BranchType").Value = oPayment.BANK_BranchType
        Me.Fields.Item("VoucherNo").Value = oPayment.VoucherNo
        Me.Fields.Item("PelnoVik_ID").Value = oPayment.Unique_PaymentID
        Me.Fields.Item("ExtraD").Value = oPayment.ExtraD1
        Me.Fields.Item("Extra1").Value = oInvoice.Extra1

        Me.Fields.Item("MATCH_UseOriginalAmountInMatching").Value = oPayment.MATCH_UseoriginalAmountInMatching

        Me.Fields.Item("ImportFormat").Value = oPayment.ImportFormat
        Me.Fields.Item("MyField").Value = oInvoice.MyField
        Me.Fields.Item("Unique_ID").Value = oInvoice.Unique_Id

        ' Status, invoice number, customer number and amount come from the invoice only when it is
        ' final; otherwise they are empty strings. Detail_Format relies on this when it adds up
        ' totals.
        If oInvoice.MATCH_Final Then
          Me.Fields.Item("InvoiceStatusCode").Value = oInvoice.StatusCode
          Me.Fields.Item("InvoiceNumber").Value = oInvoice.InvoiceNo
          Me.Fields.Item("CustomerNumber").Value = oInvoice.CustomerNo
          Me.Fields.Item("InvoiceAmount").Value = oInvoice.MON_InvoiceAmount / 100
        Else
          Me.Fields.Item("InvoiceStatusCode").Value = ""
          Me.Fields.Item("InvoiceNumber").Value = ""
          Me.Fields.Item("CustomerNumber").Value = ""
          Me.Fields.Item("InvoiceAmount").Value = ""
        End If
        Me.Fields.Item("Bank").Value = oBabelFile.BankByCode
        iCounter = 7
        If oInvoice.MATCH_Final Then
          ' Final invoices get the default caption, or the configured one when it is not empty;
          ' non-final invoices get empty captions.
          Me.Fields.Item("InvoiceLabel").Value = LRS(40051)
          If vb_Utils.EmptyString(sBBRET_InvoiceNoLabel) = False Then
            Me.Fields.Item("InvoiceLabel").Value = sBBRET_InvoiceNoLabel
          End If
          Me.Fields.Item("CustomerLabel").Value = LRS(40073)
          If vb_Utils.EmptyString(sBBRET_CustomerNoLabel) = False Then
            Me.Fields.Item("CustomerLabel").Value = sBBRET_CustomerNoLabel
          End If
        Else
          Me.Fields.Item("InvoiceLabel").Value = ""
          Me.Fields.Item("CustomerLabel").Value = ""
        End If
        Me.Fields.Item("Matched").Value = oInvoice.MATCH_Matched
        Me.Fields.Item("Final").Value = oInvoice.MATCH_Final
        Me.Fields.Item("MATCH_Type").Value = oInvoice.MATCH_MatchType
        Me.Fields.Item("MATCH_ID").Value = oInvoice.MATCH_ID

        Me.Fields.Item("HowMatched").Value = oPayment.MATCH_HowMatched

        ' Marks the row as valid so that ActiveReports formats it and calls again.
        eArgs.EOF = False

      End If
      iCounter = 8
      ' Runs for in-memory rows and for rows read from the database alike, working from Fields
      ' either way.
      If Not eArgs.EOF Then

        ' put into a variable that can hold data for last record
        ' performance problem with report7.NET ??? 
        ' fieldvalues seems not to hold the actual data
        ' if we put rs.Fields.Item("...").Value as is to the
        ' formatted textfield.  ???
        ' --------------------------------------------------
        Select Case iBreakLevel
          ' Level 1 joins I_Account and DATE_Payment, so a change in either one starts a new
          ' group. Level 2 gives "file-batch", for example "2-3", and level 3 adds the payment.
          ' Level 999 leaves BreakField as it already was.
          Case 0 ' No break
            Me.Fields("BreakField").Value = ""

          Case 1 ' I_Account ' BB_11
            Me.Fields("BreakField").Value = Me.Fields.Item("I_Account").Value & Me.Fields.Item("DATE_Payment").Value

          Case 2 ' BabelFile
            Me.Fields("BreakField").Value = Trim(Str(Me.Fields.Item("BabelFile_ID").Value)) & "-" & Trim(Str(Me.Fields.Item("Batch_ID").Value)) 'Added BabelFiles_ID 06.03.2009

          Case 3 ' Batch
            Me.Fields("BreakField").Value = Trim(Str(Me.Fields.Item("BabelFile_ID").Value)) & "-" & Trim(Str(Me.Fields.Item("Batch_ID").Value)) & "-" & Trim(Str(Me.Fields.Item("Payment_ID").Value))

          Case 4 ' Payment
            Me.Fields("BreakField").Value = Me.Fields.Item("I_Account").Value

          Case 5 ' Client
            Me.Fields("BreakField").Value = Me.Fields.Item("Client").Value

          Case 999
          Case Else 'no breaks
            Me.Fields("BreakField").Value = ""
        End Select '  sortplacement
        iCounter = 9

        ' The IDs are copied out of Fields, so they hold this row's values while the row is
        ' formatted.
        iCompany_ID = Me.Fields.Item("Company_ID").Value
        iBabelfile_ID = Me.Fields.Item("Babelfile_ID").Value
        iBatch_ID = Me.Fields.Item("Batch_ID").Value
        iPayment_ID = Me.Fields.Item("Payment_ID").Value
        iInvoice_ID = Me.Fields.Item("Invoice_ID").Value
        ' Database rows may carry DBNull for I_Account; it becomes an empty string, which skips
        ' the client lookup below.
        If IsDBNull(Me.Fields.Item("I_Account").Value) = False Then
          sI_Account = Me.Fields.Item("I_Account").Value
        Else
          sI_Account = ""
        End If
        ' 15.04.2013
        ' Changed from <> to OldClientname - to find new clients
        ' Must have tested earlier, but I think data now is sorted by I_Account, and then I_Account is not identical to old_I_Account
        If (sI_Account <> sOldI_Account) And Not vb_Utils.EmptyString(sI_Account) Then

          ' find the new Client
          ' 23.05.2018 Changed Then Left(Me.Fields.Item("I_Account").Value, 4) to sI_Account to avoid adding 0 for Nets
          ' 26.03.2019 - New with parameter "SearchAllClients" to include deceased clients
          sClientInfo = bb_utils.FindClientName(sI_Account, False)
          ' The account is remembered, so runs of rows with the same account reuse the name
          ' already found; rows with an empty account keep the previous client's name.
          sOldI_Account = sI_Account
        End If
        ' The client name box gets either the new lookup result or the name kept from earlier
        ' rows.
        txtClientName.Value = sClientInfo

        If Me.Fields.Item("Paytype").Value = "I" Then
          'International payments
          grPaymentInternationalHeader.Visible = True
        Else
          ' The international payment header is shown only when PayType is "I".
          grPaymentInternationalHeader.Visible = False
        End If

        ' Possibly insert group functions here
        sNewDate = Me.Fields.Item("DATE_Production").Value
        ' DATE_Production must be an eight-character yyyyMMdd string: characters 1 to 4 give the
        ' year, 5 and 6 the month, and the last two the day. Any other form makes CInt or
        ' DateSerial throw, and the catch then ends the rest of this row's formatting.
        txtDATE_Production.Value = DateSerial(CInt(Left$(sNewDate, 4)), CInt(Mid$(sNewDate, 5, 2)), CInt(Right$(sNewDate, 2)))

        iCounter = 10

        ' Extrat added 30.09.2009
        sNewDate = Me.Fields.Item("DATE_Value").Value
        ' DATE_Value is converted with the same yyyyMMdd slicing as DATE_Production.
        txtDATE_Value.Value = DateSerial(CInt(Left$(sNewDate, 4)), CInt(Mid$(sNewDate, 5, 2)), CInt(Right$(sNewDate, 2)))



        ' Pay code "602" shows a fixed name instead of the payer's name.
        If Me.Fields.Item("Paycode").Value = "602" Then
          txtE_Name.Value = "GIROMAIL"
        Else
          txtE_Name.Value = Me.Fields.Item("E_Name").Value
        End If

        ' 04.03.2014
        If sSpecial = "QUANERIA" Then
          ' Add KID/OSL to all
          ' -------------------
          If IsOCR(Me.Fields.Item("Paycode").Value) Then
            ' The KID or OSL prefix is written into the field itself, so it shows in the bound
            ' PelnoVik_ID box.
            Me.Fields("PelnoVik_ID").Value = "KID" & Me.Fields("PelnoVik_ID").Value
          Else
            ' Every pay code that is not OCR gets the other prefix instead; either prefix is added
            ' once to the value just fetched.
            Me.Fields("PelnoVik_ID").Value = "OSL" & Me.Fields("PelnoVik_ID").Value
          End If
        End If

        iCounter = 11

        ' The match type decides what goes in the invoice and customer boxes. The placeholder
        ' captions "BB_InvoiceLabel" and "BB_CustomerLabel" are resolved here to the default or
        ' configured text; any other stored caption is used as it is.
        If Me.Fields.Item("MATCH_Type").Value = 0 Then
          '0 - matched on invoiceno and CustomerNo
          If Me.Fields.Item("InvoiceLabel").Value = "BB_InvoiceLabel" Then
            txtInvoice.Value = LRS(40051) & " " & Me.Fields.Item("InvoiceNumber").Value
            If vb_Utils.EmptyString(sBBRET_InvoiceNoLabel) = False Then
              txtInvoice.Value = sBBRET_InvoiceNoLabel & " " & Me.Fields.Item("InvoiceNumber").Value
            End If
          Else
            txtInvoice.Value = Me.Fields.Item("InvoiceLabel").Value & " " & Me.Fields.Item("InvoiceNumber").Value
          End If
          ' EVDAREL shows the bare customer number, and GARTEVO replaces both lines with its own
          ' fixed prefixes.
          If sSpecial = "EVDAREL" Then
            txtCustomer.Value = Me.Fields.Item("CustomerNumber").Value
          ElseIf sSpecial = "GARTEVO" Then
            txtInvoice.Value = "KID/Krav: " & Me.Fields.Item("Match_ID").Value
            txtCustomer.Value = "Fødselsnr.: " & Me.Fields.Item("CustomerNumber").Value
          Else
            If Me.Fields.Item("CustomerLabel").Value = "BB_CustomerLabel" Then
              txtCustomer.Value = LRS(40073) & " " & Me.Fields.Item("CustomerNumber").Value
              If vb_Utils.EmptyString(sBBRET_CustomerNoLabel) = False Then
                txtCustomer.Value = sBBRET_CustomerNoLabel & " " & Me.Fields.Item("CustomerNumber").Value
              End If
            Else
              txtCustomer.Value = Me.Fields.Item("CustomerLabel").Value & " " & Me.Fields.Item("CustomerNumber").Value
            End If
          End If
        ElseIf Me.Fields.Item("MATCH_Type").Value = 1 Then
          '1 - matched on customerno
          txtInvoice.Value = ""
          ' Type 1 has no invoice text; the customer caption is resolved the same way as for type
          ' 0.
          If Me.Fields.Item("CustomerLabel").Value = "BB_CustomerLabel" Then
            txtCustomer.Value = LRS(40073) & " " & Me.Fields.Item("CustomerNumber").Value
            If vb_Utils.EmptyString(sBBRET_CustomerNoLabel) = False Then
              txtCustomer.Value = sBBRET_CustomerNoLabel & " " & Me.Fields.Item("CustomerNumber").Value
            End If
          Else
            txtCustomer.Value = Me.Fields.Item("CustomerLabel").Value & " " & Me.Fields.Item("CustomerNumber").Value
          End If
        ElseIf Me.Fields.Item("MATCH_Type").Value = 2 Then
          '2 - unique suppliers number
          If Me.Fields.Item("InvoiceLabel").Value = "BB_GLLabel" Then
            ' Type 2 uses Match_ID, with the account caption when the placeholder "BB_GLLabel" is
            ' stored and a different LRS caption otherwise.
            txtInvoice.Value = LRS(40013) & " " & Me.Fields.Item("Match_ID").Value
          Else
            txtInvoice.Value = LRS(40077) & " " & Me.Fields.Item("Match_ID").Value
          End If
          txtCustomer.Text = ""
        ElseIf Me.Fields.Item("MATCH_Type").Value = 3 Then
          '3 - matched on customer and invoice
          If Me.txtInvoice.Text <> "" Then
            ' Type 3 tests the text left in txtInvoice before this branch, which may have come
            ' from the previous row. It writes an invoice caption only when that text is not
            ' empty.
            txtInvoice.Value = LRS(40051) & " " & Me.Fields.Item("InvoiceNumber").Value
          Else
            txtInvoice.Value = ""
          End If
          txtCustomer.Value = LRS(40078) & " " & Me.Fields.Item("CustomerNumber").Value
        Else
          ' Any other match type clears both boxes.
          txtInvoice.Value = ""
          txtCustomer.Value = ""
        End If

        iCounter = 12

        ' Final is compared with the string "True", which is how a Boolean True converts to text.
        If Me.Fields.Item("Final").Value = "True" Then
          txtInvoiceCurrency.Value = Me.Fields.Item("MON_InvoiceCurrency").Value
        Else
          txtInvoiceCurrency.Value = ""
        End If
        ' The label for original-amount matching is hidden on every row.
        lblOriginalAMountUsed.Visible = False


        If sSpecial = "EVDAREL" Then
          ' EVDAREL always shows Match_ID as the invoice text, and Detail_Format then puts a
          ' running number in front of it.
          txtInvoice.Value = Me.Fields.Item("Match_ID").Value
        End If

        'Added 10.10.2017 - Mottaker (Oppdragsgiver)
        sReceiverInfo = ""
        ' Freetexts are gathered only for payments with fewer than three invoices. Each text is
        ' followed by CRLF. oInvoice is reused as the loop variable here, after the invoice's
        ' values have already been copied into Fields.
        If oPayment.Invoices.Count < 3 Then
          For Each oInvoice In oPayment.Invoices
            If oInvoice.Freetexts.Count > 0 Then
              For Each oFreeText In oInvoice.Freetexts
                sReceiverInfo = sReceiverInfo & oFreeText.Text
                sReceiverInfo = sReceiverInfo & vbCrLf
              Next oFreeText
            End If
          Next oInvoice
        End If

        iCounter = 13
        If vb_Utils.EmptyString(sReceiverInfo) = False Then
          txtFreetext.Visible = True
          ' Removes the trailing CRLF, two characters, so "abc" followed by CRLF becomes "abc".
          If Len(sReceiverInfo) > 1 Then
            iCounter = 14
            sReceiverInfo = Left$(sReceiverInfo, Len(sReceiverInfo) - 2)
            Me.Fields.Item("PaymentConcerns").Value = sReceiverInfo
          End If
          iCounter = 15
          ' bValid is updated only on this path; payments without freetext leave it unchanged.
          If Me.Fields.Item("Matched").Value = True Then
            bValid = True
          Else
            bValid = False
          End If
          ' Sat etter 2008-2958 - 20.04.2010
          ' ------------------------------------------------
          iCounter = 16

        Else
          ' With no freetext, the field is cleared and both the caption and the text box are
          ' hidden.
          Me.Fields.Item("PaymentConcerns").Value = Nothing
          lblConcerns.Visible = False
          txtFreetext.Visible = False
        End If '  If vb_Utils.EmptyString(sReceiverInfo) = False Then
        ' --------------------
        iCounter = 17
        ' Colours are reset to black on every row, so no colour carries over from the row before.
        txtInvoice.ForeColor = System.Drawing.Color.Black
        txtCustomer.ForeColor = System.Drawing.Color.Black
        txtUniqueID.ForeColor = System.Drawing.Color.Black


        iCounter = 18
        txtInvoiceCurrency.ForeColor = System.Drawing.Color.Black
        txtInvoiceAmount.ForeColor = System.Drawing.Color.Black
        lblExtra1.ForeColor = System.Drawing.Color.Black
        iCounter = 19
        txtExtra1.ForeColor = System.Drawing.Color.Black
        lblMyField.ForeColor = System.Drawing.Color.Black
        txtMyField.ForeColor = System.Drawing.Color.Black
        iCounter = 20


      End If ' Not EOF

    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Runs for each detail row after FetchData has filled it. It numbers EVDAREL rows, shows the
  ''' KID, and adds the invoice amount to the running totals that the payment footer shows.
  ''' </summary>
  Private Sub Detail_Format(ByVal sender As Object, ByVal e As EventArgs) Handles Detail.Format
    Dim oActiveReport_sub As New rp_Sub_Freetext
    Dim oActiveReport_subDB As New DataDynamics.ActiveReports.DataSources.OleDBDataSource

    Dim sREF_BANK1 As String
    Dim sREF_BANK2 As String
    Dim pi As System.Drawing.PointF
    Dim sTmp As String = String.Empty
    Dim iCounter As Integer

    Try

      iCounter = 1

      If sSpecial = "EVDAREL" Then
        ' For example, the third formatted row shows "3 Saksnr: " followed by the Match_ID that
        ' FetchData placed in txtInvoice.
        nInvoiceCounter = nInvoiceCounter + 1
        txtInvoice.Value = Microsoft.VisualBasic.Compatibility.VB6.Format(nInvoiceCounter, "###") & " Saksnr: " & (txtInvoice.Value)
      End If

      iCounter = 2

      ' An empty Unique_ID hides the KID box. Otherwise the box gets a "KID: " prefix, and the
      ' customer box is narrowed to 1.75 to make room.
      If vb_Utils.EmptyString(txtUniqueID.Value) Then
        txtUniqueID.Visible = False
      Else
        txtUniqueID.Value = "KID: " & txtUniqueID.Value
        txtCustomer.Width = 1.75
        txtUniqueID.Visible = True
        If vb_Utils.EmptyString(txtInvoice.Value) = False Then
          pi.X = 0 ' x 4,2 cm  Mottakerkontonr
          pi.Y = 0.24 ' 2,3 cm  1. linje
        Else
          pi.X = 0 ' x 4,2 cm  Mottakerkontonr
          pi.Y = 0 ' 2,3 cm  1. linje
        End If
      End If

      sREF_BANK1 = LRS(40114)

      sREF_BANK2 = String.Empty


      iCounter = 3
      ' A matched and final invoice adds its amount to the matched total and to the payment total.
      ' A final but unmatched invoice adds to the unmatched total and to the payment total. A
      ' non-final invoice, whose amount is an empty string, adds nothing.
      If Me.Fields.Item("Matched").Value = True And Me.Fields.Item("Final").Value = True Then
        txtMatchedAmount.Value = txtMatchedAmount.Value + txtInvoiceAmount.Value
        txtUnmatchedAmount.Value = txtUnmatchedAmount.Value + 0
        txtTotalPayment.Value = txtTotalPayment.Value + txtInvoiceAmount.Value
      Else
        If Me.Fields.Item("Final").Value = True Then
          txtMatchedAmount.Value = txtMatchedAmount.Value + 0
          txtUnmatchedAmount.Value = txtUnmatchedAmount.Value + txtInvoiceAmount.Value
          txtTotalPayment.Value = txtTotalPayment.Value + txtInvoiceAmount.Value
        End If
      End If
      iCounter = 4

      iCounter = 7

    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Runs for each freetext group header. From the current payment's invoices flagged
  ''' MATCH_Original, it collects the freetexts with qualifier 1, one per line. It then prepares an
  ''' rp_Sub_Freetext subreport carrying that text. The subreport's data source is a Company query
  ''' that uses this report's connection string.
  ''' </summary>
  Private Sub grFreetextHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles grFreetextHeader.Format
    Dim oActiveReport_sub As New rp_Sub_Freetext
    Dim oActiveReport_subDB As New DataDynamics.ActiveReports.DataSources.OleDBDataSource

    Dim oActiveReport_sub_BY As New rp_Sub_Freetext
    Dim oActiveReport_subDB_BY As New DataDynamics.ActiveReports.DataSources.OleDBDataSource

    Dim oActiveReport_sub_PBS As New rp_Sub_Freetext

    Dim iNoOfFreetexts As Long
    Dim sREF_BANK1 As String
    Dim sREF_BANK2 As String
    Dim sTmp As String = String.Empty

    ' The main caption is hidden, because the subreport carries its own caption on the first
    ' group.
    Me.lblConcerns.Visible = False
    sTmp = ""
    'LOOP THROUGH EACH INVOICE, AND COLLECT FREETEXTS
    For Each oFreetextInvoice As valdeNia.Invoice In oPayment.Invoices
      '"Two freetexts in each row"
      '07.04.06 - Added oInvoice.MATCH_Original below
      If oFreetextInvoice.Freetexts.Count > 0 And oFreetextInvoice.MATCH_Original Then
        ' 04.05.2010 - REMOVED qualilfiers
        For Each oFreeText In oFreetextInvoice.Freetexts

          If oFreeText.Qualifier = 1 Then
            ' Problem with KREDITFOR som freetext in item 1
            ' New code in FIndNewPayments - not added item 1 to text
            sTmp = sTmp & oFreeText.Text
            ' added 30.06.2009
            sTmp = sTmp & vbCrLf
            iNoOfFreetexts = iNoOfFreetexts + 1
          End If ' If oFreeText.Qualifier = 1 Then
        Next oFreeText
      End If
    Next oFreetextInvoice

    ' The text is used only when it holds more than the line break itself; the final CRLF is then
    ' cut off.
    If sTmp.Length > 1 Then
      sTmp = Left$(sTmp, Len(sTmp) - 2)

      ' The caption appears only on the first freetext group of a payment; FetchData re-arms the
      ' flag whenever it moves to a new payment.
      If bFirstVoucherFreetext Then
        oActiveReport_sub_PBS.Label = LRS(40010) 'Avsender ref
        bFirstVoucherFreetext = False
      Else
        oActiveReport_sub_PBS.Label = String.Empty
      End If

      oActiveReport_sub_PBS.Text = sTmp 'Avsender ref

      oActiveReport_sub_PBS.ReportFromDatabase = False

      ' The connection string is read from the report's DataSource cast to OleDBDataSource, so
      ' this step needs an OLE DB source to be bound.
      oActiveReport_subDB.ConnectionString = CType(Me.DataSource, OleDBDataSource).ConnectionString
      oActiveReport_subDB.SQL = "SELECT * FROM Company"
      ' 03.06.2015
      oActiveReport_sub_PBS.DataSource = oActiveReport_subDB

    Else

    End If '  If sTmp.Length > 1 Then
  End Sub

  ''' <summary>
  ''' Runs after each payment footer prints, so the next payment's sums start at zero. The payment
  ''' total is zeroed only in in-memory mode.
  ''' </summary>
  Private Sub grPaymentFooter_AfterPrint(ByVal sender As Object, ByVal e As EventArgs) Handles grPaymentFooter.AfterPrint
    ' Reset accumulated amount after each set 
    ' Only print this once;
    txtMatchedAmount.Value = 0
    txtUnmatchedAmount.Value = 0
    If Not bReportFromDatabase Then
      txtTotalPayment.Value = 0
    End If
  End Sub
  Private Sub grPaymentFooter_BeforePrint(ByVal sender As Object, ByVal e As EventArgs) Handles grPaymentFooter.BeforePrint
    ' Cant have set values in this event - because values are sent to footer BEFORE new row is fetched!!!
    ' BabelFile etc is set when reading next row!
    ' ie. Payment_ID is always set to Payment_ID for new row
  End Sub

  ''' <summary>
  ''' Zeroes the batch totals after each batch footer prints.
  ''' </summary>
  Private Sub grBatchFooter_AfterPrint(ByVal sender As Object, ByVal e As EventArgs) Handles grBatchFooter.AfterPrint
    txtMatchedBatchAmount.Value = 0
    txtMatchedBatchCount.Value = 0
  End Sub

  ''' <summary>
  ''' Sets the header text; an empty name makes ReportStart use the default LRS text.
  ''' </summary>
  Public WriteOnly Property ReportName() As String
    Set(ByVal Value As String)
      sReportName = Value
    End Set
  End Property
  ''' <summary>
  ''' Set before the run; it is compared with the special names ignoring case, and an unknown name
  ''' simply turns on none of the special branches.
  ''' </summary>
  Public WriteOnly Property Special() As String
    Set(ByVal value As String)
      sSpecial = value
    End Set
  End Property
  ''' <summary>
  ''' Read in ReportStart for column visibility and in FetchData for BreakField.
  ''' </summary>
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
  ''' Must be set before DataInitialize runs, because it decides which fields are declared.
  ''' </summary>
  Public WriteOnly Property ReportFromDatabase() As Boolean
    Set(ByVal Value As Boolean)
      bReportFromDatabase = Value
    End Set
  End Property
  ''' <summary>
  ''' Meaningful only after the run, once NoData has had the chance to fire.
  ''' </summary>
  Public ReadOnly Property EmptyReport() As Boolean
    Get
      Return bEmptyReport
    End Get
  End Property
  ''' <summary>
  ''' Must be set before an in-memory run; FetchData walks this collection from its first item.
  ''' </summary>
  Public WriteOnly Property BabelFiles() As valdeNia.BabelFiles
    Set(ByVal Value As valdeNia.BabelFiles)
      oBabelFiles = Value
    End Set
  End Property
  ''' <summary>
  ''' Compared with each payment's trimmed client number; an empty value disables client filtering.
  ''' </summary>
  Public WriteOnly Property ClientNumber() As String
    Set(ByVal Value As String)
      sClientNumber = Value
    End Set
  End Property
  ''' <summary>
  ''' When False, the match filter in FetchData drops OCR and Autogiro payments.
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
  Public WriteOnly Property PrintReport() As Boolean
    Set(ByVal Value As Boolean)
      bPrintReport = Value
    End Set
  End Property
  ''' <summary>
  ''' An empty value or "Default" keeps the document's current printer.
  ''' </summary>
  Public WriteOnly Property PrinterName() As String
    Set(ByVal Value As String)
      sPrinterName = Value
    End Set
  End Property
  ''' <summary>
  ''' Passed as the first argument to Document.Print in ReportEnd.
  ''' </summary>
  Public WriteOnly Property AskForPrinter() As Boolean
    Set(ByVal Value As Boolean)
      bAskForPrinter = Value
    End Set
  End Property

  ''' <summary>
  ''' Once rendering ends, the document is printed only when PrintReport is True. A named printer is
  ''' applied first, and the dialog choice comes from AskForPrinter.
  ''' </summary>
  Private Sub rptPrint_ReportEnd(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ReportEnd
    If bPrintReport = True Then
      If Not vb_Utils.EmptyString(sPrinterName) And sPrinterName <> "Default" Then
        Me.Document.Printer.PrinterName = sPrinterName
      End If
      Me.Document.Print(bAskForPrinter, False, False)
    End If
  End Sub
End Class
