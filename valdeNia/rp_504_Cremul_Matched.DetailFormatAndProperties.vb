' Fills in an ActiveReports report of matched and unmatched invoice amounts while it renders,
' working from either database queries or in-memory payment objects. Detail_Format runs once per
' invoice row. It adjusts the customer and KID boxes, attaches a free-text subreport and adds the
' row's amount into running text-box sums. grFreetextHeader_Format builds the payment-level
' statement and free-text subreports in the same two modes. The footer AfterPrint handlers clear
' the payment and batch sums only after their footer has printed, so each footer shows its own
' totals. The write-only properties fill the fields these handlers read, so they must be set
' before the report runs.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports DGVPrinterHelper
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class rp_504_Cremul_Matched
   Inherits DataDynamics.ActiveReports.ActiveReport
   '------------------------------------------------------------------------------------
   ' Project:       PelnoVik
   ' File:          rp_504_Cremul_Matched.Dsr
   ' Description:   Printout of Matched and Unmached.
   ' Creation Date: 22.10.03
   ' ------------------------------------------------------------------------------------
   '----- Layout Options

   'NB Don't forget when introducing new parameters for the report.
   '   1. Make the change in Visual Basic
   '   2. Also make the change in the Startup unit - frmStartUpScreen

   '------------------------------------------------------------------------------------
   Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
      Dim rptSub As rp_Sub_Freetext = New rp_Sub_Freetext()
      Dim rptSubOleDB As DataDynamics.ActiveReports.DataSources.OleDBDataSource = New DataDynamics.ActiveReports.DataSources.OleDBDataSource()

      Dim sMySQL As String
      Dim sLabelText As String
      Dim lCounter As Long
      Dim sTmp As String
      Dim pLocation As System.Drawing.PointF
      Dim sText As String = String.Empty
      Static nCustomerWidth As Single = txtCustomer.Width

      ' For EVDAREL each formatted row raises nInvoiceCounter and prefixes it; with counter 7 and
      ' invoice "123" the box reads "7 Saksnr: 123".
      If sSpecial = "EVDAREL" Then
         nInvoiceCounter = nInvoiceCounter + 1
         txtInvoice.Value = VB6.Format(nInvoiceCounter, "###") & " Saksnr: " & txtInvoice.Value
      End If

      txtCustomer.Width = nCustomerWidth
      ' An empty KID hides the box; otherwise "12345" becomes "KID: 12345" and the customer box
      ' shrinks to 1.75 so both fit.
      If EmptyString(txtUniqueID.Value) Then
         txtUniqueID.Visible = False
      Else
         ' For QUANERIA the KID is never shown, even when present.
         If sSpecial = "QUANERIA" Then
            txtUniqueID.Visible = False
         Else
            txtUniqueID.Value = "KID: " & txtUniqueID.Value
            ' The narrower width applies to this row only; each row starts from the layout width.
            txtCustomer.Width = 1.75
            txtUniqueID.Visible = True
            If Not EmptyString(txtInvoice.Value) Then
               pLocation.X = 0
               pLocation.Y = 0.24
            Else
               pLocation.X = 0
               pLocation.Y = 0
            End If
         End If
      End If


      sLabelText = LRS(40114)  'Text on invoice
      sTmp = String.Empty

      ' In database mode the subreport reads only Qualifier 4 texts for this exact company, file,
      ' batch, payment and invoice, in Freetext_ID order. Trim$ removes the leading space that Str
      ' adds to non-negative numbers: Str(15) gives " 15", which becomes "15".
      If bReportFromDatabase Then
         '- (Filenames - Batchlevel), Payment, Invoice
         rptSubOleDB.ConnectionString = (CType(Me.DataSource, DataDynamics.ActiveReports.DataSources.OleDBDataSource).ConnectionString)

         sMySQL = "SELECT XText AS [Freetext], '" & Replace(sLabelText, "'", "''") & "' AS Label FROM [Freetext] WHERE Company_ID = " & Trim$(Str(iCompany_ID))
         sMySQL = sMySQL & " AND BabelFile_ID = " & Trim$(Str(iBabelfile_ID))
         sMySQL = sMySQL & " AND Batch_ID = " & Trim$(Str(iBatch_ID))
         sMySQL = sMySQL & " AND Payment_ID = " & Trim$(Str(iPayment_ID))
         sMySQL = sMySQL & " AND Invoice_ID = " & Trim$(Str(iInvoice_ID))
         sMySQL = sMySQL & " AND Qualifier = 4 ORDER BY Freetext_ID ASC"
         rptSubOleDB.SQL = sMySQL
         rptSub.DataSource = rptSubOleDB
         Me.SubRptVoucherFreetext.Report = rptSub

         ' The Matched field decides which per-payment sum grows; for rows of 100 matched and 40
         ' unmatched, the footer shows 100 and 40 before grPaymentFooter_AfterPrint clears both.
         If Me.Fields.Item("Matched").Value = True Then
            txtMatchedAmount.Value = txtMatchedAmount.Value + txtInvoiceAmount.Value
         Else
            txtUnmatchedAmount.Value = txtUnmatchedAmount.Value + txtInvoiceAmount.Value
         End If
         ' Valid rows also feed the batch and total pairs; only the batch pair is cleared, in
         ' grBatchFooter_AfterPrint, so the total pair keeps growing across batches.
         If bValid Then
            txtMatchedBatchAmount.Value = txtMatchedBatchAmount.Value + txtInvoiceAmount.Value
            txtMatchedBatchCount.Value = txtMatchedBatchCount.Value + 1
            txtMatchedTotalAmount.Value = txtMatchedTotalAmount.Value + txtInvoiceAmount.Value
            txtMatchedTotalCount.Value = txtMatchedTotalCount.Value + 1
         End If
      Else
         'Not reading from database
         If Me.Fields.Item("Matched").Value = True And Me.Fields.Item("Final").Value = True Then
            txtMatchedAmount.Value = txtMatchedAmount.Value + txtInvoiceAmount.Value
            txtUnmatchedAmount.Value = txtUnmatchedAmount.Value + 0
            txtTotalPayment.Value = txtTotalPayment.Value + txtInvoiceAmount.Value
         ElseIf Me.Fields.Item("Final").Value = True Then
            txtMatchedAmount.Value = txtMatchedAmount.Value + 0
            txtUnmatchedAmount.Value = txtUnmatchedAmount.Value + txtInvoiceAmount.Value
            txtTotalPayment.Value = txtTotalPayment.Value + txtInvoiceAmount.Value
         End If
         If bValid Then
            txtMatchedBatchAmount.Value = txtMatchedBatchAmount.Value + txtInvoiceAmount.Value
            txtMatchedBatchCount.Value = txtMatchedBatchCount.Value + 1
            txtMatchedTotalAmount.Value = txtMatchedTotalAmount.Value + txtInvoiceAmount.Value
            txtMatchedTotalCount.Value = txtMatchedTotalCount.Value + 1
         End If

         sText = ""
         ' Texts with qualifier 3, 4 or 5 are collected only when the invoice is MATCH_Final, and
         ' each is followed by vbCrLf.
         If oInvoice.Freetexts.Count > 0 And oInvoice.MATCH_Final Then
            For Each oFreeText In oInvoice.Freetexts
               If oFreeText.Qualifier = 3 Or oFreeText.Qualifier = 4 Or oFreeText.Qualifier = 5 Then
                  sText = sText & oFreeText.Text
                  sText = sText & vbCrLf
               End If
            Next oFreeText
         End If
         ' A length over 1 means at least one text was appended; the last CRLF is cut, so
         ' "A"+CRLF+"B"+CRLF (6 chars) becomes "A"+CRLF+"B" (4 chars). A single empty text gives
         ' length 2 and still shows the subreport, with an empty body.
         If sText.Length > 1 Then
            sText = Left$(sText, Len(sText) - 2)
            rptSub.Label = LRS(40140)
            rptSub.Text = sText
            ' The subreport shows rptSub.Text rather than query rows; the Company query only binds
            ' it to the parent report's connection.
            rptSub.ReportFromDatabase = False
            rptSubOleDB.ConnectionString = (CType(Me.DataSource, DataDynamics.ActiveReports.DataSources.OleDBDataSource).ConnectionString)
            rptSubOleDB.SQL = "SELECT * FROM Company"
            rptSub.DataSource = rptSubOleDB
            Me.SubRptVoucherFreetext.Visible = True
            Me.SubRptVoucherFreetext.Report = rptSub
         Else
            Me.SubRptVoucherFreetext.Visible = False
         End If

      End If

   End Sub

   ''' <summary>
   ''' Builds the payment-level subreports. In database mode these are statement texts (qualifier 2,
   ''' non-blank, labelled with LRS(40054)) and free texts (qualifier 1, no label). In object mode
   ''' the qualifier 1 texts are gathered from the payment's invoices.
   ''' </summary>
   Private Sub grFreetextHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles grFreetextHeader.Format
      '--------------------------------------------------------------
      'All freetext on Batchlevel (or attached to Attachments)
      '--------------------------------------------------------------
      Dim rptSubFreetext As rp_Sub_Freetext = New rp_Sub_Freetext()
      Dim rptSubOleDBFreetext As DataDynamics.ActiveReports.DataSources.OleDBDataSource = New DataDynamics.ActiveReports.DataSources.OleDBDataSource()
      Dim rptSubStatementText As rp_Sub_Freetext = New rp_Sub_Freetext()
      Dim rptSubOleDBStatementText As DataDynamics.ActiveReports.DataSources.OleDBDataSource = New DataDynamics.ActiveReports.DataSources.OleDBDataSource()
      Dim rptSub As rp_Sub_Freetext = New rp_Sub_Freetext()

      Dim lCounter As Long
      Dim sMySQL As String
      Dim sText As String = String.Empty
      Dim oInv As valdeNia.Invoice

      If bReportFromDatabase Then
         '- (Filenames - Batchlevel), Payment, Invoice

         Dim sLabelText As String = LRS(40054)
         rptSubOleDBStatementText.ConnectionString = (CType(Me.DataSource, DataDynamics.ActiveReports.DataSources.OleDBDataSource).ConnectionString)

         sMySQL = "SELECT XText AS [Freetext], '" & Replace(sLabelText, "'", "''") & "' AS Label FROM [Freetext] WHERE Company_ID = " & Trim$(Str(iCompany_ID))
         sMySQL = sMySQL & " AND BabelFile_ID = " & Trim$(Str(iBabelfile_ID))
         sMySQL = sMySQL & " AND Batch_ID = " & Trim$(Str(iBatch_ID))
         sMySQL = sMySQL & " AND Payment_ID = " & Trim$(Str(iPayment_ID))
         ' The blank-text filter differs by engine: on SQL Server, Len(LTrim(XText)) is 0 for text
         ' that is all spaces, and the other branch compares Trim(XText) with ''.
         If bSQLServer Then
            sMySQL = sMySQL & " AND Qualifier = 2 AND Len(LTrim(XText)) <> 0 ORDER BY Invoice_ID ASC, Freetext_ID ASC"
         Else
            sMySQL = sMySQL & " AND Qualifier = 2 AND Trim(XText) <> '' ORDER BY Invoice_ID ASC, Freetext_ID ASC"
         End If
         rptSubOleDBStatementText.SQL = sMySQL
         rptSubStatementText.DataSource = rptSubOleDBStatementText
         Me.SubRptStatementText.Report = rptSubStatementText
         ' Clearing the local only drops this variable's reference; SubRptStatementText.Report
         ' still holds the subreport.
         rptSubStatementText = Nothing

         rptSubOleDBFreetext.ConnectionString = (CType(Me.DataSource, DataDynamics.ActiveReports.DataSources.OleDBDataSource).ConnectionString)

         sMySQL = "SELECT XText AS [Freetext], '' AS Label FROM [Freetext] WHERE Company_ID = " & Trim$(Str(iCompany_ID))
         sMySQL = sMySQL & " AND BabelFile_ID = " & Trim$(Str(iBabelfile_ID))
         sMySQL = sMySQL & " AND Batch_ID = " & Trim$(Str(iBatch_ID))
         sMySQL = sMySQL & " AND Payment_ID = " & Trim$(Str(iPayment_ID))
         sMySQL = sMySQL & " AND Payment_ID = " & Trim$(Str(iPayment_ID))
         sMySQL = sMySQL & " AND Qualifier = 1 ORDER BY Invoice_ID ASC, Freetext_ID ASC"
         rptSubOleDBFreetext.SQL = sMySQL
         rptSubFreetext.DataSource = rptSubOleDBFreetext

         ' For a payment that is not valid, the free-text subreport is drawn in grey.
         If bValid = False Then rptSubFreetext.SetColorToGrey(True)

         Me.SubRptFreetext.Report = rptSubFreetext
         rptSubFreetext = Nothing

      Else

         ' Free texts are joined in invoice order, and only from invoices marked MATCH_Original.
         Me.lblConcerns.Visible = False
         sText = ""
         For Each oInv In oPayment.Invoices
            If oInv.Freetexts.Count > 0 And oInv.MATCH_Original Then
               For Each oFreeText In oInv.Freetexts
                  If oFreeText.Qualifier = 1 Then
                     sText = sText & oFreeText.Text
                     sText = sText & vbCrLf
                     lCounter = lCounter + 1
                  End If
               Next oFreeText
            End If
         Next oInv
         If sText.Length > 1 Then
            sText = Left$(sText, Len(sText) - 2)
            ' Only the first header that has free text gets the LRS(40010) label, because the flag
            ' is then set to False and later headers get an empty label.
            If bFirstVoucherFreetext Then
               rptSub.Label = LRS(40010)
               bFirstVoucherFreetext = False
            Else
               rptSub.Label = String.Empty
            End If
            rptSub.Text = sText
            rptSub.ReportFromDatabase = False
            rptSubOleDBFreetext.ConnectionString = (CType(Me.DataSource, DataDynamics.ActiveReports.DataSources.OleDBDataSource).ConnectionString)
            rptSubOleDBFreetext.SQL = "SELECT * FROM Company"
            rptSub.DataSource = rptSubOleDBFreetext
            Me.SubRptFreetext.Visible = True
            Me.SubRptFreetext.Report = rptSub
         Else
            Me.SubRptFreetext.Visible = False
         End If

      End If
   End Sub

   Private Sub grPaymentFooter_AfterPrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles grPaymentFooter.AfterPrint
      txtMatchedAmount.Value = 0
      txtUnmatchedAmount.Value = 0
      If Not bReportFromDatabase Then
         txtTotalPayment.Value = 0
      End If
   End Sub

   Private Sub grPaymentFooter_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles grPaymentFooter.BeforePrint

   End Sub

   ''' <summary>
   ''' Clears the batch amount and count after the batch footer prints, so the next batch starts
   ''' from zero.
   ''' </summary>
   Private Sub grBatchFooter_AfterPrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles grBatchFooter.AfterPrint
      txtMatchedBatchAmount.Value = 0
      txtMatchedBatchCount.Value = 0
   End Sub
   '------- Layout Options (set from VB)----------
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
   Public WriteOnly Property ReportFromDatabase() As Boolean
      Set(ByVal Value As Boolean)
         bReportFromDatabase = Value
      End Set
   End Property
   ''' <summary>
   ''' Returns the bEmptyReport field as it stands.
   ''' </summary>
   Public ReadOnly Property EmptyReport() As Boolean
      Get
         EmptyReport = bEmptyReport
      End Get
   End Property
   ''' <summary>
   ''' Gets or sets the BabelFiles collection kept in oBabelFiles.
   ''' </summary>
   Public Property BabelFiles() As BabelFiles
      Get
         BabelFiles = oBabelFiles
      End Get
      Set(ByVal Value As BabelFiles)
         oBabelFiles = Value
      End Set
   End Property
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
   ''' When bPrintReport is set, the finished document is printed. A printer name is applied only if
   ''' it is non-empty and not the literal "Default"; otherwise the document keeps its current
   ''' printer. The first Print argument, bAskForPrinter, decides whether a print dialog is shown.
   ''' </summary>
   Private Sub rptPrint_ReportEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportEnd
      ' This shall only be activated when run from FilesetupOut
      ' As all other runs are set to Preview (in rp_000_frmReportNumber_Designer)
      ' we need to print here;

      If bPrintReport Then
         If Not EmptyString(sPrinterName) And sPrinterName <> "Default" Then
            ' Set the printername
            Me.Document.Printer.PrinterName = sPrinterName
         End If
         Me.Document.Print(bAskForPrinter, False, False)
      End If

   End Sub

End Class
