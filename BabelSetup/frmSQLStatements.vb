' Declares the controls, dialogs and private state fields of a Windows form whose other members
' sit in further parts of this partial class; every field starts at its type's default (Nothing,
' False or zero) until other code sets it.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports valdeNia

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmSQLStatements
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' All five dialog fields are Public, so code outside the form can reach them through a form
    ''' instance.
    ''' </summary>
    Public CommonDialog1Open As System.Windows.Forms.OpenFileDialog
    Public CommonDialog1Save As System.Windows.Forms.SaveFileDialog
    Public CommonDialog1Font As System.Windows.Forms.FontDialog
    Public CommonDialog1Color As System.Windows.Forms.ColorDialog
    Public CommonDialog1Print As System.Windows.Forms.PrintDialog
    ''' <summary>
    ''' WithEvents lets methods of this class handle the grid's and menu strip's events through
    ''' Handles clauses.
    ''' </summary>
    Friend WithEvents gridResult As System.Windows.Forms.DataGridView
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents lblLine1 As System.Windows.Forms.Label
#End Region

    Public mintCurFrame As Short
    Private oQuery As Query
    Private oQueryProfile As valdeNia.Profile
    Private oMyBBDal As valdeNia.DAL
    Private bConnected As Boolean
    ''' <summary>
    ''' Dim at class level makes the field Private, like its neighbours.
    ''' </summary>
    Dim sPWD As String
    ''' <summary>
    ''' Declared without bounds, the array stays Nothing until code sizes it with ReDim.
    ''' </summary>
    Private aQueryArray(,,) As String
    Dim iDBProfileID As Short
    ''' <summary>
    ''' Both Boolean fields on this line start False.
    ''' </summary>
    Private bNewRule, bRuleDeleted As Boolean
    Private iOldOptionClicked As Short
    Private iOldListIndex As Short
    Private sOldTxtRuleType As String
    Private aPatternArray(,) As String
    Private iCMBPatternIndex As Short
    Private blstMatchingRules_ClickCalledFromWithin As Boolean
    Private bSequenceChanged As Boolean
    Private sColumnsToEnterData As String
    Private sSeekFor As String
    Private sReplaceWith As String
    Private ReColor As Boolean
End Class
