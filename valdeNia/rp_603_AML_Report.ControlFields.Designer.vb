Partial Public Class rp_603_AML_Report
    Inherits DataDynamics.ActiveReports.ActiveReport

#Region "Private WithEvents Variables"

    Private WithEvents Detail As DataDynamics.ActiveReports.Detail
    Private WithEvents txtUniqueID As DataDynamics.ActiveReports.TextBox
    Private WithEvents SubRptFreetext As DataDynamics.ActiveReports.SubReport
    Private WithEvents txtInvoiceAmount As DataDynamics.ActiveReports.TextBox
    Private WithEvents PageHeader1 As DataDynamics.ActiveReports.PageHeader
    Private WithEvents lblrptHeader As DataDynamics.ActiveReports.Label
    Private WithEvents rptInfoPageHeaderDate As DataDynamics.ActiveReports.ReportInfo
    Private WithEvents linePageHeader As DataDynamics.ActiveReports.Line
    Private WithEvents PageFooter1 As DataDynamics.ActiveReports.PageFooter
    Private WithEvents rptInfoPageFooterDate As DataDynamics.ActiveReports.ReportInfo
    Private WithEvents rptInfoPageCounterNO As DataDynamics.ActiveReports.ReportInfo
    Private WithEvents rptInfoPageCounterGB As DataDynamics.ActiveReports.ReportInfo
    Private WithEvents grBabelFileHeader As DataDynamics.ActiveReports.GroupHeader
    Private WithEvents grBabelFileFooter As DataDynamics.ActiveReports.GroupFooter
    Private WithEvents LineBabelFileFooter2 As DataDynamics.ActiveReports.Line
    Private WithEvents LineBabelFileFooter1 As DataDynamics.ActiveReports.Line
    Private WithEvents txtTotalNoOfPayments As DataDynamics.ActiveReports.TextBox
    Private WithEvents lblTotalNoOfPayments As DataDynamics.ActiveReports.Label
    Private WithEvents txtTotalAmount As DataDynamics.ActiveReports.TextBox
    Private WithEvents lblTotalAmount As DataDynamics.ActiveReports.Label
    Private WithEvents grBatchHeader As DataDynamics.ActiveReports.GroupHeader
    Private WithEvents shapeBatchHeader As DataDynamics.ActiveReports.Shape
    Private WithEvents txtI_Account As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtDATE_Production As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtClientName As DataDynamics.ActiveReports.TextBox
    Private WithEvents lblDate_Production As DataDynamics.ActiveReports.Label
    Private WithEvents lblClient As DataDynamics.ActiveReports.Label
    Private WithEvents lblI_Account As DataDynamics.ActiveReports.Label
    Private WithEvents txtFilename As DataDynamics.ActiveReports.TextBox
    Private WithEvents grBatchFooter As DataDynamics.ActiveReports.GroupFooter
    Private WithEvents lblBatchfooterAmount As DataDynamics.ActiveReports.Label
    Private WithEvents txtBatchfooterAmount As DataDynamics.ActiveReports.TextBox
    Private WithEvents lblBatchfooterNoofPayments As DataDynamics.ActiveReports.Label
    Private WithEvents txtBatchfooterNoofPayments As DataDynamics.ActiveReports.TextBox
    Private WithEvents LineBatchFooter1 As DataDynamics.ActiveReports.Line
    Private WithEvents grPaymentReceiverHeader As DataDynamics.ActiveReports.GroupHeader
    Private WithEvents lblReceiver As DataDynamics.ActiveReports.Label
    Private WithEvents txtI_Adr1 As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtI_Name As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtI_Adr2 As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtI_Zip As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtI_City As DataDynamics.ActiveReports.TextBox
    Private WithEvents lblPayor As DataDynamics.ActiveReports.Label
    Private WithEvents txtI_Adr3 As DataDynamics.ActiveReports.TextBox
    Private WithEvents grPaymentReceiverFooter As DataDynamics.ActiveReports.GroupFooter
    Private WithEvents grPaymentHeader As DataDynamics.ActiveReports.GroupHeader
    Private WithEvents txtE_Name As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtMON_P_TransferredAmount As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtE_Adr1 As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtE_Adr2 As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtE_Adr3 As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtE_Zip As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtE_City As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtE_Account As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtREF_Bank2 As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtREF_Bank1 As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtDATE_Value As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtMON_P_TransferCurrency As DataDynamics.ActiveReports.TextBox
    Private WithEvents lblE_Account As DataDynamics.ActiveReports.Label
    Private WithEvents lblREF_Bank2 As DataDynamics.ActiveReports.Label
    Private WithEvents lblREF_Bank1 As DataDynamics.ActiveReports.Label
    Private WithEvents lblDATE_Value As DataDynamics.ActiveReports.Label
    Private WithEvents lblREF_Own As DataDynamics.ActiveReports.Label
    Private WithEvents txtREF_Own As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtPayI_Account As DataDynamics.ActiveReports.TextBox
    Private WithEvents lblPayI_Account As DataDynamics.ActiveReports.Label
    Private WithEvents txtE_CountryCode As DataDynamics.ActiveReports.TextBox
    Private WithEvents grPaymentFooter As DataDynamics.ActiveReports.GroupFooter
    Private WithEvents grPaymentInternationalHeader As DataDynamics.ActiveReports.GroupHeader
    Private WithEvents shapegrPaymentInternationalHeader As DataDynamics.ActiveReports.Shape
    Private WithEvents lblMON_OriginallyPaidAmount As DataDynamics.ActiveReports.Label
    Private WithEvents lblMON_InvoiceAmount As DataDynamics.ActiveReports.Label
    Private WithEvents lblMON_AccountAmount As DataDynamics.ActiveReports.Label

#End Region

End Class
