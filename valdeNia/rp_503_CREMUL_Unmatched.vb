Option Strict Off
Option Explicit On

Imports valdeNia.DataAccess
Imports valdeNia.BabelFiles
Imports vb = Microsoft.VisualBasic

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class rp_503_Cremul_Unmatched
	Inherits DataDynamics.ActiveReports.ActiveReport

	Friend WithEvents txtAmountStatement As DataDynamics.ActiveReports.TextBox
	Friend WithEvents grPaymentFooter As DataDynamics.ActiveReports.GroupFooter
	Friend WithEvents linePaymentFooter As DataDynamics.ActiveReports.Line
	''' <summary>
	''' Along with txtMatchedAmount and txtTotalPayment, this box is set to 0 in
	''' grPaymentHeader_Format, so each payment group starts its sums from zero. Its caption label
	''' gets a translated text from LRS in ReportStart.
	''' </summary>
	Friend WithEvents txtUnmatchedAmount As DataDynamics.ActiveReports.TextBox
	Friend WithEvents lblTotalPayment As DataDynamics.ActiveReports.Label
	Friend WithEvents lblMatchedAmount As DataDynamics.ActiveReports.Label
	Friend WithEvents lblUnmatchedAmount As DataDynamics.ActiveReports.Label
	Friend WithEvents txtTotalPayment As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtMatchedAmount As DataDynamics.ActiveReports.TextBox
	Friend WithEvents grPaymentInternationalHeader As DataDynamics.ActiveReports.GroupHeader
	Friend WithEvents shapegrPaymentInternationalHeader As DataDynamics.ActiveReports.Shape
	''' <summary>
	''' In ReportStart, these international-payment labels, together with lblConcerns, get their
	''' captions from LRS texts.
	''' </summary>
	Friend WithEvents lblMON_OriginallyPaidAmount As DataDynamics.ActiveReports.Label
	Friend WithEvents lblMON_InvoiceAmount As DataDynamics.ActiveReports.Label
	Friend WithEvents lblMON_AccountAmount As DataDynamics.ActiveReports.Label
	Friend WithEvents lblExchangeRate As DataDynamics.ActiveReports.Label
	Friend WithEvents lblChargesAbroad As DataDynamics.ActiveReports.Label
	Friend WithEvents lblChargesDomestic As DataDynamics.ActiveReports.Label
	Friend WithEvents txtMON_OriginallyPaidAmount As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtMON_InvoiceAmount As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtMON_AccountAmount As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtChargesAbroad As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtChargesDomestic As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtExchangeRate As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtMON_OriginallyPaidCurrency As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtMON_InvoiceCurrency As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtMON_AccountCurrency As DataDynamics.ActiveReports.TextBox
	Friend WithEvents grPaymentInternationalFooter As DataDynamics.ActiveReports.GroupFooter
	Friend WithEvents lblOriginalAMountUsed As DataDynamics.ActiveReports.Label
	Friend WithEvents grFreetextHeader As DataDynamics.ActiveReports.GroupHeader
	Friend WithEvents lblConcerns As DataDynamics.ActiveReports.Label
	Friend WithEvents grFreetextFooter As DataDynamics.ActiveReports.GroupFooter
	Friend WithEvents SubRptStatementText As DataDynamics.ActiveReports.SubReport

	''' <summary>
	''' A class-level Dim is Private and lasts as long as this report instance. A value set in one
	''' section event is still there when the next event runs. Under Option Strict Off, assignments
	''' into these fields convert implicitly. A non-numeric string put into an Integer or Double
	''' field compiles, but throws InvalidCastException at run time.
	''' </summary>
	Dim iCompany_ID As Integer
	Dim iBabelfile_ID As Integer
	Dim iBatch_ID As Integer
	Dim iPayment_ID As Integer
	Dim iInvoice_ID As Integer
	Dim sOldI_Account As String
	Dim sI_Account As String
	''' <summary>
	''' ReportStart sets this to the LRS(40107) text before any section runs.
	''' </summary>
	Dim sClientInfo As String
	Dim sClientName As String
	''' <summary>
	''' Each shown event calls this logger only inside an If bLog block.
	''' </summary>
	Dim oBabelLog As vbLog.vbLogging
	Dim bLog As Boolean
	Dim nCalculatedMacthedAmount As Double
	Dim nCalculatedUnMacthedAmount As Double
	''' <summary>
	''' This counter is reset to 0 at the start of every payment group.
	''' </summary>
	Dim nInvoiceCounter As Double
	Dim bValid As Boolean
	''' <summary>
	''' ReportStart resets this to "" and bBreak to True, so every run starts with no previous break
	''' value.
	''' </summary>
	Dim sBreakField As String
	Dim nTotalAmount As Double
	Dim bBreak As Boolean
	Dim sOrderBy As String
	''' <summary>
	''' ReportStart forces this to True, so a value set before the run is not kept. Only iBreakLevel
	''' 0 turns it off, which hides grBatchFooter.
	''' </summary>
	Dim bShowBatchfooterTotals As Boolean
	''' <summary>
	''' These three flags are chosen in ReportStart from iBreakLevel, and each False hides its text
	''' box.
	''' </summary>
	Dim bShowDATE_Production As Boolean
	Dim bShowClientName As Boolean
	Dim bShowI_Account As Boolean
	Dim oBabelFiles As BabelFiles
	Dim oBabelFile As BabelFile
	Dim oBatch As Batch
	Dim oPayment As Payment
	Dim oInvoice As Invoice
	Dim oFreeText As Freetext
	Dim bFirstTime As Boolean
	Dim bFirstVoucherFreetext As Boolean
	''' <summary>
	''' An empty name falls back to the translated title LRS(40112).
	''' </summary>
	Dim sReportName As String
	''' <summary>
	''' The file that compares this value uses Option Compare Text. A value such as "lindorff"
	''' therefore also shows the ExtraD, Extra1 and MyField columns.
	''' </summary>
	Dim sSpecial As String
	''' <summary>
	''' For example, 5 keeps date and client name but hides I_Account. An unlisted value such as 7
	''' hides client name and I_Account but keeps the batch footer.
	''' </summary>
	Dim iBreakLevel As Integer
	''' <summary>
	''' True switches the run-date stamps and both date boxes to format "D", and False switches them
	''' to "d".
	''' </summary>
	Dim bUseLongDate As Boolean
	Dim sReportNumber As String
	''' <summary>
	''' When this is False, DataInitialize registers the full field list and NoData cancels the run.
	''' When it is True, only BreakField is added, and an empty report still renders.
	''' </summary>
	Dim bReportFromDatabase As Boolean
	Dim sClientNumber As String
	Dim bReportOnSelectedItems As Boolean
	''' <summary>
	''' NoData sets this to True whether or not the run is cancelled.
	''' </summary>
	Dim bEmptyReport As Boolean
	Dim bSQLServer As Boolean
	Dim bIncludeOCR As Boolean
	Dim bPrintReport As Boolean
	Dim sPrinterName As String
	Dim bAskForPrinter As Boolean
	Dim nLogCounter As Double

	' Multispr;
	Dim sBBRET_CustomerNoLabel As String
	Dim sBBRET_InvoiceNoLabel As String
	Dim sBBRET_FilterOnLabel As String
	Dim sBBRET_FilterOffLabel As String
	Dim sBBRET_ClientNoLabel As String
	Dim sBBRET_ExchangeRateLabel As String
	Dim sBBRET_VendroNoLabel As String
	Dim sBBRET_CurrencyLabel As String
	Dim sBBRET_GeneralLedgerLabel As String
	''' <summary>
	''' RetrieveLabels fills this in ReportStart. A non-empty value replaces the LRS(40068) caption
	''' on lblVoucherNo.
	''' </summary>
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
End Class
