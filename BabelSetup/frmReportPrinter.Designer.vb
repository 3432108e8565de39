<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmReportPrinter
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
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents lblPrinters As System.Windows.Forms.Label
	Public WithEvents lstPrinters As System.Windows.Forms.ListBox
	Public WithEvents chkSelectPrinter As System.Windows.Forms.CheckBox
	'NOTE: The following procedure is required by the Windows Form Designer
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.lblPrinters = New System.Windows.Forms.Label()
		Me.lstPrinters = New System.Windows.Forms.ListBox()
		Me.chkSelectPrinter = New System.Windows.Forms.CheckBox()
		Me.SuspendLayout()
		'
		Me.lblPrinters.Location = New System.Drawing.Point(16, 12)
		Me.lblPrinters.Size = New System.Drawing.Size(300, 16)
		Me.lblPrinters.Name = "lblPrinters"
		Me.lblPrinters.Text = "Preselected printer"
		Me.lstPrinters.Location = New System.Drawing.Point(16, 32)
		Me.lstPrinters.Size = New System.Drawing.Size(300, 121)
		Me.lstPrinters.Name = "lstPrinters"
		Me.lstPrinters.TabIndex = 0
		Me.chkSelectPrinter.Location = New System.Drawing.Point(16, 160)
		Me.chkSelectPrinter.Size = New System.Drawing.Size(300, 20)
		Me.chkSelectPrinter.Name = "chkSelectPrinter"
		Me.chkSelectPrinter.Text = "Select printer each time"
		Me.chkSelectPrinter.TabIndex = 1
		'
		Me.cmdOK.Location = New System.Drawing.Point(146, 192)
		Me.cmdOK.Size = New System.Drawing.Size(81, 25)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Text = "&OK"
		Me.cmdOK.TabIndex = 2
		Me.cmdCancel.Location = New System.Drawing.Point(235, 192)
		Me.cmdCancel.Size = New System.Drawing.Size(81, 25)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Text = "&Cancel"
		Me.cmdCancel.TabIndex = 3
		'
		'frmReportPrinter
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(332, 228)
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblPrinters, Me.lstPrinters, Me.chkSelectPrinter, Me.cmdOK, Me.cmdCancel})
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmReportPrinter"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Printersetup"
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region
End Class
