' Holds the form's private working state and its menu item fields, plus the constructor and
' Dispose override that bracket the form's lifetime. Construction runs the base Form constructor,
' then InitializeComponent, then assigns cmbSISMOSetCode into cmbGARTEVOSetCode, so that
' assignment sees the fields as they stand after designer initialization. Menu items declared As
' New exist as soon as field initializers run, before the constructor body, while the others stay
' Nothing until assigned. All menu fields are WithEvents, so Handles clauses on them follow
' whatever object the field currently holds. Option Strict Off lets this file use late binding and
' implicit narrowing conversions.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports vb = Microsoft.VisualBasic
Imports System.IO
Imports System.Collections.Generic

Partial Friend Class frmMATCH_Manual
    Inherits System.Windows.Forms.Form

    ' Global declarations
    Private sVismaCollectorsPossibleClients As String = ""

    ''' <summary>
    ''' Dim at class level gives this field Private access, the same access as the fields declared
    ''' with Private around it.
    ''' </summary>
    Dim bOneRecord As Boolean = False

    Private lCol_ZALTEVOSaldoBelop As Integer = 0  ' saves last known position for col. Fordring/Saldo.
    Private sGLResultAccount As String = ""
    Private iNoOfClientGroupFilter As Integer = 0
    Private sHistoryDays As String = "" ' 13.11.2018 - added for CAMT match

    Private bAllGridERPRecordsAreMarked As Boolean = False
    ''' <summary>
    ''' Both sort column markers start at -1, a value that no zero-based column index can take.
    ''' </summary>
    Private lSortCol As Integer = -1
    Private xSortCol As Integer = -1
    Private bDescending As Boolean = True ' ascending at 1.click

    Private bTestNewFunctionality As Boolean = False

    Private bThisIsRenlabex As Boolean = False

    Private bCancelMoveContent As Boolean = False

    Private bUseUltimateInfo As Boolean = False

    ''' <summary>
    ''' DebuggerNonUserCode marks this constructor as non-user code, so a debugger with Just My Code
    ''' enabled steps over it.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        ' The base Form constructor runs first so that the inherited form is fully set up before
        ' InitializeComponent works on it.
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        cmbGARTEVOSetCode = cmbSISMOSetCode

    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Disposing is True only on an explicit Dispose call, not during finalization, so
        ' components is released only on that path. On the finalizer path, other managed objects
        ' may already have been finalized.
        If Disposing Then
            ' components can be Nothing, so it is checked before its Dispose is called.
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        ' The base Dispose runs on both paths, so the form's own resources are released even when
        ' Disposing is False.
        MyBase.Dispose(Disposing)
    End Sub

    ''' <summary>
    ''' This field is declared without New, so it holds Nothing until something assigns it. Any
    ''' handler bound to it through Handles stays inactive until then.
    ''' </summary>
    Public WithEvents mnuGuleSider As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' As New creates these items while field initializers run, which is before the constructor
    ''' body and its InitializeComponent call, so they already exist when InitializeComponent runs.
    ''' </summary>
    Friend WithEvents mnuMatchItemgridERP As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuPartPaymentgridERP As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuOnAccountgridERP As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuOnAccountVendorgridERP As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuRestbelopgridERP As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuAddRTVPost As New System.Windows.Forms.ToolStripMenuItem()

    ''' <summary>
    ''' There are ten fixed numbered slots. A count beyond ten has no matching field here, so
    ''' supporting more needs new declarations.
    ''' </summary>
    Friend WithEvents mnuManualItem1 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuManualItem2 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuManualItem3 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuManualItem4 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuManualItem5 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuManualItem6 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuManualItem7 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuManualItem8 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuManualItem9 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuManualItem10 As New System.Windows.Forms.ToolStripMenuItem()

    Friend WithEvents mnuDiscountAmountgridERP As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuQuaneRiaExCollectioInterestgridERP As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuQuaneRiaExCollectioInterestAndVATgridERP As New System.Windows.Forms.ToolStripMenuItem()
    ''' <summary>
    ''' Like the manual items, these are ten numbered fields created up front by As New.
    ''' </summary>
    Friend WithEvents mnuSpecialgridERP1 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuSpecialgridERP2 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuSpecialgridERP3 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuSpecialgridERP4 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuSpecialgridERP5 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuSpecialgridERP6 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuSpecialgridERP7 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuSpecialgridERP8 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuSpecialgridERP9 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuSpecialgridERP10 As New System.Windows.Forms.ToolStripMenuItem()

    Friend WithEvents mnuFilterReset As New System.Windows.Forms.ToolStripMenuItem()

    ''' <summary>
    ''' The client group filter items are likewise capped at ten fields, all created at field
    ''' initialization.
    ''' </summary>
    Friend WithEvents mnuFilterClientGroup1 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuFilterClientGroup2 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuFilterClientGroup3 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuFilterClientGroup4 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuFilterClientGroup5 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuFilterClientGroup6 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuFilterClientGroup7 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuFilterClientGroup8 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuFilterClientGroup9 As New System.Windows.Forms.ToolStripMenuItem()
    Friend WithEvents mnuFilterClientGroup10 As New System.Windows.Forms.ToolStripMenuItem()

    ''' <summary>
    ''' Unlike the Friend items above, these fields are Public, so other classes can reach them.
    ''' They have no New, so each starts as Nothing.
    ''' </summary>
    Public WithEvents mnuSendeMail As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents File As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MnuMatch As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuUndoLast As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDeleteLine As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The separators are also declared WithEvents, so handlers can bind to them through Handles in
    ''' the same way as the menu items.
    ''' </summary>
    Public WithEvents mnuSep504 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuCoordinateORandBBDB As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuChangeReceivedAmount As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Action As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFirst As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPrevious As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuNext As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuLast As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuGoToLastMatched As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuNullifyMatching As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSep505 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuNothing As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFilterAll As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFilterMine As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFilterAnonymous As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSep505_2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents ViewMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFindAmount As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFindCustomer As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFindInvoice As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSep51400 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' There are seven numbered seek items, which is a different fixed count from the ten-slot
    ''' groups above.
    ''' </summary>
    Public WithEvents mnuSeekFree1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSeekFree2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSeekFree3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSeekFree4 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSeekFree5 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSeekFree6 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSeekFree7 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents FindMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPrintThisItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSep50600 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Print_Renamed As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSetupManual As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Setup As System.Windows.Forms.ToolStripMenuItem

End Class
