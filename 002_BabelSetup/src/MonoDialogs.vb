Option Strict Off
Option Explicit On
''' <summary>
''' Mono's WinForms disables the other open forms while a dialog is shown, and enables them again
''' only when the dialog is closed. The setup forms end a dialog by hiding it (VB's Show vbModal
''' way), which under .NET enables the other forms again too; under Mono they would stay disabled.
''' Watch notes each dialog shown and, once it is hidden, enables the forms it disabled.
''' </summary>
Friend Module MonoDialogs
    Private ReadOnly oDialogs As New List(Of System.Windows.Forms.Form)
    Private bWatching As Boolean

    Friend Sub Watch()
        If Not bWatching Then
            bWatching = True
            AddHandler System.Windows.Forms.Application.Idle, AddressOf CheckDialogs
        End If
    End Sub

    Private Sub CheckDialogs(ByVal sender As Object, ByVal e As EventArgs)
        Dim oField As Reflection.FieldInfo = GetType(System.Windows.Forms.Form).GetField("disabled_by_showdialog", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim oForm As System.Windows.Forms.Form
        Dim oDisabled As ArrayList

        If oField Is Nothing Then
            Exit Sub ' not Mono's WinForms
        End If
        For Each oForm In System.Windows.Forms.Application.OpenForms
            If oForm.Modal And Not oDialogs.Contains(oForm) Then
                oDialogs.Add(oForm)
            End If
        Next oForm
        For Each oForm In oDialogs.ToArray()
            If Not oForm.Visible Then
                oDisabled = oField.GetValue(oForm)
                For Each oOther As System.Windows.Forms.Form In oDisabled
                    oOther.Enabled = True
                Next
                oDisabled.Clear()
                oDialogs.Remove(oForm)
            End If
        Next oForm
    End Sub
End Module
