<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmMatch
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
	Public WithEvents chkAutoMatch As System.Windows.Forms.CheckBox
	Public WithEvents chkMatchOCR As System.Windows.Forms.CheckBox
	Public WithEvents chkValidate As System.Windows.Forms.CheckBox
	'NOTE: The following procedure is required by the Windows Form Designer
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.chkAutoMatch = New System.Windows.Forms.CheckBox()
		Me.chkMatchOCR = New System.Windows.Forms.CheckBox()
		Me.chkValidate = New System.Windows.Forms.CheckBox()
		Me.SuspendLayout()
		'
		Me.chkAutoMatch.Location = New System.Drawing.Point(16, 16)
		Me.chkAutoMatch.Size = New System.Drawing.Size(300, 20)
		Me.chkAutoMatch.Name = "chkAutoMatch"
		Me.chkAutoMatch.Text = "Automatic matching"
		Me.chkAutoMatch.TabIndex = 0
		Me.chkMatchOCR.Location = New System.Drawing.Point(16, 40)
		Me.chkMatchOCR.Size = New System.Drawing.Size(300, 20)
		Me.chkMatchOCR.Name = "chkMatchOCR"
		Me.chkMatchOCR.Text = "Match OCR-payments"
		Me.chkMatchOCR.TabIndex = 1
		Me.chkValidate.Location = New System.Drawing.Point(16, 64)
		Me.chkValidate.Size = New System.Drawing.Size(300, 20)
		Me.chkValidate.Name = "chkValidate"
		Me.chkValidate.Text = "Validate the format at import"
		Me.chkValidate.TabIndex = 2
		'
		Me.cmdOK.Location = New System.Drawing.Point(146, 100)
		Me.cmdOK.Size = New System.Drawing.Size(81, 25)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Text = "&OK"
		Me.cmdOK.TabIndex = 3
		Me.cmdCancel.Location = New System.Drawing.Point(235, 100)
		Me.cmdCancel.Size = New System.Drawing.Size(81, 25)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Text = "&Cancel"
		Me.cmdCancel.TabIndex = 4
		'
		'frmMatch
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(332, 136)
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkAutoMatch, Me.chkMatchOCR, Me.chkValidate, Me.cmdOK, Me.cmdCancel})
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmMatch"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Setup for matching"
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region
End Class
