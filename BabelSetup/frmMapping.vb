Option Strict Off
Option Explicit On
''' <summary>
''' Names the mapping file of a user-defined format. The send profile stores txtMappingFile when
''' the profile dialog is accepted; Cancel brings back the name the dialog opened with.
''' </summary>
Friend Class frmMapping
	Inherits System.Windows.Forms.Form
	Private sOpenedWith As String = ""

	''' <summary>
	''' Shows the file type that the mapping file's General element names (Delimited, Fixed or
	''' Excel, in the order of cmbFileType).
	''' </summary>
	Public Sub FillFrmMapping()
		Dim oMapping As New valdeNia.Mapping

		oMapping.Init(Trim(txtMappingFile.Text))
		Select Case oMapping.GetFileType
			Case "Fixed"
				cmbFileType.SelectedIndex = 1
			Case "Excel"
				cmbFileType.SelectedIndex = 2
			Case Else
				cmbFileType.SelectedIndex = 0
		End Select
	End Sub
	Private Sub frmMapping_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		FormvbStyle(Me, "", 0, 110)
		Me.Text = LRS(60538)
		lblMappingFile.Text = LRS(60518)
		lblFileType.Text = LRS(60520)
		cmdCancel.Text = LRS(55002)
	End Sub
	Private Sub frmMapping_VisibleChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.VisibleChanged
		If Me.Visible Then
			sOpenedWith = txtMappingFile.Text
		End If
	End Sub
	Private Sub cmdFileOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpen.Click
		Dim sFilename As String
		sFilename = BrowseForFilesOrFolders(txtMappingFile.Text, Me, LRS(60518), True)
		If Len(sFilename) > 0 Then
			txtMappingFile.Text = sFilename
			If Len(Dir(sFilename)) > 0 Then
				FillFrmMapping()
			Else
				MsgBox(LRS(60540), MsgBoxStyle.Exclamation) 'Can not find the mappingfile
			End If
		End If
	End Sub
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Me.Hide()
	End Sub
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		txtMappingFile.Text = sOpenedWith
		Me.Hide()
	End Sub
End Class
