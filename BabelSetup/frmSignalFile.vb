Option Strict Off
Option Explicit On
''' <summary>
''' Settings dialog for a signal file and an error signal file; the checkbox enables the filename
''' rows, and OK copies the control values into Setup.oFilesetup.
''' </summary>
Friend Class frmSignalFile
    Inherits System.Windows.Forms.Form
	
	Private Sub chkActivate_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkActivate.CheckStateChanged
        ' Under Option Strict Off any nonzero CheckState counts as True, so both Checked and
        ' Indeterminate enable the two filename rows together.
        If chkActivate.CheckState Then
            lblFilename.Enabled = True
            txtFilename.Enabled = True
            cmdFileOpen.Enabled = True
            lblFilenameError.Enabled = True
            txtFilenameError.Enabled = True
            cmdFileOpenError.Enabled = True
        Else
            lblFilename.Enabled = False
            txtFilename.Enabled = False
            cmdFileOpen.Enabled = False
            lblFilenameError.Enabled = False
            txtFilenameError.Enabled = False
            cmdFileOpenError.Enabled = False
		End If
	End Sub
	
	Private Sub cmdFileOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpen.Click
        Dim sNewPath, sFilename As String

        ' 09.11.2017: New routine that won't delete spaces from paths

        '13.12.2010
        If InStr(txtFilename.Text, "\") > 0 And InStr(txtFilename.Text, ".") > 0 Then

            ' InStrRev keeps the last backslash, so "C:\out\ok.sig" gives "\ok.sig", matching the
            ' leading backslash added in the path-less branch below.
            sFilename = Mid$(txtFilename.Text, InStrRev(txtFilename.Text, "\"))

        ElseIf InStr(txtFilename.Text, ".") > 0 Then 'Filetype is given but not path
            sFilename = "\" & txtFilename.Text
        Else
            ' Text with no dot is taken as having no filename to carry over to a newly picked
            ' folder.
            sFilename = ""
        End If
        sNewPath = vb_Utils.BrowseForFilesOrFolders(txtFilename.Text, Me, LRS(60010, Nothing, Nothing, Nothing), True)

        ' An empty result leaves the textbox unchanged.
        If Len(sNewPath) > 0 Then
            ' A result with no dot, or an existing folder, is taken as a folder. The old filename is
            ' appended and the doubled backslash collapsed, so "C:\new\" with "\ok.sig" gives
            ' "C:\new\ok.sig".
            txtFilename.Text = vb_Utils.FolderPickToFilename(sNewPath, sFilename)
        End If

    End Sub
	
	Private Sub frmSignalFile_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        vb_Utils.FormvbStyle(Me, "", 0, 110)

        FormLRSCaptions(Me)

    End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		' Cancel only hides the form, so Setup.oFilesetup is not written, while the form and any
		' edited control values stay in memory.
		Me.Hide()
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		' Hide keeps the controls alive, so SaveSignalFile can still read them after the form is
		' hidden.
		Me.Hide()
		Call SaveSignalFile()
	End Sub
	
	''' <summary>
	''' Public, so callers can store the current control values without going through cmdOK.
	''' </summary>
	Public Sub SaveSignalFile()

        ' The CheckState enum is converted implicitly to the property's type under Option Strict
        ' Off.
        Setup.oFilesetup.UseSignalFile = chkActivate.CheckState
        Setup.oFilesetup.FilenameSignalFile = txtFilename.Text
        Setup.oFilesetup.FilenameSignalFileError = txtFilenameError.Text

    End Sub

    ''' <summary>
    ''' Same steps as cmdFileOpen_Click, applied to the error filename box; a change to one handler
    ''' usually belongs in both.
    ''' </summary>
    Private Sub cmdFileOpenError_Click(sender As Object, e As EventArgs) Handles cmdFileOpenError.Click
        Dim sNewPath, sFilename As String

        ' 09.11.2017: New routine that won't delete spaces from paths

        '13.12.2010
        If InStr(txtFilenameError.Text, "\") > 0 And InStr(txtFilenameError.Text, ".") > 0 Then

            sFilename = Mid$(txtFilenameError.Text, InStrRev(txtFilenameError.Text, "\"))

        ElseIf InStr(txtFilenameError.Text, ".") > 0 Then 'Filetype is given but not path
            sFilename = "\" & txtFilenameError.Text
        Else
            sFilename = ""
        End If
        sNewPath = vb_Utils.BrowseForFilesOrFolders(txtFilenameError.Text, Me, LRS(60010, Nothing, Nothing, Nothing), True)

        If Len(sNewPath) > 0 Then
            txtFilenameError.Text = vb_Utils.FolderPickToFilename(sNewPath, sFilename)
        End If

    End Sub
End Class
