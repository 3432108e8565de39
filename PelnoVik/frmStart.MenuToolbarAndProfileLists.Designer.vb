Partial Class frmStart
    Inherits System.Windows.Forms.Form

    Public WithEvents Separator3 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents HelpAbout As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDEBUG As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Help As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
    Public WithEvents cmdNewFIProfile As System.Windows.Forms.Button
    Public WithEvents cmdRetrieveData As System.Windows.Forms.Button
    Public WithEvents cmdClients As System.Windows.Forms.Button
    Public WithEvents lstSendProfiles As System.Windows.Forms.ListBox
    Public WithEvents lstReturnprofiles As System.Windows.Forms.ListBox
    Public WithEvents cmdNewProfile As System.Windows.Forms.Button
    Public WithEvents cmdChangeProfile As System.Windows.Forms.Button
    Public WithEvents cmdDeleteProfile As System.Windows.Forms.Button
    Public WithEvents cmdRun As System.Windows.Forms.Button
    Public WithEvents Toolbar_SelectDatabase As System.Windows.Forms.ToolStripButton
    Public WithEvents _Toolbar1_Button2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Toolbar_Convert As System.Windows.Forms.ToolStripButton
    Public WithEvents _Toolbar1_Button4 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Toolbar_ViewDetails As System.Windows.Forms.ToolStripButton
    Public WithEvents Toolbar_Clients As System.Windows.Forms.ToolStripButton
    Public WithEvents _Toolbar1_Button10 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Toolbar_SupportMail As System.Windows.Forms.ToolStripButton
    Public WithEvents Toolbar_Phone As System.Windows.Forms.ToolStripButton
    Public WithEvents _Toolbar1_Button13 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Toolbar_Exit As System.Windows.Forms.ToolStripButton
    Public WithEvents Toolbar1 As System.Windows.Forms.ToolStrip
    Public WithEvents imlToolbarIcons As System.Windows.Forms.ImageList
    Public WithEvents lblPelnovik As System.Windows.Forms.Label
    Public WithEvents lblProfilRetur As System.Windows.Forms.Label
    Public WithEvents lblProfilInnsending As System.Windows.Forms.Label
End Class
