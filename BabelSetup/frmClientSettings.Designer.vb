Partial Friend Class frmClientSettings
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	Public WithEvents txtDiffText As System.Windows.Forms.TextBox
	Public WithEvents txtDiffPattern As System.Windows.Forms.TextBox
	Public WithEvents txtDiffAccountName As System.Windows.Forms.TextBox
	Public WithEvents cmdAddEasyDiffAccount As System.Windows.Forms.Button
	Public WithEvents cmdRemoveDiffAccount As System.Windows.Forms.Button
	Public WithEvents lstDiffAccounts As System.Windows.Forms.ListBox
	Public WithEvents txtAccountNo As System.Windows.Forms.TextBox
	Public WithEvents cmdAddEasyAccount As System.Windows.Forms.Button
	Public WithEvents lstAccounts As System.Windows.Forms.ListBox
	Public WithEvents cmdAddEasyClient As System.Windows.Forms.Button
	Public WithEvents cmdRemoveClient As System.Windows.Forms.Button
	Public WithEvents cmdRemoveAccount As System.Windows.Forms.Button
	Public WithEvents cmdShowClient As System.Windows.Forms.Button
	Public WithEvents lstPatternGroup As System.Windows.Forms.ListBox
	Public WithEvents cmdShowAccounts As System.Windows.Forms.Button
	Public WithEvents cmdSelectProfiles As System.Windows.Forms.Button
	Public WithEvents lstProfiles As System.Windows.Forms.ListBox
	Public WithEvents txtClientName As System.Windows.Forms.TextBox
	Public WithEvents lstClients As System.Windows.Forms.ListBox
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents CmdCancel As System.Windows.Forms.Button
	Public WithEvents CmdHelp As System.Windows.Forms.Button
	Public WithEvents _lblNotifications_1 As System.Windows.Forms.Label
	Public WithEvents lblProfiles As System.Windows.Forms.Label
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents lblDiffText As System.Windows.Forms.Label
	Public WithEvents lblDiffType As System.Windows.Forms.Label
	Public WithEvents lblDiffPattern As System.Windows.Forms.Label
	Public WithEvents lblDiffName As System.Windows.Forms.Label
	Public WithEvents lblPatternGroupName As System.Windows.Forms.Label
	Public WithEvents lblAccountNo As System.Windows.Forms.Label
	Public WithEvents lblClientName As System.Windows.Forms.Label
	Public WithEvents lblClientNo As System.Windows.Forms.Label
	Public WithEvents lblPatternGroup As System.Windows.Forms.Label
	Public WithEvents lblDBProfile As System.Windows.Forms.Label
	Public WithEvents lblDiffAccounts As System.Windows.Forms.Label
	Public WithEvents lblAccounts As System.Windows.Forms.Label
	Public WithEvents _Image1_0 As System.Windows.Forms.PictureBox
	Public WithEvents Image1 As Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray
	Public WithEvents lblNotifications As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
#End Region 
End Class
