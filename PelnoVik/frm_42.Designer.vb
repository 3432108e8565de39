<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_42
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing Then
				If Not components Is Nothing Then
					components.Dispose()
				End If
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Friend WithEvents cmd_42 As System.Windows.Forms.Button
	Public WithEvents lbl_42 As System.Windows.Forms.Label
	Public WithEvents lblHitchhicker As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_42))
		Me.cmd_42 = New System.Windows.Forms.Button
		Me.lbl_42 = New System.Windows.Forms.Label
		Me.lblHitchhicker = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'cmd_42
		'
		Me.cmd_42.BackColor = System.Drawing.Color.FromArgb(CType(CType(254, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(21, Byte), Integer))
		Me.cmd_42.Font = New System.Drawing.Font("Mistral", 96.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmd_42.Location = New System.Drawing.Point(13, 12)
		Me.cmd_42.Name = "cmd_42"
		Me.cmd_42.Size = New System.Drawing.Size(311, 209)
		Me.cmd_42.TabIndex = 0
		Me.cmd_42.Text = "42"
		Me.cmd_42.UseVisualStyleBackColor = False
		'
		'lbl_42
		'
		Me.lbl_42.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.lbl_42.Cursor = System.Windows.Forms.Cursors.Default
		Me.lbl_42.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lbl_42.Location = New System.Drawing.Point(13, 237)
		Me.lbl_42.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.lbl_42.Name = "lbl_42"
		Me.lbl_42.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lbl_42.Size = New System.Drawing.Size(318, 51)
		Me.lbl_42.TabIndex = 10
		Me.lbl_42.Text = "60446 - The answer to the ultimate question of life, the universe and everything" & _
			" is 42."
		'
		'lblHitchhicker
		'
		Me.lblHitchhicker.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.lblHitchhicker.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblHitchhicker.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblHitchhicker.Location = New System.Drawing.Point(13, 283)
		Me.lblHitchhicker.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.lblHitchhicker.Name = "lblHitchhicker"
		Me.lblHitchhicker.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblHitchhicker.Size = New System.Drawing.Size(318, 38)
		Me.lblHitchhicker.TabIndex = 11
		Me.lblHitchhicker.Text = "The Hitchhiker's Guide to the Galaxy, Douglas Adams."
		'
		'frm_42
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(344, 327)
		Me.ControlBox = False
		Me.Controls.Add(Me.lblHitchhicker)
		Me.Controls.Add(Me.lbl_42)
		Me.Controls.Add(Me.cmd_42)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frm_42"
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
