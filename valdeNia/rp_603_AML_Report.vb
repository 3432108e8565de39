Option Strict Off
Option Explicit On
Imports DataDynamics.ActiveReports.Document

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class rp_603_AML_Report
    Inherits DataDynamics.ActiveReports.ActiveReport

	''' <summary>
	''' Option Strict Off lets a wider value be stored in these fields without an explicit
	''' conversion. A Double assigned to one of these Integer fields is rounded to even, so 2.5
	''' becomes 2 and 3.5 becomes 4. A value beyond the Integer range throws OverflowException.
	''' Every ID here reads 0 until it is assigned.
	''' </summary>
	Dim iCompany_ID As Integer
	Dim iBabelfile_ID As Integer
	Dim iBatch_ID As Integer
	Dim iPayment_ID As Integer
	Dim iInvoice_ID As Integer
	''' <summary>
	''' Both account strings start as Nothing, not as an empty string. VB's = operator treats
	''' Nothing and "" as equal, so comparing the two reports no change. A member call such as
	''' .Length on Nothing throws NullReferenceException.
	''' </summary>
	Dim sOldI_Account As String
	Dim sI_Account As String
	Dim sClientInfo As String
	Dim sClientName As String
	''' <summary>
	''' The running total is a Double, so cent amounts are held as binary fractions. For example,
	''' 0.1 + 0.2 is not exactly 0.3, so round a sum before comparing or printing it.
	''' </summary>
	Dim nTotalAmount As Double
	Dim sOrderBy As String
	Dim bShowBatchfooterTotals As Boolean
	Dim bShowDATE_Production As Boolean
	Dim bShowClientName As Boolean
	Dim bShowI_Account As Boolean
	Dim bShowFilename As Boolean
	''' <summary>
	''' These object references start as Nothing. Reading a member through one before it is assigned
	''' throws NullReferenceException.
	''' </summary>
	Dim oBabelFiles As BabelFiles
	Dim oBabelFile As BabelFile
	Dim oBatch As Batch
	Dim oPayment As Payment
	Dim oInvoice As Invoice
    Dim oFreeText As Freetext
	''' <summary>
	''' A Boolean field starts False, so this reads True only after something assigns it.
	''' </summary>
	Dim bFirstTime As Boolean
	' Muligheter til å sette disse 3 i reportsetup
    Dim sReportName, sSpecial As String
	Dim iBreakLevel As Integer
	'13.11.2008
	Dim bUseLongDate As Boolean

	' added 20.08.2021
	' FIX: for at tilleggsinfo pr paymewnt, som kommer i freetext-group, skal komme med
	' under payment, som grPaymentHeader har nå !
	Dim iEvdeMexTeller As Integer

	' New: 13.11.2006 - For å sende eksternt nummer til bruker i reportinfofile, benyttes klientname.
	Dim sReportNumber As String
	' added 14.10.2010
	Dim bReportFromDatabase As Boolean
	''' <summary>
	''' Like every Boolean flag declared here, this starts False.
	''' </summary>
	Dim bEmptyReport As Boolean
	'29.11.2011
	Dim sClientNumber As String
    Dim bReportOnSelectedItems As Boolean
	' Added option to print OCR-data
	Dim bIncludeOCR As Boolean

	' added 18.05.2007
	' to be able to print to printerobject
	Dim bPrintReport As Boolean
	''' <summary>
	''' Starts as Nothing, so the same Nothing and "" equality under = applies here as to the
	''' account strings.
	''' </summary>
	Dim sPrinterName As String
	Dim bAskForPrinter As Boolean

End Class
