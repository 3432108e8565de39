Option Strict Off
Option Explicit On

#If LATEBOUND Then
Imports System.Runtime.InteropServices.Marshal
#Else
Imports VB = Microsoft.VisualBasic
#End If


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class rp_003_PaymentInvoice
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>
    ''' Every section and control is declared WithEvents so that methods in this class can handle
    ''' its events with a Handles clause. A Handles clause naming a field without WithEvents will
    ''' not compile. Friend access lets other code in the same assembly reach these fields directly,
    ''' so renaming one can break callers outside this file.
    ''' </summary>
    Friend WithEvents Detail As DataDynamics.ActiveReports.Detail
    ''' <summary>
    ''' A PageHeader section prints at the top of every page, whatever group breaks fall on that
    ''' page.
    ''' </summary>
    Friend WithEvents PageHeader1 As DataDynamics.ActiveReports.PageHeader
    Friend WithEvents lblrptHeader As DataDynamics.ActiveReports.Label
    ''' <summary>
    ''' A ReportInfo control fills in its own text when the report renders, from its FormatString,
    ''' which can name the current date, the page number or the page count, so no code has to assign
    ''' its value.
    ''' </summary>
    Friend WithEvents rptInfoPageHeaderDate As DataDynamics.ActiveReports.ReportInfo
    Friend WithEvents linePageHeader As DataDynamics.ActiveReports.Line
    ''' <summary>
    ''' A PageFooter section prints at the bottom of every page, after any group footers that close
    ''' on that page.
    ''' </summary>
    Friend WithEvents PageFooter1 As DataDynamics.ActiveReports.PageFooter
    Friend WithEvents rptInfoPageFooterDate As DataDynamics.ActiveReports.ReportInfo
    ''' <summary>
    ''' Two page-counter ReportInfo controls are declared, and each formats from its own
    ''' FormatString, so changing one leaves the other unchanged.
    ''' </summary>
    Friend WithEvents rptInfoPageCounterNO As DataDynamics.ActiveReports.ReportInfo
    Friend WithEvents rptInfoPageCounterGB As DataDynamics.ActiveReports.ReportInfo
    ''' <summary>
    ''' In ActiveReports a GroupHeader starts a new group whenever the value in its DataField
    ''' changes from one record to the next, and its GroupFooter prints when that group ends. The
    ''' file, batch, receiver, payment, international and free-text pairs declared here nest in the
    ''' order of the report's Sections collection, not in the order of these declarations.
    ''' </summary>
    Friend WithEvents grBabelFileHeader As DataDynamics.ActiveReports.GroupHeader
    Friend WithEvents grBabelFileFooter As DataDynamics.ActiveReports.GroupFooter
    Friend WithEvents LineBabelFileFooter2 As DataDynamics.ActiveReports.Line
    Friend WithEvents LineBabelFileFooter1 As DataDynamics.ActiveReports.Line
    Friend WithEvents txtTotalNoOfPayments As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblTotalNoOfPayments As DataDynamics.ActiveReports.Label
    ''' <summary>
    ''' A TextBox can bind through its DataField to a field of the current record and apply an
    ''' OutputFormat, so amounts, dates and names are TextBoxes while their fixed captions are
    ''' Labels.
    ''' </summary>
    Friend WithEvents txtTotalAmount As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblTotalAmount As DataDynamics.ActiveReports.Label
    ''' <summary>
    ''' A Shape control only draws an outline, such as a rectangle, and carries no data.
    ''' </summary>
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
    Friend WithEvents grPaymentReceiverHeader As DataDynamics.ActiveReports.GroupHeader
    Friend WithEvents lblReceiver As DataDynamics.ActiveReports.Label
    Friend WithEvents txtI_Adr1 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtI_Name As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtI_Adr2 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtI_Zip As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtI_City As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblPayor As DataDynamics.ActiveReports.Label
    Friend WithEvents grPaymentReceiverFooter As DataDynamics.ActiveReports.GroupFooter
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
    Friend WithEvents grPaymentInternationalHeader As DataDynamics.ActiveReports.GroupHeader
    Friend WithEvents shapegrPaymentInternationalHeader As DataDynamics.ActiveReports.Shape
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
    Friend WithEvents grFreetextHeader As DataDynamics.ActiveReports.GroupHeader
    ''' <summary>
    ''' A SubReport control prints the separate report object set in its Report property inside this
    ''' section, and it runs again each time the section is formatted.
    ''' </summary>
    Friend WithEvents SubRptFreetext As DataDynamics.ActiveReports.SubReport
    Friend WithEvents txtErrorText As DataDynamics.ActiveReports.TextBox
    Friend WithEvents grFreetextFooter As DataDynamics.ActiveReports.GroupFooter
    Friend WithEvents txtUniqueID As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtInvoiceAmount As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtPayI_Account As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblPayI_Account As DataDynamics.ActiveReports.Label
    Friend WithEvents txtFilename As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtE_CountryCode As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtI_Adr3 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblBB_Id As DataDynamics.ActiveReports.Label
    Friend WithEvents txtPelnoVik_ID As DataDynamics.ActiveReports.TextBox
    ''' <summary>
    ''' grBatchHeader is declared after the other groups, but where a section prints does not depend
    ''' on the order of these declarations.
    ''' </summary>
    Friend WithEvents grBatchHeader As DataDynamics.ActiveReports.GroupHeader

    ''' <summary>
    ''' The fields from here on are plain state and not WithEvents, so no Handles clause can bind to
    ''' them. Until something assigns them, the integers are 0, the Booleans False, the Double 0.0
    ''' and the strings Nothing.
    ''' </summary>
    Private iCompany_ID As Integer
    ''' <summary>
    ''' Because Option Strict is Off, assigning a Double or a String to these Integer fields
    ''' compiles and is converted at run time. A Double of 2.5 becomes 2 and 3.5 becomes 4 under
    ''' banker's rounding, while a non-numeric string such as "x" throws an InvalidCastException.
    ''' </summary>
    Private iBabelfile_ID As Integer
    Private iBatch_ID As Integer
    Private iPayment_ID As Integer
    Private iInvoice_ID As Integer
    ''' <summary>
    ''' sOldI_Account and sI_Account are strings declared side by side. The Visual Basic = operator
    ''' treats Nothing as equal to an empty string, so comparing them before either is assigned
    ''' gives True, and Nothing = "" gives True as well.
    ''' </summary>
    Private sOldI_Account As String
    Private sI_Account As String
    ''' <summary>
    ''' Len() on an unassigned string returns 0, but calling a member such as .Length or .Trim on it
    ''' throws, so only the Visual Basic string functions tolerate the Nothing state.
    ''' </summary>
    Private sClientInfo As String
    Private sClientName As String
    ''' <summary>
    ''' This total starts at 0.0 for each new instance and holds nothing else until code adds to it.
    ''' Reusing an instance without resetting it carries the earlier sum forward.
    ''' </summary>
    Private nTotalAmount As Double
    Private sOrderBy As String
    ''' <summary>
    ''' Each show flag is a separate field with no link to any control's Visible property in these
    ''' declarations, so setting one changes nothing on the page unless code passes it to a control.
    ''' </summary>
    Private bShowBatchfooterTotals As Boolean
    Private bShowDATE_Production As Boolean
    Private bShowClientName As Boolean
    Private bShowI_Account As Boolean
    Private bShowFilename As Boolean
    ''' <summary>
    ''' These object references are Nothing until assigned, so reading a member through any of them
    ''' before then throws a NullReferenceException.
    ''' </summary>
    Private oBabelFiles As BabelFiles
    ''' <summary>
    ''' With Option Strict Off, an Object value can be assigned to any of these typed fields and is
    ''' cast at run time. A value of the wrong type fails with an InvalidCastException at the
    ''' assignment rather than at compile time.
    ''' </summary>
    Private oBabelFile As BabelFile
    Private oBatch As Batch
    Private oPayment As Payment
    Private oInvoice As Invoice
    Private oFreeText As Freetext
    ''' <summary>
    ''' Starts False like the other Boolean flags, so any logic that relies on it being True on the
    ''' first pass needs an explicit assignment before that pass.
    ''' </summary>
    Private bFirstTime As Boolean
    ''' <summary>
    ''' Concatenating an unassigned string with &amp; treats Nothing as empty. Nothing &amp; "x"
    ''' gives "x", so building text from sReportName or sSpecial before they are set does not throw.
    ''' </summary>
    Private sReportName As String
    Private sSpecial As String
    ''' <summary>
    ''' Integer is 32-bit, so with Visual Basic's default overflow checking any arithmetic result
    ''' above 2,147,483,647 throws an OverflowException instead of wrapping.
    ''' </summary>
    Private iBreakLevel As Integer
    Private bUseLongDate As Boolean
    Private sReportNumber As String
    Private bReportFromDatabase As Boolean
    Private bEmptyReport As Boolean
    Private sClientNumber As String
    Private bReportOnSelectedItems As Boolean
    Private bIncludeOCR As Boolean
    Private bSQLServer As Boolean
    ''' <summary>
    ''' bPrintReport, sPrinterName and bAskForPrinter are stored independently. sPrinterName
    ''' starting as Nothing differs from an empty name only for reference checks such as Is Nothing,
    ''' not for the = operator.
    ''' </summary>
    Private bPrintReport As Boolean
    Private sPrinterName As String
    Private bAskForPrinter As Boolean
    ''' <summary>
    ''' As a Private Integer, iEvdeMexTeller is reachable only inside rp_003_PaymentInvoice. Each
    ''' report instance holds its own value, so nothing is shared between two reports created from
    ''' this class.
    ''' </summary>
    Private iEvdeMexTeller As Integer
End Class
