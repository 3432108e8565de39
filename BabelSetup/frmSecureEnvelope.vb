Option Strict Off
Option Explicit On
''' <summary>
''' Secure-envelope settings of a file setup. Setup fills the fields and hands over the setup;
''' OK stores the fields back through SavefrmSecureEnvelope.
''' </summary>
Friend Class frmSecureEnvelope
	Inherits System.Windows.Forms.Form
	Private oFilesetup As valdeNia.FileSetup

	Public Sub PassFilesetupTofrmSecureEnvelope(ByVal oFS As valdeNia.FileSetup)
		oFilesetup = oFS
	End Sub
	Private Sub frmSecureEnvelope_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		FormvbStyle(Me, "", 0, 110)
		lblPassword.Text = LRS(60664)
		cmdCancel.Text = LRS(55002)
	End Sub
	Private Sub cmdFileOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpen.Click
		Dim sFilename As String
		sFilename = BrowseForFilesOrFolders(txtfilenamePublicKey.Text, Me, LRS(60010), True)
		If Len(sFilename) > 0 Then
			txtfilenamePublicKey.Text = sFilename
		End If
	End Sub
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		SavefrmSecureEnvelope(oFilesetup)
		Me.Hide()
	End Sub
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.Hide()
	End Sub
End Class
