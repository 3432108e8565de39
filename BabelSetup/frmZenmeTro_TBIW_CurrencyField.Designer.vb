<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
Partial Class frmZENMETRO_TBIW_CurrencyField
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.lblDescription = New System.Windows.Forms.Label()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.CmdCancel = New System.Windows.Forms.Button()
		Me.lblCode = New System.Windows.Forms.Label()
		Me.cmbCode = New System.Windows.Forms.ComboBox()
		Me.lblLine1 = New System.Windows.Forms.Label()
		Me.SuspendLayout()
		'
		'lblDescription
		'
		Me.lblDescription.BackColor = System.Drawing.SystemColors.Control
		Me.lblDescription.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblDescription.Location = New System.Drawing.Point(168, -21)
		Me.lblDescription.Name = "lblDescription"
		Me.lblDescription.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblDescription.Size = New System.Drawing.Size(334, 89)
		Me.lblDescription.TabIndex = 13
		Me.lblDescription.Text = "60441 - This standard code and text will ....."
		'
		'cmdOK
		'
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Location = New System.Drawing.Point(505, 147)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.Size = New System.Drawing.Size(73, 21)
		Me.cmdOK.TabIndex = 12
		Me.cmdOK.Text = "&OK"
		Me.cmdOK.UseVisualStyleBackColor = False
		'
		'CmdCancel
		'
		Me.CmdCancel.BackColor = System.Drawing.SystemColors.Control
		Me.CmdCancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.CmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CmdCancel.Location = New System.Drawing.Point(425, 147)
		Me.CmdCancel.Name = "CmdCancel"
		Me.CmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CmdCancel.Size = New System.Drawing.Size(73, 21)
		Me.CmdCancel.TabIndex = 11
		Me.CmdCancel.TabStop = False
		Me.CmdCancel.Text = "55002-&Avbryt"
		Me.CmdCancel.UseVisualStyleBackColor = False
		'
		'lblCode
		'
		Me.lblCode.BackColor = System.Drawing.SystemColors.Control
		Me.lblCode.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblCode.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblCode.Location = New System.Drawing.Point(168, 83)
		Me.lblCode.Name = "lblCode"
		Me.lblCode.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblCode.Size = New System.Drawing.Size(412, 17)
		Me.lblCode.TabIndex = 9
		Me.lblCode.Text = "60610 - Currencyfield to be used in paymentfiles"
		'
		'cmbCode
		'
		Me.cmbCode.BackColor = System.Drawing.SystemColors.Window
		Me.cmbCode.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmbCode.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cmbCode.Location = New System.Drawing.Point(168, 102)
		Me.cmbCode.Name = "cmbCode"
		Me.cmbCode.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmbCode.Size = New System.Drawing.Size(412, 21)
		Me.cmbCode.TabIndex = 15
		'
		'lblLine1
		'
		Me.lblLine1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblLine1.Location = New System.Drawing.Point(10, 136)
		Me.lblLine1.Name = "lblLine1"
		Me.lblLine1.Size = New System.Drawing.Size(590, 1)
		Me.lblLine1.TabIndex = 57
		Me.lblLine1.Text = "Label1"
		'
		'frmZENMETRO_TBIW_CurrencyField
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(612, 183)
		Me.Controls.Add(Me.lblLine1)
		Me.Controls.Add(Me.cmbCode)
		Me.Controls.Add(Me.lblDescription)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.CmdCancel)
		Me.Controls.Add(Me.lblCode)
		Me.Name = "frmZENMETRO_TBIW_CurrencyField"
		Me.Text = "frmZENMETRO_TBIW_CurrencyField"
		Me.ResumeLayout(False)

	End Sub
	Public WithEvents lblDescription As System.Windows.Forms.Label
	Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents CmdCancel As System.Windows.Forms.Button
	Public WithEvents lblCode As System.Windows.Forms.Label
	Public WithEvents cmbCode As System.Windows.Forms.ComboBox
	Friend WithEvents lblLine1 As System.Windows.Forms.Label
End Class
