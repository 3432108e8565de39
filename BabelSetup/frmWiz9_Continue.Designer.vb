<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWiz9_Continue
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
	Public WithEvents optEnd As System.Windows.Forms.RadioButton
	Public WithEvents optContinueSendProfile As System.Windows.Forms.RadioButton
	Public WithEvents optContinueReturnProfile As System.Windows.Forms.RadioButton
	Public WithEvents CmdBack As System.Windows.Forms.Button
	Public WithEvents CmdNext As System.Windows.Forms.Button
	Public WithEvents CmdCancel As System.Windows.Forms.Button
	Public WithEvents CmdFinish As System.Windows.Forms.Button
	Public WithEvents CmdHelp As System.Windows.Forms.Button
	Public WithEvents _Image1_0 As System.Windows.Forms.PictureBox
	Public WithEvents lblDescr As System.Windows.Forms.Label
	Public WithEvents lblHeading As System.Windows.Forms.Label
	Public WithEvents Image1 As Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.optEnd = New System.Windows.Forms.RadioButton
		Me.optContinueSendProfile = New System.Windows.Forms.RadioButton
		Me.optContinueReturnProfile = New System.Windows.Forms.RadioButton
		Me.CmdBack = New System.Windows.Forms.Button
		Me.CmdNext = New System.Windows.Forms.Button
		Me.CmdCancel = New System.Windows.Forms.Button
		Me.CmdFinish = New System.Windows.Forms.Button
		Me.CmdHelp = New System.Windows.Forms.Button
		Me._Image1_0 = New System.Windows.Forms.PictureBox
		Me.lblDescr = New System.Windows.Forms.Label
		Me.lblHeading = New System.Windows.Forms.Label
		Me.Image1 = New Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray(components)
		Me.lblLine1 = New System.Windows.Forms.Label
		CType(Me._Image1_0, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		Me.optEnd.BackColor = System.Drawing.SystemColors.Window
		Me.optEnd.Cursor = System.Windows.Forms.Cursors.Default
		Me.optEnd.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optEnd.Location = New System.Drawing.Point(200, 136)
		Me.optEnd.Name = "optEnd"
		Me.optEnd.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optEnd.Size = New System.Drawing.Size(313, 25)
		Me.optEnd.TabIndex = 2
		Me.optEnd.TabStop = True
		Me.optEnd.Text = "Avslutt setup"
		Me.optEnd.UseVisualStyleBackColor = False
		Me.optContinueSendProfile.BackColor = System.Drawing.SystemColors.Window
		Me.optContinueSendProfile.Cursor = System.Windows.Forms.Cursors.Default
		Me.optContinueSendProfile.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optContinueSendProfile.Location = New System.Drawing.Point(200, 116)
		Me.optContinueSendProfile.Name = "optContinueSendProfile"
		Me.optContinueSendProfile.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optContinueSendProfile.Size = New System.Drawing.Size(313, 25)
		Me.optContinueSendProfile.TabIndex = 1
		Me.optContinueSendProfile.TabStop = True
		Me.optContinueSendProfile.Text = "Gå videre til NY sendeprofil"
		Me.optContinueSendProfile.UseVisualStyleBackColor = False
		Me.optContinueSendProfile.Visible = False
		Me.optContinueReturnProfile.BackColor = System.Drawing.SystemColors.Window
		Me.optContinueReturnProfile.Cursor = System.Windows.Forms.Cursors.Default
		Me.optContinueReturnProfile.ForeColor = System.Drawing.SystemColors.ControlText
		Me.optContinueReturnProfile.Location = New System.Drawing.Point(200, 96)
		Me.optContinueReturnProfile.Name = "optContinueReturnProfile"
		Me.optContinueReturnProfile.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.optContinueReturnProfile.Size = New System.Drawing.Size(313, 25)
		Me.optContinueReturnProfile.TabIndex = 0
		Me.optContinueReturnProfile.TabStop = True
		Me.optContinueReturnProfile.Text = "Forsett til returprofil"
		Me.optContinueReturnProfile.UseVisualStyleBackColor = False
		Me.optContinueReturnProfile.Visible = False
		Me.CmdBack.BackColor = System.Drawing.SystemColors.Control
		Me.CmdBack.Cursor = System.Windows.Forms.Cursors.Default
		Me.CmdBack.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CmdBack.Location = New System.Drawing.Point(365, 303)
		Me.CmdBack.Name = "CmdBack"
		Me.CmdBack.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CmdBack.Size = New System.Drawing.Size(73, 21)
		Me.CmdBack.TabIndex = 5
		Me.CmdBack.Text = "< &Forrige"
		Me.CmdBack.UseVisualStyleBackColor = False
		Me.CmdNext.BackColor = System.Drawing.SystemColors.Control
		Me.CmdNext.Cursor = System.Windows.Forms.Cursors.Default
		Me.CmdNext.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CmdNext.Location = New System.Drawing.Point(439, 303)
		Me.CmdNext.Name = "CmdNext"
		Me.CmdNext.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CmdNext.Size = New System.Drawing.Size(73, 21)
		Me.CmdNext.TabIndex = 6
		Me.CmdNext.Text = "&Neste >"
		Me.CmdNext.UseVisualStyleBackColor = False
		Me.CmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.CmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.CmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CmdCancel.Location = New System.Drawing.Point(288, 303)
		Me.CmdCancel.Name = "CmdCancel"
		Me.CmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CmdCancel.Size = New System.Drawing.Size(73, 21)
		Me.CmdCancel.TabIndex = 4
		Me.CmdCancel.Text = "&Avbryt"
		Me.CmdCancel.UseVisualStyleBackColor = False
		Me.CmdFinish.BackColor = System.Drawing.SystemColors.Control
		Me.CmdFinish.Cursor = System.Windows.Forms.Cursors.Default
		Me.CmdFinish.Enabled = False
		Me.CmdFinish.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CmdFinish.Location = New System.Drawing.Point(530, 304)
		Me.CmdFinish.Name = "CmdFinish"
		Me.CmdFinish.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CmdFinish.Size = New System.Drawing.Size(73, 21)
		Me.CmdFinish.TabIndex = 0
		Me.CmdFinish.Text = "F&ullfør"
		Me.CmdFinish.UseVisualStyleBackColor = False
		Me.CmdFinish.Visible = False
		Me.optEnd.Checked = True
		Me.CmdHelp.BackColor = System.Drawing.SystemColors.Control
		Me.CmdHelp.Cursor = System.Windows.Forms.Cursors.Default
		Me.CmdHelp.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CmdHelp.Location = New System.Drawing.Point(144, 303)
		Me.CmdHelp.Name = "CmdHelp"
		Me.CmdHelp.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CmdHelp.Size = New System.Drawing.Size(73, 21)
		Me.CmdHelp.TabIndex = 3
		Me.CmdHelp.Text = "&Hjelp"
		Me.CmdHelp.UseVisualStyleBackColor = False
		Me._Image1_0.Cursor = System.Windows.Forms.Cursors.Default
		Image1.SetIndex(Me._Image1_0, CType(0, Short))
		Me._Image1_0.Location = New System.Drawing.Point(131, 248)
		Me._Image1_0.Name = "_Image1_0"
		Me._Image1_0.Size = New System.Drawing.Size(20, 24)
		Me._Image1_0.TabIndex = 8
		Me._Image1_0.TabStop = False
		Me.lblDescr.BackColor = System.Drawing.SystemColors.Control
		Me.lblDescr.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblDescr.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblDescr.Location = New System.Drawing.Point(200, 53)
		Me.lblDescr.Name = "lblDescr"
		Me.lblDescr.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblDescr.Size = New System.Drawing.Size(385, 40)
		Me.lblDescr.TabIndex = 9
		Me.lblDescr.Text = "Det vil nå være naturlig å fortsette med å lage en returprofil, for å angi verdier" & _
		" for returfiler fra bank. Du kan imidlertid også fortsette med å lage en ny sende" & _
		"profil, eller du kan avslutte."
		Me.lblDescr.Visible = False
		Me.lblHeading.BackColor = System.Drawing.SystemColors.Control
		Me.lblHeading.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblHeading.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblHeading.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblHeading.Location = New System.Drawing.Point(200, 17)
		Me.lblHeading.Name = "lblHeading"
		Me.lblHeading.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblHeading.Size = New System.Drawing.Size(393, 17)
		Me.lblHeading.TabIndex = 8
		Me.lblHeading.Text = "Skal vi fortsette med returprofil ?"
		Me.lblLine1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblLine1.Location = New System.Drawing.Point(14, 297)
		Me.lblLine1.Name = "lblLine1"
		Me.lblLine1.Size = New System.Drawing.Size(595, 1)
		Me.lblLine1.TabIndex = 80
		Me.lblLine1.Text = "Label1"
		Me.AcceptButton = Me.CmdNext
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(622, 335)
		Me.Controls.Add(Me.lblLine1)
		Me.Controls.Add(Me.optEnd)
		Me.Controls.Add(Me.optContinueSendProfile)
		Me.Controls.Add(Me.optContinueReturnProfile)
		Me.Controls.Add(Me.CmdBack)
		Me.Controls.Add(Me.CmdNext)
		Me.Controls.Add(Me.CmdCancel)
		Me.Controls.Add(Me.CmdFinish)
		Me.Controls.Add(Me.CmdHelp)
		Me.Controls.Add(Me._Image1_0)
		Me.Controls.Add(Me.lblDescr)
		Me.Controls.Add(Me.lblHeading)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmWiz9_Continue"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Fortsett med returprofil ?"
		CType(Me._Image1_0, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents lblLine1 As System.Windows.Forms.Label
#End Region 
End Class
