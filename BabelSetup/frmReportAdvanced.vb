Option Strict Off
Option Explicit On
''' <summary>
''' One report of a file setup. frmWiz_Report fills the fields from Setup.oReport, shows the form
''' and stores the fields when DialogResult is OK. The printer and SQL forms are shared with it.
''' </summary>
Friend Class frmReportAdvanced
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' These are set by the two Pass methods and must be set before cmdPrinter or cmdSQL is
	''' clicked.
	''' </summary>
	Private frmReportPrinter As frmReportPrinter
	Private frmReportSQL As frmReportSQL

	Public Sub PassfrmReportPrinter(ByVal frm As frmReportPrinter)
		frmReportPrinter = frm
	End Sub
	Public Sub PassfrmReportSQL(ByVal frm As frmReportSQL)
		frmReportSQL = frm
	End Sub
	''' <summary>
	''' The format choices and the file name are only shown while Export is checked.
	''' </summary>
	Public Sub ShowExportControls(ByVal bShow As Boolean)
		optPDF.Visible = bShow
		optRTF.Visible = bShow
		optTXT.Visible = bShow
		optHTML.Visible = bShow
		optTIFF.Visible = bShow
		optXLS.Visible = bShow
		lblFilename.Visible = bShow
		txtFilename.Visible = bShow
		' When the controls are shown with no format chosen, PDF is preselected so that an export
		' always has a format. Hiding them keeps the current choice.
		If bShow And Not (optPDF.Checked Or optRTF.Checked Or optTXT.Checked Or optHTML.Checked Or optTIFF.Checked Or optXLS.Checked) Then
			optPDF.Checked = True
		End If
	End Sub
	Private Sub frmReportAdvanced_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		FormvbStyle(Me, "", 0, 110)
		Me.Text = LRS(60287)
		lblReport.Text = LRS(60556)
		lblReportName.Text = LRS(60557)
		lblHeading.Text = LRS(60277)
		lblSorting.Text = LRS(60558)
		lblReportWhen.Text = LRS(60559)
		chkPreview.Text = LRS(60270)
		chkPrint.Text = LRS(60271)
		cmdPrinter.Text = LRS(60275)
		chkLongDate.Text = LRS(60515)
		chkIncludeKID.Text = LRS(60560)
		chkReportOnDatabase.Text = LRS(60561)
		chkSaveBeforeReport.Text = LRS(60562)
		chkExport.Text = LRS(60273)
		lblFilename.Text = LRS(60274)
		cmdCancel.Text = LRS(55002)
	End Sub
	Private Sub chkExport_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkExport.CheckedChanged
		' Setting chkExport.Checked from code also runs this.
		ShowExportControls(chkExport.Checked)
	End Sub
	Private Sub chkPrint_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkPrint.CheckedChanged
		cmdPrinter.Enabled = chkPrint.Checked
	End Sub
	Private Sub chkReportOnDatabase_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkReportOnDatabase.CheckedChanged
		' Saving before the report only means something when the report reads the saved data.
		chkSaveBeforeReport.Enabled = chkReportOnDatabase.Checked
		' Unchecking also clears Save before report, so a tick the user can no longer change is
		' not stored.
		If Not chkReportOnDatabase.Checked Then
			chkSaveBeforeReport.Checked = False
		End If
	End Sub
	Private Sub cmdPrinter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrinter.Click
		' The printer form is filled from the current report. SelectPrinter reloads the installed
		' printers and falls back to the first one.
		If Not Setup.oReport Is Nothing Then
			frmReportPrinter.chkSelectPrinter.Checked = Setup.oReport.AskForPrinter
			frmReportPrinter.SelectPrinter(Setup.oReport.PrinterName)
		End If
		' The printer dialog's result is not read here.
		frmReportPrinter.ShowDialog(Me)
	End Sub
	Private Sub cmdSQL_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSQL.Click
		' With no report selected, no report number is passed, and frmReportSQL keeps its earlier
		' value.
		If lstReport.SelectedIndex > -1 Then
			frmReportSQL.PassReportNo(CStr(lstReport.Items(lstReport.SelectedIndex).itemdata))
		End If
		' An unselected sorting list passes -1.
		frmReportSQL.PassSortOrder(CShort(lstSorting.SelectedIndex))
		' The KID check box is passed as the OCR flag.
		frmReportSQL.PassIncludeOCR(chkIncludeKID.Checked)
		frmReportSQL.PassSavebeforeReport(chkSaveBeforeReport.Checked)
		frmReportSQL.ShowDialog(Me)
	End Sub
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		' The caller reads DialogResult after the form is hidden and stores the fields only for
		' OK.
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.Hide()
	End Sub
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		' Cancel makes the caller skip storing.
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.Hide()
	End Sub
End Class
