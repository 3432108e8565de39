' Opens the start form in one of two ways: a command-line launch that sets a flag, loads the
' profile and goes straight into manual matching, or an archive setup dialog whose choice is
' copied into the current profile.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class frmStart
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    Public WithEvents Toolbar_BackupFiles As System.Windows.Forms.ToolStripButton
    Public WithEvents mnuSupportTool As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents _mnuSupportFIleAnalyzis As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents lblPro As System.Windows.Forms.Label
#End Region

#Region "local variables"
    Private WithEvents mnulstSendProfiles_SupportMail As System.Windows.Forms.ToolStripMenuItem
#End Region

    Public Function CalledFromCommandline() As Boolean
        bCalledFromCommandline = True
        LoadProfile()
        frmMATCH_Manual.CalledFromCommandline()
        ManualMatching_Click(ManualMatching, New System.EventArgs())
    End Function

    Public Sub ArchiveSetup_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ArchiveSetup.Click
        frmArchiveSetup.SetCompany_ID(oProfile.Company_ID)
        ' Style 1 shows the dialog modally, so the next line runs only after the user closes it.
        VB6.ShowForm(frmArchiveSetup, 1, Me)
        ' The flag is read before Close while the form instance still holds the user's choice.
        oProfile.UseArchive = frmArchiveSetup.ActivateArchiving
        frmArchiveSetup.Close()

    End Sub

End Class
