Option Strict Off
Option Explicit On
''' <summary>
''' Mono's WinForms disables the other open forms while a dialog is shown, and enables them again
''' only when the dialog is closed. The setup forms end a dialog by hiding it (VB's Show vbModal
''' way), which under .NET enables the other forms again too; under Mono they would stay disabled.
''' Once the program is idle, a form that no shown dialog keeps disabled is enabled again.
''' </summary>
Friend Module MonoDialogs
    Private bWatching As Boolean

    Friend Sub Watch()
        If Not bWatching Then
            bWatching = True
            AddHandler System.Windows.Forms.Application.Idle, AddressOf EnableForms
        End If
    End Sub

    Private Sub EnableForms(ByVal sender As Object, ByVal e As EventArgs)
        Dim oField As Reflection.FieldInfo = GetType(System.Windows.Forms.Form).GetField("disabled_by_showdialog", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim oKeptDisabled As New ArrayList
        Dim oForm As System.Windows.Forms.Form

        If oField Is Nothing Then
            Exit Sub ' not Mono's WinForms
        End If
        For Each oForm In System.Windows.Forms.Application.OpenForms
            If oForm.Visible And oForm.Modal Then
                oKeptDisabled.AddRange(oField.GetValue(oForm))
            End If
        Next oForm
        For Each oForm In System.Windows.Forms.Application.OpenForms
            If Not oForm.Enabled And Not oKeptDisabled.Contains(oForm) Then
                oForm.Enabled = True
            End If
        Next oForm
    End Sub
End Module
