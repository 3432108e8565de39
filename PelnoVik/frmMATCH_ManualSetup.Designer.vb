Option Strict Off
Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmMATCH_ManualSetup
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    Private components As System.ComponentModel.IContainer
    Public WithEvents chkMatchARItem As System.Windows.Forms.CheckBox
    Public WithEvents lblERPID As System.Windows.Forms.Label
    Public WithEvents txtERPID As System.Windows.Forms.TextBox
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.chkMatchARItem = New System.Windows.Forms.CheckBox
        Me.lblERPID = New System.Windows.Forms.Label
        Me.txtERPID = New System.Windows.Forms.TextBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        Me.chkMatchARItem.Location = New System.Drawing.Point(12, 12)
        Me.chkMatchARItem.Size = New System.Drawing.Size(330, 20)
        Me.chkMatchARItem.Name = "chkMatchARItem"
        Me.chkMatchARItem.Text = "Match against open items in the ERP system"
        Me.chkMatchARItem.TabIndex = 0
        Me.lblERPID.Location = New System.Drawing.Point(12, 44)
        Me.lblERPID.Size = New System.Drawing.Size(140, 20)
        Me.lblERPID.Name = "lblERPID"
        Me.lblERPID.Text = "ERP payment ID"
        Me.txtERPID.Location = New System.Drawing.Point(160, 42)
        Me.txtERPID.Size = New System.Drawing.Size(180, 20)
        Me.txtERPID.Name = "txtERPID"
        Me.txtERPID.TabIndex = 1
        Me.cmdOK.Location = New System.Drawing.Point(184, 80)
        Me.cmdOK.Size = New System.Drawing.Size(75, 25)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Text = "OK"
        Me.cmdOK.TabIndex = 2
        Me.cmdCancel.Location = New System.Drawing.Point(265, 80)
        Me.cmdCancel.Size = New System.Drawing.Size(75, 25)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.TabIndex = 3
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(352, 116)
        Me.Controls.Add(Me.chkMatchARItem)
        Me.Controls.Add(Me.lblERPID)
        Me.Controls.Add(Me.txtERPID)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMATCH_ManualSetup"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Manual matching"
        Me.ResumeLayout(False)
    End Sub
#End Region
End Class
