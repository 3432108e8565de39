Option Strict Off
Option Explicit On
''' <summary>
''' PGP settings of a file setup. Setup fills the fields and hands over the setup through
''' PassFilesetupTofrmSecurity; OK stores the fields back through SavefrmSecurity.
''' </summary>
Friend Class frmSecurity
	Inherits System.Windows.Forms.Form
	Private oFilesetup As valdeNia.FileSetup
	Private bReturnProfile As Boolean
	''' <summary>
	''' True once the bank's public key file has been chosen or typed, so that the key is imported
	''' on save.
	''' </summary>
	Public ImportBankPublicKey As Boolean

	Public Sub PassFilesetupTofrmSecurity(ByVal oFS As valdeNia.FileSetup)
		oFilesetup = oFS
		ImportBankPublicKey = False
	End Sub
	''' <summary>
	''' A return profile decrypts and checks signatures, so the two options are named for that.
	''' </summary>
	Public Sub IsReturnProfile(ByVal bReturn As Boolean)
		bReturnProfile = bReturn
		If bReturnProfile Then
			chkEncrypt.Text = LRS(60674) 'Decrypt
			chkSign.Text = LRS(60675) 'Check signature
		End If
	End Sub
	Private Sub frmSecurity_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		FormvbStyle(Me, "", 0, 110)
		Me.Text = LRS(55050) 'Security
		If Not bReturnProfile Then
			chkEncrypt.Text = LRS(60653)
			chkSign.Text = LRS(60654)
		End If
		chkConfidential.Text = LRS(60689)
		lblfilenamePublicKey.Text = LRS(60651)
		lblUserid.Text = LRS(60660)
		lblPassword.Text = LRS(60664)
		lblCypher.Text = LRS(60655)
		lblFilenameBankPublicKey.Text = LRS(60656)
		cmdCancel.Text = LRS(55002)
	End Sub
	Private Sub cmdFileOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpen.Click
		Dim sFilename As String
		sFilename = BrowseForFilesOrFolders(txtFilenameBankPublicKey.Text, Me, LRS(60673), True)
		If Len(sFilename) > 0 Then
			txtFilenameBankPublicKey.Text = sFilename
		End If
	End Sub
	Private Sub txtFilenameBankPublicKey_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFilenameBankPublicKey.TextChanged
		If Me.Visible Then
			ImportBankPublicKey = Len(Trim(txtFilenameBankPublicKey.Text)) > 0
		End If
	End Sub
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		If Not oFilesetup Is Nothing Then
			SavefrmSecurity(oFilesetup)
		End If
		Me.Hide()
	End Sub
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.Hide()
	End Sub
End Class
