Partial Class frmStart
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        mnuRightClick = New System.Windows.Forms.ContextMenuStrip()
        sProfileName = ""
        mnulstSendProfiles_SupportMail = New System.Windows.Forms.ToolStripMenuItem()
        mnuSetupCustom1 = New System.Windows.Forms.ToolStripMenuItem()
        mnuSetupCustom2 = New System.Windows.Forms.ToolStripMenuItem()
        mnuSetupCustom3 = New System.Windows.Forms.ToolStripMenuItem()
        mnuSetupCustom4 = New System.Windows.Forms.ToolStripMenuItem()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    Public WithEvents CompressDB As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Separator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Exit_Renamed As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents File As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Convert As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents RenameFiles As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Separator65 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Action As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents View As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents BackupFiles As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ViewMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuImportFiles As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents AutomaticMatching As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ManualMatching As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents PrintOmittedPayments As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ExportPayments As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Seperator71 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents MatchingSQL As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MatchingClients As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MatchingManualSetup As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ArchiveSetup As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Separator72 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents CleanUpDatabase As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MatchUnlock As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MatchStatistics As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Separator73 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents GALRATOR_Findaccount As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SI_PeriodicExport As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents NAV_MergeFiles As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Velvirel_ClientImport As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SybeVel_Balance As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSpecial As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Matching As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SetupClients As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SetupNewProfile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SetupChangeProfile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SetupDeleteProfile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SetupCompanyInfo As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SetupSequence As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SetupClientSplit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SetupLicenseCode As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SetupLicense As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents SetupShortcut As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Divide As System.Windows.Forms.ToolStripSeparator
    Public WithEvents SetupDocumentation As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Setup As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents HelpContents As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Separator2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents HelpSupportmail As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents HelpSupportPhone As System.Windows.Forms.ToolStripMenuItem
End Class
