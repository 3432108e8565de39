' Dialog that gathers a filename and an export format, then hides rather than closes so the caller
' can read the outcome through Status. OK hides only when both inputs are present, and Cancel
' hides with a False outcome.
Option Strict Off
Option Explicit On
Friend Class frmExportInfo
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Dialog outcome returned by Status. It stays False until OK or Cancel sets it.
    ''' </summary>
    Dim bStatus As Boolean
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        bStatus = True

        ' Both checks always run, so an empty filename and no selected format give two messages in
        ' turn.
        If txtFilename.Text = "" Then
            MsgBox(LRS(60037), MsgBoxStyle.Critical, "PelnoVik") 'You must enter a filename for the new file.
            bStatus = False
        End If

        If lstFormats.SelectedIndex < 0 Then
            ' which format ??
            MsgBox(LRS(17007), MsgBoxStyle.Critical, "PelnoVik") 'You must select a format before you can continue.
            bStatus = False
        End If

        ' On failed validation the form stays open so the user can correct the input.
        If bStatus Then
            Me.Hide()
        End If

    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        bStatus = False
        Me.Hide()
    End Sub
    Private Sub cmdFileOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpen.Click
        Dim filename As String
        filename = BrowseForFilesOrFolders(txtFilename.Text, Me, LRS(60017), True)
        ' An empty result leaves the filename already in the box unchanged.
        If Len(filename) > 0 Then
            txtFilename.Text = filename
        End If
    End Sub
    Public Function Status() As Boolean
        Status = bStatus
    End Function

    Private Sub frmExportInfo_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        FormvbStyle(Me, "dollar.jpg", 0, 110)
    End Sub
End Class
