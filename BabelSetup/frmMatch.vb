Option Strict Off
Option Explicit On
''' <summary>
''' Matching settings of the return file setup that frmWiz11 shows; OK stores them back into it.
''' </summary>
Friend Class frmMatch
	Inherits System.Windows.Forms.Form
	Private iCompany_ID As Integer
	Private iFileSetup_ID As Integer

	Public Sub Company_ID(ByVal iID As Integer)
		iCompany_ID = iID
	End Sub
	Public Sub FileSetup_ID(ByVal iID As Integer)
		iFileSetup_ID = iID
	End Sub
	Private Sub frmMatch_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		FormvbStyle(Me, "", 0, 110)
	End Sub
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		' CBool of a CheckState gives False only for Unchecked (0); Checked (1) and Indeterminate
		' (2) both give True. The three flags go straight into the shared Setup.oFilesetup.
		Setup.oFilesetup.AutoMatch = CBool(chkAutoMatch.CheckState)
		Setup.oFilesetup.MatchOCR = CBool(chkMatchOCR.CheckState)
		Setup.oFilesetup.ValidateFormatAtImport = CBool(chkValidate.CheckState)
		Me.Hide()
	End Sub
	''' <summary>
	''' Cancel writes nothing to Setup.oFilesetup, so the file setup keeps its earlier flags.
	''' </summary>
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.Hide()
	End Sub
End Class
