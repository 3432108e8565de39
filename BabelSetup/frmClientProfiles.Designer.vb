Option Strict Off
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmClientProfiles
    Inherits System.Windows.Forms.Form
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
    Public WithEvents cmdUnselectAll As System.Windows.Forms.Button
    Public WithEvents cmdUnselectOne As System.Windows.Forms.Button
    Public WithEvents cmdSelectAll As System.Windows.Forms.Button
    Public WithEvents cmdSelectOne As System.Windows.Forms.Button
    Public WithEvents CmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents lstSelected As System.Windows.Forms.ListBox
    Public WithEvents lstPossible As System.Windows.Forms.ListBox
    Public WithEvents lblSelected As System.Windows.Forms.Label
    Public WithEvents lblPossible As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.cmdUnselectAll = New System.Windows.Forms.Button()
        Me.cmdUnselectOne = New System.Windows.Forms.Button()
        Me.cmdSelectAll = New System.Windows.Forms.Button()
        Me.cmdSelectOne = New System.Windows.Forms.Button()
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lstSelected = New System.Windows.Forms.ListBox()
        Me.lstPossible = New System.Windows.Forms.ListBox()
        Me.lblSelected = New System.Windows.Forms.Label()
        Me.lblPossible = New System.Windows.Forms.Label()
        Me.lblLine1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cmdUnselectAll
        '
        Me.cmdUnselectAll.BackColor = System.Drawing.SystemColors.Control
        Me.cmdUnselectAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdUnselectAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdUnselectAll.Location = New System.Drawing.Point(201, 203)
        Me.cmdUnselectAll.Name = "cmdUnselectAll"
        Me.cmdUnselectAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdUnselectAll.Size = New System.Drawing.Size(39, 28)
        Me.cmdUnselectAll.TabIndex = 7
        Me.cmdUnselectAll.Text = "<<-"
        Me.cmdUnselectAll.UseVisualStyleBackColor = False
        '
        'cmdUnselectOne
        '
        Me.cmdUnselectOne.BackColor = System.Drawing.SystemColors.Control
        Me.cmdUnselectOne.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdUnselectOne.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdUnselectOne.Location = New System.Drawing.Point(201, 170)
        Me.cmdUnselectOne.Name = "cmdUnselectOne"
        Me.cmdUnselectOne.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdUnselectOne.Size = New System.Drawing.Size(39, 28)
        Me.cmdUnselectOne.TabIndex = 6
        Me.cmdUnselectOne.Text = "<-"
        Me.cmdUnselectOne.UseVisualStyleBackColor = False
        '
        'cmdSelectAll
        '
        Me.cmdSelectAll.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSelectAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSelectAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSelectAll.Location = New System.Drawing.Point(201, 137)
        Me.cmdSelectAll.Name = "cmdSelectAll"
        Me.cmdSelectAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSelectAll.Size = New System.Drawing.Size(39, 28)
        Me.cmdSelectAll.TabIndex = 5
        Me.cmdSelectAll.Text = "->>"
        Me.cmdSelectAll.UseVisualStyleBackColor = False
        '
        'cmdSelectOne
        '
        Me.cmdSelectOne.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSelectOne.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSelectOne.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSelectOne.Location = New System.Drawing.Point(201, 104)
        Me.cmdSelectOne.Name = "cmdSelectOne"
        Me.cmdSelectOne.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSelectOne.Size = New System.Drawing.Size(39, 28)
        Me.cmdSelectOne.TabIndex = 4
        Me.cmdSelectOne.Text = "->"
        Me.cmdSelectOne.UseVisualStyleBackColor = False
        '
        'CmdCancel
        '
        Me.CmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.CmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdCancel.Location = New System.Drawing.Point(277, 272)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdCancel.Size = New System.Drawing.Size(73, 21)
        Me.CmdCancel.TabIndex = 3
        Me.CmdCancel.TabStop = False
        Me.CmdCancel.Text = "55002-&Avbryt"
        Me.CmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(354, 272)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(73, 21)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'lstSelected
        '
        Me.lstSelected.BackColor = System.Drawing.SystemColors.Window
        Me.lstSelected.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstSelected.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstSelected.Items.AddRange(New Object() {"lstSelected"})
        Me.lstSelected.Location = New System.Drawing.Point(249, 78)
        Me.lstSelected.Name = "lstSelected"
        Me.lstSelected.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstSelected.Size = New System.Drawing.Size(178, 173)
        Me.lstSelected.TabIndex = 1
        '
        'lstPossible
        '
        Me.lstPossible.BackColor = System.Drawing.SystemColors.Window
        Me.lstPossible.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstPossible.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstPossible.Items.AddRange(New Object() {"lstPossible"})
        Me.lstPossible.Location = New System.Drawing.Point(12, 78)
        Me.lstPossible.Name = "lstPossible"
        Me.lstPossible.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstPossible.Size = New System.Drawing.Size(178, 173)
        Me.lstPossible.TabIndex = 0
        '
        'lblSelected
        '
        Me.lblSelected.BackColor = System.Drawing.SystemColors.Control
        Me.lblSelected.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSelected.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSelected.Location = New System.Drawing.Point(251, 56)
        Me.lblSelected.Name = "lblSelected"
        Me.lblSelected.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSelected.Size = New System.Drawing.Size(178, 18)
        Me.lblSelected.TabIndex = 9
        Me.lblSelected.Text = "60384 - Valgte profiler"
        '
        'lblPossible
        '
        Me.lblPossible.BackColor = System.Drawing.SystemColors.Control
        Me.lblPossible.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPossible.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPossible.Location = New System.Drawing.Point(15, 56)
        Me.lblPossible.Name = "lblPossible"
        Me.lblPossible.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPossible.Size = New System.Drawing.Size(177, 18)
        Me.lblPossible.TabIndex = 8
        Me.lblPossible.Text = "60383 - Tilgjenglige profiler"
        '
        'lblLine1
        '
        Me.lblLine1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblLine1.Location = New System.Drawing.Point(10, 261)
        Me.lblLine1.Name = "lblLine1"
        Me.lblLine1.Size = New System.Drawing.Size(420, 1)
        Me.lblLine1.TabIndex = 11
        Me.lblLine1.Text = "Label1"
        '
        'frmClientProfiles
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(447, 300)
        Me.Controls.Add(Me.lblLine1)
        Me.Controls.Add(Me.cmdUnselectAll)
        Me.Controls.Add(Me.cmdUnselectOne)
        Me.Controls.Add(Me.cmdSelectAll)
        Me.Controls.Add(Me.cmdSelectOne)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lstSelected)
        Me.Controls.Add(Me.lstPossible)
        Me.Controls.Add(Me.lblSelected)
        Me.Controls.Add(Me.lblPossible)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Location = New System.Drawing.Point(4, 30)
        Me.Name = "frmClientProfiles"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "60388 - Knytt klient til profiler"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblLine1 As System.Windows.Forms.Label
End Class
