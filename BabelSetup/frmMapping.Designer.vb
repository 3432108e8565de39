<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmMapping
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
	Public WithEvents lblMappingFile As System.Windows.Forms.Label
	Public WithEvents txtMappingFile As System.Windows.Forms.TextBox
	Public WithEvents cmdFileOpen As System.Windows.Forms.Button
	Public WithEvents lblFileType As System.Windows.Forms.Label
	Public WithEvents cmbFileType As System.Windows.Forms.ComboBox
	'NOTE: The following procedure is required by the Windows Form Designer
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.lblMappingFile = New System.Windows.Forms.Label()
		Me.txtMappingFile = New System.Windows.Forms.TextBox()
		Me.cmdFileOpen = New System.Windows.Forms.Button()
		Me.lblFileType = New System.Windows.Forms.Label()
		Me.cmbFileType = New System.Windows.Forms.ComboBox()
		Me.SuspendLayout()
		'
		Me.lblMappingFile.Location = New System.Drawing.Point(16, 19)
		Me.lblMappingFile.Size = New System.Drawing.Size(130, 16)
		Me.lblMappingFile.Name = "lblMappingFile"
		Me.lblMappingFile.Text = "Mapping file"
		Me.txtMappingFile.Location = New System.Drawing.Point(150, 16)
		Me.txtMappingFile.Size = New System.Drawing.Size(240, 20)
		Me.txtMappingFile.Name = "txtMappingFile"
		Me.txtMappingFile.TabIndex = 0
		Me.cmdFileOpen.Location = New System.Drawing.Point(396, 14)
		Me.cmdFileOpen.Size = New System.Drawing.Size(24, 24)
		Me.cmdFileOpen.Name = "cmdFileOpen"
		Me.cmdFileOpen.Text = "..."
		Me.cmdFileOpen.TabIndex = 1
		Me.lblFileType.Location = New System.Drawing.Point(16, 48)
		Me.lblFileType.Size = New System.Drawing.Size(130, 16)
		Me.lblFileType.Name = "lblFileType"
		Me.lblFileType.Text = "File type"
		Me.cmbFileType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbFileType.Location = New System.Drawing.Point(150, 45)
		Me.cmbFileType.Size = New System.Drawing.Size(160, 21)
		Me.cmbFileType.Name = "cmbFileType"
		Me.cmbFileType.TabIndex = 2
		'
		Me.cmdOK.Location = New System.Drawing.Point(250, 84)
		Me.cmdOK.Size = New System.Drawing.Size(81, 25)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Text = "&OK"
		Me.cmdOK.TabIndex = 3
		Me.cmdCancel.Location = New System.Drawing.Point(339, 84)
		Me.cmdCancel.Size = New System.Drawing.Size(81, 25)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Text = "&Cancel"
		Me.cmdCancel.TabIndex = 4
		'
		'frmMapping
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(436, 120)
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblMappingFile, Me.txtMappingFile, Me.cmdFileOpen, Me.lblFileType, Me.cmbFileType, Me.cmdOK, Me.cmdCancel})
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmMapping"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "Mapping"
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region
End Class
