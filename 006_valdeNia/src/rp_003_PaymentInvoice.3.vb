Option Strict Off
Option Explicit On
Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document
Partial Public Class rp_003_PaymentInvoice
    Inherits DataDynamics.ActiveReports.ActiveReport
    ''' <summary>
    ''' WithEvents lets a method handle a control's events through a Handles clause, so removing it
    ''' from a field breaks any Handles clause that names that field. Friend keeps the controls
    ''' reachable from anywhere in this assembly.
    ''' </summary>
    Friend WithEvents Detail As DataDynamics.ActiveReports.Detail
    Friend WithEvents PageHeader1 As DataDynamics.ActiveReports.PageHeader
    Friend WithEvents lblrptHeader As DataDynamics.ActiveReports.Label
    ''' <summary>
    ''' ReportInfo controls fill in values such as the print date or page numbers when the report is
    ''' rendered, so they take no data field.
    ''' </summary>
    Friend WithEvents rptInfoPageHeaderDate As DataDynamics.ActiveReports.ReportInfo
    Friend WithEvents linePageHeader As DataDynamics.ActiveReports.Line
    Friend WithEvents PageFooter1 As DataDynamics.ActiveReports.PageFooter
    Friend WithEvents rptInfoPageFooterDate As DataDynamics.ActiveReports.ReportInfo
    Friend WithEvents rptInfoPageCounterNO As DataDynamics.ActiveReports.ReportInfo
    Friend WithEvents rptInfoPageCounterGB As DataDynamics.ActiveReports.ReportInfo
    ''' <summary>
    ''' A GroupHeader and GroupFooter pair prints once for each run of the value the group is keyed
    ''' on. Totals placed in a footer therefore cover only that group.
    ''' </summary>
    Friend WithEvents grBabelFileHeader As DataDynamics.ActiveReports.GroupHeader
    Friend WithEvents grBabelFileFooter As DataDynamics.ActiveReports.GroupFooter
    Friend WithEvents LineBabelFileFooter2 As DataDynamics.ActiveReports.Line
    Friend WithEvents LineBabelFileFooter1 As DataDynamics.ActiveReports.Line
    ''' <summary>
    ''' The file footer's count and amount boxes show totals for the whole file, while the batch
    ''' footer's boxes show totals for one batch.
    ''' </summary>
    Friend WithEvents txtTotalNoOfPayments As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblTotalNoOfPayments As DataDynamics.ActiveReports.Label
    Friend WithEvents txtTotalAmount As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblTotalAmount As DataDynamics.ActiveReports.Label
    Friend WithEvents shapeBatchHeader As DataDynamics.ActiveReports.Shape
    Friend WithEvents txtI_Account As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtDATE_Production As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtClientName As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblDate_Production As DataDynamics.ActiveReports.Label
    Friend WithEvents lblClient As DataDynamics.ActiveReports.Label
    Friend WithEvents lblI_Account As DataDynamics.ActiveReports.Label
    Friend WithEvents grBatchFooter As DataDynamics.ActiveReports.GroupFooter
    Friend WithEvents lblBatchfooterAmount As DataDynamics.ActiveReports.Label
    Friend WithEvents txtBatchfooterAmount As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblBatchfooterNoofPayments As DataDynamics.ActiveReports.Label
    Friend WithEvents txtBatchfooterNoofPayments As DataDynamics.ActiveReports.TextBox
    Friend WithEvents LineBatchFooter1 As DataDynamics.ActiveReports.Line
    ''' <summary>
    ''' The receiver group's header shows the name, address, postcode and city under the payor
    ''' label.
    ''' </summary>
    Friend WithEvents grPaymentReceiverHeader As DataDynamics.ActiveReports.GroupHeader
    Friend WithEvents lblReceiver As DataDynamics.ActiveReports.Label
    Friend WithEvents txtI_Adr1 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtI_Name As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtI_Adr2 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtI_Zip As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtI_City As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblPayor As DataDynamics.ActiveReports.Label
    Friend WithEvents grPaymentReceiverFooter As DataDynamics.ActiveReports.GroupFooter
    ''' <summary>
    ''' The payment header holds one payment's receiver, account, bank references, value date,
    ''' voucher number and transferred amount with its currency.
    ''' </summary>
    Friend WithEvents grPaymentHeader As DataDynamics.ActiveReports.GroupHeader
    Friend WithEvents txtE_Name As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtMON_P_TransferredAmount As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtE_Adr1 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtE_Adr2 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtE_Adr3 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtE_Zip As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtE_City As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtE_Account As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtREF_Bank2 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtREF_Bank1 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtDATE_Value As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtVoucherNo As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtMON_P_TransferCurrency As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblE_Account As DataDynamics.ActiveReports.Label
    Friend WithEvents lblREF_Bank2 As DataDynamics.ActiveReports.Label
    Friend WithEvents lblREF_Bank1 As DataDynamics.ActiveReports.Label
    Friend WithEvents lblDATE_Value As DataDynamics.ActiveReports.Label
    Friend WithEvents lblVoucherNo As DataDynamics.ActiveReports.Label
    Friend WithEvents lblREF_Own As DataDynamics.ActiveReports.Label
    Friend WithEvents txtREF_Own As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblBIC As DataDynamics.ActiveReports.Label
    Friend WithEvents txtBIC As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblBANK_Branch As DataDynamics.ActiveReports.Label
    Friend WithEvents txtBANK_Branch As DataDynamics.ActiveReports.TextBox
    Friend WithEvents grPaymentFooter As DataDynamics.ActiveReports.GroupFooter
    ''' <summary>
    ''' This section holds the foreign-payment labels: exchange rate, charges abroad and at home,
    ''' and the original, invoice and account amounts.
    ''' </summary>
    Friend WithEvents grPaymentInternationalHeader As DataDynamics.ActiveReports.GroupHeader
    Friend WithEvents shapegrPaymentInternationalHeader As DataDynamics.ActiveReports.Shape
    Friend WithEvents lblMON_OriginallyPaidAmount As DataDynamics.ActiveReports.Label
    Friend WithEvents lblMON_InvoiceAmount As DataDynamics.ActiveReports.Label
    Friend WithEvents lblMON_AccountAmount As DataDynamics.ActiveReports.Label
    Friend WithEvents lblExchangeRate As DataDynamics.ActiveReports.Label
    Friend WithEvents lblChargesAbroad As DataDynamics.ActiveReports.Label
    Friend WithEvents lblChargesDomestic As DataDynamics.ActiveReports.Label
End Class
