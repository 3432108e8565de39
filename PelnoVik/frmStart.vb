' Declares a Windows Forms form class with its dialogs, menu items, toolbar button and picture
' box, plus the private fields it keeps as state. The WithEvents items can have their events bound
' through Handles clauses, while the public dialog fields can be reached by any code holding a
' reference to the form. No methods are declared here, so every private field starts at its type
' default: Nothing for references, strings and arrays, False for Booleans and 0 for the Short.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports System.IO
Imports System
Imports System.Windows.Forms
Imports Microsoft.Win32

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmStart
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	''' <summary>
	''' These are public fields rather than properties, so any code with the form instance can read
	''' or replace these components directly, with no checks on the new value.
	''' </summary>
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public dlgFileNameOpen As System.Windows.Forms.OpenFileDialog
	Public dlgFileNameSave As System.Windows.Forms.SaveFileDialog
	Public dlgFileNameFont As System.Windows.Forms.FontDialog
	Public dlgFileNameColor As System.Windows.Forms.ColorDialog
	Public dlgFileNamePrint As System.Windows.Forms.PrintDialog
	''' <summary>
	''' WithEvents is what lets Handles clauses bind these items' events, and reassigning such a
	''' field moves the existing handler hookups onto the new object.
	''' </summary>
	Friend WithEvents SelectDatabase As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents Toolbar_SupportTools As System.Windows.Forms.ToolStripButton
	Friend WithEvents NAV_SplitT14Files As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuSEBISO20022 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuSEBISO20022_MiscSetup As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuRestoreDatabase As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuCopyDatabase As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents CreateSQLServerDB As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents RunSQL As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents NorskToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents EnglishToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents SvenskaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents DanskToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
	Friend WithEvents QuaneRiaSafeModeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuDecrypt As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents EvriTor_ImportOpenItems As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuGalrivelMasterAccount As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuExtractSecureEnvelope As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuAnonymizeISO20022 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuSetupCustom1Std As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuSetupCustom2Std As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuSetupCustom3Std As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuSetupCustom4Std As System.Windows.Forms.ToolStripMenuItem
#End Region
	''' <summary>
	''' Declared without bounds, so it is Nothing until ReDim sizes both dimensions, and indexing it
	''' before then throws a NullReferenceException.
	''' </summary>
	Private aFilesArray(,) As String
	Private bFilesPicked As Boolean
	Private oProfile As valdeNia.Profile
	Private oFilesetup As valdeNia.FileSetup
	Private oClients As valdeNia.Clients

    Private aFilenameData() As String

    Private oBabelFiles As valdeNia.BabelFiles
    Private oBabel As valdeNia.BabelFile
    Private oExportBabelFiles As valdeNia.BabelFiles

    Private bCut As Boolean
    ''' <summary>
    ''' As a Short it holds values up to 32767, and it reads 0 until something assigns it.
    ''' </summary>
    Private iSelectedProfile As Short
    Private sSelectedShortname As String

    Private bCalledFromCommandline As Boolean

    Private bLockPelnoVik As Boolean
    'If "Locked" without DB, then disable
    Private bDisablePelnoVik As Boolean

    ''' <summary>
    ''' Declared without WithEvents, so handlers for this context menu cannot use Handles clauses
    ''' and must be attached with AddHandler.
    ''' </summary>
    Private mnuRightClick As System.Windows.Forms.ContextMenuStrip

    'Used for vbappname etc.
    Private sProfileName As String

    Private listitem As vb_Utils._MyListBoxItem

End Class
