Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports valdeNia


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmClientSettings
	Inherits System.Windows.Forms.Form
	
	' #######################################################################################
	' #######################################################################################
	' ShowProfiles:
	' if all alloweded and none in table databaseprofiles
	'  = code all dbprofiles -1
	' if only some then the other entries must be > 0 in databaseprofiles
	' in profiles all profiles must be in clients if more than 0
	' bRemoveProfiles
	' selectedchange for lstProfiles can happen by BindClientToControls()
	' #######################################################################################
	' #######################################################################################

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents cmdUse As System.Windows.Forms.Button
	Public WithEvents cmdAutoBookings As System.Windows.Forms.Button
	Public WithEvents cmdShowMatchDiff As System.Windows.Forms.Button
	Public WithEvents chkCashDiscountAccount As System.Windows.Forms.CheckBox
	Public WithEvents cmdNotifications As System.Windows.Forms.Button
	Public WithEvents lstNotifications As System.Windows.Forms.ListBox
	Public WithEvents chkUnmatchedAccount As System.Windows.Forms.CheckBox
	Public WithEvents cmdShowPatterns As System.Windows.Forms.Button
	Public WithEvents cmdShowDiffAccounts As System.Windows.Forms.Button
	Public WithEvents cmbdbProfiles As System.Windows.Forms.ComboBox
	Public WithEvents txtPatternGroup As System.Windows.Forms.TextBox
	Public WithEvents cmdRemovePatternGroup As System.Windows.Forms.Button
	Public WithEvents cmdAddEasyPatternGroup As System.Windows.Forms.Button
	Public WithEvents cmdAdddbProfile As System.Windows.Forms.Button
	Public WithEvents txtClientNo As System.Windows.Forms.TextBox
	Public WithEvents cmbDiffType As System.Windows.Forms.ComboBox

	''' <summary>
	''' Short limits these IDs to -32768..32767, so assigning a larger value throws an
	''' OverflowException.
	''' </summary>
	Public iClient_ID As Short
	Private iAccount_ID As Short
	Private iProfile_ID As Short
	Public iDBProfile_ID As Short
	Public iPatternGroup_ID As Short
	''' <summary>
	''' This is not set here and stays Nothing until it is assigned elsewhere in the class.
	''' </summary>
	Private oMyDal As valdeNia.DAL '10.02.2018
	Private bAnythingChanged As Boolean
	Public bPatternChanged As Boolean
	
	'10.03.2009 - New code for DiffAmounts/Accounts
	Private bShowAccounts As Boolean
	'25.02.2010
	Private bClientSavedAlready As Boolean
	''' <summary>
	''' These arrays are declared without bounds, so each is Nothing until ReDim; calling UBound on
	''' one before that throws.
	''' </summary>
	Private aDiffAccountsDeleted() As Short
	Private aAccountsDeleted() As Short
	Private aPatternGroupsDeleted() As Short
	Private sClientNo As String
	Private sClientName As String

	' To avoid twice message when Account no or Client no doesn't match Premium Script rules
	Private bDontBotherHandlingKeypress As Boolean

	''' <summary>
	''' These forms are created when this form is constructed, so each instance of this form holds
	''' exactly one of each.
	''' </summary>
	Private frmClientDetail As New frmClientDetail
	Private frmClientDetailISO20022 As New frmClientDetailISO20022
	Private frmClientNotifications As New frmClientNotifications
	Private frmClientProfiles As New frmClientProfiles
	Private frmClientAutoBook As New frmClientAutoBook
	Private frmAccountOCRSettings As New frmAccountOCRSettings
	Private frmPatterns As New frmPatterns
	Private frmMatchDiff As New frmMatchDiff
	Private frmDiffAccountDetail As New frmDiffAccountDetail
	Private frmAccountDetail As New frmAccountDetail

	'10.03.2009 - Dim listitem so listitem.Text can be used to avoid cast to String
	Private listitem As New _MyListBoxItem("", 0)

	''' <summary>
	''' Field initializers, including the child forms and listitem below, run after MyBase.New and
	''' before InitializeComponent, so they exist before any control is created.
	''' </summary>
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		' Managed parts are released only when Disposing is True, because on the finalizer path
		' other objects may already be collected.
		If Disposing Then
			' The components container can be Nothing, so it is checked before disposing.
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		' This is always called, so the base form releases its controls and handle even when
		' components is Nothing.
		MyBase.Dispose(Disposing)
	End Sub

End Class
