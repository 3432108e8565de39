<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmReportAdvanced
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents lblReport As System.Windows.Forms.Label
	Public WithEvents lstReport As System.Windows.Forms.ComboBox
	Public WithEvents lblReportName As System.Windows.Forms.Label
	Public WithEvents txtReportName As System.Windows.Forms.TextBox
	Public WithEvents lblHeading As System.Windows.Forms.Label
	Public WithEvents txtHeading As System.Windows.Forms.TextBox
	Public WithEvents lblSorting As System.Windows.Forms.Label
	Public WithEvents lstSorting As System.Windows.Forms.ComboBox
	Public WithEvents lblReportWhen As System.Windows.Forms.Label
	Public WithEvents lstReportWhen As System.Windows.Forms.ComboBox
	Public WithEvents chkPreview As System.Windows.Forms.CheckBox
	Public WithEvents chkPrint As System.Windows.Forms.CheckBox
	Public WithEvents cmdPrinter As System.Windows.Forms.Button
	Public WithEvents chkLongDate As System.Windows.Forms.CheckBox
	Public WithEvents chkIncludeKID As System.Windows.Forms.CheckBox
	Public WithEvents chkReportOnDatabase As System.Windows.Forms.CheckBox
	Public WithEvents chkSaveBeforeReport As System.Windows.Forms.CheckBox
	Public WithEvents chkExport As System.Windows.Forms.CheckBox
	Public WithEvents optPDF As System.Windows.Forms.RadioButton
	Public WithEvents optRTF As System.Windows.Forms.RadioButton
	Public WithEvents optTXT As System.Windows.Forms.RadioButton
	Public WithEvents optHTML As System.Windows.Forms.RadioButton
	Public WithEvents optTIFF As System.Windows.Forms.RadioButton
	Public WithEvents optXLS As System.Windows.Forms.RadioButton
	Public WithEvents lblFilename As System.Windows.Forms.Label
	Public WithEvents txtFilename As System.Windows.Forms.TextBox
	Public WithEvents chkeMail As System.Windows.Forms.CheckBox
	Public WithEvents txteMail As System.Windows.Forms.TextBox
	Public WithEvents cmdSQL As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.lblReport = New System.Windows.Forms.Label()
		Me.lstReport = New System.Windows.Forms.ComboBox()
		Me.lblReportName = New System.Windows.Forms.Label()
		Me.txtReportName = New System.Windows.Forms.TextBox()
		Me.lblHeading = New System.Windows.Forms.Label()
		Me.txtHeading = New System.Windows.Forms.TextBox()
		Me.lblSorting = New System.Windows.Forms.Label()
		Me.lstSorting = New System.Windows.Forms.ComboBox()
		Me.lblReportWhen = New System.Windows.Forms.Label()
		Me.lstReportWhen = New System.Windows.Forms.ComboBox()
		Me.chkPreview = New System.Windows.Forms.CheckBox()
		Me.chkPrint = New System.Windows.Forms.CheckBox()
		Me.cmdPrinter = New System.Windows.Forms.Button()
		Me.chkLongDate = New System.Windows.Forms.CheckBox()
		Me.chkIncludeKID = New System.Windows.Forms.CheckBox()
		Me.chkReportOnDatabase = New System.Windows.Forms.CheckBox()
		Me.chkSaveBeforeReport = New System.Windows.Forms.CheckBox()
		Me.chkExport = New System.Windows.Forms.CheckBox()
		Me.optPDF = New System.Windows.Forms.RadioButton()
		Me.optRTF = New System.Windows.Forms.RadioButton()
		Me.optTXT = New System.Windows.Forms.RadioButton()
		Me.optHTML = New System.Windows.Forms.RadioButton()
		Me.optTIFF = New System.Windows.Forms.RadioButton()
		Me.optXLS = New System.Windows.Forms.RadioButton()
		Me.lblFilename = New System.Windows.Forms.Label()
		Me.txtFilename = New System.Windows.Forms.TextBox()
		Me.chkeMail = New System.Windows.Forms.CheckBox()
		Me.txteMail = New System.Windows.Forms.TextBox()
		Me.cmdSQL = New System.Windows.Forms.Button()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.SuspendLayout()
		'
		Me.lblReport.Location = New System.Drawing.Point(16, 19)
		Me.lblReport.Size = New System.Drawing.Size(130, 16)
		Me.lblReport.Name = "lblReport"
		Me.lblReport.Text = "Reporttype"
		'
		Me.lstReport.Location = New System.Drawing.Point(150, 16)
		Me.lstReport.Size = New System.Drawing.Size(270, 21)
		Me.lstReport.Name = "lstReport"
		Me.lstReport.TabIndex = 1
		Me.lstReport.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		'
		Me.lblReportName.Location = New System.Drawing.Point(16, 45)
		Me.lblReportName.Size = New System.Drawing.Size(130, 16)
		Me.lblReportName.Name = "lblReportName"
		Me.lblReportName.Text = "Reportname"
		'
		Me.txtReportName.Location = New System.Drawing.Point(150, 42)
		Me.txtReportName.Size = New System.Drawing.Size(270, 20)
		Me.txtReportName.Name = "txtReportName"
		Me.txtReportName.TabIndex = 3
		'
		Me.lblHeading.Location = New System.Drawing.Point(16, 71)
		Me.lblHeading.Size = New System.Drawing.Size(130, 16)
		Me.lblHeading.Name = "lblHeading"
		Me.lblHeading.Text = "Reportheading"
		'
		Me.txtHeading.Location = New System.Drawing.Point(150, 68)
		Me.txtHeading.Size = New System.Drawing.Size(270, 20)
		Me.txtHeading.Name = "txtHeading"
		Me.txtHeading.TabIndex = 5
		'
		Me.lblSorting.Location = New System.Drawing.Point(16, 97)
		Me.lblSorting.Size = New System.Drawing.Size(130, 16)
		Me.lblSorting.Name = "lblSorting"
		Me.lblSorting.Text = "Sorting/break"
		'
		Me.lstSorting.Location = New System.Drawing.Point(150, 94)
		Me.lstSorting.Size = New System.Drawing.Size(270, 21)
		Me.lstSorting.Name = "lstSorting"
		Me.lstSorting.TabIndex = 7
		Me.lstSorting.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		'
		Me.lblReportWhen.Location = New System.Drawing.Point(16, 123)
		Me.lblReportWhen.Size = New System.Drawing.Size(130, 16)
		Me.lblReportWhen.Name = "lblReportWhen"
		Me.lblReportWhen.Text = "When to run report"
		'
		Me.lstReportWhen.Location = New System.Drawing.Point(150, 120)
		Me.lstReportWhen.Size = New System.Drawing.Size(270, 21)
		Me.lstReportWhen.Name = "lstReportWhen"
		Me.lstReportWhen.TabIndex = 9
		Me.lstReportWhen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		'
		Me.chkPreview.Location = New System.Drawing.Point(16, 152)
		Me.chkPreview.Size = New System.Drawing.Size(200, 20)
		Me.chkPreview.Name = "chkPreview"
		Me.chkPreview.Text = "Preview on screen"
		Me.chkPreview.TabIndex = 10
		'
		Me.chkPrint.Location = New System.Drawing.Point(16, 174)
		Me.chkPrint.Size = New System.Drawing.Size(200, 20)
		Me.chkPrint.Name = "chkPrint"
		Me.chkPrint.Text = "Send to printer"
		Me.chkPrint.TabIndex = 11
		'
		Me.cmdPrinter.Location = New System.Drawing.Point(220, 172)
		Me.cmdPrinter.Size = New System.Drawing.Size(100, 23)
		Me.cmdPrinter.Name = "cmdPrinter"
		Me.cmdPrinter.Text = "Printersetup"
		Me.cmdPrinter.TabIndex = 12
		Me.cmdPrinter.Enabled = False
		'
		Me.chkLongDate.Location = New System.Drawing.Point(16, 196)
		Me.chkLongDate.Size = New System.Drawing.Size(200, 20)
		Me.chkLongDate.Name = "chkLongDate"
		Me.chkLongDate.Text = "Use longdate"
		Me.chkLongDate.TabIndex = 13
		'
		Me.chkIncludeKID.Location = New System.Drawing.Point(16, 218)
		Me.chkIncludeKID.Size = New System.Drawing.Size(300, 20)
		Me.chkIncludeKID.Name = "chkIncludeKID"
		Me.chkIncludeKID.Text = "Include KID (on incoming payments)"
		Me.chkIncludeKID.TabIndex = 14
		'
		Me.chkReportOnDatabase.Location = New System.Drawing.Point(16, 240)
		Me.chkReportOnDatabase.Size = New System.Drawing.Size(200, 20)
		Me.chkReportOnDatabase.Name = "chkReportOnDatabase"
		Me.chkReportOnDatabase.Text = "Report on saved data"
		Me.chkReportOnDatabase.TabIndex = 15
		'
		Me.chkSaveBeforeReport.Location = New System.Drawing.Point(220, 240)
		Me.chkSaveBeforeReport.Size = New System.Drawing.Size(200, 20)
		Me.chkSaveBeforeReport.Name = "chkSaveBeforeReport"
		Me.chkSaveBeforeReport.Text = "Save data before reportrun"
		Me.chkSaveBeforeReport.TabIndex = 16
		'
		Me.chkExport.Location = New System.Drawing.Point(16, 270)
		Me.chkExport.Size = New System.Drawing.Size(200, 20)
		Me.chkExport.Name = "chkExport"
		Me.chkExport.Text = "Export"
		Me.chkExport.TabIndex = 17
		'
		Me.optPDF.Location = New System.Drawing.Point(36, 292)
		Me.optPDF.Size = New System.Drawing.Size(60, 20)
		Me.optPDF.Name = "optPDF"
		Me.optPDF.Text = "PDF"
		Me.optPDF.TabIndex = 18
		Me.optPDF.Visible = False
		'
		Me.optRTF.Location = New System.Drawing.Point(100, 292)
		Me.optRTF.Size = New System.Drawing.Size(60, 20)
		Me.optRTF.Name = "optRTF"
		Me.optRTF.Text = "RTF"
		Me.optRTF.TabIndex = 19
		Me.optRTF.Visible = False
		'
		Me.optTXT.Location = New System.Drawing.Point(164, 292)
		Me.optTXT.Size = New System.Drawing.Size(60, 20)
		Me.optTXT.Name = "optTXT"
		Me.optTXT.Text = "TXT"
		Me.optTXT.TabIndex = 20
		Me.optTXT.Visible = False
		'
		Me.optHTML.Location = New System.Drawing.Point(228, 292)
		Me.optHTML.Size = New System.Drawing.Size(60, 20)
		Me.optHTML.Name = "optHTML"
		Me.optHTML.Text = "HTML"
		Me.optHTML.TabIndex = 21
		Me.optHTML.Visible = False
		'
		Me.optTIFF.Location = New System.Drawing.Point(292, 292)
		Me.optTIFF.Size = New System.Drawing.Size(60, 20)
		Me.optTIFF.Name = "optTIFF"
		Me.optTIFF.Text = "TIFF"
		Me.optTIFF.TabIndex = 22
		Me.optTIFF.Visible = False
		'
		Me.optXLS.Location = New System.Drawing.Point(356, 292)
		Me.optXLS.Size = New System.Drawing.Size(60, 20)
		Me.optXLS.Name = "optXLS"
		Me.optXLS.Text = "XLS"
		Me.optXLS.TabIndex = 23
		Me.optXLS.Visible = False
		'
		Me.lblFilename.Location = New System.Drawing.Point(36, 317)
		Me.lblFilename.Size = New System.Drawing.Size(110, 16)
		Me.lblFilename.Name = "lblFilename"
		Me.lblFilename.Text = "Exportfilename"
		Me.lblFilename.Visible = False
		'
		Me.txtFilename.Location = New System.Drawing.Point(150, 314)
		Me.txtFilename.Size = New System.Drawing.Size(270, 20)
		Me.txtFilename.Name = "txtFilename"
		Me.txtFilename.TabIndex = 25
		Me.txtFilename.Visible = False
		'
		Me.chkeMail.Location = New System.Drawing.Point(16, 344)
		Me.chkeMail.Size = New System.Drawing.Size(130, 20)
		Me.chkeMail.Name = "chkeMail"
		Me.chkeMail.Text = "E-Mail"
		Me.chkeMail.TabIndex = 26
		'
		Me.txteMail.Location = New System.Drawing.Point(150, 342)
		Me.txteMail.Size = New System.Drawing.Size(270, 20)
		Me.txteMail.Name = "txteMail"
		Me.txteMail.TabIndex = 27
		'
		Me.cmdSQL.Location = New System.Drawing.Point(16, 378)
		Me.cmdSQL.Size = New System.Drawing.Size(81, 25)
		Me.cmdSQL.Name = "cmdSQL"
		Me.cmdSQL.Text = "SQL"
		Me.cmdSQL.TabIndex = 28
		'
		Me.cmdOK.Location = New System.Drawing.Point(250, 378)
		Me.cmdOK.Size = New System.Drawing.Size(81, 25)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Text = "&OK"
		Me.cmdOK.TabIndex = 29
		'
		Me.cmdCancel.Location = New System.Drawing.Point(339, 378)
		Me.cmdCancel.Size = New System.Drawing.Size(81, 25)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Text = "&Cancel"
		Me.cmdCancel.TabIndex = 30
		'
		'frmReportAdvanced
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(436, 414)
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblReport, Me.lstReport, Me.lblReportName, Me.txtReportName, Me.lblHeading, Me.txtHeading, Me.lblSorting, Me.lstSorting, Me.lblReportWhen, Me.lstReportWhen, Me.chkPreview, Me.chkPrint, Me.cmdPrinter, Me.chkLongDate, Me.chkIncludeKID, Me.chkReportOnDatabase, Me.chkSaveBeforeReport, Me.chkExport, Me.optPDF, Me.optRTF, Me.optTXT, Me.optHTML, Me.optTIFF, Me.optXLS, Me.lblFilename, Me.txtFilename, Me.chkeMail, Me.txteMail, Me.cmdSQL, Me.cmdOK, Me.cmdCancel})
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmReportAdvanced"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Advanced reportsetup"
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region
End Class
