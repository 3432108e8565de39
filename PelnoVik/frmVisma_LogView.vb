''' <summary>
''' Shows the log that frmVisma_Setup's log menu reads: the file's path in txtLogFile and its
''' lines, newest first, in txtLog. The caller fills both before ShowDialog.
''' </summary>
Friend Class frmVisma_LogView
	Inherits System.Windows.Forms.Form

    Private Sub frmVisma_LogView_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        FormLRSCaptions(Me)
        FormVismaStyle(Me, "", 560)
    End Sub

End Class
