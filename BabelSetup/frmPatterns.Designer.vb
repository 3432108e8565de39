<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmPatterns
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
	Public WithEvents lblExplaination As System.Windows.Forms.Label
	Public WithEvents lstPatterns As System.Windows.Forms.CheckedListBox
	Public WithEvents lblPattern As System.Windows.Forms.Label
	Public WithEvents txtPattern As System.Windows.Forms.TextBox
	Public WithEvents cmdAddPattern As System.Windows.Forms.Button
	Public WithEvents cmdRemovePattern As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.lblExplaination = New System.Windows.Forms.Label()
		Me.lstPatterns = New System.Windows.Forms.CheckedListBox()
		Me.lblPattern = New System.Windows.Forms.Label()
		Me.txtPattern = New System.Windows.Forms.TextBox()
		Me.cmdAddPattern = New System.Windows.Forms.Button()
		Me.cmdRemovePattern = New System.Windows.Forms.Button()
		Me.SuspendLayout()
		'
		Me.lblExplaination.Location = New System.Drawing.Point(16, 12)
		Me.lblExplaination.Size = New System.Drawing.Size(320, 42)
		Me.lblExplaination.Name = "lblExplaination"
		Me.lstPatterns.Location = New System.Drawing.Point(16, 58)
		Me.lstPatterns.Size = New System.Drawing.Size(240, 139)
		Me.lstPatterns.Name = "lstPatterns"
		Me.lstPatterns.TabIndex = 0
		Me.cmdRemovePattern.Location = New System.Drawing.Point(263, 58)
		Me.cmdRemovePattern.Size = New System.Drawing.Size(73, 21)
		Me.cmdRemovePattern.Name = "cmdRemovePattern"
		Me.cmdRemovePattern.Text = "&Delete"
		Me.cmdRemovePattern.TabIndex = 1
		Me.lblPattern.Location = New System.Drawing.Point(16, 208)
		Me.lblPattern.Size = New System.Drawing.Size(60, 16)
		Me.lblPattern.Name = "lblPattern"
		Me.lblPattern.Text = "Pattern:"
		Me.txtPattern.Location = New System.Drawing.Point(80, 205)
		Me.txtPattern.Size = New System.Drawing.Size(176, 20)
		Me.txtPattern.Name = "txtPattern"
		Me.txtPattern.TabIndex = 2
		Me.cmdAddPattern.Location = New System.Drawing.Point(263, 204)
		Me.cmdAddPattern.Size = New System.Drawing.Size(73, 21)
		Me.cmdAddPattern.Name = "cmdAddPattern"
		Me.cmdAddPattern.Text = "Add"
		Me.cmdAddPattern.TabIndex = 3
		'
		Me.cmdOK.Location = New System.Drawing.Point(263, 240)
		Me.cmdOK.Size = New System.Drawing.Size(73, 25)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Text = "&OK"
		Me.cmdOK.TabIndex = 4
		'
		'frmPatterns
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(352, 276)
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblExplaination, Me.lstPatterns, Me.cmdRemovePattern, Me.lblPattern, Me.txtPattern, Me.cmdAddPattern, Me.cmdOK})
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmPatterns"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Patterns"
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region
End Class
