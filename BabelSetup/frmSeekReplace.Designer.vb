<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSeekReplace
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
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
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
		Me.OK_Button = New System.Windows.Forms.Button
		Me.Cancel_Button = New System.Windows.Forms.Button
		Me.lblSeekFor = New System.Windows.Forms.Label
		Me.lblReplaceWith = New System.Windows.Forms.Label
		Me.txtSeekFor = New System.Windows.Forms.TextBox
		Me.txtReplaceWith = New System.Windows.Forms.TextBox
		Me.TableLayoutPanel1.SuspendLayout()
		Me.SuspendLayout()
		'
		'TableLayoutPanel1
		'
		Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.TableLayoutPanel1.ColumnCount = 2
		Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
		Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
		Me.TableLayoutPanel1.Location = New System.Drawing.Point(237, 88)
		Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
		Me.TableLayoutPanel1.RowCount = 1
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
		Me.TableLayoutPanel1.TabIndex = 0
		'
		'OK_Button
		'
		Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
		Me.OK_Button.Location = New System.Drawing.Point(3, 3)
		Me.OK_Button.Name = "OK_Button"
		Me.OK_Button.Size = New System.Drawing.Size(67, 23)
		Me.OK_Button.TabIndex = 0
		Me.OK_Button.Text = "&OK"
		'
		'Cancel_Button
		'
		Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
		Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
		Me.Cancel_Button.Name = "Cancel_Button"
		Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
		Me.Cancel_Button.TabIndex = 1
		Me.Cancel_Button.Text = "55002-Cancel"
		'
		'lblSeekFor
		'
		Me.lblSeekFor.AutoSize = True
		Me.lblSeekFor.Location = New System.Drawing.Point(17, 27)
		Me.lblSeekFor.Name = "lblSeekFor"
		Me.lblSeekFor.Size = New System.Drawing.Size(60, 13)
		Me.lblSeekFor.TabIndex = 1
		Me.lblSeekFor.Text = "60640-Find"
		'
		'lblReplaceWith
		'
		Me.lblReplaceWith.AutoSize = True
		Me.lblReplaceWith.Location = New System.Drawing.Point(17, 57)
		Me.lblReplaceWith.Name = "lblReplaceWith"
		Me.lblReplaceWith.Size = New System.Drawing.Size(102, 13)
		Me.lblReplaceWith.TabIndex = 2
		Me.lblReplaceWith.Text = "60641-Replace with"
		'
		'txtSeekFor
		'
		Me.txtSeekFor.Location = New System.Drawing.Point(187, 27)
		Me.txtSeekFor.Name = "txtSeekFor"
		Me.txtSeekFor.Size = New System.Drawing.Size(193, 20)
		Me.txtSeekFor.TabIndex = 3
		'
		'txtReplaceWith
		'
		Me.txtReplaceWith.Location = New System.Drawing.Point(187, 53)
		Me.txtReplaceWith.Name = "txtReplaceWith"
		Me.txtReplaceWith.Size = New System.Drawing.Size(193, 20)
		Me.txtReplaceWith.TabIndex = 4
		'
		'frmSeekReplace
		'
		Me.AcceptButton = Me.OK_Button
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.Cancel_Button
		Me.ClientSize = New System.Drawing.Size(395, 129)
		Me.Controls.Add(Me.txtReplaceWith)
		Me.Controls.Add(Me.txtSeekFor)
		Me.Controls.Add(Me.lblReplaceWith)
		Me.Controls.Add(Me.lblSeekFor)
		Me.Controls.Add(Me.TableLayoutPanel1)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmSeekReplace"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "60639-Replace"
		Me.TableLayoutPanel1.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
	Friend WithEvents OK_Button As System.Windows.Forms.Button
	Friend WithEvents Cancel_Button As System.Windows.Forms.Button
	Friend WithEvents lblSeekFor As System.Windows.Forms.Label
	Friend WithEvents lblReplaceWith As System.Windows.Forms.Label
	Friend WithEvents txtSeekFor As System.Windows.Forms.TextBox
	Friend WithEvents txtReplaceWith As System.Windows.Forms.TextBox
#End Region 
End Class
