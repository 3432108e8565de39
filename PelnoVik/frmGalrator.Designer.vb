<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGalrator

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
    Public WithEvents lblAccount As System.Windows.Forms.Label
    Public WithEvents txtAccount As System.Windows.Forms.TextBox
    Public WithEvents cmdSearch As System.Windows.Forms.Button
    Public WithEvents lstResult As System.Windows.Forms.ListBox
    Public WithEvents cmdClose As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblAccount = New System.Windows.Forms.Label()
        Me.txtAccount = New System.Windows.Forms.TextBox()
        Me.cmdSearch = New System.Windows.Forms.Button()
        Me.lstResult = New System.Windows.Forms.ListBox()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblAccount
        '
        Me.lblAccount.Location = New System.Drawing.Point(16, 19)
        Me.lblAccount.Name = "lblAccount"
        Me.lblAccount.Size = New System.Drawing.Size(120, 17)
        Me.lblAccount.Text = "Kontonummer:"
        '
        'txtAccount
        '
        Me.txtAccount.Location = New System.Drawing.Point(140, 16)
        Me.txtAccount.Name = "txtAccount"
        Me.txtAccount.Size = New System.Drawing.Size(200, 20)
        Me.txtAccount.TabIndex = 0
        '
        'cmdSearch
        '
        Me.cmdSearch.Location = New System.Drawing.Point(352, 14)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.Size = New System.Drawing.Size(88, 24)
        Me.cmdSearch.TabIndex = 1
        Me.cmdSearch.Text = "Søk"
        '
        'lstResult
        '
        Me.lstResult.Location = New System.Drawing.Point(16, 48)
        Me.lstResult.Name = "lstResult"
        Me.lstResult.Size = New System.Drawing.Size(424, 186)
        Me.lstResult.TabIndex = 2
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(352, 244)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(88, 24)
        Me.cmdClose.TabIndex = 3
        Me.cmdClose.Text = "50115 - Lukk"
        '
        'frmGalrator
        '
        Me.AcceptButton = Me.cmdSearch
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(456, 280)
        Me.Controls.Add(Me.lblAccount)
        Me.Controls.Add(Me.txtAccount)
        Me.Controls.Add(Me.cmdSearch)
        Me.Controls.Add(Me.lstResult)
        Me.Controls.Add(Me.cmdClose)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGalrator"
        Me.ShowInTaskbar = False
        Me.Text = "Galrator: Søk etter kontonummer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
