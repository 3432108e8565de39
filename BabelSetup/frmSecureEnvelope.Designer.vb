<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmSecureEnvelope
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
	Public WithEvents chkSecureEnvelope As System.Windows.Forms.CheckBox
	Public WithEvents chkGZIP As System.Windows.Forms.CheckBox
	Public WithEvents lblSenderID As System.Windows.Forms.Label
	Public WithEvents txtSenderID As System.Windows.Forms.TextBox
	Public WithEvents lblfilenamePublicKey As System.Windows.Forms.Label
	Public WithEvents txtfilenamePublicKey As System.Windows.Forms.TextBox
	Public WithEvents cmdFileOpen As System.Windows.Forms.Button
	Public WithEvents lblPassword As System.Windows.Forms.Label
	Public WithEvents txtPassword As System.Windows.Forms.TextBox
	'NOTE: The following procedure is required by the Windows Form Designer
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.chkSecureEnvelope = New System.Windows.Forms.CheckBox()
		Me.chkGZIP = New System.Windows.Forms.CheckBox()
		Me.lblSenderID = New System.Windows.Forms.Label()
		Me.txtSenderID = New System.Windows.Forms.TextBox()
		Me.lblfilenamePublicKey = New System.Windows.Forms.Label()
		Me.txtfilenamePublicKey = New System.Windows.Forms.TextBox()
		Me.cmdFileOpen = New System.Windows.Forms.Button()
		Me.lblPassword = New System.Windows.Forms.Label()
		Me.txtPassword = New System.Windows.Forms.TextBox()
		Me.SuspendLayout()
		'
		Me.chkSecureEnvelope.Location = New System.Drawing.Point(16, 16)
		Me.chkSecureEnvelope.Size = New System.Drawing.Size(250, 20)
		Me.chkSecureEnvelope.Name = "chkSecureEnvelope"
		Me.chkSecureEnvelope.Text = "Secure envelope"
		Me.chkSecureEnvelope.TabIndex = 0
		Me.chkGZIP.Location = New System.Drawing.Point(16, 40)
		Me.chkGZIP.Size = New System.Drawing.Size(250, 20)
		Me.chkGZIP.Name = "chkGZIP"
		Me.chkGZIP.Text = "GZIP"
		Me.chkGZIP.TabIndex = 1
		Me.lblSenderID.Location = New System.Drawing.Point(16, 74)
		Me.lblSenderID.Size = New System.Drawing.Size(130, 16)
		Me.lblSenderID.Name = "lblSenderID"
		Me.lblSenderID.Text = "Sender ID"
		Me.txtSenderID.Location = New System.Drawing.Point(150, 71)
		Me.txtSenderID.Size = New System.Drawing.Size(270, 20)
		Me.txtSenderID.Name = "txtSenderID"
		Me.txtSenderID.TabIndex = 2
		Me.lblfilenamePublicKey.Location = New System.Drawing.Point(16, 100)
		Me.lblfilenamePublicKey.Size = New System.Drawing.Size(130, 16)
		Me.lblfilenamePublicKey.Name = "lblfilenamePublicKey"
		Me.lblfilenamePublicKey.Text = "Certificate file"
		Me.txtfilenamePublicKey.Location = New System.Drawing.Point(150, 97)
		Me.txtfilenamePublicKey.Size = New System.Drawing.Size(240, 20)
		Me.txtfilenamePublicKey.Name = "txtfilenamePublicKey"
		Me.txtfilenamePublicKey.TabIndex = 3
		Me.cmdFileOpen.Location = New System.Drawing.Point(396, 95)
		Me.cmdFileOpen.Size = New System.Drawing.Size(24, 24)
		Me.cmdFileOpen.Name = "cmdFileOpen"
		Me.cmdFileOpen.Text = "..."
		Me.cmdFileOpen.TabIndex = 4
		Me.lblPassword.Location = New System.Drawing.Point(16, 126)
		Me.lblPassword.Size = New System.Drawing.Size(130, 16)
		Me.lblPassword.Name = "lblPassword"
		Me.lblPassword.Text = "Password"
		Me.txtPassword.Location = New System.Drawing.Point(150, 123)
		Me.txtPassword.Size = New System.Drawing.Size(270, 20)
		Me.txtPassword.Name = "txtPassword"
		Me.txtPassword.PasswordChar = "*"c
		Me.txtPassword.TabIndex = 5
		'
		Me.cmdOK.Location = New System.Drawing.Point(250, 160)
		Me.cmdOK.Size = New System.Drawing.Size(81, 25)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Text = "&OK"
		Me.cmdOK.TabIndex = 6
		Me.cmdCancel.Location = New System.Drawing.Point(339, 160)
		Me.cmdCancel.Size = New System.Drawing.Size(81, 25)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Text = "&Cancel"
		Me.cmdCancel.TabIndex = 7
		'
		'frmSecureEnvelope
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(436, 196)
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkSecureEnvelope, Me.chkGZIP, Me.lblSenderID, Me.txtSenderID, Me.lblfilenamePublicKey, Me.txtfilenamePublicKey, Me.cmdFileOpen, Me.lblPassword, Me.txtPassword, Me.cmdOK, Me.cmdCancel})
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmSecureEnvelope"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Secure envelope"
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region
End Class
