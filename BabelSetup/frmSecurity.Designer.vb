<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmSecurity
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
	Public WithEvents chkEncrypt As System.Windows.Forms.CheckBox
	Public WithEvents chkSign As System.Windows.Forms.CheckBox
	Public WithEvents chkConfidential As System.Windows.Forms.CheckBox
	Public WithEvents lblfilenamePublicKey As System.Windows.Forms.Label
	Public WithEvents txtfilenamePublicKey As System.Windows.Forms.TextBox
	Public WithEvents lblUserid As System.Windows.Forms.Label
	Public WithEvents txtUserid As System.Windows.Forms.TextBox
	Public WithEvents lblPassword As System.Windows.Forms.Label
	Public WithEvents txtPassword As System.Windows.Forms.TextBox
	Public WithEvents lblCypher As System.Windows.Forms.Label
	Public WithEvents cmbCypher As System.Windows.Forms.ComboBox
	Public WithEvents lblHash As System.Windows.Forms.Label
	Public WithEvents cmbHash As System.Windows.Forms.ComboBox
	Public WithEvents lblCompression As System.Windows.Forms.Label
	Public WithEvents cmbCompression As System.Windows.Forms.ComboBox
	Public WithEvents lblFilenameBankPublicKey As System.Windows.Forms.Label
	Public WithEvents txtFilenameBankPublicKey As System.Windows.Forms.TextBox
	Public WithEvents cmdFileOpen As System.Windows.Forms.Button
	Public WithEvents lblKeyCreationDate As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.chkEncrypt = New System.Windows.Forms.CheckBox()
		Me.chkSign = New System.Windows.Forms.CheckBox()
		Me.chkConfidential = New System.Windows.Forms.CheckBox()
		Me.lblfilenamePublicKey = New System.Windows.Forms.Label()
		Me.txtfilenamePublicKey = New System.Windows.Forms.TextBox()
		Me.lblUserid = New System.Windows.Forms.Label()
		Me.txtUserid = New System.Windows.Forms.TextBox()
		Me.lblPassword = New System.Windows.Forms.Label()
		Me.txtPassword = New System.Windows.Forms.TextBox()
		Me.lblCypher = New System.Windows.Forms.Label()
		Me.cmbCypher = New System.Windows.Forms.ComboBox()
		Me.lblHash = New System.Windows.Forms.Label()
		Me.cmbHash = New System.Windows.Forms.ComboBox()
		Me.lblCompression = New System.Windows.Forms.Label()
		Me.cmbCompression = New System.Windows.Forms.ComboBox()
		Me.lblFilenameBankPublicKey = New System.Windows.Forms.Label()
		Me.txtFilenameBankPublicKey = New System.Windows.Forms.TextBox()
		Me.cmdFileOpen = New System.Windows.Forms.Button()
		Me.lblKeyCreationDate = New System.Windows.Forms.Label()
		Me.SuspendLayout()
		'
		Me.chkEncrypt.Location = New System.Drawing.Point(16, 16)
		Me.chkEncrypt.Size = New System.Drawing.Size(200, 20)
		Me.chkEncrypt.Name = "chkEncrypt"
		Me.chkEncrypt.Text = "Encrypt"
		Me.chkEncrypt.TabIndex = 0
		Me.chkSign.Location = New System.Drawing.Point(16, 40)
		Me.chkSign.Size = New System.Drawing.Size(200, 20)
		Me.chkSign.Name = "chkSign"
		Me.chkSign.Text = "Sign"
		Me.chkSign.TabIndex = 1
		Me.chkConfidential.Location = New System.Drawing.Point(16, 64)
		Me.chkConfidential.Size = New System.Drawing.Size(200, 20)
		Me.chkConfidential.Name = "chkConfidential"
		Me.chkConfidential.Text = "Confidential"
		Me.chkConfidential.TabIndex = 2
		'
		Me.lblfilenamePublicKey.Location = New System.Drawing.Point(16, 98)
		Me.lblfilenamePublicKey.Size = New System.Drawing.Size(130, 16)
		Me.lblfilenamePublicKey.Name = "lblfilenamePublicKey"
		Me.lblfilenamePublicKey.Text = "Public key file"
		Me.txtfilenamePublicKey.Location = New System.Drawing.Point(150, 95)
		Me.txtfilenamePublicKey.Size = New System.Drawing.Size(270, 20)
		Me.txtfilenamePublicKey.Name = "txtfilenamePublicKey"
		Me.txtfilenamePublicKey.TabIndex = 3
		Me.lblUserid.Location = New System.Drawing.Point(16, 124)
		Me.lblUserid.Size = New System.Drawing.Size(130, 16)
		Me.lblUserid.Name = "lblUserid"
		Me.lblUserid.Text = "User ID"
		Me.txtUserid.Location = New System.Drawing.Point(150, 121)
		Me.txtUserid.Size = New System.Drawing.Size(270, 20)
		Me.txtUserid.Name = "txtUserid"
		Me.txtUserid.TabIndex = 4
		Me.lblPassword.Location = New System.Drawing.Point(16, 150)
		Me.lblPassword.Size = New System.Drawing.Size(130, 16)
		Me.lblPassword.Name = "lblPassword"
		Me.lblPassword.Text = "Password"
		Me.txtPassword.Location = New System.Drawing.Point(150, 147)
		Me.txtPassword.Size = New System.Drawing.Size(270, 20)
		Me.txtPassword.Name = "txtPassword"
		Me.txtPassword.PasswordChar = "*"c
		Me.txtPassword.TabIndex = 5
		'
		Me.lblCypher.Location = New System.Drawing.Point(16, 182)
		Me.lblCypher.Size = New System.Drawing.Size(130, 16)
		Me.lblCypher.Name = "lblCypher"
		Me.lblCypher.Text = "Cypher"
		Me.cmbCypher.Location = New System.Drawing.Point(150, 179)
		Me.cmbCypher.Size = New System.Drawing.Size(150, 21)
		Me.cmbCypher.Name = "cmbCypher"
		Me.cmbCypher.TabIndex = 6
		Me.lblHash.Location = New System.Drawing.Point(16, 208)
		Me.lblHash.Size = New System.Drawing.Size(130, 16)
		Me.lblHash.Name = "lblHash"
		Me.lblHash.Text = "Hash"
		Me.cmbHash.Location = New System.Drawing.Point(150, 205)
		Me.cmbHash.Size = New System.Drawing.Size(150, 21)
		Me.cmbHash.Name = "cmbHash"
		Me.cmbHash.TabIndex = 7
		Me.lblCompression.Location = New System.Drawing.Point(16, 234)
		Me.lblCompression.Size = New System.Drawing.Size(130, 16)
		Me.lblCompression.Name = "lblCompression"
		Me.lblCompression.Text = "Compression"
		Me.cmbCompression.Location = New System.Drawing.Point(150, 231)
		Me.cmbCompression.Size = New System.Drawing.Size(150, 21)
		Me.cmbCompression.Name = "cmbCompression"
		Me.cmbCompression.TabIndex = 8
		'
		Me.lblFilenameBankPublicKey.Location = New System.Drawing.Point(16, 268)
		Me.lblFilenameBankPublicKey.Size = New System.Drawing.Size(130, 16)
		Me.lblFilenameBankPublicKey.Name = "lblFilenameBankPublicKey"
		Me.lblFilenameBankPublicKey.Text = "Bank's public key file"
		Me.txtFilenameBankPublicKey.Location = New System.Drawing.Point(150, 265)
		Me.txtFilenameBankPublicKey.Size = New System.Drawing.Size(240, 20)
		Me.txtFilenameBankPublicKey.Name = "txtFilenameBankPublicKey"
		Me.txtFilenameBankPublicKey.TabIndex = 9
		Me.cmdFileOpen.Location = New System.Drawing.Point(396, 263)
		Me.cmdFileOpen.Size = New System.Drawing.Size(24, 24)
		Me.cmdFileOpen.Name = "cmdFileOpen"
		Me.cmdFileOpen.Text = "..."
		Me.cmdFileOpen.TabIndex = 10
		Me.lblKeyCreationDate.Location = New System.Drawing.Point(16, 296)
		Me.lblKeyCreationDate.Size = New System.Drawing.Size(404, 16)
		Me.lblKeyCreationDate.Name = "lblKeyCreationDate"
		'
		Me.cmdOK.Location = New System.Drawing.Point(250, 326)
		Me.cmdOK.Size = New System.Drawing.Size(81, 25)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Text = "&OK"
		Me.cmdOK.TabIndex = 11
		Me.cmdCancel.Location = New System.Drawing.Point(339, 326)
		Me.cmdCancel.Size = New System.Drawing.Size(81, 25)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Text = "&Cancel"
		Me.cmdCancel.TabIndex = 12
		'
		'frmSecurity
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(436, 362)
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkEncrypt, Me.chkSign, Me.chkConfidential, Me.lblfilenamePublicKey, Me.txtfilenamePublicKey, Me.lblUserid, Me.txtUserid, Me.lblPassword, Me.txtPassword, Me.lblCypher, Me.cmbCypher, Me.lblHash, Me.cmbHash, Me.lblCompression, Me.cmbCompression, Me.lblFilenameBankPublicKey, Me.txtFilenameBankPublicKey, Me.cmdFileOpen, Me.lblKeyCreationDate, Me.cmdOK, Me.cmdCancel})
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmSecurity"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Security"
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region
End Class
