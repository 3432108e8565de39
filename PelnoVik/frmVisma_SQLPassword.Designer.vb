<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVisma_SQLPassword
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents lblPassword As System.Windows.Forms.Label
	Public WithEvents cmdSave As System.Windows.Forms.Button
	Public WithEvents txtPassword As System.Windows.Forms.TextBox
	Public WithEvents cmdClose As System.Windows.Forms.Button
	Public WithEvents lblUserID As System.Windows.Forms.Label
	Public WithEvents txtUserID As System.Windows.Forms.TextBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmVisma_SQLPassword))
		Me.lblPassword = New System.Windows.Forms.Label
		Me.cmdSave = New System.Windows.Forms.Button
		Me.txtPassword = New System.Windows.Forms.TextBox
		Me.cmdClose = New System.Windows.Forms.Button
		Me.lblUserID = New System.Windows.Forms.Label
		Me.txtUserID = New System.Windows.Forms.TextBox
		Me.chkWindowsAuthentication = New System.Windows.Forms.CheckBox
		Me.txtPassword2 = New System.Windows.Forms.TextBox
		Me.lblPassword2 = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'lblPassword
		'
		Me.lblPassword.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
		Me.lblPassword.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblPassword.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblPassword.Location = New System.Drawing.Point(13, 177)
		Me.lblPassword.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.lblPassword.Name = "lblPassword"
		Me.lblPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblPassword.Size = New System.Drawing.Size(341, 17)
		Me.lblPassword.TabIndex = 7
		Me.lblPassword.Text = "61020-Passord for SQL bruker i Visma database"
		'
		'cmdSave
		'
		Me.cmdSave.BackColor = System.Drawing.SystemColors.Control
		Me.cmdSave.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdSave.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdSave.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdSave.Location = New System.Drawing.Point(111, 293)
		Me.cmdSave.Margin = New System.Windows.Forms.Padding(4)
		Me.cmdSave.Name = "cmdSave"
		Me.cmdSave.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdSave.Size = New System.Drawing.Size(133, 30)
		Me.cmdSave.TabIndex = 3
		Me.cmdSave.Text = "55034 - Lagre"
		Me.cmdSave.UseVisualStyleBackColor = False
		'
		'txtPassword
		'
		Me.txtPassword.AcceptsReturn = True
		Me.txtPassword.BackColor = System.Drawing.SystemColors.Window
		Me.txtPassword.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.txtPassword.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtPassword.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtPassword.Location = New System.Drawing.Point(16, 202)
		Me.txtPassword.Margin = New System.Windows.Forms.Padding(4)
		Me.txtPassword.MaxLength = 30
		Me.txtPassword.Name = "txtPassword"
		Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
		Me.txtPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtPassword.Size = New System.Drawing.Size(297, 22)
		Me.txtPassword.TabIndex = 1
		'
		'cmdClose
		'
		Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
		Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdClose.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdClose.Location = New System.Drawing.Point(252, 293)
		Me.cmdClose.Margin = New System.Windows.Forms.Padding(4)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdClose.Size = New System.Drawing.Size(133, 30)
		Me.cmdClose.TabIndex = 4
		Me.cmdClose.Text = "50115 - Lukk"
		Me.cmdClose.UseVisualStyleBackColor = False
		'
		'lblUserID
		'
		Me.lblUserID.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
		Me.lblUserID.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblUserID.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblUserID.Location = New System.Drawing.Point(13, 107)
		Me.lblUserID.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.lblUserID.Name = "lblUserID"
		Me.lblUserID.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblUserID.Size = New System.Drawing.Size(341, 16)
		Me.lblUserID.TabIndex = 9
		Me.lblUserID.Text = "61021-BrukerID for SQL bruker i Visma database"
		'
		'txtUserID
		'
		Me.txtUserID.AcceptsReturn = True
		Me.txtUserID.BackColor = System.Drawing.SystemColors.Window
		Me.txtUserID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.txtUserID.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtUserID.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtUserID.Location = New System.Drawing.Point(16, 133)
		Me.txtUserID.Margin = New System.Windows.Forms.Padding(4)
		Me.txtUserID.MaxLength = 30
		Me.txtUserID.Name = "txtUserID"
		Me.txtUserID.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtUserID.Size = New System.Drawing.Size(297, 22)
		Me.txtUserID.TabIndex = 0
		'
		'chkWindowsAuthentication
		'
		Me.chkWindowsAuthentication.AutoSize = True
		Me.chkWindowsAuthentication.Location = New System.Drawing.Point(16, 60)
		Me.chkWindowsAuthentication.Name = "chkWindowsAuthentication"
		Me.chkWindowsAuthentication.Size = New System.Drawing.Size(224, 21)
		Me.chkWindowsAuthentication.TabIndex = 5
		Me.chkWindowsAuthentication.Text = "61023-Windows authentication"
		Me.chkWindowsAuthentication.UseVisualStyleBackColor = True
		'
		'txtPassword2
		'
		Me.txtPassword2.AcceptsReturn = True
		Me.txtPassword2.BackColor = System.Drawing.SystemColors.Window
		Me.txtPassword2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.txtPassword2.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.txtPassword2.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtPassword2.Location = New System.Drawing.Point(16, 259)
		Me.txtPassword2.Margin = New System.Windows.Forms.Padding(4)
		Me.txtPassword2.MaxLength = 30
		Me.txtPassword2.Name = "txtPassword2"
		Me.txtPassword2.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
		Me.txtPassword2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.txtPassword2.Size = New System.Drawing.Size(297, 22)
		Me.txtPassword2.TabIndex = 2
		'
		'lblPassword2
		'
		Me.lblPassword2.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
		Me.lblPassword2.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblPassword2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblPassword2.Location = New System.Drawing.Point(13, 234)
		Me.lblPassword2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.lblPassword2.Name = "lblPassword2"
		Me.lblPassword2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblPassword2.Size = New System.Drawing.Size(341, 17)
		Me.lblPassword2.TabIndex = 11
		Me.lblPassword2.Text = "61025 - Bekreft passord"
		'
		'frmVisma_SQLPassword
		'
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
		Me.ClientSize = New System.Drawing.Size(397, 335)
		Me.ControlBox = False
		Me.Controls.Add(Me.txtPassword2)
		Me.Controls.Add(Me.lblPassword2)
		Me.Controls.Add(Me.chkWindowsAuthentication)
		Me.Controls.Add(Me.txtUserID)
		Me.Controls.Add(Me.lblUserID)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.txtPassword)
		Me.Controls.Add(Me.cmdSave)
		Me.Controls.Add(Me.lblPassword)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MinimizeBox = False
		Me.Name = "frmVisma_SQLPassword"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "35320-SQL Password"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents chkWindowsAuthentication As System.Windows.Forms.CheckBox
	Public WithEvents txtPassword2 As System.Windows.Forms.TextBox
	Public WithEvents lblPassword2 As System.Windows.Forms.Label
#End Region 
End Class
