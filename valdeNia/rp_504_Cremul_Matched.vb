' Declares the shell of an ActiveReport-based report class. It holds the layout controls as Friend
' WithEvents fields, plus private state fields for record IDs, account and client text, running
' totals, display switches, object references and label strings. Friend access lets other code in
' the same assembly reach the controls. WithEvents lets methods attach to the controls' events
' through Handles clauses. Option Strict Off allows late binding and implicit narrowing
' conversions in this file, so assignments between these String, Integer, Double and Boolean
' fields compile without explicit casts.
Option Strict Off
Option Explicit On

Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document
Imports valdeNia.BabelFiles
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class rp_504_Cremul_Matched
    Inherits ActiveReport

#Region " Designer generated code "
    Friend WithEvents txtMON_OriginallyPaidCurrency As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtMON_InvoiceCurrency As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtMON_AccountCurrency As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtCustomer As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtInvoiceCurrency As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblOriginalAMountUsed As DataDynamics.ActiveReports.Label
    Friend WithEvents lblTotalPayment As DataDynamics.ActiveReports.Label
    Friend WithEvents lblMatchedAmount As DataDynamics.ActiveReports.Label
    Friend WithEvents lblUnmatchedAmount As DataDynamics.ActiveReports.Label
    Friend WithEvents txtTotalPayment As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtMatchedAmount As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtE_Name As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblPayor As DataDynamics.ActiveReports.Label
    Friend WithEvents lblExtra1 As DataDynamics.ActiveReports.Label
    Friend WithEvents txtExtra1 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblMyField As DataDynamics.ActiveReports.Label
    Friend WithEvents txtMyField As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtUniqueID As DataDynamics.ActiveReports.TextBox
    ''' <summary>
    ''' Each SubReport control embeds a separate report object in this layout, so the free-text
    ''' areas can render independently of the section that contains them.
    ''' </summary>
    Friend WithEvents SubRptVoucherFreetext As DataDynamics.ActiveReports.SubReport
    Friend WithEvents lblAmountStatement As DataDynamics.ActiveReports.Label
    Friend WithEvents txtAmountStatement As DataDynamics.ActiveReports.TextBox
    Friend WithEvents LineBabelFileFooter2 As DataDynamics.ActiveReports.Line
    Friend WithEvents LineBabelFileFooter1 As DataDynamics.ActiveReports.Line
    Friend WithEvents lblTotalNoOfPayments As DataDynamics.ActiveReports.Label
    Friend WithEvents lblTotalAmount As DataDynamics.ActiveReports.Label
    Friend WithEvents lblBatchfooterAmount As DataDynamics.ActiveReports.Label
    Friend WithEvents lblBatchfooterNoofPayments As DataDynamics.ActiveReports.Label
    Friend WithEvents LineBatchFooter1 As DataDynamics.ActiveReports.Line
    Friend WithEvents shapeBatchHeader As DataDynamics.ActiveReports.Shape
    Friend WithEvents SubRptStatementText As DataDynamics.ActiveReports.SubReport
    ''' <summary>
    ''' The matched batch and total text boxes each come in an amount and a count pair, matching the
    ''' batch footer and total labels declared above.
    ''' </summary>
    Friend WithEvents txtMatchedBatchAmount As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtMatchedBatchCount As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtMatchedTotalAmount As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtMatchedTotalCount As DataDynamics.ActiveReports.TextBox
    Friend WithEvents SubRptFreetext As DataDynamics.ActiveReports.SubReport
    Friend WithEvents lblConcerns As DataDynamics.ActiveReports.Label

#End Region

    ''' <summary>
    ''' Dim at class level declares Private instance fields, so this state belongs to one report
    ''' instance and is not shared between reports.
    ''' </summary>
    Dim iCompany_ID As Integer
    Dim iBabelfile_ID As Integer
    Dim iBatch_ID As Integer
    Dim iPayment_ID As Integer
    Dim iInvoice_ID As Integer
    Dim sOldI_Account As String
    Dim sI_Account As String
    Dim sClientInfo As String
    Dim sClientName As String
    ''' <summary>
    ''' nInvoiceCounter is a Double rather than an Integer. Under Option Strict Off, assigning it to
    ''' an Integer still compiles and rounds to the nearest even number, so a value of 2.5 becomes
    ''' 2.
    ''' </summary>
    Dim nInvoiceCounter As Double
    Dim nTotalAmount As Double
    Dim sOrderBy As String
    Dim bShowBatchfooterTotals As Boolean
    Dim bShowDATE_Production As Boolean
    Dim bShowClientName As Boolean
    Dim bShowI_Account As Boolean
    Dim bValid As Boolean

    ''' <summary>
    ''' These object references start as Nothing until they are assigned, so a member access on one
    ''' before assignment raises a NullReferenceException.
    ''' </summary>
    Dim oBabelFiles As BabelFiles
    Dim oBabelFile As BabelFile
    Dim oBatch As Batch
    Dim oPayment As Payment
    Dim oInvoice As Invoice
    Dim oFreeText As Freetext
    ''' <summary>
    ''' bFirstTime, like every Boolean field here, starts as False, so it reads False until code
    ''' explicitly sets it True.
    ''' </summary>
    Dim bFirstTime As Boolean

    Dim sReportName As String
    Dim sSpecial As String
    Dim iBreakLevel As Integer
    Dim bUseLongDate As Boolean
    Dim sReportNumber As String
    Dim bReportFromDatabase As Boolean
    Dim sClientNumber As String
    Dim bReportOnSelectedItems As Boolean
    Dim bEmptyReport As Boolean
    Dim bIncludeOCR As Boolean
    Dim bPrintReport As Boolean
    Dim sPrinterName As String
    Dim bAskForPrinter As Boolean

    ''' <summary>
    ''' These label strings start as Nothing. Joining an unassigned one with &amp; gives just the
    ''' other operand, with no error, so an unset label prints as nothing.
    ''' </summary>
    Dim sBBRET_CustomerNoLabel As String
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
End Class
