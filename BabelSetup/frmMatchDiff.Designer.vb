<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmMatchDiff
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
	Public WithEvents cmdRemove As System.Windows.Forms.Button
	Public WithEvents lblExplaination As System.Windows.Forms.Label
	Public WithEvents gridDiffs As System.Windows.Forms.DataGridView
	'NOTE: The following procedure is required by the Windows Form Designer
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.cmdRemove = New System.Windows.Forms.Button()
		Me.lblExplaination = New System.Windows.Forms.Label()
		Me.gridDiffs = New System.Windows.Forms.DataGridView()
		CType(Me.gridDiffs, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		Me.lblExplaination.Location = New System.Drawing.Point(16, 12)
		Me.lblExplaination.Size = New System.Drawing.Size(420, 32)
		Me.lblExplaination.Name = "lblExplaination"
		Me.gridDiffs.Location = New System.Drawing.Point(16, 48)
		Me.gridDiffs.Size = New System.Drawing.Size(420, 200)
		Me.gridDiffs.Name = "gridDiffs"
		Me.gridDiffs.TabIndex = 0
		'
		Me.cmdRemove.Location = New System.Drawing.Point(16, 260)
		Me.cmdRemove.Size = New System.Drawing.Size(81, 25)
		Me.cmdRemove.Name = "cmdRemove"
		Me.cmdRemove.Text = "&Delete"
		Me.cmdRemove.TabIndex = 1
		Me.cmdOK.Location = New System.Drawing.Point(266, 260)
		Me.cmdOK.Size = New System.Drawing.Size(81, 25)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Text = "&OK"
		Me.cmdOK.TabIndex = 2
		Me.cmdCancel.Location = New System.Drawing.Point(355, 260)
		Me.cmdCancel.Size = New System.Drawing.Size(81, 25)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Text = "&Cancel"
		Me.cmdCancel.TabIndex = 3
		'
		'frmMatchDiff
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(452, 296)
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblExplaination, Me.gridDiffs, Me.cmdRemove, Me.cmdOK, Me.cmdCancel})
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmMatchDiff"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Deviations"
		CType(Me.gridDiffs, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region
End Class
