' Shared state and a helper for a multi-form setup wizard. The module keeps one private field per
' wizard form, the profile, file-setup and report objects the steps share, step counters, profile
' flags, and named column positions for file-setup values. ShowButtonCaptions prepares a wizard
' form before display: it sets its standard navigation button captions and centres it on the
' primary screen.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Module Setup
	
	''' <summary>
	''' One private field per wizard page or dialog. Each field is typed by its own form class.
	''' </summary>
	Private frmWiz1_Company As frmWiz1_Company
	Private frmWiz2_WhichProfile As frmWiz2_WhichProfile
	Private frmCustomized As frmCustomized
	Private frmDatabase As frmDatabase
	Private frmWiz3_FormatFromAccount As frmWiz3_FormatFromAccount
	Private frmWiz4_FilenameAccount As frmWiz4_FilenameAccount
	Private frmSpecial As frmSpecial
	Private frmFilter As frmFilter
	Private frmWiz5_FormatToBank As frmWiz5_FormatToBank
	Private frmWiz6_FilenameToBank As frmWiz6_FilenameToBank
	Private frmWiz_Report As frmWiz_Report
	Private frmReportAdvanced As frmReportAdvanced
	Private frmReportPrinter As frmReportPrinter
	Private frmReportSQL As frmReportSQL
	Private frmWiz8_Name As frmWiz8_Name
	Private frmWiz9_Continue As frmWiz9_Continue
	Private frmWiz10_FormatFromBank As frmWiz10_FormatFromBank
	Private frmWiz11_FilenameFromBank As frmWiz11_FilenameFromBank
	Private frmMatch As frmMatch
	Private frmWiz12_FormatToAccount As frmWiz12_FormatToAccount
	Private frmWiz13_FilenameToAccount As frmWiz13_FilenameToAccount
	Private frmWiz15_NameReturn As frmWiz15_NameReturn
	Private frmEmail As frmEmail
	Private frmAdvanced As frmAdvanced
	Private frmAdvancedReturn As frmAdvancedReturn
	Private frmTestCompany As frmTestCompany
    Private frmZenmeTro_TBIW_Send As frmZenmeTro_TBIW_Send
    Private frmMapping As frmMapping
    Private frmZenmeTro_TBIW_Advanced As frmZenmeTro_TBIW_Advanced
    Private frmZenmeTro_TBIW_MailPrint As frmZENMETRO_TBIW_MailPrint
    Private frmZenmeTro_TBIW_Charges As frmZenmeTro_TBIW_Charges
    Private frmZenmeTro_TBIW_MergePayments As frmZENMETRO_TBIW_MergePayments
    Private frmZenmeTro_TBIW_Accounts As frmZenmeTro_TBIW_Accounts
    Private frmZENMETRO_TBIW_CurrencyField As frmZENMETRO_TBIW_CurrencyField
    Private frmSecurity As frmSecurity
    Private frmSecureEnvelope As frmSecureEnvelope

    ''' <summary>
    ''' These objects are Public, so any wizard form can read and change the same profile, file
    ''' setup and report while the user moves between steps.
    ''' </summary>
    Public oProfile As valdeNia.Profile
    Public oFilesetup As valdeNia.FileSetup
    Public oReport As valdeNia.Report
    ''' <summary>
    ''' The current wizard step is Public so that forms outside this module can read or set it.
    ''' </summary>
    Public iWizardStepNo As Short
    Private iWiz6Run As Short
    Private iWiz11Run As Short
    Private iWiz13Run As Short
    Private iPreviousJump As Short

    ''' <summary>
    ''' Flags and names for the send and return profiles. Like the run counters above, they are
    ''' module-level, so their values persist for as long as the module is loaded.
    ''' </summary>
    Private bReturnProfileOnly As Boolean
    Private bSendProfileOnly As Boolean
    Private bMATCHProfile As Boolean

    ''' <summary>
    ''' Two-dimensional arrays whose bounds are set at run time. aFormatsAndProfiles holds Object
    ''' values, so each cell can hold any type.
    ''' </summary>
    Private aFormatsAndProfiles(,) As Object
    Private sSendProfileName As String
    Private sReturnProfileName As String

    Private bNewProfile As Boolean
    Private aBankArray(,) As String
    Private aFilenames(,) As String

    'filesetup VARIABLES
    Public Const cNAME As Short = 0
    ''' <summary>
    ''' Index constants run from 0 to 26 and define no value for 14. Code that indexes by them must
    ''' use these names rather than assume a contiguous range.
    ''' </summary>
    Public Const cFormat_ID As Short = 1
    Public Const cInfoNewClient As Short = 2
    Public Const cKeepBatch As Short = 3
    Public Const cCtrlNegative As Short = 4
    Public Const cCtrlZip As Short = 5
    Public Const cCtrlAccount As Short = 6
    Public Const cCountry As Short = 7
    Public Const cTextFileimp1 As Short = 8
    Public Const cTextFileimp2 As Short = 9
    Public Const cTextFileimp3 As Short = 10
    Public Const cEnumID As Short = 11
    Public Const cFromAccountingSystem As Short = 12
    Public Const cPaymentout As Short = 13
    Public Const cLabelFileimp1 As Short = 15
    Public Const cLabelFileimp2 As Short = 16
    Public Const cLabelFileimp3 As Short = 17
    Public Const cTextFileexp1 As Short = 18
    Public Const cTextFileexp2 As Short = 19
    Public Const cTextFileexp3 As Short = 20
    Public Const cLabelFileexp1 As Short = 21
    Public Const cLabelFileexp2 As Short = 22
    Public Const cLabelFileexp3 As Short = 23
    Public Const cVersion As Short = 24
    Public Const cType_Renamed As Short = 25
    Public Const cReturnMass As Short = 26

    Private listitem As _MyListBoxItem

    ''' <summary>
    ''' Always returns True. The form is changed in place, so callers can ignore the result.
    ''' </summary>
    Public Function ShowButtonCaptions(ByRef frm As System.Windows.Forms.Form) As Boolean
        Dim Ctl As System.Windows.Forms.Control

        ' Only the form's direct child controls are visited. A button placed inside a panel or
        ' group box keeps its caption. Every control is compared against all five names.
        For Each Ctl In frm.Controls
            If Ctl.Name = "CmdHelp" Then
                Ctl.Text = LRS(55001)
            End If
            If Ctl.Name = "CmdCancel" Then
                Ctl.Text = LRS(55002)
            End If
            If Ctl.Name = "CmdBack" Then
                Ctl.Text = LRS(55003)
            End If
            If Ctl.Name = "CmdNext" Then
                Ctl.Text = LRS(55004)
            End If
            If Ctl.Name = "CmdFinish" Then
                Ctl.Text = LRS(55005)
            End If
        Next Ctl

        ' The form is centred by subtracting its size from the screen size in twips and halving
        ' the difference. For example, a 1920-pixel screen and a 600-pixel form give (1920 − 600)
        ' / 2 = 660 pixels from the left.
        frm.Left = VB6.TwipsToPixelsX((VB6.PixelsToTwipsX(CDbl(Screen.PrimaryScreen.Bounds.Width)) - VB6.PixelsToTwipsX(CDbl(frm.Width))) / 2)
        frm.Top = VB6.TwipsToPixelsY((VB6.PixelsToTwipsY(CDbl(Screen.PrimaryScreen.Bounds.Height)) - VB6.PixelsToTwipsY(CDbl(frm.Height))) / 2)

        ShowButtonCaptions = True

    End Function

End Module
