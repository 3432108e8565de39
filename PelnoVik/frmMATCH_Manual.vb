Option Strict Off
Option Explicit On
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.Threading
Imports valdeNia.BabelFiles
Imports System.IO

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmMATCH_Manual
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	'VB6 Form.LinkTopic property isn't needed in .NET
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents gridERP As System.Windows.Forms.DataGridView
	Friend WithEvents cmdDemo As System.Windows.Forms.Button
	Friend WithEvents mnuPrintUnmatched As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents txtDemoText As System.Windows.Forms.TextBox
	Friend WithEvents mnuFilterSpecial As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents PictureDemoExit As System.Windows.Forms.PictureBox
	Friend WithEvents PictureFilterOff As System.Windows.Forms.PictureBox
	Friend WithEvents PictureFilterOn As System.Windows.Forms.PictureBox
	Friend WithEvents mnuPrintSpecial As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuPrintOmitted As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents txtNote As System.Windows.Forms.RichTextBox
	Friend WithEvents mnuNote As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents lblLine1 As System.Windows.Forms.Label
	Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
	Friend WithEvents txtNotificationForPrint As System.Windows.Forms.TextBox
    Friend WithEvents mnuFilterProposed As System.Windows.Forms.ToolStripMenuItem
#End Region

	'Variables dealing with menuitems matching DB_FromGrid and DB_FromTemplate
	Private Const MenuItemFixedValue As Integer = 1
	''' <summary>
	''' Codes 1 to 5 tell these menu item kinds apart. They must stay unique, because a repeated
	''' code would make two kinds indistinguishable.
	''' </summary>
	Private Const MenuItemFromGridERP As Integer = 2
	Private Const MenuItemFromPayment As Integer = 3
	Private Const MenuItemFromSQL As Integer = 4
	Private Const MenuItemSpecialFixedValue As Integer = 5
	''' <summary>
	''' Separate DAL fields, each holding its own reference. Setting one to Nothing leaves the
	''' others as they are.
	''' </summary>
	Private oERPDal As valdeNia.DAL
    Private oERPDal1 As valdeNia.DAL
    Private oERPDal2 As valdeNia.DAL
    Private oERPDal3 As valdeNia.DAL
    Private oERPDal4 As valdeNia.DAL
    Private oERPDal5 As valdeNia.DAL
	Private oSISMODal As valdeNia.DAL
	''' <summary>
	''' Nothing until allocated, so its length cannot be read before a ReDim.
	''' </summary>
	Private aSISMOArchiveArray() As String
	Private oDAL_DoubleMatch As valdeNia.DAL
	Private bJumpToNextFromSetup As Boolean
	Private bFilterIsOn As Boolean
	Private bFilterDefaultValue As Boolean
	Private bFilterInUse As Boolean 'To indicate that the filter is selected, but only work on voucherno
	Private sNameSeekFree2 As String
	Private sNameSeekFree1 As String
	Private sNameSeekFree3 As String
	Private sNameSeekFree6 As String
	Private sNameSeekFree4 As String
	Private sNameSeekFree5 As String
	Private sNameSeekFree7 As String
	Private sNameSeekAmount As String
	Private sNameSeekAccount As String
	Private sNameSeekInvoice As String
	Private sObservationAccount As String
	Private sObservationType As String
	''' <summary>
	''' Three-dimensional and not allocated here. It stays Nothing until a ReDim, and indexing it
	''' before then raises NullReferenceException. The same holds for aVerificationArray.
	''' </summary>
	Private aQueryArray(,,) As String
	Private aVerificationArray(,,) As String
	Private bVerificationExists As Boolean
	''' <summary>
	''' Nothing until allocated. bSwapFilesExists is a separate flag and does not change when the
	''' array is allocated or emptied.
	''' </summary>
	Private aSwapFilesArray(,) As String
	Private bSwapFilesExists As Boolean
	Private aQuickPostingAccounts(,) As String
	Private aKIDDesc(,) As String
	Private bERPSQLExist As Boolean
	Private sCheckERPSQL As String
	Private sRetrieveAllFromERPSQL As String
	''' <summary>
	''' Short, so it holds at most 32767. Assigning a larger value raises OverflowException, since
	''' Visual Basic checks integer overflow by default.
	''' </summary>
	Private iERPArrayIndex As Short
	Private bJustGetOutOfHere As Boolean
	Private oArchive As vbArchive.Archive
	Private bUseArchive As Boolean
	Private bLeftArrowPressedASecondTime As Boolean
	Private bRightArrowPressedASecondTime As Boolean
	Private bNoERPConnection As Boolean
	Private Const modePAYMENT As Short = 1
	Private Const modeINVOICE As Short = 2
	''' <summary>
	''' Holds modePAYMENT or modeINVOICE. Its initial value 0 matches neither, so a comparison
	''' against either constant is False until Mode is assigned.
	''' </summary>
	Private Mode As Short
	''' <summary>
	''' Form and panel positions and sizes, all 0 until assigned. Applying them before that gives a
	''' zero size at the origin.
	''' </summary>
	Private lTop As Integer
	Private lLeft As Integer
	Private lHeight As Integer
	Private lWidth As Integer
	Private lIncoming_Top As Integer
	Private lIncoming_Left As Integer
	Private lIncoming_Height As Integer
	Private lIncoming_Width As Integer
	Private lSeek_Top As Integer
	Private lSeek_Left As Integer
	Private lSeek_Height As Integer
	Private lSeek_Width As Integer
	Private lMatched_Top As Integer
	Private lMatched_Left As Integer
	Private lMatched_Height As Integer
	Private lMatched_Width As Integer
	''' <summary>
	''' These column indexes start at 0, which is also the first valid DataGridView column. An index
	''' that was never assigned therefore addresses column 0 instead of failing.
	''' </summary>
	Private lCol_ExternalClientNo As Integer
	Private lCol_Amount As Integer
	Private lCol_CustomerNo As Integer
	Private lCol_InvoiceNo As Integer
	Private lCol_Currency As Integer
	Private lCol_DueDate As Integer
	Private lCol_MatchID As Integer
	Private lCol_aKontoID As Integer
	Private lCol_MyField As Integer
	Private lCol_MyField2 As Integer
	Private lCol_MyField3 As Integer
	Private lCol_Dim1 As Integer
	Private lCol_Dim2 As Integer
	Private lCol_Dim3 As Integer
	Private lCol_Dim4 As Integer
	Private lCol_Dim5 As Integer
	Private lCol_Dim6 As Integer
	Private lCol_Dim7 As Integer
	Private lCol_Dim8 As Integer
	Private lCol_Dim9 As Integer
	Private lCol_Dim10 As Integer
	Private lCol_VendorNo As Integer
	Private lCol_ARName As Integer
	Private lCol_DiscountAmount As Integer
	Private lCol_Restbelop As Integer
	Private lCol_Filter As Integer
	Private lCol_Color As Integer
	'aColumnsToNotEnterData
	' Dynamicly set the following variables according to the columns of gridMatched which may vary
	' Columns which the user will NOT be allowed to enter data in:
	Private lColMatchedExternalClientNo As Integer ' May differ from Client
	''' <summary>
	''' Like the column fields above, these stay 0 until assigned, and 0 is a real column index.
	''' Reading one before the layout is set silently addresses the first column.
	''' </summary>
	Private lColMatchedCustomerNo As Integer
	Private lColMatchedInvoice As Integer
	Private lColMatchedAmountDebit As Integer
	Private lColMatchedAmountCredit As Integer 'Not shown,used in code only
	Private lColMatchedCurrency As Integer
	Private lColMatchedLedgerAccount As Integer
	Private lColMatchedExchangeRate As Integer
	Private lColMatchedSupplierNo As Integer
	Private lColMatchedVoucherNo As Integer
	Private lColMatchedFreetext As Integer
	Private lColMatchedMatchID As Integer 'Not shown,used in code only
	Private lColMatchedAKontoID As Integer 'Not shown,used in code only
	Private lColMatchedMyField As Integer
	Private lColMatchedPartlyMatched As Integer
	Private lColMatchedOriginalAmount As Integer
	Private lColMatchedCurrencyAmount As Integer
	Private lColMatchedDimension1 As Integer
	Private lColMatchedCurrency2 As Integer
	Private lColMatchedDimension2 As Integer
	Private lColMatchedDimension3 As Integer
	Private lColMatchedDimension4 As Integer
	Private lColMatchedDimension5 As Integer
    Private lColMatchedDimension6 As Integer
    Private lColMatchedDimension7 As Integer
    Private lColMatchedDimension8 As Integer
    Private lColMatchedDimension9 As Integer
    Private lColMatchedDimension10 As Integer
    Private lColMatchedMyField2 As Integer
    Private lColMatchedMyField3 As Integer
    Private lColBackPaymentAccount As Integer
	Private lColMatchedSorting As Integer 'Not shown,used in code only
	Private lColMatchedDiscountAmount As Integer
	Private lColMatchedPayCode As Integer
	Private lColMatchedRole As Integer
	Private lColMatchedVerification As Integer
	Private lColMatchedARName As Integer
	Private bColMatchedExternalClientNoVisible As Boolean
	Private sValidationOfExternalClientNo As String
	Private sValidationOfCustomerNo As String
	Private sValidationOfInvoiceNo As String
	Private sValidationOfLedgerAccount As String
	Private sValidationOfSupplierNo As String
	Private sMatchedColumns As String
	''' <summary>
	''' Nothing until allocated. The count of locked columns is a separate field, so changing the
	''' array does not change that count.
	''' </summary>
	Private aColumnsToNotEnterData() As Short
	Private iNumberOfColumnsToLockForEntering As Short
	Private iFirstEditableColumn As Short
	Private iLastEditableColumn As Short
	Private oBabelFiles As valdeNia.BabelFiles
	Private oBabelFile As valdeNia.BabelFile
	Private oBatch As valdeNia.Batch
	Private oPayment As valdeNia.Payment
	Private oClient As valdeNia.Client
	Private sOldAccountNo As String
	Private sOldClientNo As String
	Private iOldDBProfileID As Short
	Private iNoOfInvoices As Integer
	Private lRealInvoiceCounter As Integer ' Which invoice is currently selected, compared to the selected payment
	Private lDisplayInvoiceCounter As Integer ' Which invoice is currently selected, compared to the selected payment
	Private sGLAccount As String
	Private lTotalNoOfPayments As Integer
	Private lNoOfMatched As Integer
	Private lAction As Short ' Which buttonclick have been made - Matched, Continue, FindInvoice etc.
	Private bLoaded As Boolean ' Used to avoid reentering the form_Activate event
	Private bSaveBabelFiles As Boolean
	Private bManMatchFromERP As Boolean
	Private bAlsoMatchOCR As Boolean
	Private sSpecial As String
	Private sFilesetup_ID As String
	Private bActivePaymentIsMatched As Boolean ' Used when reaching the last invoice
	Private bLastPaymentReachedAndMatched As Boolean
	Private lNoAmongPayments As Integer 'The No of the activepayment
	''' <summary>
	''' Separate from lTotalNoOfPayments. Assigning one leaves the other unchanged.
	''' </summary>
	Private lTotalNumberOfPayments As Integer ' TotalNo of payments in total for one client
	Private bOmitPayment As Boolean 'True if the user wants to omit the active payment
	Private bOmitPaymentsActivated As Boolean
	Private bDeductMatched As Boolean
	Private bUseOriginalAmount As Boolean 'Matching without currencyexchange
	Private bCheckIfPaymentIsOpenInERP As Boolean
	'Special - Add RTV post upon selection of Factoring somewhere
	Private sEvdarelSQLToGetRolle As String
	Private bEvdarelAddRTVPostCalledWithRightClick As Boolean
	Private bEvdarelMessageboxRoleAlreadyShown As Boolean

	' Filter
    Private sFilter As String
    Private sClientGroupFilter As String


	Private sBBRET_CustomerNoLabel As String
	Private sBBRET_InvoiceNoLabel As String
	Private sBBRET_FilterOnLabel As String
	Private sBBRET_FilterOffLabel As String
	Private sBBRET_ClientNoLabel As String
	Private sBBRET_ExchangeRateLabel As String
	Private sBBRET_VendroNoLabel As String
	Private sBBRET_CurrencyLabel As String
	Private sBBRET_GeneralLedgerLabel As String
	Private sBBRET_VoucherNoLabel As String
	Private sBBRET_NameLabel As String
	Private sBBRET_FreetextLabel As String
	Private sBBRET_CurrencyAmountLabel As String
	Private sBBRET_Currency2Label As String
	Private sBBRET_DiscountLabel As String
	Private sBBRET_BackPaymentLabel As String
	Private sBBRET_MyFieldLabel As String
	Private sBBRET_MyField2Label As String
	Private sBBRET_MyField3Label As String
	Private sBBRET_Dim1Label As String
	Private sBBRET_Dim2Label As String
	Private sBBRET_Dim3Label As String
	Private sBBRET_Dim4Label As String
	Private sBBRET_Dim5Label As String
    Private sBBRET_Dim6Label As String
    Private sBBRET_Dim7Label As String
    Private sBBRET_Dim8Label As String
    Private sBBRET_Dim9Label As String
    Private sBBRET_Dim10Label As String
	''' <summary>
	''' These widths are Short, so each is limited to 32767 and a larger value raises
	''' OverflowException.
	''' </summary>
	Private iBBRET_ClientNoWidth As Short
	Private iBBRET_CustomerNoWidth As Short
	Private iBBRET_InvoiceNoWidth As Short
	Private iBBRET_LedgerAccountWidth As Short
	Private bLedgerAccountHasFixedWidth As Boolean

    ''' <summary>
    ''' Declared without WithEvents, so no Handles clause can bind to these text boxes. Their events
    ''' reach code only through AddHandler. The same applies to txtHistoryDays.
    ''' </summary>
    Private txtInvoiceSeek As ToolStripTextBox
    Private txtHistoryDays As ToolStripTextBox

	' Validate against ERP (SQL_GL_WhereCollection)
	Private sSGValidateCurrencySQL As String

	' Sorting

	' Toolbarbuttons:
	Private Const BtnFirst As Integer = 0 'Ident for first button/menuitem
	Private Const BtnPrevious As Integer = 1 'Ident for previous button/menuitem
	Private Const BtnNext As Integer = 2 ' Ident for next button/menuitem
	Private Const BtnLast As Integer = 3 ' Ident for last button/menuitem
	Private Const BtnLastMatched As Integer = 4 'Ident for last matched 20.01.2006
	''' <summary>
	''' Values 5, 16, 18, 23 and 32 are not taken by any constant here. Each identifier must keep a
	''' unique value, since a shared number would make two actions indistinguishable.
	''' </summary>
	Private Const BtnMatch As Integer = 6 'Ident for Match button/menuitem
	Private Const BtnUndo As Integer = 7 ' Ident for Undo last match
	Private Const BtnOmit As Integer = 8 ' Ident for Omit
	Private Const BtnShiftMode As Integer = 9 ' Ident for Shift Mode
	Private Const BtnDeleteLine As Integer = 10 ' Ident for Delete button/menuitem
	Private Const BtnPrintForm As Integer = 11 ' Ident for PrintForm button/menuitem
	Private Const BtneMail As Integer = 12 ' Ident for eMail button/menuitem
	Private Const BtnNote As Integer = 13 'Ident for Note icon in Incoming ('left side')
	Private Const BtnSave As Integer = 14 ' Ident for Save button/menuitem
	Private Const BtnContinue As Integer = 15 ' Ident for Continue button/menuitem
	Private Const btnWhoLocked As Integer = 17 'Ident for Whow Locked the line
	Private Const btnLockId As Integer = 19  'Ident for lock/unlock
	Private Const BtnFindAmount As Integer = 20 ' Ident for Find Amount treffer
	Private Const BtnFindAccount As Integer = 21 ' Ident for Find Account treffer
	Private Const BtnFindInvoice As Integer = 22 ' Ident for Find similar invoicenumber treffer
	Private Const BtnSeekFree1 As Integer = 24 ' Ident for free seeklist treffer
	Private Const BtnSeekFree2 As Integer = 25 ' Ident for free seeklist treffer
	Private Const BtnSeekFree3 As Integer = 26 ' Ident for free seeklist treffer
	Private Const BtnSeekFree4 As Integer = 27 ' Ident for free seeklist treffer
	Private Const BtnSeekFree5 As Integer = 28 ' Ident for free seeklist treffer
	Private Const BtnSeekFree6 As Integer = 29 ' Ident for free seeklist treffer
	Private Const BtnSeekFree7 As Integer = 30 ' Ident for free seeklist treffer
	Private Const BtntxtFreeSeek As Integer = 31 ' Ident for free seeklist treffer
    Private Const BtnlblInvoiceSeek As Integer = 33
    Private Const BtntxtInvoiceSeek As Integer = 34

	Private frmBitMap As System.Drawing.Bitmap

	''' <summary>
	''' These are True and False under names. Exchanging the two values would invert the meaning of
	''' every place that passes them.
	''' </summary>
	Private Const Activate_Renamed As Boolean = True
	Private Const DeActivate_Renamed As Boolean = False
	Private bCalledFromCommandline As Boolean
	Private iSortCol As Short
	Private bSortSeekMode As Boolean
	Private sSearchFor As String
	Private bControlsDeactivated As Boolean
	' Used when returning after printing, matching, find etc.
    Private lLastMatchedBabelIndex As Integer
    Private lLastMatchedBatchIndex As Integer
    Private lLastMatchedPaymentIndex As Integer
	'The cell we left before jumping out:
    Private lCurrentRow As Long
    Private lCurrentCol As Long

    Friend WithEvents gridMatched As MyDataGridView
    ''' <summary>
    ''' Long like lCurrentRow, so the same runtime narrowing applies when these are used as grid
    ''' indexes.
    ''' </summary>
    Private gridERP_row As Long
	Private gridERP_col As Long
	Private gridMatched_col As Integer
	Private gridMatched_row As Integer
    Private bInitialPresentation As Boolean
	''' <summary>
	''' For WM_VSCROLL the low word of wParam holds the scroll code, and with SB_THUMBPOSITION the
	''' high word holds the target position. For position 120, wParam is 120 * 65536 + 4 = 7864324.
	''' </summary>
	Const SB_THUMBPOSITION As Integer = 4

	''' <summary>
	''' Three-dimensional and Nothing until a ReDim, so it must be allocated before any element is
	''' read.
	''' </summary>
	Private aManualMenuItemLine(,,) As String
	'bCancelMoveContent is used to avoid running sub MoveContent several times in a forced loop

	''' <summary>
	''' With wParam False the window stops repainting until the same message is sent again with
	''' True. Every suspend needs a matching resume, including on error paths, or the control stays
	''' frozen on screen. Resuming does not repaint by itself, so the control must be invalidated
	''' afterwards.
	''' </summary>
	Private Const WM_SETREDRAW As Integer = 11

	''' <summary>
	''' Both SendMessage declarations share one name, and the compiler picks between them by
	''' argument types. An Integer window handle binds here and an IntPtr handle binds to the
	''' DllImport version below. lParam is passed ByRef, so the message receives the address of a
	''' 64-bit value, not the value itself.
	''' </summary>
	Private Declare Ansi Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Long) As Integer

	''' <summary>
	''' This version marshals wParam as a 4-byte Win32 BOOL, so True arrives as 1 and False as 0.
	''' That is the form WM_SETREDRAW reads.
	''' </summary>
	<DllImport("user32.dll", EntryPoint:="SendMessage")> _
	Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Boolean, ByVal lParam As Integer) As Integer
	End Function

End Class
