<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmViewerReportDialog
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
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents txtHeading As System.Windows.Forms.TextBox
	Public WithEvents lblHeading As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmViewerReportDialog))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.cmdOK = New System.Windows.Forms.Button
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.txtHeading = New System.Windows.Forms.TextBox
		Me.lblHeading = New System.Windows.Forms.Label
		Me.optRTF = New System.Windows.Forms.RadioButton
		Me.optTXT = New System.Windows.Forms.RadioButton
		Me.optPDF = New System.Windows.Forms.RadioButton
		Me.txtFilename = New System.Windows.Forms.TextBox
		Me.cmdFileOpen = New System.Windows.Forms.Button
		Me.lblFilename = New System.Windows.Forms.Label
		Me.fraExport = New System.Windows.Forms.GroupBox
		Me.lbleMail = New System.Windows.Forms.Label
		Me.txteMail = New System.Windows.Forms.TextBox
		Me.chkeMail = New System.Windows.Forms.CheckBox
		Me.chkExport = New System.Windows.Forms.CheckBox
		Me.chkPrint = New System.Windows.Forms.CheckBox
		Me.chkPreview = New System.Windows.Forms.CheckBox
		Me.optTIFF = New System.Windows.Forms.RadioButton
		Me.optXLS = New System.Windows.Forms.RadioButton
		Me.optHTML = New System.Windows.Forms.RadioButton
		Me._Image1_0 = New System.Windows.Forms.PictureBox
		Me.lblSorting = New System.Windows.Forms.Label
		Me.lstSorting = New System.Windows.Forms.ComboBox
		Me.fraExport.SuspendLayout()
		CType(Me._Image1_0, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Location = New System.Drawing.Point(526, 282)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.Size = New System.Drawing.Size(81, 25)
		Me.cmdOK.TabIndex = 15
		Me.cmdOK.Text = "&OK"
		Me.cmdOK.UseVisualStyleBackColor = False
		Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdCancel.Location = New System.Drawing.Point(614, 282)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdCancel.Size = New System.Drawing.Size(81, 25)
		Me.cmdCancel.TabIndex = 16
		Me.cmdCancel.Text = "55001 - Avbryt"
		Me.cmdCancel.UseVisualStyleBackColor = False
		Me.txtHeading.AcceptsReturn = True
		Me.txtHeading.BackColor = System.Drawing.SystemColors.Window
		Me.txtHeading.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtHeading.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtHeading.Location = New System.Drawing.Point(332, 73)
		Me.txtHeading.MaxLength = 0
		Me.txtHeading.Name = "txtHeading"
		Me.txtHeading.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtHeading.Size = New System.Drawing.Size(200, 20)
		Me.txtHeading.TabIndex = 0
		Me.lblHeading.BackColor = System.Drawing.SystemColors.Control
		Me.lblHeading.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblHeading.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblHeading.Location = New System.Drawing.Point(183, 73)
		Me.lblHeading.Name = "lblHeading"
		Me.lblHeading.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblHeading.Size = New System.Drawing.Size(145, 21)
		Me.lblHeading.TabIndex = 0
		Me.lblHeading.Text = "60170 - Reportheading"
		Me.optRTF.BackColor = System.Drawing.SystemColors.Window
		Me.optRTF.Cursor = System.Windows.Forms.Cursors.Default
		Me.optRTF.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optRTF.Location = New System.Drawing.Point(86, 45)
		Me.optRTF.Name = "optRTF"
		Me.optRTF.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optRTF.Size = New System.Drawing.Size(70, 18)
		Me.optRTF.TabIndex = 7
		Me.optRTF.TabStop = True
		Me.optRTF.Text = "RTF"
		Me.optRTF.UseVisualStyleBackColor = False
		Me.optRTF.Visible = False
		Me.optTXT.BackColor = System.Drawing.SystemColors.Window
		Me.optTXT.Cursor = System.Windows.Forms.Cursors.Default
		Me.optTXT.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optTXT.Location = New System.Drawing.Point(161, 45)
		Me.optTXT.Name = "optTXT"
		Me.optTXT.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optTXT.Size = New System.Drawing.Size(70, 18)
		Me.optTXT.TabIndex = 8
		Me.optTXT.TabStop = True
		Me.optTXT.Text = "TXT"
		Me.optTXT.UseVisualStyleBackColor = False
		Me.optTXT.Visible = False
		Me.optPDF.BackColor = System.Drawing.SystemColors.Window
		Me.optPDF.Cursor = System.Windows.Forms.Cursors.Default
		Me.optPDF.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optPDF.Location = New System.Drawing.Point(14, 45)
		Me.optPDF.Name = "optPDF"
		Me.optPDF.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optPDF.Size = New System.Drawing.Size(70, 18)
		Me.optPDF.TabIndex = 6
		Me.optPDF.TabStop = True
		Me.optPDF.Text = "PDF"
		Me.optPDF.UseVisualStyleBackColor = False
		Me.optPDF.Visible = False
		Me.txtFilename.AcceptsReturn = True
		Me.txtFilename.BackColor = System.Drawing.SystemColors.Window
		Me.txtFilename.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtFilename.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtFilename.Location = New System.Drawing.Point(156, 69)
		Me.txtFilename.MaxLength = 255
		Me.txtFilename.Name = "txtFilename"
		Me.txtFilename.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtFilename.Size = New System.Drawing.Size(310, 20)
		Me.txtFilename.TabIndex = 12
		Me.txtFilename.Visible = False
		Me.cmdFileOpen.BackColor = System.Drawing.SystemColors.Control
		Me.cmdFileOpen.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdFileOpen.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdFileOpen.Image = CType(resources.GetObject("cmdFileOpen.Image"), System.Drawing.Image)
		Me.cmdFileOpen.Location = New System.Drawing.Point(474, 67)
		Me.cmdFileOpen.Name = "cmdFileOpen"
		Me.cmdFileOpen.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdFileOpen.Size = New System.Drawing.Size(24, 24)
		Me.cmdFileOpen.TabIndex = 17
		Me.cmdFileOpen.TabStop = False
		Me.cmdFileOpen.TextAlign = System.Drawing.ContentAlignment.BottomCenter
		Me.cmdFileOpen.UseVisualStyleBackColor = False
		Me.cmdFileOpen.Visible = False
		Me.lblFilename.BackColor = System.Drawing.SystemColors.Window
		Me.lblFilename.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblFilename.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblFilename.Location = New System.Drawing.Point(11, 71)
		Me.lblFilename.Name = "lblFilename"
		Me.lblFilename.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblFilename.Size = New System.Drawing.Size(133, 23)
		Me.lblFilename.TabIndex = 18
		Me.lblFilename.Text = "60175 - Filename for export"
		Me.lblFilename.Visible = False
		Me.fraExport.BackColor = System.Drawing.SystemColors.Window
		Me.fraExport.Controls.Add(Me.lbleMail)
		Me.fraExport.Controls.Add(Me.txteMail)
		Me.fraExport.Controls.Add(Me.chkeMail)
		Me.fraExport.Controls.Add(Me.chkExport)
		Me.fraExport.Controls.Add(Me.chkPrint)
		Me.fraExport.Controls.Add(Me.chkPreview)
		Me.fraExport.Controls.Add(Me.optTIFF)
		Me.fraExport.Controls.Add(Me.optXLS)
		Me.fraExport.Controls.Add(Me.optHTML)
		Me.fraExport.Controls.Add(Me.optRTF)
		Me.fraExport.Controls.Add(Me.optTXT)
		Me.fraExport.Controls.Add(Me.optPDF)
		Me.fraExport.Controls.Add(Me.txtFilename)
		Me.fraExport.Controls.Add(Me.cmdFileOpen)
		Me.fraExport.Controls.Add(Me.lblFilename)
		Me.fraExport.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraExport.Location = New System.Drawing.Point(172, 131)
		Me.fraExport.Name = "fraExport"
		Me.fraExport.Padding = New System.Windows.Forms.Padding(0)
		Me.fraExport.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraExport.Size = New System.Drawing.Size(518, 134)
		Me.fraExport.TabIndex = 2
		Me.fraExport.TabStop = False
		Me.lbleMail.BackColor = System.Drawing.SystemColors.Window
		Me.lbleMail.Cursor = System.Windows.Forms.Cursors.Default
		Me.lbleMail.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lbleMail.Location = New System.Drawing.Point(120, 98)
		Me.lbleMail.Name = "lbleMail"
		Me.lbleMail.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lbleMail.Size = New System.Drawing.Size(33, 20)
		Me.lbleMail.TabIndex = 28
		Me.lbleMail.Text = "@"
		Me.lbleMail.Visible = False
		Me.txteMail.AcceptsReturn = True
		Me.txteMail.BackColor = System.Drawing.SystemColors.Window
		Me.txteMail.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txteMail.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txteMail.Location = New System.Drawing.Point(156, 95)
		Me.txteMail.MaxLength = 255
		Me.txteMail.Name = "txteMail"
		Me.txteMail.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txteMail.Size = New System.Drawing.Size(310, 20)
		Me.txteMail.TabIndex = 14
		Me.txteMail.Visible = False
		Me.chkeMail.BackColor = System.Drawing.Color.Transparent
		Me.chkeMail.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkeMail.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkeMail.Location = New System.Drawing.Point(14, 94)
		Me.chkeMail.Name = "chkeMail"
		Me.chkeMail.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkeMail.Size = New System.Drawing.Size(85, 20)
		Me.chkeMail.TabIndex = 13
		Me.chkeMail.Text = "60176 - ePost"
		Me.chkeMail.UseVisualStyleBackColor = False
		Me.chkExport.BackColor = System.Drawing.Color.Transparent
		Me.chkExport.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkExport.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkExport.Location = New System.Drawing.Point(354, 13)
		Me.chkExport.Name = "chkExport"
		Me.chkExport.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkExport.Size = New System.Drawing.Size(150, 20)
		Me.chkExport.TabIndex = 5
		Me.chkExport.Text = "60174 - Export"
		Me.chkExport.UseVisualStyleBackColor = False
		Me.chkPrint.BackColor = System.Drawing.Color.Transparent
		Me.chkPrint.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkPrint.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkPrint.Location = New System.Drawing.Point(184, 13)
		Me.chkPrint.Name = "chkPrint"
		Me.chkPrint.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkPrint.Size = New System.Drawing.Size(150, 20)
		Me.chkPrint.TabIndex = 4
		Me.chkPrint.Text = "60173 - To printer"
		Me.chkPrint.UseVisualStyleBackColor = False
		Me.chkPreview.BackColor = System.Drawing.Color.Transparent
		Me.chkPreview.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkPreview.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkPreview.Location = New System.Drawing.Point(14, 13)
		Me.chkPreview.Name = "chkPreview"
		Me.chkPreview.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkPreview.Size = New System.Drawing.Size(150, 20)
		Me.chkPreview.TabIndex = 3
		Me.chkPreview.Text = "60172 - Show on screen"
		Me.chkPreview.UseVisualStyleBackColor = False
		Me.optTIFF.BackColor = System.Drawing.SystemColors.Window
		Me.optTIFF.Cursor = System.Windows.Forms.Cursors.Default
		Me.optTIFF.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optTIFF.Location = New System.Drawing.Point(386, 45)
		Me.optTIFF.Name = "optTIFF"
		Me.optTIFF.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optTIFF.Size = New System.Drawing.Size(70, 18)
		Me.optTIFF.TabIndex = 11
		Me.optTIFF.TabStop = True
		Me.optTIFF.Text = "TIFF"
		Me.optTIFF.UseVisualStyleBackColor = False
		Me.optTIFF.Visible = False
		Me.optXLS.BackColor = System.Drawing.SystemColors.Window
		Me.optXLS.Cursor = System.Windows.Forms.Cursors.Default
		Me.optXLS.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optXLS.Location = New System.Drawing.Point(311, 45)
		Me.optXLS.Name = "optXLS"
		Me.optXLS.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optXLS.Size = New System.Drawing.Size(70, 18)
		Me.optXLS.TabIndex = 10
		Me.optXLS.TabStop = True
		Me.optXLS.Text = "XLS"
		Me.optXLS.UseVisualStyleBackColor = False
		Me.optXLS.Visible = False
		Me.optHTML.BackColor = System.Drawing.SystemColors.Window
		Me.optHTML.Cursor = System.Windows.Forms.Cursors.Default
		Me.optHTML.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optHTML.Location = New System.Drawing.Point(236, 45)
		Me.optHTML.Name = "optHTML"
		Me.optHTML.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optHTML.Size = New System.Drawing.Size(70, 18)
		Me.optHTML.TabIndex = 9
		Me.optHTML.TabStop = True
		Me.optHTML.Text = "HTML"
		Me.optHTML.UseVisualStyleBackColor = False
		Me.optHTML.Visible = False
		Me._Image1_0.Cursor = System.Windows.Forms.Cursors.Default
		Me._Image1_0.Location = New System.Drawing.Point(139, 281)
		Me._Image1_0.Name = "_Image1_0"
		Me._Image1_0.Size = New System.Drawing.Size(14, 16)
		Me._Image1_0.TabIndex = 29
		Me._Image1_0.TabStop = False
		Me.lblSorting.BackColor = System.Drawing.SystemColors.Control
		Me.lblSorting.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblSorting.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblSorting.Location = New System.Drawing.Point(183, 99)
		Me.lblSorting.Name = "lblSorting"
		Me.lblSorting.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblSorting.Size = New System.Drawing.Size(145, 21)
		Me.lblSorting.TabIndex = 32
		Me.lblSorting.Text = "60171 - Sorting"
		Me.lstSorting.FormattingEnabled = True
		Me.lstSorting.Location = New System.Drawing.Point(332, 99)
		Me.lstSorting.Name = "lstSorting"
		Me.lstSorting.Size = New System.Drawing.Size(200, 21)
		Me.lstSorting.TabIndex = 1
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(714, 313)
		Me.Controls.Add(Me.lstSorting)
		Me.Controls.Add(Me.lblSorting)
		Me.Controls.Add(Me._Image1_0)
		Me.Controls.Add(Me.fraExport)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.txtHeading)
		Me.Controls.Add(Me.lblHeading)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Location = New System.Drawing.Point(4, 30)
		Me.Name = "frmViewerReportDialog"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "60169 - Reportsetup"
		Me.fraExport.ResumeLayout(False)
		Me.fraExport.PerformLayout()
		CType(Me._Image1_0, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Public WithEvents optRTF As System.Windows.Forms.RadioButton
	Public WithEvents optTXT As System.Windows.Forms.RadioButton
	Public WithEvents optPDF As System.Windows.Forms.RadioButton
	Public WithEvents txtFilename As System.Windows.Forms.TextBox
	Public WithEvents cmdFileOpen As System.Windows.Forms.Button
	Public WithEvents lblFilename As System.Windows.Forms.Label
	Public WithEvents fraExport As System.Windows.Forms.GroupBox
	Public WithEvents _Image1_0 As System.Windows.Forms.PictureBox
	Public WithEvents optXLS As System.Windows.Forms.RadioButton
	Public WithEvents optHTML As System.Windows.Forms.RadioButton
	Public WithEvents optTIFF As System.Windows.Forms.RadioButton
	Public WithEvents lblSorting As System.Windows.Forms.Label
	Friend WithEvents lstSorting As System.Windows.Forms.ComboBox
	Public WithEvents chkExport As System.Windows.Forms.CheckBox
	Public WithEvents chkPrint As System.Windows.Forms.CheckBox
	Public WithEvents chkPreview As System.Windows.Forms.CheckBox
	Public WithEvents chkeMail As System.Windows.Forms.CheckBox
	Public WithEvents lbleMail As System.Windows.Forms.Label
	Public WithEvents txteMail As System.Windows.Forms.TextBox
#End Region
End Class
